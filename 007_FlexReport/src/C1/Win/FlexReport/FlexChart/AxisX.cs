/*
 * Axis that defaults to the bottom position with outside tick marks; CreateSame returns a new
 * AxisX with a null field.
 */
namespace C1.Win.FlexReport.FlexChart
{
	public class AxisX : Axis
	{
		internal AxisX(FlexChartField field) :
			base(field)
		{
		}

		internal override C1.Chart.Position DefaultPosition()
		{
			return C1.Chart.Position.Bottom;
		}

		internal override C1.Chart.TickMark DefaultTickMark()
		{
			return C1.Chart.TickMark.Outside;
		}

		public override object CreateSame()
		{
			return new AxisX(null);
		}
	}
}
