using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using C1.Win.C1Chart;

/// <summary>
/// Keeps a picture (canvas) of the chart for the transform view, and the fonts the view draws
/// with. The chart makes one only while the <see cref="dreamview"/> switch is on.
/// </summary>
internal class C1ChartCanvasRenderer : IDisposable
{
	/// <summary>Whether charts keep a canvas for the transform view; off unless turned on.</summary>
	internal static bool dreamview;

	static readonly Dictionary<string, Font> _fonts = new Dictionary<string, Font>();

	C1Chart _chart;
	Image _canvas;

	internal C1ChartCanvasRenderer(C1Chart chart)
	{
		_chart = chart;
	}

	/// <summary>The picture of the chart, drawn on first use.</summary>
	internal Image Canvas
	{
		get
		{
			if (_canvas == null)
				RenderContext();
			return _canvas;
		}
	}

	/// <summary>A font of the view, made once for each family, size and style.</summary>
	internal static Font GetFont(string family, float size, FontStyle style)
	{
		string key = family + "|" + size.ToString(System.Globalization.CultureInfo.InvariantCulture) + "|" + (int)style;
		lock (_fonts)
		{
			Font font;
			if (!_fonts.TryGetValue(key, out font))
			{
				font = new Font(family, size, style);
				_fonts.Add(key, font);
			}
			return font;
		}
	}

	/// <summary>Drops the fonts, so that they are made again (after a change of the system theme).</summary>
	internal static void ResetFonts()
	{
		lock (_fonts)
		{
			foreach (Font font in _fonts.Values)
				font.Dispose();
			_fonts.Clear();
		}
	}

	/// <summary>Draws the picture of the chart again.</summary>
	internal void RenderContext()
	{
		if (_canvas != null)
			_canvas.Dispose();
		_canvas = null;
		if (_chart != null && _chart.Width > 0 && _chart.Height > 0)
			_canvas = _chart.GetImage(ImageFormat.Png);
	}

	public void Dispose()
	{
		if (_canvas != null)
			_canvas.Dispose();
		_canvas = null;
		_chart = null;
	}
}
