/*
 * Supplies chart data-point colors by index in one of three modes chosen at construction: shades
 * blended from a single data color, colors parsed from a semicolon-separated palette string, or
 * delegation to a C1ColorGenerator for any other mode. The two custom modes cache an array that
 * GetNextColor cycles through. Reset(count) rebuilds the shade array for the data-color mode and
 * restarts the delegated generator.
 */
namespace C1.Win.FlexReport.Chart
{
  using System;
  using System.ComponentModel;
  using System.Globalization;
  using System.Windows.Forms;
  using System.Drawing;

  [EditorBrowsable(EditorBrowsableState.Never)]
  public class ColorGenerator
  {
    #region Fields
    private readonly ChartColorGeneration _colorGeneration;
    private readonly Color _pointColor;
    private readonly string _palette;
    private readonly CultureInfo _culture;
    private Color[] _colors;
    private C1ColorGenerator _generator;
    #endregion Fields

    #region Constructors
    public ColorGenerator(ChartColorGeneration colorGeneration, CultureInfo culture, Color dataColor, string palette)
    {
      _colorGeneration = colorGeneration;
      _culture = culture;
      _pointColor = dataColor;
      _palette = palette;

      Initialize();
    }

    #endregion Constructors

    #region Required initialization

    private void Initialize()
    {
      switch (_colorGeneration)
      {
        case ChartColorGeneration.CustomByDataColor:
          // Starts with one shade, which is the data color itself, until Reset supplies the real
          // count.
          GenerateColorsByPointColor(1);
          break;
        case ChartColorGeneration.CustomByPalette:
          GenerateColorsByPalette();
          break;
        default:
          _generator = C1ColorGenerator.ColorToC1ColorGenerator(_colorGeneration);
          _generator.Reset();
          break;
      }
    }

    #endregion Required initialization

    #region Public methods

    public void Reset(int count)
    {
      if (_colorGeneration == ChartColorGeneration.CustomByDataColor)
        GenerateColorsByPointColor(count);

      // The generator is null in both custom modes, so only the delegated mode is restarted here.
      if (_generator != null)
        _generator.Reset();
    }

    #endregion Public methods

    #region Private methods

    private void GenerateColorsByPointColor(int count)
    {
      _colors = new Color[count];

      for (int i = 0; i < count; i++)
      {
        // Each step blends further toward white without reaching it; with count 4 and R 0, i =
        // 0..3 gives R 0, 63, 127, 191 after truncation.
        float shadeSize = (float)i / count;
        byte r = (byte)(255f * shadeSize + (1f - shadeSize) * _pointColor.R);
        byte g = (byte)(255f * shadeSize + (1f - shadeSize) * _pointColor.G);
        byte b = (byte)(255f * shadeSize + (1f - shadeSize) * _pointColor.B);
        _colors[i] = C1.Win.Interop.C1Colors.FromRgb(r, g, b);
      }
    }

    private void GenerateColorsByPalette()
    {
      if (string.IsNullOrEmpty(_palette))
        _colors = [_pointColor];
      else
      {
        var sourceColors = _palette.Split(';');
        _colors = new Color[sourceColors.Length];

        for (int i = 0; i < _colors.Length; i++)
        {
          // Unparseable entries become transparent, keeping one array slot per palette entry.
          if (!Utils.TryColorFromString(sourceColors[i], _culture, out var color))
            color = C1.Win.Interop.C1Colors.Transparent;

          _colors[i] = color;
        }
      }
    }

    #endregion Private methods

    #region Public methods
    public Color GetNextColor(int index)
    {
      if (_colorGeneration == ChartColorGeneration.CustomByDataColor || _colorGeneration == ChartColorGeneration.CustomByPalette)
        return _colors[index % _colors.Length];

      return _generator.GetNextColor(index);
    }

    #endregion Public methods
  }
}
