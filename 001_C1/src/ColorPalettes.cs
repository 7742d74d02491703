using System;
using System.Collections.Generic;
using System.Drawing;
using C1.Win.C1Chart;

/// <summary>
/// The colour palettes of the chart's automatic colour generation: each gives the series of a
/// chart their colours in turn.
/// </summary>
internal static class ColorPalettes
{
	static readonly Dictionary<ColorGeneration, ColorPalette> _palettes = new Dictionary<ColorGeneration, ColorPalette>();

	/// <summary>The palette of the colour generation (the standard one for Custom).</summary>
	public static ColorPalette GetPalette(ColorGeneration generation)
	{
		ColorPalette palette;
		lock (_palettes)
		{
			if (!_palettes.TryGetValue(generation, out palette))
			{
				palette = new ColorPalette(GetColors(generation));
				_palettes.Add(generation, palette);
			}
		}
		return palette;
	}

	/// <summary>Starts the palette of the colour generation again from its first colour.</summary>
	public static void UpdateColors(ColorGeneration generation)
	{
		GetPalette(generation).Reset();
	}

	static Color[] GetColors(ColorGeneration generation)
	{
		switch (generation)
		{
			case ColorGeneration.GrayScale:
				return FromRgb(0x000000, 0x202020, 0x404040, 0x606060, 0x303030, 0x505050, 0x707070, 0x909090, 0xB0B0B0, 0xD0D0D0);
			case ColorGeneration.Pastel:
				return FromRgb(0x000000, 0xFFFFFF, 0x7F7F7F, 0xBFBFBF, 0xA6CEE3, 0xB2DF8A, 0xFB9A99, 0xFDBF6F, 0xCAB2D6, 0xFFFF99);
			case ColorGeneration.Warm:
				return FromRgb(0x000000, 0xFFFFFF, 0x7F7F7F, 0xBFBFBF, 0xC0392B, 0xE67E22, 0xF1C40F, 0xD35400, 0x8E44AD, 0xA04000);
			case ColorGeneration.Cool:
				return FromRgb(0x000000, 0xFFFFFF, 0x7F7F7F, 0xBFBFBF, 0x1F4E79, 0x2E86C1, 0x17A589, 0x48C9B0, 0x5DADE2, 0x1A5276);
			default:
				return FromRgb(0x000000, 0xFFFFFF, 0x7F7F7F, 0xBFBFBF, 0x1F77B4, 0xFF7F0E, 0x2CA02C, 0xD62728, 0x9467BD, 0x8C564B);
		}
	}

	static Color[] FromRgb(params int[] rgb)
	{
		Color[] colors = new Color[rgb.Length];
		for (int i = 0; i < rgb.Length; i++)
			colors[i] = Color.FromArgb(255, Color.FromArgb(rgb[i]));
		return colors;
	}
}

/// <summary>
/// One palette: ten colours, of which the first four are the text and background shades and the
/// last six the accents the series take in turn.
/// </summary>
internal class ColorPalette
{
	const int FirstAccent = 4;

	readonly Color[] _colors;
	int _next;

	public ColorPalette(Color[] colors)
	{
		_colors = colors;
	}

	/// <summary>All ten colours.</summary>
	public Color[] Colors
	{
		get { return (Color[])_colors.Clone(); }
	}

	/// <summary>The next accent colour; after the last one the accents start again.</summary>
	public Color GetNextColor()
	{
		int count = _colors.Length - FirstAccent;
		Color color = _colors[FirstAccent + _next % count];
		_next++;
		return color;
	}

	/// <summary>Starts again from the first accent.</summary>
	public void Reset()
	{
		_next = 0;
	}
}
