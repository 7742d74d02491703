/*
 * Carries a PolygonData's source kind and series index alongside the coordinates that the base
 * class serializes. The constructor snapshots a live PolygonData and ApplyTo writes all of it
 * back, as AlarmZone's PolygonSettings getter and CopyFrom do.
 */
using System.ComponentModel;
using System.Xml.Serialization;
using C1.Win.C1ChartBase;
using C1.Win.C1Chart;

[TypeConverter(typeof(c1ChartTypeConverter))]
internal class PolygonSettings : ChartCoordSerializer
{
	public PolygonSettings()
	{
	}
	PolygonSourceEnum _polygonSource = PolygonSourceEnum.Arrays;
	int _seriesIndex = -1;

	public PolygonSettings( C1.Win.C1Chart.PolygonData polygonCoords)
		: base(polygonCoords)
	{
		_seriesIndex = polygonCoords.seriesNumber;
		_polygonSource = polygonCoords.sourceKind;
	}

	public void ApplyTo(C1.Win.C1Chart.PolygonData polygonData)
	{
		// Base coordinates are restored first, then the two fields this class adds.
		base.ApplyTo(polygonData);
		polygonData.sourceKind = _polygonSource;
		polygonData.seriesNumber = _seriesIndex;
	}

	[DefaultValue(PolygonSourceEnum.Arrays)]
	[XmlAttribute]
	public PolygonSourceEnum PolygonSource
	{
		get { return _polygonSource; }
		set {
			_polygonSource = value;
		}
	}
	[DefaultValue(-1)]
	[XmlAttribute]
	public int SeriesIndex
	{
		get { return _seriesIndex; }
		set { _seriesIndex = value; }
	}

}
