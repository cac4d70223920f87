namespace BraveRel
{
    /// <summary>
    /// The base class of a user function. An instance added to BraveRelion.UserFunctions is found
    /// by its Name in the expression; dates arrive and leave as doubles holding DateTime ticks.
    /// </summary>
    public abstract class CFunction
    {
        /// <summary>
        /// The name under which the expression calls this function, matched without regard to case.
        /// </summary>
        public abstract string Name { get; }

        /// <summary>
        /// Computes the function from its argument values, in call order.
        /// </summary>
        public abstract double Evaluate(params double[] Values);

        /// <summary>
        /// Asked at Parse whether the function takes nCount arguments; by default only one.
        /// </summary>
        public virtual bool MultArgsSupported(int nCount)
        {
            return nCount == 1;
        }

        /// <summary>
        /// Asked whether the function takes arguments of these types; by default numbers only.
        /// </summary>
        public virtual bool Validate(params OperandType[] Types)
        {
            foreach (OperandType Type in Types)
            {
                if (Type != OperandType.Numeric)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// The type of the value that Evaluate returns.
        /// </summary>
        public virtual OperandType ReturnType
        {
            get
            {
                return OperandType.Numeric;
            }
        }
    }
}
