/*
 * Reads an arithmetic, comparison and date expression into a tree of nodes by recursive descent,
 * then computes that tree as often as called against an array of variable values. The private
 * Parse* methods share the cursor m_sText/m_nPos and build the tree: names become VariableNode
 * indexes, literals become ValueNode, and operators and calls become CallNode or FunctionNode.
 * Each node also reports its operand type, numeric or date. Types that need no variable are
 * checked once at the end of Compile. The rest are checked in CheckTypes whenever the variable
 * types change, and the result is cached. One of the Parse overloads must succeed before Evaluate
 * or EvaluateEx, and a later Parse replaces the whole tree.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Microsoft.VisualBasic;

namespace BraveRel
{
    /// <summary>
    /// The expression parser. Parse reads an expression once; Evaluate and EvaluateEx then compute
    /// it as often as needed, value i binding to variable i. Dates travel as doubles holding
    /// DateTime ticks.
    /// </summary>
    public class BraveRelion
    {
        // Two-character names come first, so that "<=" is not read as "<" followed by "=".
        private static readonly COperator[] s_aBinaryOperators =
        {
            new IsLessThanOrEqualToOperator(), new IsGreaterThanOrEqualToOperator(), new IsBasicNotEqualToOperator(),
            new IsEqualToOperator(), new IsNotEqualToOperator(), new IsLessThanOperator(), new IsGreaterThanOperator(),
            new IsBasicEqualToOperator(), new AddOperator(), new SubtractOperator(), new MultiplyOperator(),
            new DivideOperator(), new PowerOperator()
        };
        /// <summary>
        /// Tried in ParseUnary before the primary operand, with the same ordinal prefix test as the
        /// binary operators.
        /// </summary>
        private static readonly COperator[] s_aUnaryOperators = { new UnaryMinusOperator(), new BitwiseCompliment() };
        /// <summary>
        /// Stands in for the missing operator when ImplicitMultiplication turns 2x1 into 2 * x1.
        /// </summary>
        private static readonly COperator s_oMultiply = new MultiplyOperator();
        /// <summary>
        /// Lets the built-in power function compute exactly what the ^ operator computes.
        /// </summary>
        private static readonly COperator s_oPower = new PowerOperator();
        /// <summary>
        /// ParseName looks these up only after the variable names, so a variable given a constant's
        /// name hides the constant.
        /// </summary>
        private static readonly CConstant[] s_aConstants = { new PiConstant(), new EConstant(), new TrueConstant(), new FalseConstant() };
        /// <summary>
        /// Static, so one generator serves every parser instance; random() draws its next value at
        /// each evaluation.
        /// </summary>
        private static readonly Random s_oRandom = new Random();

        // The names in the order of FunctionType, so that name i maps to ordinal i.
        private static readonly Dictionary<string, FunctionType> s_oFunctions =
            ("abs acos acot acsc asec asin atan ceiling cos cosh cot coth csc csch exp floor iif ln log log10 max min neg " +
             "power random round sec sech sin sinh sqrt sum tan tanh now today year month day weekday hour minute second " +
             "dateadd datediff datepart date").Split(' ')
            .Select((Name, Index) => new { Name, Index })
            .ToDictionary(Item => Item.Name, Item => (FunctionType)Item.Index, StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// The expression being read and the cursor into it; every Parse* method starts at m_nPos
        /// and leaves it just past what it consumed.
        /// </summary>
        private string m_sText;
        private int m_nPos;
        /// <summary>
        /// Maps a name to its variable index without regard to case; several names may share one
        /// index.
        /// </summary>
        private Dictionary<string, int> m_oNames;
        /// <summary>
        /// Non-null only during Parse(string), where an unknown name becomes a new variable instead
        /// of an error; the list keeps the order of first appearance.
        /// </summary>
        private List<string> m_aDetected;
        /// <summary>
        /// The number of values Evaluate needs, and also the next free index while names are
        /// detected.
        /// </summary>
        private int m_nVariables;
        /// <summary>
        /// Null until Compile finishes, so after a failed parse there is nothing that Evaluate
        /// could run.
        /// </summary>
        private Node m_oRoot;
        /// <summary>
        /// Sized after parsing, when the variable count is final. Its elements keep the enum's
        /// default, the type EvaluateEx gives a non-date value. Evaluate hands this same array to
        /// CheckTypes on every call, so the reference test there avoids a recheck.
        /// </summary>
        private OperandType[] m_aNumericTypes;
        /// <summary>
        /// The variable types the tree was last validated with, and the result type they gave; null
        /// forces the next CheckTypes to validate.
        /// </summary>
        private OperandType[] m_aCheckedTypes;
        private OperandType m_eResultType;

        /// <summary>
        /// When set, an operand that directly follows another, as in 2x1, 2(x1+1) or (x1)(x2),
        /// multiplies it; otherwise that is a ParseException.
        /// </summary>
        public bool ImplicitMultiplication { get; set; }

        /// <summary>
        /// The user functions that Parse finds by name, besides the built-in ones.
        /// </summary>
        public WELLATROUserFunctions UserFunctions { get; } = new WELLATROUserFunctions();

        /// <summary>
        /// When set, division by zero and 0 ^ negative throw DivisionByZeroException.
        /// </summary>
        public static bool ThrowEvaluationExceptions { get; set; }

        /// <summary>
        /// Parses the expression, taking every name that is no constant or function as a
        /// variable, and returns those names in the order that Evaluate takes their values.
        /// </summary>
        public string[] Parse(string expression)
        {
            // BeginNames sets m_aDetected to null, so the list must be created after it; with the
            // list present, ParseName adds unknown names. For example "b + a*b" returns {"b","a"},
            // so Evaluate(2, 3) computes 2 + 3*2 = 8.
            BeginNames(0);
            m_aDetected = new List<string>();
            Compile(expression);
            return m_aDetected.ToArray();
        }

        /// <summary>
        /// Parses the expression with the variables names[0], names[1], ...
        /// </summary>
        public void Parse(string expression, string[] names)
        {
            // The variable count is names.Length even where an entry is empty or repeats an
            // earlier one, so Evaluate still takes a value for every slot; a repeated name keeps
            // its first index.
            BeginNames(names.Length);
            for (int Index = 0; Index < names.Length; Index++)
                AddName(names[Index], Index);
            Compile(expression);
        }

        /// <summary>
        /// Parses the expression with one variable a row of definitions; every non-empty cell of
        /// row i names variable i.
        /// </summary>
        public void Parse(string expression, string[,] definitions)
        {
            // Each row is one variable, so a row {"x", "a"} makes both names refer to value 0; a
            // row of empty cells still takes a value.
            BeginNames(definitions.GetLength(0));
            for (int Row = 0; Row < definitions.GetLength(0); Row++)
                for (int Column = 0; Column < definitions.GetLength(1); Column++)
                    AddName(definitions[Row, Column], Row);
            Compile(expression);
        }

        /// <summary>
        /// Computes the parsed expression with numeric variables. An expression whose result is a
        /// date throws EvaluateDatetimeException: EvaluateEx is the call for those.
        /// </summary>
        public double Evaluate(params double[] values)
        {
            // Evaluate gives every variable the default type. Where that makes an operand wrong,
            // as with Year(x1), CheckTypes throws EvaluateException before the date-result test is
            // reached.
            if (CheckTypes(values, m_aNumericTypes) == OperandType.DateTime)
                throw new EvaluateDatetimeException();
            return m_oRoot.Eval(values);
        }

        /// <summary>
        /// Computes the parsed expression; a DateTime value makes its variable a date, a number
        /// makes it numeric. Returns a DateTime where the result is a date, else a double.
        /// </summary>
        public object EvaluateEx(params object[] values)
        {
            double[] aValues = new double[values.Length];
            OperandType[] aTypes = new OperandType[values.Length];
            for (int Index = 0; Index < values.Length; Index++)
            {
                // DateTime values become their ticks with the date type. Every other value is
                // converted in the invariant culture and keeps the default type, so a string such
                // as "1.5" is read with a dot.
                if (values[Index] is DateTime)
                {
                    aValues[Index] = ((DateTime)values[Index]).Ticks;
                    aTypes[Index] = OperandType.DateTime;
                }
                else
                    aValues[Index] = Convert.ToDouble(values[Index], CultureInfo.InvariantCulture);
            }
            // A fresh types array is built on each call, so CheckTypes compares it element by
            // element with the last one and revalidates only when some variable changed type.
            OperandType eType = CheckTypes(aValues, aTypes);
            double dResult = m_oRoot.Eval(aValues);
            // ToDate rounds the ticks back to a DateTime; a numeric result is returned as a boxed
            // double.
            if (eType == OperandType.DateTime)
                return ToDate(dResult);
            return dResult;
        }

        /// <summary>
        /// Drops the names of an earlier Parse; the parsed tree itself is replaced in Compile.
        /// </summary>
        private void BeginNames(int count)
        {
            m_oNames = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            m_aDetected = null;
            m_nVariables = count;
        }

        private void AddName(string name, int index)
        {
            // Empty cells are skipped and a name already present keeps its first index, so with
            // rows {"x"} and {"x"}, x refers to value 0 while value 1 is still counted.
            if (!string.IsNullOrEmpty(name) && !m_oNames.ContainsKey(name))
                m_oNames.Add(name, index);
        }

        private void Compile(string expression)
        {
            // Cleared before reading, so an exception below leaves no tree from an earlier Parse;
            // the type cache belongs to the old tree and is cleared with it.
            m_oRoot = null;
            m_aCheckedTypes = null;
            m_sText = expression ?? "";
            m_nPos = 0;
            Node oRoot = ParseBinary(0);
            SkipSpaces();
            // The whole text must be one expression: in "1 + 2)" ParseBinary stops at the ')', and
            // this test reports it at position 5.
            if (m_nPos < m_sText.Length)
                throw Unexpected(m_nPos);
            // Types that depend on no variable are checked now; the rest at evaluation.
            oRoot.Check(null);
            // Sized only now, because Parse(string) adds variables while reading.
            m_aNumericTypes = new OperandType[m_nVariables];
            m_oRoot = oRoot;
        }

        private OperandType CheckTypes(double[] values, OperandType[] types)
        {
            if (m_oRoot == null)
                throw new EvaluateException("No expression has been parsed.");
            // Extra values are allowed and ignored by the tree; fewer would let a VariableNode
            // index past the end of values.
            if (values.Length < m_nVariables)
                throw new EvaluateException("The expression needs " + m_nVariables + " values, not " + values.Length + ".");
            // Evaluate passes the same m_aNumericTypes array each time, so the reference
            // comparison alone skips the check; arrays from EvaluateEx need SequenceEqual.
            if (m_aCheckedTypes == null || (types != m_aCheckedTypes && !types.SequenceEqual(m_aCheckedTypes)))
            {
                // With every variable type known, each node's Check returns a value, so Value
                // cannot fail here. The cache is set only after Check succeeds, so a refused set
                // of types is refused again on the next call.
                m_eResultType = m_oRoot.Check(types).Value;
                m_aCheckedTypes = types;
            }
            return m_eResultType;
        }

        #region Reading the expression

        /// <summary>
        /// Works by precedence climbing. An operator whose priority is at least minPriority is
        /// taken, and its right side is read with a higher minimum, so equal priorities group from
        /// the left. For "8 - 2 - 1" the first right side stops before the second '-', giving (8 -
        /// 2) - 1 = 5. For "2 ^ 3 ^ 2" the right side takes 3 ^ 2, giving 2 ^ 9 = 512.
        /// </summary>
        private Node ParseBinary(int minPriority)
        {
            Node oLeft = ParseUnary();
            while (true)
            {
                SkipSpaces();
                // The node's position is where the operator begins, or for an implied
                // multiplication where the second operand begins; Refuse reports it.
                int nPos = m_nPos;
                COperator oOperator = MatchOperator(s_aBinaryOperators);
                // An implied operator has no text, so the cursor does not move past anything for
                // it.
                int nLength = oOperator == null ? 0 : oOperator.Name.Length;
                if (oOperator == null)
                {
                    // A ')' or ',' or the end of the text closes this level and is left for the
                    // caller.
                    if (!StartsOperand())
                        return oLeft;
                    if (!ImplicitMultiplication)
                        throw new ParseException("An operator is missing before this operand.", nPos);
                    oOperator = s_oMultiply;
                }
                int nPriority = oOperator.GetPriority();
                // Returning before the cursor moves leaves the operator for an outer call with a
                // lower minimum.
                if (nPriority < minPriority)
                    return oLeft;
                m_nPos += nLength;
                // ^ groups from the right, the others from the left.
                Node oRight = ParseBinary(oOperator.GetOperatorType() == OperatorType.powerOperator ? nPriority : nPriority + 1);
                oLeft = Operation(oOperator, nPos, oLeft, oRight);
            }
        }

        private Node ParseUnary()
        {
            SkipSpaces();
            int nPos = m_nPos;
            COperator oOperator = MatchOperator(s_aUnaryOperators);
            if (oOperator == null)
                return ParsePrimary();
            m_nPos += oOperator.Name.Length;
            // The operand is read with the unary operator's own priority as minimum. It therefore
            // takes in the binary operators that bind at least as tightly and leaves the rest to
            // the caller.
            return Operation(oOperator, nPos, ParseBinary(oOperator.GetPriority()));
        }

        private Node ParsePrimary()
        {
            // Position -1 marks the end of the text rather than a character.
            if (m_nPos >= m_sText.Length)
                throw new ParseException("An operand is missing at the end of the expression.", -1);
            int nPos = m_nPos;
            char c = m_sText[nPos];
            if (c == '(')
            {
                // Inside parentheses the minimum priority starts again at zero. The closing ')' is
                // required, and a missing one is reported at this '('.
                m_nPos++;
                Node oInner = ParseBinary(0);
                ReadSeparator(nPos, false);
                return oInner;
            }
            if (c == '#')
                return ParseDate();
            if (char.IsLetter(c) || c == '_')
                return ParseName();
            // Letters, '_', '(' and '#' are handled above, so StartsOperand is true here only for
            // a digit, or a '.' before a digit.
            if (StartsOperand())
                return ParseNumber();
            // Any other character, such as a leading '*' or a ')' with nothing before it.
            throw Unexpected(nPos);
        }

        private Node ParseNumber()
        {
            int nStart = m_nPos;
            // For "1.5e-3" this reads "1", then the fraction ".5", then an 'e' followed by '-' and
            // a digit; the cursor skips those two characters and reads "3".
            SkipDigits();
            if (Peek(0) == '.')
            {
                m_nPos++;
                SkipDigits();
            }
            // An exponent is read only where digits follow, so that 2e is 2 times e.
            int nSign = Peek(1) == '+' || Peek(1) == '-' ? 1 : 0;
            if ((Peek(0) == 'e' || Peek(0) == 'E') && IsDigit(Peek(1 + nSign)))
            {
                m_nPos += 1 + nSign;
                SkipDigits();
            }
            // A second point right after the number, as in "1.2.3", is refused at that point.
            if (Peek(0) == '.')
                throw Unexpected(m_nPos);
            double dValue;
            // The text holds only digits, one '.' and an optional exponent, and is parsed in the
            // invariant culture; a text that TryParse refuses is reported at the number's first
            // character.
            if (!double.TryParse(m_sText.Substring(nStart, m_nPos - nStart), NumberStyles.Float, CultureInfo.InvariantCulture, out dValue))
                throw new ParseException("The number is out of range.", nStart);
            return new ValueNode(dValue, OperandType.Numeric);
        }

        private Node ParseDate()
        {
            int nStart = m_nPos;
            // The date runs to the next '#', so its text cannot contain one; both errors point at
            // the opening '#'.
            int nEnd = m_sText.IndexOf('#', nStart + 1);
            if (nEnd < 0)
                throw new ParseException("The date has no closing '#'.", nStart);
            DateTime dtValue;
            // Parsed in the invariant culture, so the accepted forms do not depend on the
            // machine's settings.
            if (!DateTime.TryParse(m_sText.Substring(nStart + 1, nEnd - nStart - 1), CultureInfo.InvariantCulture, DateTimeStyles.None, out dtValue))
                throw new ParseException("Invalid date.", nStart);
            m_nPos = nEnd + 1;
            return new ValueNode(dtValue.Ticks, OperandType.DateTime);
        }

        private Node ParseName()
        {
            int nStart = m_nPos;
            // ParsePrimary has checked that the first character is a letter or '_'; after it,
            // letters, digits and '_' continue the name.
            while (m_nPos < m_sText.Length && (char.IsLetterOrDigit(m_sText[m_nPos]) || m_sText[m_nPos] == '_'))
                m_nPos++;
            string sName = m_sText.Substring(nStart, m_nPos - nStart);
            // Spaces are skipped before the test for '(', so "sin (x1)" is a call too.
            SkipSpaces();
            FunctionType eFunction;
            bool bFunction = s_oFunctions.TryGetValue(sName, out eFunction);
            // A call needs '(', and a built-in function wins over a user function of the same
            // name. A name that is neither but is followed by '(' falls through as a variable or
            // constant. ParseBinary then treats that '(' as an implied multiplication or an error.
            if (Peek(0) == '(')
            {
                if (bFunction)
                    return ParseFunction(sName, nStart, eFunction, null);
                CFunction oFunction = FindUserFunction(sName);
                if (oFunction != null)
                    return ParseFunction(sName, nStart, FunctionType.noFunction, oFunction);
            }
            int nIndex;
            // Variables are searched before constants, and constants before detection, so a
            // constant is never detected as a variable.
            if (m_oNames.TryGetValue(sName, out nIndex))
                return new VariableNode(nIndex);
            foreach (CConstant oConstant in s_aConstants)
            {
                if (string.Equals(oConstant.Name, sName, StringComparison.OrdinalIgnoreCase))
                    return new ValueNode(oConstant.Value, OperandType.Numeric);
            }
            // A function name without '(' is never taken as a new variable.
            if (bFunction || FindUserFunction(sName) != null)
                throw new ParseException("The function '" + sName + "' needs its arguments in parentheses.", nStart);
            // When the caller supplied the names, any other name is an error.
            if (m_aDetected == null)
                throw new ParseException("Unknown name '" + sName + "'.", nStart);
            // The new index is the current count: in "b + a + b", b gets 0, a gets 1, and the
            // second b is found in m_oNames.
            m_oNames.Add(sName, m_nVariables);
            m_aDetected.Add(sName);
            return new VariableNode(m_nVariables++);
        }

        private Node ParseFunction(string name, int position, FunctionType type, CFunction function)
        {
            // nOpen keeps the '(' position for the unclosed-parenthesis error, and the cursor
            // moves past it.
            int nOpen = m_nPos++;
            List<Node> aArguments = new List<Node>();
            SkipSpaces();
            // "now()" gives zero arguments. Otherwise an argument is read before each ',' until
            // ')', so "f(1,)" fails at the ')' where an argument should start.
            if (Peek(0) == ')')
                m_nPos++;
            else
            {
                do
                    aArguments.Add(ParseBinary(0));
                while (!ReadSeparator(nOpen, true));
            }
            int nCount = aArguments.Count;
            int nMin, nMax;
            // A user function ignores this range and its own MultArgsSupported decides; a built-in
            // must fall within ArgumentCounts.
            ArgumentCounts(type, out nMin, out nMax);
            if (function == null ? nCount < nMin || nCount > nMax : !function.MultArgsSupported(nCount))
                throw new ParseException("The function '" + name + "' does not take " + nCount + " argument(s).", position);
            if (function == null)
                return new FunctionNode(type, name, position, aArguments.ToArray());
            // The user function's Evaluate and Validate are bound to that instance as delegates;
            // unlike FunctionNode, exceptions they throw are not wrapped.
            return new CallNode(name, position, aArguments.ToArray(), function.Evaluate, function.Validate, function.ReturnType);
        }

        private static Node Operation(COperator op, int position, params Node[] operands)
        {
            // Every operator node reports a numeric result, so comparing two dates gives 1 or 0,
            // and an operator's result is never taken as a date.
            return new CallNode(op.Name, position, operands, op.Evaluate, op.Validate, OperandType.Numeric);
        }

        /// <summary>
        /// Reads the ')' that closes the parenthesis at open, or with comma set a ',' between two
        /// arguments; returns true for the ')'.
        /// </summary>
        private bool ReadSeparator(int open, bool comma)
        {
            SkipSpaces();
            if (m_nPos >= m_sText.Length)
                throw new ParseException("This parenthesis is not closed.", open);
            char c = m_sText[m_nPos];
            // With comma false only ')' is accepted, so "(1, 2)" fails at the ','.
            if (c != ')' && !(comma && c == ','))
                throw Unexpected(m_nPos);
            m_nPos++;
            return c == ')';
        }

        private CFunction FindUserFunction(string name)
        {
            // Searches in list order, skips null entries, and takes the first function whose name
            // matches.
            for (int Index = 0; Index < UserFunctions.Count; Index++)
            {
                CFunction oFunction = UserFunctions.Item(Index);
                if (oFunction != null && string.Equals(oFunction.Name, name, StringComparison.OrdinalIgnoreCase))
                    return oFunction;
            }
            return null;
        }

        private COperator MatchOperator(COperator[] operators)
        {
            foreach (COperator oOperator in operators)
            {
                // The test is ordinal and case-sensitive, and the first match in array order wins.
                if (string.CompareOrdinal(m_sText, m_nPos, oOperator.Name, 0, oOperator.Name.Length) == 0)
                    return oOperator;
            }
            return null;
        }

        private bool StartsOperand()
        {
            char c = Peek(0);
            // Also decides whether implied multiplication applies; '-' and other operator
            // characters are not operand starts.
            return IsDigit(c) || char.IsLetter(c) || c == '_' || c == '(' || c == '#' || (c == '.' && IsDigit(Peek(1)));
        }

        private char Peek(int offset)
        {
            // Past the end it returns '\0', which fails every character test, so callers need no
            // length check.
            return m_nPos + offset < m_sText.Length ? m_sText[m_nPos + offset] : '\0';
        }

        private static bool IsDigit(char c)
        {
            return c >= '0' && c <= '9';
        }

        private void SkipDigits()
        {
            while (IsDigit(Peek(0)))
                m_nPos++;
        }

        private void SkipSpaces()
        {
            while (m_nPos < m_sText.Length && char.IsWhiteSpace(m_sText[m_nPos]))
                m_nPos++;
        }

        private ParseException Unexpected(int position)
        {
            // The position must lie inside the text; end-of-text cases are reported by
            // ParsePrimary and ReadSeparator instead.
            return new ParseException("Unexpected character '" + m_sText[position] + "'.", position);
        }

        #endregion

        #region Built-in functions

        private static void ArgumentCounts(FunctionType type, out int min, out int max)
        {
            // The default of exactly one argument also covers noFunction, which ParseFunction
            // passes for user functions.
            switch (type)
            {
                case FunctionType.iifFunction:
                case FunctionType.dateAddFunction:
                case FunctionType.dateDiffFunction:
                case FunctionType.dateFunction:
                    min = max = 3;
                    break;
                case FunctionType.logFunction:
                case FunctionType.roundFunction:
                    min = 1;
                    max = 2;
                    break;
                case FunctionType.maxFunction:
                case FunctionType.minFunction:
                case FunctionType.sumFunction:
                    min = 1;
                    max = int.MaxValue;
                    break;
                case FunctionType.powerFunction:
                case FunctionType.datePartFunction:
                    min = max = 2;
                    break;
                case FunctionType.randomFunction:
                case FunctionType.nowFunction:
                case FunctionType.todayFunction:
                    min = max = 0;
                    break;
                default:
                    min = max = 1;
                    break;
            }
        }

        private static bool ArgumentsFit(FunctionType type, OperandType[] types)
        {
            for (int Index = 0; Index < types.Length; Index++)
            {
                // These arguments must be dates: the single argument of year through second (a
                // range over the enum order), DateAdd's third, DateDiff's second and third, and
                // DatePart's second. Every other argument must be numeric, so DateAdd(4, 1, x1)
                // needs Numeric, Numeric, DateTime. iif is checked in FunctionNode instead.
                bool bDate = (type >= FunctionType.yearFunction && type <= FunctionType.secondFunction)
                    || (type == FunctionType.dateAddFunction && Index == 2)
                    || (type == FunctionType.dateDiffFunction && Index > 0)
                    || (type == FunctionType.datePartFunction && Index == 1);
                if (types[Index] != (bDate ? OperandType.DateTime : OperandType.Numeric))
                    return false;
            }
            return true;
        }

        private static OperandType ResultType(FunctionType type)
        {
            switch (type)
            {
                case FunctionType.nowFunction:
                case FunctionType.todayFunction:
                case FunctionType.dateAddFunction:
                case FunctionType.dateFunction:
                    return OperandType.DateTime;
                default:
                    return OperandType.Numeric;
            }
        }

        private static DateTime ToDate(double ticks)
        {
            // Convert.ToInt64 rounds to the nearest whole tick. Ticks outside DateTime's range
            // make the constructor throw ArgumentOutOfRangeException, which FunctionNode.Eval
            // turns into EvaluateException.
            return new DateTime(Convert.ToInt64(ticks));
        }

        private static double EvaluateFunction(FunctionType type, double[] a)
        {
            switch (type)
            {
                case FunctionType.absFunction: return Math.Abs(a[0]);
                case FunctionType.arcCosFunction: return Math.Acos(a[0]);
                // The reciprocal forms divide in double arithmetic, so an argument of zero gives
                // an infinity rather than an exception.
                case FunctionType.arcCotFunction: return Math.Atan(1 / a[0]);
                case FunctionType.arcCscFunction: return Math.Asin(1 / a[0]);
                case FunctionType.arcSecFunction: return Math.Acos(1 / a[0]);
                case FunctionType.arcSinFunction: return Math.Asin(a[0]);
                case FunctionType.arcTanFunction: return Math.Atan(a[0]);
                case FunctionType.ceilingFunction: return Math.Ceiling(a[0]);
                case FunctionType.cosFunction: return Math.Cos(a[0]);
                case FunctionType.hyperbolicCosFunction: return Math.Cosh(a[0]);
                case FunctionType.cotFunction: return 1 / Math.Tan(a[0]);
                case FunctionType.hyperbolicCotFunction: return 1 / Math.Tanh(a[0]);
                case FunctionType.cscFunction: return 1 / Math.Sin(a[0]);
                case FunctionType.hyperbolicCscFunction: return 1 / Math.Sinh(a[0]);
                case FunctionType.expFunction: return Math.Exp(a[0]);
                case FunctionType.floorFunction: return Math.Floor(a[0]);
                // EvalArguments has already computed all three arguments, so both choices are
                // evaluated; any non-zero condition picks the second.
                case FunctionType.iifFunction: return a[0] != 0 ? a[1] : a[2];
                case FunctionType.lnFunction: return Math.Log(a[0]);
                // With two arguments, the second is the base: log(8, 2) = 3.
                case FunctionType.logFunction: return a.Length == 1 ? Math.Log(a[0]) : Math.Log(a[0], a[1]);
                case FunctionType.log10Function: return Math.Log10(a[0]);
                case FunctionType.maxFunction: return a.Max();
                case FunctionType.minFunction: return a.Min();
                case FunctionType.negFunction: return -a[0];
                case FunctionType.powerFunction: return s_oPower.Evaluate(a);
                case FunctionType.randomFunction: return s_oRandom.NextDouble();
                // The digit count is truncated to int, and AwayFromZero makes round(2.5) = 3 and
                // round(-2.5) = -3.
                case FunctionType.roundFunction: return Math.Round(a[0], a.Length == 1 ? 0 : (int)a[1], MidpointRounding.AwayFromZero);
                case FunctionType.secFunction: return 1 / Math.Cos(a[0]);
                case FunctionType.hyperbolicSecFunction: return 1 / Math.Cosh(a[0]);
                case FunctionType.sinFunction: return Math.Sin(a[0]);
                case FunctionType.hyperbolicSinFunction: return Math.Sinh(a[0]);
                case FunctionType.sqrtFunction: return Math.Sqrt(a[0]);
                case FunctionType.sumFunction: return a.Sum();
                case FunctionType.tanFunction: return Math.Tan(a[0]);
                case FunctionType.hyperbolicTanFunction: return Math.Tanh(a[0]);
                case FunctionType.nowFunction: return DateTime.Now.Ticks;
                case FunctionType.todayFunction: return DateTime.Today.Ticks;
                case FunctionType.yearFunction: return ToDate(a[0]).Year;
                case FunctionType.monthFunction: return ToDate(a[0]).Month;
                case FunctionType.dayFunction: return ToDate(a[0]).Day;
                // DateAndTime.Weekday counts Sunday as 1 by default.
                case FunctionType.weekdayFunction: return DateAndTime.Weekday(ToDate(a[0]));
                case FunctionType.hourFunction: return ToDate(a[0]).Hour;
                case FunctionType.minuteFunction: return ToDate(a[0]).Minute;
                case FunctionType.secondFunction: return ToDate(a[0]).Second;
                // The interval is the number of Microsoft.VisualBasic's DateInterval.
                case FunctionType.dateAddFunction: return DateAndTime.DateAdd((DateInterval)(int)a[0], a[1], ToDate(a[2])).Ticks;
                case FunctionType.dateDiffFunction: return DateAndTime.DateDiff((DateInterval)(int)a[0], ToDate(a[1]), ToDate(a[2]));
                case FunctionType.datePartFunction: return DateAndTime.DatePart((DateInterval)(int)a[0], ToDate(a[1]));
                // Only dateFunction reaches the default, since user functions use CallNode;
                // DateSerial takes the year, month and day truncated to int.
                default: return DateAndTime.DateSerial((int)a[0], (int)a[1], (int)a[2]).Ticks;
            }
        }

        #endregion

        #region The parsed expression

        /// <summary>
        /// A part of the parsed expression. Check gives its type, or null where it depends on a
        /// variable while types is null (at Parse), and refuses operands of the wrong type.
        /// </summary>
        private abstract class Node
        {
            internal abstract double Eval(double[] values);
            internal abstract OperandType? Check(OperandType[] types);
        }

        private class ValueNode : Node
        {
            private readonly double m_dValue;
            private readonly OperandType m_eType;

            internal ValueNode(double value, OperandType type)
            {
                m_dValue = value;
                m_eType = type;
            }

            internal override double Eval(double[] values)
            {
                return m_dValue;
            }

            internal override OperandType? Check(OperandType[] types)
            {
                return m_eType;
            }
        }

        private class VariableNode : Node
        {
            private readonly int m_nIndex;

            internal VariableNode(int index)
            {
                m_nIndex = index;
            }

            internal override double Eval(double[] values)
            {
                // The index came from m_oNames, and CheckTypes has made sure that values holds at
                // least m_nVariables entries.
                return values[m_nIndex];
            }

            internal override OperandType? Check(OperandType[] types)
            {
                // At Parse a variable's type is unknown, which holds off validation in every node
                // above it.
                return types == null ? (OperandType?)null : types[m_nIndex];
            }
        }

        /// <summary>
        /// An operator or a function with its operands, computed and validated through the given
        /// delegates; the buffers are reused at each evaluation.
        /// </summary>
        private class CallNode : Node
        {
            private readonly Node[] m_aArguments;
            private readonly Func<double[], double> m_fEvaluate;
            private readonly Func<OperandType[], bool> m_fValidate;
            private readonly OperandType m_eReturnType;
            private readonly int m_nPosition;
            /// <summary>
            /// Refilled on each Eval and passed to the delegate, so the delegate receives the same
            /// array every time; if it keeps the array, it will see later values.
            /// </summary>
            private readonly double[] m_aValues;
            protected readonly string m_sName;
            /// <summary>
            /// Filled by CheckArguments; Refuse lists the types from here.
            /// </summary>
            protected readonly OperandType[] m_aTypes;

            internal CallNode(string name, int position, Node[] arguments, Func<double[], double> evaluate, Func<OperandType[], bool> validate, OperandType returnType)
            {
                m_sName = name;
                m_nPosition = position;
                m_aArguments = arguments;
                m_fEvaluate = evaluate;
                m_fValidate = validate;
                m_eReturnType = returnType;
                m_aValues = new double[arguments.Length];
                m_aTypes = new OperandType[arguments.Length];
            }

            internal override double Eval(double[] values)
            {
                return m_fEvaluate(EvalArguments(values));
            }

            internal override OperandType? Check(OperandType[] types)
            {
                // Validation runs only when every argument type is known. At Parse an operand that
                // holds a variable postpones it, but known sub-expressions below are still checked
                // through the recursion, so "x1 + Year(5)" fails at Parse. The return type is
                // given even while validation waits.
                if (CheckArguments(types) && !m_fValidate(m_aTypes))
                    Refuse(types);
                return m_eReturnType;
            }

            protected double[] EvalArguments(double[] values)
            {
                for (int Index = 0; Index < m_aArguments.Length; Index++)
                    m_aValues[Index] = m_aArguments[Index].Eval(values);
                return m_aValues;
            }

            /// <summary>
            /// Fills m_aTypes; false where a type is not known yet.
            /// </summary>
            protected bool CheckArguments(OperandType[] types)
            {
                bool bKnown = true;
                for (int Index = 0; Index < m_aArguments.Length; Index++)
                {
                    OperandType? eType = m_aArguments[Index].Check(types);
                    // An unknown type is stored as the default, and bKnown keeps that placeholder
                    // from being validated.
                    bKnown &= eType.HasValue;
                    m_aTypes[Index] = eType.GetValueOrDefault();
                }
                return bKnown;
            }

            protected void Refuse(OperandType[] types)
            {
                string sMessage = "'" + m_sName + "' does not take operands of the types " + string.Join(", ", m_aTypes) + ".";
                // At Parse the error carries the node's position; at evaluation, EvaluateException
                // carries only the message.
                if (types == null)
                    throw new ParseException(sMessage, m_nPosition);
                throw new EvaluateException(sMessage);
            }
        }

        private class FunctionNode : CallNode
        {
            private readonly FunctionType m_eFunction;

            internal FunctionNode(FunctionType function, string name, int position, Node[] arguments)
                : base(name, position, arguments, null, Types => ArgumentsFit(function, Types), ResultType(function))
            {
                m_eFunction = function;
            }

            internal override double Eval(double[] values)
            {
                double[] aValues = EvalArguments(values);
                // Only ArgumentException and OverflowException are wrapped; any other exception
                // passes out unchanged.
                try
                {
                    return EvaluateFunction(m_eFunction, aValues);
                }
                catch (Exception ex) when (ex is ArgumentException || ex is OverflowException)
                {
                    // A date out of range, an unknown interval or a bad digit count.
                    throw new EvaluateException(m_sName + ": " + ex.Message);
                }
            }

            internal override OperandType? Check(OperandType[] types)
            {
                if (m_eFunction != FunctionType.iifFunction)
                    return base.Check(types);
                // iif gives the type of its two choices, which must agree.
                bool bKnown = CheckArguments(types);
                // The condition must be numeric and the two choices of one type, so iif(1, 2,
                // Now()) mixes a number and a date and is refused at Parse. While any type is
                // unknown the node returns null, so the nodes above it also wait.
                if (bKnown && (m_aTypes[0] != OperandType.Numeric || m_aTypes[1] != m_aTypes[2]))
                    Refuse(types);
                return bKnown ? m_aTypes[1] : (OperandType?)null;
            }
        }

        #endregion
    }
}
