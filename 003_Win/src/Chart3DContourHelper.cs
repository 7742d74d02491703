/*
 * Plain data holders for contour tracing. ContourGeometry collects traced points, which
 * DrawContourLines reads in pairs as segments. PolygonCollection and ContourPolygon carry the band
 * polygons that ClassifyCell hands to DrawContourBands, and Point3D stores a vertex in double
 * precision.
 */
using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// Both lists are created empty in the constructor, so Points and Segments are non-null from the
/// start.
/// </summary>
internal class ContourGeometry
{
    private List<PointF> _mainPoints;
    private List<PointF[]> _mainLines;
    public ContourGeometry()
    {
        _mainPoints = new List<PointF>();
        _mainLines = new List<PointF[]>();
    }
    public List<PointF> Points { get { return _mainPoints; } private set { _mainPoints = value; } }
    public List<PointF[]> Segments { get { return _mainLines; } private set { _mainLines = value; } }
}
internal class PolygonCollection
{
    private List<ContourPolygon> _polygons;
    public PolygonCollection()
    {
        _polygons = new List<ContourPolygon>();
    }
    public List<ContourPolygon> Polygons { get { return _polygons; } private set { _polygons = value; } }
}
/// <summary>
/// Vertices is the outline filled as one polygon; Indices lists vertex positions in pairs, each
/// pair one line segment.
/// </summary>
internal struct ContourPolygon
{
    private Point3D[] _vertices;
    private int[] _indices;
   
    public Point3D[] Vertices { get { return _vertices; } }
    public int[] Indices { get { return _indices; } }
    public ContourPolygon(Point3D[] vertices, int[] indices)
    {
        _vertices = vertices;
        _indices = indices;
    }
}

internal struct Point3D
{
    private double _x;
    private double _y;
    private double _z;
    public double X
    {
        get { return _x; }
        set { _x = value; }
    }
    public double Y
    {
        get { return _y; }
        set { _y = value; }
    }
    public double Z
    {
        get { return _z; }
        set { _z = value; }
    }
    public Point3D(double x, double y, double z)
    {
        this._x = x;
        this._y = y;
        this._z = z;
    }
    /// <summary>
    /// Copies the grid point's x, y and z; its vZ is not taken over.
    /// </summary>
    public Point3D(GridPoint p)
    {
        this._x = p.x;
        this._y = p.y;
        this._z = p.z;
    }
}
