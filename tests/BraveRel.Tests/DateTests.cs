/*
 * Checks date handling end to end with xUnit. CalcEx parses with one variable x1 and the Age user
 * function from the aliased sample assembly, then evaluates through EvaluateEx. The tests cover
 * numeric results of date functions, date results coming back as DateTime, Evaluate refusing a
 * date result, and which type errors surface at Parse and which at evaluation.
 */
extern alias Sample005;
using System;
using BraveRel;
using Sample005::BraveRelSampleCS;
using Xunit;

public class DateTests
{
    private static readonly DateTime s_dtX3 = new DateTime(2005, 7, 17);

    private static object CalcEx(string expression, object x1)
    {
        BraveRelion oParser = new BraveRelion();
        oParser.UserFunctions.Add(new AgeFunction());
        oParser.Parse(expression, new[] { "x1" });
        return oParser.EvaluateEx(x1);
    }

    /// <summary>
    /// Comparisons give 1 for true. In the DateDiff case, interval 0 counts years, giving -21, and
    /// interval 4 counts days, giving 3, for a total of -18.
    /// </summary>
    [Theory]
    [InlineData("Year(x1) + Month(x1) + Day(x1)", 2029)]
    [InlineData("Hour(#2005-07-17 13:45:10#)*10000 + Minute(#2005-07-17 13:45:10#)*100 + Second(#2005-07-17 13:45:10#)", 134510)]
    [InlineData("Weekday(#2005-07-17#) + Weekday(x1)", 2)]
    [InlineData("DateDiff(0, #2026-12-15#, x1) + DateDiff(4, x1, #2005-07-20#)", -18)]
    [InlineData("DatePart(2, x1)", 7)]
    [InlineData("Date(2005, 7, 17) == x1", 1)]
    [InlineData("(x1 > #2000-01-01#) + (x1 <= Today())", 2)]
    public void DateFunctionsWithNumericResults(string expression, double result)
    {
        Assert.Equal(result, CalcEx(expression, s_dtX3));
    }

    [Fact]
    public void DateResultsComeBackAsDates()
    {
        Assert.Equal(new DateTime(2005, 7, 18), CalcEx("DateAdd(4, 1, x1)", s_dtX3));
        // Here x1 is an unused number; the literal alone makes the result a date.
        Assert.Equal(new DateTime(2005, 7, 17, 13, 45, 10), CalcEx("#2005-07-17 13:45:10#", 0));
        // Both choices are dates, so iif's result is a date, and x1 = 2 selects the literal.
        Assert.Equal(s_dtX3, CalcEx("iif(x1 > 1, #2005-07-17#, Today())", 2));
        Assert.Equal(DateTime.Today, CalcEx("Today()", 0));
        Assert.InRange((DateTime)CalcEx("Now()", 0), DateTime.Now.AddSeconds(-5), DateTime.Now);
    }

    [Fact]
    public void EvaluateRefusesADateResult()
    {
        BraveRelion oParser = new BraveRelion();
        oParser.Parse("DateAdd(2, x1, #2005-07-17#)", new[] { "x1" });
        Assert.Throws<EvaluateDatetimeException>(() => oParser.Evaluate(1));
        // Interval 2 adds x1 = 1 month.
        Assert.Equal(new DateTime(2005, 8, 17), oParser.EvaluateEx(1));
    }

    [Theory]
    [InlineData("Year(5)", 0)]
    [InlineData("Age(5)", 0)]
    [InlineData("1 + #2005-07-17# * 2", 17)]
    [InlineData("iif(1, 2, Now())", 0)]
    [InlineData("#2005-07-17", 0)]
    [InlineData("x1 + #not a date#", 5)]
    public void WrongTypesKnownAtParseAreParseErrors(string expression, int position)
    {
        BraveRelion oParser = new BraveRelion();
        oParser.UserFunctions.Add(new AgeFunction());
        // The expected position is the start of the refused call's name, the '*' at 17, or the '#'
        // that opens an unreadable date.
        Assert.Equal(position, Assert.Throws<ParseException>(() => oParser.Parse(expression, new[] { "x1" })).InvalidCharacterPosition);
    }

    [Theory]
    [InlineData("x1 + 1", true)]
    [InlineData("x1 > 1", true)]
    [InlineData("DateAdd(12, 1, x1)", true)]
    [InlineData("Age(x1)", false)]
    [InlineData("Year(x1)", false)]
    public void WrongTypesKnownAtEvaluationAreEvaluateErrors(string expression, bool dateValue)
    {
        // With a date x1, the test expects + and > to refuse it, and interval 12 is no
        // DateInterval. With x1 = 5, Age and Year refuse a number once x1's type is known.
        Assert.Throws<EvaluateException>(() => CalcEx(expression, dateValue ? (object)s_dtX3 : 5));
    }
}
