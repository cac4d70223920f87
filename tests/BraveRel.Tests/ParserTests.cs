/*
 * Tests for the BraveRelion expression parser. Each test builds a parser, calls Parse on an
 * expression, optionally with the variable names, then calls Evaluate with values in variable
 * order and compares the result. The tests cover operator precedence, constants, built-in and
 * Sample004 user functions, and error positions. They also cover division by zero, misuse of
 * Evaluate, and culture independence. Test parallelization is turned off for the assembly because
 * one test flips the static ThrowEvaluationExceptions switch and another changes the thread
 * culture.
 */
extern alias Sample004;
using System;
using System.Globalization;
using System.Threading;
using BraveRel;
using Sample004::BraveRelSampleCS;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class ParserTests
{
    /// <summary>
    /// The order of these names is the order in which Evaluate takes its arguments.
    /// </summary>
    private static readonly string[] s_aNames = { "x1", "x2", "x3", "x4" };

    /// <summary>
    /// Passes no names, so the values bind to variables in the order Parse first meets them; a
    /// fresh parser per call keeps tests independent.
    /// </summary>
    internal static double Calc(string expression, params double[] values)
    {
        BraveRelion oParser = new BraveRelion();
        oParser.Parse(expression);
        return oParser.Evaluate(values);
    }

    /// <summary>
    /// Adds the Sample004 functions so lookups and argument-count checks for CircleArea and
    /// RectArea can be tested.
    /// </summary>
    private static BraveRelion WithAreaFunctions()
    {
        BraveRelion oParser = new BraveRelion();
        oParser.UserFunctions.Add(new CircleAreaFunction());
        oParser.UserFunctions.Add(new RectAreaFunction());
        return oParser;
    }

    [Fact]
    public void UserFunctionsOfSample004AreFoundByName()
    {
        BraveRelion oParser = WithAreaFunctions();
        oParser.Parse("Sqrt(x1+x2) + CircleArea(X3) + RectArea(x1,x2)", s_aNames);
        Assert.Equal(31.9920508075689, oParser.Evaluate(1, 2, 3, 4), 12);
    }

    [Fact]
    public void SpeedTestExpressionByNamesAndByAliases()
    {
        BraveRelion oParser = new BraveRelion();
        oParser.Parse("SQRT(X1+X2+X3+X4)*5", s_aNames);
        Assert.Equal(27.3861278752583, oParser.Evaluate(1, 4, 9, 16), 12);
        // Column 0 holds each name and column 1 its alias, while column 2 stays null; the second
        // Parse mixes aliases and names in different case, which must give the same sqrt(30)*5
        // result.
        string[,] aDefinitions = new string[4, 3];
        for (int i = 0; i < 4; i++)
        {
            aDefinitions[i, 0] = "x" + (i + 1);
            aDefinitions[i, 1] = "xx" + (i + 1);
        }
        oParser.Parse("SQRT(xx1+XX2+x3+xx4)*5", aDefinitions);
        Assert.Equal(27.3861278752583, oParser.Evaluate(1, 4, 9, 16), 12);
    }

    [Fact]
    public void ParseWithoutNamesDetectsTheVariablesInOrder()
    {
        BraveRelion oParser = new BraveRelion();
        // Without names, Parse returns the variables in first-seen order, so Evaluate(1,2,3,4)
        // sets x3=1, x4=2, x1=3, x2=4, giving 1*2 + sqrt(3+4).
        Assert.Equal(new[] { "x3", "x4", "x1", "x2" }, oParser.Parse("x3*x4 + Sqrt(x1+x2)"));
        Assert.Equal(2 + Math.Sqrt(7), oParser.Evaluate(1, 2, 3, 4), 12);
        // Names match without regard to case, so x1 is the same variable as X1 and the first
        // spelling is kept; pi is a constant, not a variable.
        Assert.Equal(new[] { "X1" }, oParser.Parse("X1 + x1*pi"));
    }

    [Fact]
    public void ImplicitMultiplicationOnlyWhenEnabled()
    {
        BraveRelion oParser = new BraveRelion { ImplicitMultiplication = true };
        oParser.Parse("2x1 + 2(x1+1) + (x1)(x1+1) + 2 sqrt(x1+1)", s_aNames);
        // With x1=3 the terms are 2*3=6, 2*(3+1)=8, 3*4=12 and 2*sqrt(4)=4, which sum to 30.
        Assert.Equal(30, oParser.Evaluate(3, 0, 0, 0));
        oParser.ImplicitMultiplication = false;
        // Positions are zero-based, so 1 points at the x that would need an implicit multiply.
        Assert.Equal(1, Assert.Throws<ParseException>(() => oParser.Parse("2x1", s_aNames)).InvalidCharacterPosition);
    }

    /// <summary>
    /// Each position is the zero-based index of the offending character, such as the ')' after '+'
    /// at 8 or the second '.' at 3; -1 marks an expression that ends too early, and 0 marks errors
    /// reported at the start, such as bad bracketing or wrong argument counts.
    /// </summary>
    [Theory]
    [InlineData("Sqrt(x1+)", 8)]
    [InlineData("x1 + foo", 5)]
    [InlineData("x1 $ 2", 3)]
    [InlineData("1.2.3", 3)]
    [InlineData("2 * 1e999", 4)]
    [InlineData("sqrt x1", 0)]
    [InlineData("(x1 + (2)", 0)]
    [InlineData("max(1;2)", 5)]
    [InlineData("x1 +", -1)]
    [InlineData("sqrt(1, 2)", 0)]
    [InlineData("1 + RectArea(1)", 4)]
    [InlineData("circlearea()", 0)]
    public void ParseErrorsPointAtTheFaultyCharacter(string expression, int position)
    {
        BraveRelion oParser = WithAreaFunctions();
        Assert.Equal(position, Assert.Throws<ParseException>(() => oParser.Parse(expression, s_aNames)).InvalidCharacterPosition);
    }

    /// <summary>
    /// 2^3^2 = 512 shows that ^ groups to the right as 2^9, -2^2 = -4 shows that ^ binds tighter
    /// than unary minus, 8/2*2-10-4-3 = -9 shows left-to-right order, and 2 == 1 &lt; 2 = 0 shows
    /// that &lt; binds tighter than ==.
    /// </summary>
    [Theory]
    [InlineData("2+3*4^2", 50)]
    [InlineData("-2^2 + 2*-3", -10)]
    [InlineData("2^3^2", 512)]
    [InlineData("8/2*2 - 10-4-3", -9)]
    [InlineData("1+2 < 4", 1)]
    [InlineData("2 == 1 < 2", 0)]
    [InlineData("~2 * 3 + ~-2.7", -8)]
    public void OperatorsFollowThePrecedence(string expression, double result)
    {
        // No precision is passed, so these results must match exactly.
        Assert.Equal(result, Calc(expression));
    }

    [Theory]
    [InlineData("3 <= 3", 1)]
    [InlineData("3 >= 4", 0)]
    [InlineData("2 < 3", 1)]
    [InlineData("2 > 3", 0)]
    [InlineData("2 = 2", 1)]
    [InlineData("2 == 3", 0)]
    [InlineData("2 != 3", 1)]
    [InlineData("2 <> 2", 0)]
    [InlineData("1.5e3 + .5 + 2E-1 + 1e+1", 1510.7)]
    [InlineData("PI - pi + e", Math.E)]
    [InlineData("TRUE + false", 1)]
    public void OperatorsAndConstants(string expression, double result)
    {
        Assert.Equal(result, Calc(expression), 12);
    }

    [Theory]
    [InlineData("sin(pi/2) + cos(0) + tan(0)", 2)]
    [InlineData("cot(pi/4) + sec(0) + csc(pi/2)", 3)]
    [InlineData("asin(1) + acos(1) + atan(1) - pi*3/4", 0)]
    [InlineData("acot(1) + asec(1) + acsc(1) - pi*3/4", 0)]
    [InlineData("sinh(0) + cosh(0) + tanh(0)", 1)]
    [InlineData("coth(1)*tanh(1) + sech(0) + csch(1)*sinh(1)", 3)]
    [InlineData("abs(-2) + neg(3) + ceiling(1.2) + floor(-1.2)", -1)]
    [InlineData("round(2.5) + round(1.2345, 2)", 4.23)]
    [InlineData("exp(0) + ln(e) + log(e) + log(8, 2) + log10(100)", 8)]
    [InlineData("sqrt(16) + power(2, 10)", 1028)]
    [InlineData("max(1, 5, 3) + min(4, -2) + sum(1, 2, 3)", 9)]
    [InlineData("iif(1 > 2, 10, 20) + iif(1, 1, 2)", 21)]
    public void BuiltInFunctions(string expression, double result)
    {
        Assert.Equal(result, Calc(expression), 12);
    }

    [Fact]
    public void RandomIsBetweenZeroAndOne()
    {
        double dValue = Calc("random()");
        Assert.InRange(dValue, 0, 0.9999999999);
    }

    [Fact]
    public void DivisionByZeroThrowsOnlyWhenAsked()
    {
        // By default the division and the negative power of zero both yield positive infinity
        // instead of throwing.
        Assert.Equal(double.PositiveInfinity, Calc("1/0 + 0^-1"));
        // The switch is static, so the finally block restores it for every later test.
        BraveRelion.ThrowEvaluationExceptions = true;
        try
        {
            Assert.Throws<DivisionByZeroException>(() => Calc("1/x1", 0));
            Assert.Throws<DivisionByZeroException>(() => Calc("power(0, -1)"));
            Assert.Equal(0.5, Calc("1/2"));
        }
        finally
        {
            BraveRelion.ThrowEvaluationExceptions = false;
        }
    }

    [Fact]
    public void EvaluateNeedsAParsedExpressionAndEveryValue()
    {
        BraveRelion oParser = new BraveRelion();
        // Evaluate throws before any Parse, with too few values, and after a failed Parse even
        // when all four values are given.
        Assert.Throws<EvaluateException>(() => oParser.Evaluate());
        oParser.Parse("x1 + x2", s_aNames);
        Assert.Throws<EvaluateException>(() => oParser.Evaluate(1, 2));
        Assert.Throws<ParseException>(() => oParser.Parse("x1 +", s_aNames));
        Assert.Throws<EvaluateException>(() => oParser.Evaluate(1, 2, 3, 4));
    }

    [Fact]
    public void NumbersAndDatesReadTheSameInEveryCulture()
    {
        CultureInfo oCulture = Thread.CurrentThread.CurrentCulture;
        // de-DE reads numbers with a decimal comma and dates day first; the asserts show that the
        // date literal is still read month first and that 1.5 still uses a dot.
        Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        try
        {
            BraveRelion oParser = new BraveRelion();
            oParser.Parse("#07/17/2005 13:45#");
            Assert.Equal(new DateTime(2005, 7, 17, 13, 45, 0), oParser.EvaluateEx());
            Assert.Equal(1.5, Calc("1.5"));
        }
        finally
        {
            Thread.CurrentThread.CurrentCulture = oCulture;
        }
    }
}
