/*
 * UI tests for the sample forms of three sample assemblies, told apart by extern aliases. Each
 * test shows a form, finds controls by name, fills text boxes, and clicks a button through
 * PerformClick. It then reads txtResult, or counts the message boxes the click opened; a timer
 * closes those boxes so the click can return.
 */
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
        // Searches all nested controls. A missing name fails at the [0] index and a wrong control
        // type fails at the cast.
        return (T)form.Controls.Find(name, true)[0];
    }

    internal static string Click(Form form, string button)
    {
        Find<Button>(form, button).PerformClick();
        return Find<TextBox>(form, "txtResult").Text;
    }

    /// <summary>
    /// Clicks the button while a timer closes each message box that the click opens; returns how
    /// many it closed.
    /// </summary>
    internal static int ClickPastMessages(Form form, string button)
    {
        int nClosed = 0;
        // A Windows Forms timer ticks on the UI thread, so it still fires while the modal message
        // box runs its own message loop inside PerformClick.
        using (Timer oTimer = new Timer { Interval = 200 })
        {
            oTimer.Tick += (sender, e) =>
            {
                // Closes one form other than the sample form per tick and stops enumerating after
                // the close.
                foreach (Form oOpen in Application.OpenForms)
                {
                    if (oOpen != form)
                    {
                        oOpen.Close();
                        nClosed++;
                        break;
                    }
                }
            };
            oTimer.Start();
            Find<Button>(form, button).PerformClick();
        }
        return nClosed;
    }

    [Fact]
    public void Sample003DetectsTheVariablesAndEvaluates()
    {
        using (Form oForm = new Sample003::BraveRelSampleCS.frmSample())
        {
            oForm.Show();
            Click(oForm, "btnDetect");
            // Detected variables fill the slots in first-seen order, so txtX1 feeds x3 and txtX4
            // feeds x2.
            Assert.Equal("x3 = ", Find<Label>(oForm, "lblX1").Text);
            Assert.Equal("x2 = ", Find<Label>(oForm, "lblX4").Text);
            Find<TextBox>(oForm, "txtX1").Text = "3";
            Find<TextBox>(oForm, "txtX4").Text = "5";
            // The expected text uses ToString in the current culture.
            Assert.Equal((3 * 2 + Math.Sqrt(3 + 5)).ToString(), Click(oForm, "btnCalculate"));
            Find<TextBox>(oForm, "txtX2").Text = "";
            // An empty value must raise exactly one message box.
            Assert.Equal(1, ClickPastMessages(oForm, "btnCalculate"));
        }
    }

    [Fact]
    public void Sample004EvaluatesTheUserFunctions()
    {
        using (Form oForm = new Sample004::BraveRelSampleCS.frmSample())
        {
            oForm.Show();
            Assert.Equal("31.9920508075689", Click(oForm, "btnCalculate"));
            Find<TextBox>(oForm, "txtX4").Text = "four";
            Assert.Equal(1, ClickPastMessages(oForm, "btnCalculate"));
        }
    }

    /// <summary>
    /// Age of 24 October 1980 today plus the years from now (UTC) to year.
    /// </summary>
    internal static string AgeAndYears(int year)
    {
        DateTime dtToday = DateTime.Today;
        // Subtracts one year while this year's 24 October is still ahead of today.
        int nAge = dtToday.Year - 1980 - (new DateTime(dtToday.Year, 10, 24) > dtToday ? 1 : 0);
        return (nAge + year - DateTime.UtcNow.Year).ToString();
    }

    [Fact]
    public void Sample005EvaluatesTheDateFunctions()
    {
        using (Form oForm = new Sample005::BraveRelSampleCS.frmSample())
        {
            oForm.Show();
            // The expected result changes with the current date, so it is computed at run time.
            Assert.Equal(AgeAndYears(2028), Click(oForm, "btnCalculate"));
            Find<TextBox>(oForm, "txtX3").Text = "someday";
            Assert.Equal(1, ClickPastMessages(oForm, "btnCalculate"));
        }
    }
}
