namespace BraveRelSampleCS
{
    using System;
    using BraveRel; // Using BraveRel namespace
    /// <summary>
    /// This custom function computes the age  in years.
    /// The passed arguments should be for example Age(#1980-10-16#)
    /// </summary>
	public class AgeFunction : CFunction
	{
        /// <summary>
        /// Gets the name of the custom function.
        /// </summary>
		public override string Name
		{
			get
			{
				return "Age";
			}
		}

        /// <summary>
        /// Called by BraveRel Library to ensure that function is called with right arguments.
        /// </summary>
        /// <param name="Types">An array of OperandType enums</param>
        /// <returns>true if arguments are valid otherwise false</returns>
		public override bool Validate(params OperandType[] Types)
		{
            // Only the first type is checked; the argument count is limited separately by
            // MultArgsSupported.
            return Types[0] == OperandType.DateTime;
		}

        /// <summary>
        /// Called by BraveRel Library to compute the age
        /// </summary>
        /// <param name="Values">An array of passed variables.</param>
        /// <returns></returns>
		public override double Evaluate(params double[] Values)
		{
			// Date arguments arrive as a double holding DateTime ticks, so the value is rounded
			// back to a long tick count before rebuilding the date.
			DateTime dtBirthDate = new DateTime(Convert.ToInt64(Values[0]));

			int nYears;
			// A birth date of today or later yields zero rather than a negative age.
			if (dtBirthDate < DateTime.Today)
			{
				nYears = DateTime.Today.Year - dtBirthDate.Year;
				// Subtracting years alone overcounts before this year's birthday; for a birth date
				// of 24 October and a today of 1 October the raw difference is reduced by one.
				if (dtBirthDate.Date.AddYears(nYears) > DateTime.Today)
					nYears--;
			}
			else
				nYears = 0;

			return nYears;
		}

        /// <summary>
        /// Called by BraveRel Library to determine whether we allow multiple arguments.
        /// </summary>
        /// <param name="nCount">Number of arguments</param>
        /// <returns>true to allow multiple arguemnts.</returns>
        public override bool MultArgsSupported(int nCount)
        {
            return nCount == 1;
        }
	}
}
