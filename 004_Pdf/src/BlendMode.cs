/// <summary>
/// The blend modes of a transparency state, written by their PDF names (see GraphicsState2.BlendModeName).
/// </summary>
internal enum BlendMode
{
  Normal,
  Multiply,
  Screen,
  Overlay,
  Darken,
  Lighten,
  ColorDodge,
  ColorBurn,
  HardLight,
  SoftLight,
  Difference,
  Exclusion,
}
