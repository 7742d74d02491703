/*
 * Vertical, non-inverted axis that defaults to the left side; CreateSame returns a new AxisY with
 * a null field.
 */
namespace C1.Win.FlexReport.FlexChart
{
	public class AxisY : Axis
	{
		internal AxisY(FlexChartField field) :
			base(field)
		{
		}

		internal override C1.Chart.Position DefaultPosition()
		{
			return C1.Chart.Position.Left;
		}

		internal override bool IsVertical()
		{
			return true;
		}

		internal override bool IsInverted()
		{
			return false;
		}

		public override object CreateSame()
		{
			return new AxisY(null);
		}
	}
}
