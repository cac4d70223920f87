/*
 * Defines the parser function CircleArea: one argument r, result 3.14 * r * r, so r = 3 gives
 * 28.26.
 */
namespace BraveRelSampleCS
{
	public class CircleAreaFunction: BraveRel.CFunction
	{
		public override string Name 
		{
			get { return "CircleArea"; }
		}

		public override double Evaluate(params double[] Values)
		{
			return 3.14 * Values[0] * Values[0];
		}

		public override bool MultArgsSupported(int nCount)
		{
			//This function supports only 1 argument.
			return nCount == 1;
		}
	}
}
