/*
 * Defines the parser function RectArea: exactly two arguments, result is their product, so
 * RectArea(2, 3) gives 6.
 */
namespace BraveRelSampleCS
{
	public class RectAreaFunction: BraveRel.CFunction
	{
		public override string Name 
		{
			get { return "RectArea"; }
		}

		public override double Evaluate(params double[] Values)
		{
			return Values[0] * Values[1];
		}

		public override bool MultArgsSupported(int nCount)
		{
			//This function supports only 2 arguments.
			return nCount == 2;
		}
	}
}
