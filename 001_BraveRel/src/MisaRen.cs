using System;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.VisualBasic;

namespace BraveRel
{
    /// <summary>
    ///  This is the collection of the functions supported by the expression parser
    /// </summary>
    /// <remarks></remarks>
    internal enum FunctionType
    {
        /// <summary>
        /// The -1 sentinel keeps real functions starting at ordinal 0.
        /// </summary>
        noFunction = -1,
        absFunction,
        arcCosFunction,
        arcCotFunction,
        arcCscFunction,
        arcSecFunction,
        arcSinFunction,
        arcTanFunction,
        ceilingFunction,
        cosFunction,
        hyperbolicCosFunction,
        cotFunction,
        hyperbolicCotFunction,
        cscFunction,
        hyperbolicCscFunction,
        expFunction,
        floorFunction,
        iifFunction,
        lnFunction,
        logFunction,
        log10Function,
        maxFunction,
        minFunction,
        negFunction,
        powerFunction,
        randomFunction,
        roundFunction,
        secFunction,
        hyperbolicSecFunction,
        sinFunction,
        hyperbolicSinFunction,
        sqrtFunction,
        sumFunction,
        tanFunction,
        hyperbolicTanFunction,


        /// <summary>
        /// Date and time functions follow the numeric ones. Ordinals are positional, so inserting a
        /// member here shifts every later value, including lastFunction.
        /// </summary>
        nowFunction,
        todayFunction,
        yearFunction,
        monthFunction,
        dayFunction,
        weekdayFunction,
        hourFunction,
        minuteFunction,
        secondFunction,

        /// <summary>
        /// Function ordinals are positional, so members should be added just before lastFunction to
        /// keep earlier values fixed.
        /// </summary>
        dateAddFunction,
        dateDiffFunction,
        datePartFunction,
        dateFunction,

        /// <summary>
        /// The maximum index of functions
        /// </summary>
        lastFunction

    }

    /// <summary>
    /// This store the constants and this API support
    ///  * noConstant = -1
    ///  * PiConstant = Pi
    ///  * EConstant = e
    ///  * TrueConstant = True
    ///  * FalseConstant = False
    /// </summary>
    /// <remarks></remarks>
    internal enum ConstantType
    {
        /// <summary>
        /// The -1 sentinel means no constant, so real constants start at 0.
        /// </summary>
        noConstant = -1,
        PiConstant,
        EConstant,
        TrueConstant,
        FalseConstant,
        /// <summary>
        /// Set explicitly to the count of real constants, four. It must be raised by hand when a
        /// constant is added, because it does not follow the previous member automatically.
        /// </summary>
        lastConstant = 4
    }

    /// <summary>
    /// The operators of the parser. Each ordinal plus one indexes COperator.kPriorityArray, so
    /// the values are fixed: ^ (14), unary - and ~ (13), * / (11), + - (10), &lt; &gt; &lt;= &gt;= = &lt;&gt; (9),
    /// == != (8).
    /// </summary>
    internal enum OperatorType
    {
        noOperator = -1,
        powerOperator,
        addOperator = 2,
        subtractOperator,
        multiplyOperator,
        divideOperator,
        isLessThanOperator = 8,
        isGreaterThanOperator,
        isLessThanOrEqualToOperator,
        isGreaterThanOrEqualToOperator,
        isEqualToOperator,
        isNotEqualToOperator,
        isBasicEqualToOperator,
        isBasicNotEqualToOperator,
        unaryMinusOperator = 18,
        bitwiseCompliment = 21
    }


    #region Exceptions

    /// <summary>
    /// Thrown by Parse for an expression it cannot read. InvalidCharacterPosition is the 0-based
    /// index of the faulty character, or -1 where no single character is at fault.
    /// </summary>
    public class ParseException : Exception
    {
        public ParseException(string message, int position) : base(message)
        {
            InvalidCharacterPosition = position;
        }

        public int InvalidCharacterPosition { get; }
    }

    /// <summary>
    /// Thrown by Evaluate and EvaluateEx when a parsed expression cannot be computed.
    /// </summary>
    public class EvaluateException : Exception
    {
        public EvaluateException(string message) : base(message)
        {
        }
    }

    /// <summary>
    /// Thrown for a division by zero while BraveRelion.ThrowEvaluationExceptions is set.
    /// </summary>
    public class DivisionByZeroException : EvaluateException
    {
        public DivisionByZeroException() : base("Division by zero.")
        {
        }
    }

    /// <summary>
    /// This evaluation exception is to tell you that the calculation is about datetime but not permitted - BraveRel
    /// </summary>
    /// <remarks></remarks>
    public class EvaluateDatetimeException : EvaluateException
    {
        /// <summary>
        /// Initialize message:\n"Functions with datetime return parameter are not supported by Evaluate function.\nPlease use EvaluateEx function instead."
        /// </summary>
        /// <remarks></remarks>
        public EvaluateDatetimeException() : base("Functions with datetime return parameter are not supported by Evaluate function.\nPlease use EvaluateEx function instead.")
        {
        }
    }


    #endregion

    #region "COperator"

    //This class is used to do the operator evaluation. 
    /// <summary>
    /// This is the abstract class to describe the operator, with necessary definition
    /// </summary>
    /// <remarks></remarks>
    abstract internal class COperator
    {
        /// <summary>
        /// Indexed by operator-type ordinal plus one, so slot 0 (priority 0) serves an ordinal of
        /// -1 and the 29 entries cover ordinals up to 27. Adding an operator type means adding its
        /// priority at the matching position here.
        /// </summary>
        internal short[] kPriorityArray = new short[29] { 0, 14, 14, 10, 10, 11, 11, 11, 12, 9, 9, 9, 9, 8, 8, 9, 9, 4, 3, 13, 4, 3, 13, 7, 5, 6, 13, 2, 1 };
        abstract internal OperatorType GetOperatorType();
        /// <summary>
        /// The name of the operator. it must be implemented 
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        public abstract string Name { get; }
        /// <summary>
        /// Values arrive in operand order, left operand first, and must hold at least
        /// OperandsSupported elements, because the overrides index them directly.
        /// </summary>
        public abstract double Evaluate(params double[] Values);
        /// <summary>
        /// Get the priority of this operator. 
        /// </summary>
        /// <returns>the priority</returns>
        /// <remarks></remarks>
        public virtual int GetPriority()
        {
            // The +1 shift lines up with kPriorityArray; a type ordinal of 27 or more would throw
            // IndexOutOfRangeException.
            return kPriorityArray[(int)GetOperatorType() + 1];
        }

        /// <summary>
        /// Get the number of operands supported by this operator
        /// </summary>
        /// <value></value>
        /// <returns>Return the code of COperator.OperandsSupported, in this expression, return 2</returns>
        /// <remarks>There are 1, 2 and 3.</remarks>
        public virtual byte OperandsSupported
        {
            get
            {
                // Binary by default; unary operators such as BitwiseCompliment override this to 1.
                return 2;
            }
        }

        /// <summary>
        /// This function ensure all the type meets the requirement
        /// </summary>
        /// <param name="Types">the operand type of parameter(s), must be equal to COperator.OperandsSupported </param>
        /// <returns></returns>
        /// <remarks></remarks>
        public virtual bool Validate(params OperandType[] Types)
        {
            // An empty Types array passes, so the caller must check the count against
            // OperandsSupported first.
            for (int Index = 0; Index <= Types.GetUpperBound(0); Index++)
            {
                // DateTime operands are rejected here; comparison operators override Validate to
                // accept them.
                if (Types[Index] != OperandType.Numeric)
                    return false;
            }

            return true;
        }

        //This function check the type passed in 
        //All numeric is supported
    }

    /// <summary>
    /// This describes the power operator. And it is only applicable for 2 operands before this operator
    /// </summary>
    /// <remarks></remarks>
    internal class PowerOperator : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.powerOperator;
        }
        public override string Name
        {
            get
            {
                return "^";
            }
        }
        public override double Evaluate(params double[] Values)
        {
            // Only checked when the flag is set; otherwise Math.Pow(0, -2) returns positive
            // infinity with no exception.
            if (BraveRelion.ThrowEvaluationExceptions)
            {
                if (Values[0] == 0 && Values[1] < 0)
                    throw new DivisionByZeroException();
            }
            // A negative base with a fractional exponent, such as (-8) ^ (1/3), yields NaN rather
            // than an error.
            return System.Math.Pow(Values[0], Values[1]);
        }
    }

    /// <summary>
    /// This described the is less than operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsLessThanOperator : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isLessThanOperator;
        }

        public override string Name
        {
            get
            {
                return "<";
            }
        }

        public override bool Validate(params OperandType[] Types)
        {
            // & binds tighter than |, so this reads as (both DateTime) or (both Numeric); a mixed
            // pair such as DateTime with Numeric fails. At least two types are required, or
            // indexing throws.
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        /// <summary>
        /// DateTime operands reach here already as doubles, so dates compare by their numeric
        /// value.
        /// </summary>
        public override double Evaluate(params double[] Values)
        {
            // Results are 1 or 0 as doubles, so comparisons can feed straight into arithmetic. Any
            // NaN operand gives 0.
            if (Values[0] < Values[1])
                return 1;
            return 0;
        }
    }

    /// <summary>
    /// This described the is greater than operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsGreaterThanOperator : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isGreaterThanOperator;
        }

        public override string Name
        {
            get
            {
                return ">";
            }
        }
        public override bool Validate(params OperandType[] Types)
        {
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        public override double Evaluate(params double[] Values)
        {

            // A NaN on either side gives 0.
            if (Values[0] > Values[1])
                return 1;

            return 0;
        }

    }

    /// <summary>
    /// This described the is equal to operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsEqualToOperator : COperator
    {
        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isEqualToOperator;
        }
        public override string Name
        {
            get
            {
                return "==";
            }
        }
        public override bool Validate(params OperandType[] Types)
        {
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        public override double Evaluate(params double[] Values)
        {

            // Exact double comparison with no tolerance, so 0.1 + 0.2 == 0.3 yields 0.
            if (Values[0] == Values[1])
                return 1;

            return 0;
        }
    }

    /// <summary>
    /// This described the is equal to operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsBasicEqualToOperator : COperator
    {
        /// <summary>
        /// Same test as "==", reached through the single "=" spelling.
        /// </summary>
        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isBasicEqualToOperator;
        }
        public override string Name
        {
            get
            {
                return "=";
            }
        }
        public override bool Validate(params OperandType[] Types)
        {
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        public override double Evaluate(params double[] Values)
        {
            // Exact comparison, as in IsEqualToOperator.
            if (Values[0] == Values[1])
                return 1;

            return 0;
        }
    }


    /// <summary>
    /// This described the is not equal to operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsNotEqualToOperator : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isNotEqualToOperator;
        }

        public override string Name
        {
            get
            {
                return "!=";
            }
        }
        public override bool Validate(params OperandType[] Types)
        {
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        public override double Evaluate(params double[] Values)
        {

            // NaN != NaN yields 1, since NaN is never equal to itself.
            if (Values[0] != Values[1])
                return 1;

            return 0;
        }
    }

    /// <summary>
    /// This described the is basic not equal to operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsBasicNotEqualToOperator : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isBasicNotEqualToOperator;
        }

        public override string Name
        {
            get
            {
                return "<>";
            }
        }
        public override bool Validate(params OperandType[] Types)
        {
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        public override double Evaluate(params double[] Values)
        {

            // Same result as "!=", reached through the "<>" spelling.
            if (Values[0] != Values[1])
                return 1;

            return 0;
        }
    }

    /// <summary>
    /// This described the is less than or equal to operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsLessThanOrEqualToOperator : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isLessThanOrEqualToOperator;
        }

        public override string Name
        {
            get
            {
                return "<=";
            }
        }
        public override bool Validate(params OperandType[] Types)
        {
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        public override double Evaluate(params double[] Values)
        {

            // Both operands must already be the same type, as checked in Validate.
            if (Values[0] <= Values[1])
                return 1;

            return 0;
        }
    }

    /// <summary>
    /// This described the is greater than or equal to operator. If the condition met, return 1 else return 0.
    /// </summary>
    /// <remarks></remarks>
    internal class IsGreaterThanOrEqualToOperator : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.isGreaterThanOrEqualToOperator;
        }

        public override string Name
        {
            get
            {
                return ">=";
            }
        }
        public override bool Validate(params OperandType[] Types)
        {
            if (Types[0] == OperandType.DateTime & Types[1] == OperandType.DateTime | Types[0] == OperandType.Numeric & Types[1] == OperandType.Numeric)
                return true;
            return false;
        }
        public override double Evaluate(params double[] Values)
        {

            // A NaN on either side gives 0.
            if (Values[0] >= Values[1])
                return 1;

            return 0;
        }



    }

    /// <summary>
    /// This described the is bitwise compliement operator. And it is only applicable for 1 operand after this operator
    /// </summary>
    /// <remarks></remarks>
    internal class BitwiseCompliment : COperator
    {

        internal override OperatorType GetOperatorType()
        {
            return OperatorType.bitwiseCompliment;
        }

        public override string Name
        {
            get
            {
                return "~";
            }
        }

        /// <summary>
        /// Callers must pass exactly one value; Validate is inherited, so only a Numeric operand
        /// passes.
        /// </summary>
        public override byte OperandsSupported
        {
            get
            {
                return 1;
            }
        }

        public override double Evaluate(params double[] Values)
        {
            // The cast truncates toward zero before the complement, which equals -n - 1. For
            // example, 2.7 becomes 2 and then -3, and -2.7 becomes -2 and then 1. The long result
            // is widened back to double, so results past 2^53 lose precision.
            return ~(long)Values[0];
        }
    }

    /// <summary>
    /// The addition operator.
    /// </summary>
    internal class AddOperator : COperator
    {
        internal override OperatorType GetOperatorType()
        {
            return OperatorType.addOperator;
        }

        public override string Name
        {
            get
            {
                return "+";
            }
        }

        public override double Evaluate(params double[] Values)
        {
            return Values[0] + Values[1];
        }
    }

    /// <summary>
    /// The subtraction operator.
    /// </summary>
    internal class SubtractOperator : COperator
    {
        internal override OperatorType GetOperatorType()
        {
            return OperatorType.subtractOperator;
        }

        public override string Name
        {
            get
            {
                return "-";
            }
        }

        public override double Evaluate(params double[] Values)
        {
            return Values[0] - Values[1];
        }
    }

    /// <summary>
    /// The multiplication operator, also standing between two operands under implicit
    /// multiplication.
    /// </summary>
    internal class MultiplyOperator : COperator
    {
        internal override OperatorType GetOperatorType()
        {
            return OperatorType.multiplyOperator;
        }

        public override string Name
        {
            get
            {
                return "*";
            }
        }

        public override double Evaluate(params double[] Values)
        {
            return Values[0] * Values[1];
        }
    }

    /// <summary>
    /// The division operator. A zero divisor throws only while ThrowEvaluationExceptions is set;
    /// otherwise the result is an infinity or NaN.
    /// </summary>
    internal class DivideOperator : COperator
    {
        internal override OperatorType GetOperatorType()
        {
            return OperatorType.divideOperator;
        }

        public override string Name
        {
            get
            {
                return "/";
            }
        }

        public override double Evaluate(params double[] Values)
        {
            if (BraveRelion.ThrowEvaluationExceptions && Values[1] == 0)
                throw new DivisionByZeroException();
            return Values[0] / Values[1];
        }
    }

    /// <summary>
    /// The unary minus, applicable for 1 operand after this operator.
    /// </summary>
    internal class UnaryMinusOperator : COperator
    {
        internal override OperatorType GetOperatorType()
        {
            return OperatorType.unaryMinusOperator;
        }

        public override string Name
        {
            get
            {
                return "-";
            }
        }

        public override byte OperandsSupported
        {
            get
            {
                return 1;
            }
        }

        public override double Evaluate(params double[] Values)
        {
            return -Values[0];
        }
    }


    #endregion

    #region "CConstant"

    /// <summary>
    /// This is the base class of the constant. It contains the description, name and value
    /// </summary>
    /// <remarks></remarks>
    abstract internal class CConstant
    {
        /// <summary>
        /// The name of constant. It must not contain the chars listed in CConstant.
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        abstract internal string Name { get; }
        /// <summary>
        /// The value of this constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        abstract internal double Value { get; }
    }

    /// <summary>
    /// The constant of PI
    /// </summary>
    /// <remarks></remarks>
    internal class PiConstant : CConstant
    {

        /// <summary>
        /// The name of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override string Name
        {
            get
            {
                // Name is stored in upper case. Matching against this spelling is left to the
                // caller.
                return "PI";
            }
        }
        /// <summary>
        /// The value of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override double Value
        {
            get
            {
                return System.Math.PI;
            }
        }
    }


    /// <summary>
    /// The constant of e
    /// </summary>
    /// <remarks></remarks>
    internal class EConstant : CConstant
    {

        /// <summary>
        /// The name of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override string Name
        {
            get
            {
                return "E";
            }
        }
        /// <summary>
        /// The value of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override double Value
        {
            get
            {
                return System.Math.E;
            }
        }
    }


    /// <summary>
    /// The constant of true. This constant does not contain any empty character and is case insenstive.
    /// It is interchangeably with COperator.OperandType.Logical
    /// </summary>
    /// <remarks></remarks>
    internal class TrueConstant : CConstant
    {
        /// <summary>
        /// The name of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override string Name
        {
            get
            {
                return "TRUE";
            }
        }
        /// <summary>
        /// The value of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override double Value
        {
            get
            {
                // True evaluates to 1, matching what the comparison operators return when the
                // condition is met.
                return 1;
            }
        }
    }


    /// <summary>
    /// The constant of false. This constant does not contain any empty character and is case insenstive.
    /// It is interchangeably with COperator.OperandType.Logical
    /// </summary>
    /// <remarks></remarks>
    internal class FalseConstant : CConstant
    {
        /// <summary>
        /// The name of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override string Name
        {
            get
            {
                return "FALSE";
            }
        }
        /// <summary>
        /// The value of the constant
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        internal override double Value
        {
            get
            {
                // False evaluates to 0, matching what the comparison operators return when the
                // condition fails.
                return 0;
            }
        }
    }


    #endregion

    #region Public Types

    /// <summary>
    /// OperandType is used to check the expression validation, 
    /// </summary>
    /// <remarks></remarks>
    [CLSCompliant(true)]
    public enum OperandType
    {
        /// <summary>
        /// Express the numeric operand type
        /// </summary>
        /// <remarks></remarks>
        Numeric,
        /// <summary>
        /// Express the datetime operand type
        /// </summary>
        /// <remarks></remarks>
        DateTime
    }


    #endregion

    #region Date Time Formatting Enums

    /// <summary>
    /// Enums the first week of year based on MSDN article: http://msdn2.microsoft.com/en-us/library/microsoft.visualbasic.firstweek.aspx
    /// </summary>
    /// <remarks></remarks>
    public enum FirstWeekOfYear
    {
        /// <summary>
        /// Use the week setting of the system
        /// </summary>
        /// <remarks></remarks>
        System = 0,
        /// <summary>
        /// January 1 is the first week
        /// </summary>
        /// <remarks></remarks>
        Jan1 = 1,
        /// <summary>
        /// There are at least four days in the first week.
        /// </summary>
        /// <remarks></remarks>
        FirstFourDays = 2,
        /// <summary>
        /// The week should contain 7 days.
        /// </summary>
        /// <remarks></remarks>
        FirstFullWeek = 3
    }
    #endregion
}
