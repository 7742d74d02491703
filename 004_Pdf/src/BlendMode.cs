/// <summary>
/// The blend modes of a transparency state (see GraphicsState2.BlendModeName): a Normal, b Multiply, c Screen,
/// d Overlay, e Darken, f Lighten, g ColorDodge, h ColorBurn, i HardLight, j SoftLight, k Difference, l Exclusion.
/// </summary>
internal enum BlendMode
{
  a,
  b,
  c,
  d,
  e,
  f,
  g,
  h,
  i,
  j,
  k,
  l,
}
