/// <summary>
/// An abstract Element2 layer whose parameterless constructor passes a null owner. It adds no state
/// of its own.
/// </summary>
internal abstract class ElementBase : Element2
{
  internal ElementBase()
    : this((Canvas2) null)
  {
  }

  internal ElementBase(Canvas2 owner)
    : base(owner)
  {
  }
}
