/// <summary>
/// Bounds start inverted, minimum at MaxValue and maximum at MinValue, so the first value compared
/// replaces both. While still untouched, Min is greater than Max.
/// </summary>
internal class DataBounds
{
	internal double MinX = double.MaxValue;
	internal double MaxX = double.MinValue;
	internal double MinY = double.MaxValue;
	internal double MaxY = double.MinValue;
	internal double MinZ = double.MaxValue;
	internal double MaxZ = double.MinValue;

	/// <summary>
	/// Default constructor
	/// </summary>
	public DataBounds()
	{
	}
}
