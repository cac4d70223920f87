extern alias Sample003;
extern alias Sample004;
extern alias Sample005;
using System;
using System.Windows.Forms;
using Xunit;

public class SampleFormTests
{
    internal static T Find<T>(Form form, string name) where T : Control
    {
        return (T)form.Controls.Find(name, true)[0];
    }

    internal static string Click(Form form, string button)
    {
        Find<Button>(form, button).PerformClick();
        return Find<TextBox>(form, "txtResult").Text;
    }

    [Fact]
    public void Sample003DetectsTheVariablesAndEvaluates()
    {
        using (Form oForm = new Sample003::BraveRelSampleCS.frmSample())
        {
            oForm.Show();
            Click(oForm, "btnDetect");
            Assert.Equal("x3 = ", Find<Label>(oForm, "lblX1").Text);
            Assert.Equal("x2 = ", Find<Label>(oForm, "lblX4").Text);
            Find<TextBox>(oForm, "txtX1").Text = "3";
            Find<TextBox>(oForm, "txtX4").Text = "5";
            Assert.Equal((3 * 2 + Math.Sqrt(3 + 5)).ToString(), Click(oForm, "btnCalculate"));
        }
    }

    [Fact]
    public void Sample004EvaluatesTheUserFunctions()
    {
        using (Form oForm = new Sample004::BraveRelSampleCS.frmSample())
        {
            oForm.Show();
            Assert.Equal("31.9920508075689", Click(oForm, "btnCalculate"));
        }
    }

    /// <summary>
    /// Age of 24 October 1980 today plus the years from now (UTC) to year.
    /// </summary>
    internal static string AgeAndYears(int year)
    {
        DateTime dtToday = DateTime.Today;
        int nAge = dtToday.Year - 1980 - (new DateTime(dtToday.Year, 10, 24) > dtToday ? 1 : 0);
        return (nAge + year - DateTime.UtcNow.Year).ToString();
    }

    [Fact]
    public void Sample005EvaluatesTheDateFunctions()
    {
        using (Form oForm = new Sample005::BraveRelSampleCS.frmSample())
        {
            oForm.Show();
            Assert.Equal(AgeAndYears(2028), Click(oForm, "btnCalculate"));
        }
    }
}
