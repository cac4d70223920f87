namespace BraveRelSampleCS
{
    using System;
    using BraveRel; // Using BraveRel namespace
    /// <summary>
    /// Summary description for UniversalTimeFunction.
    /// </summary>
    public class UniversalTimeFunction : CFunction
    {
        /// <summary>
        /// Gets the name of the custom function.
        /// </summary>
        public override string Name
        {
            get
            {
                return "ToUniversalTime";
            }
        }

        /// <summary>
        /// Gets the return value of the custom function.
        /// </summary>
        public override OperandType ReturnType
        {
            get
            {
                // Declaring Date lets the result be passed to date functions such as Datediff and
                // lets it pass Age's Date check.
                return OperandType.DateTime;
            }
        }

        /// <summary>
        /// Called by BraveRel Library to ensure that function is called with right arguments.
        /// </summary>
        /// <param name="Types">An array of OperandType enums</param>
        /// <returns>true if arguments are valid otherwise false</returns>
        public override bool Validate(params OperandType[] Types)
        {
            return Types[0] == OperandType.DateTime;
        }

        /// <summary>
        /// Called by BraveRel Library to compute the passed date in universal time.
        /// </summary>
        /// <param name="Values">Passed variables</param>
        /// <returns>double - the date in universal time.</returns>
        public override double Evaluate(params double[] Values)
        {
            // The incoming double is a tick count; rounding to long restores the DateTime, whose
            // Kind is Unspecified.
            DateTime dt = new DateTime(Convert.ToInt64(Values[0]));
            // With Kind Unspecified, ToUniversalTime treats the value as local time and shifts it
            // by the local offset, including any daylight saving offset in force on that date.
            dt = dt.ToUniversalTime();
            // Ticks are returned as a double so the library can treat the result as a Date,
            // matching ReturnType.
            return dt.Ticks;
        }

        /// <summary>
        /// Called by BraveRel Library to determine whether we allow multiple arguments.
        /// </summary>
        /// <param name="nCount">Number of arguments</param>
        /// <returns>true to allow multiple arguemnts.</returns>
        public override bool MultArgsSupported(int nCount)
        {
            // Exactly one argument is accepted; zero or several are rejected.
            return nCount == 1;
        }
    }
}
