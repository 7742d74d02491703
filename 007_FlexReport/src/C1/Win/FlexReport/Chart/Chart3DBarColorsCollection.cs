using C1.Win.FlexReport.Chart;

namespace C1.Win.FlexReport.Chart
{
  /// <summary>
  /// Represents a collection of Group bar colors.
  /// </summary>
  public class Chart3DBarColorsCollection : ChartObjectCollection<Chart3DBarColor>
  {
    internal override void AddUntyped(object item)
    {
      // An item of any other type makes this cast throw InvalidCastException.
      Chart3DBarColor newItem = (Chart3DBarColor)item;
      InternalAdd(newItem);
    }

    internal override void InsertItem(int index, Chart3DBarColor item)
    {
      // A non-null Colors means the item already belongs to a collection, this one or another. An
      // item can therefore sit in only one list, and adding it twice throws. The check runs before
      // the insert, so a rejected item leaves the list unchanged.
      if (null != item.Colors)
      {
        throw new System.ArgumentException(string.Format(Strings.ChartFieldExceptionItemNotBelong, "Chart3DBarColor"));
      }
      
      base.InsertItem(index, item);

      // The back-reference is set only after the base insert has succeeded.
      item.Colors = this;
    }

    internal override void RemoveItem(int index, Chart3DBarColor item)
    {
      base.RemoveItem(index, item);

      // Clearing the back-reference lets the removed item be added again.
      item.Colors = null;
    }

    internal override void ClearItems()
    {
      base.ClearItems();

      foreach (Chart3DBarColor cl in this)
      {
        cl.Colors = null;
      }
    }

    /// <summary>
    /// Adds a <see cref="Chart3DBarColor"/> object to the collection object.
    /// </summary>
    /// <param name="color">The <see cref="Chart3DBarColor"/> object to add.</param>
    public void Add(Chart3DBarColor color)
    {
      InternalAdd(color);
    }

    /// <summary>
    /// Creates a new <see cref="Chart3DBarColor"/> object and adds it
    /// to the collection object.
    /// </summary>
    /// <returns>The new <see cref="Chart3DBarColor"/> object created.</returns>
    public Chart3DBarColor AddNewColor()
    {
      Chart3DBarColor color = new Chart3DBarColor();
      Add(color);
      return color;
    }

    /// <summary>
    /// Removes the object at the given index position.
    /// </summary>
    /// <param name="index">The index position of the item to delete.</param>
    public void RemoveAt(int index)
    {
      InternalRemoveAt(index);
    }

    /// <summary>
    /// Removes the given <see cref="Chart3DBarColor"/> object from the collection object.
    /// </summary>
    /// <param name="color">The <see cref="Chart3DBarColor"/> object to remove.</param>
    public void Remove(Chart3DBarColor color)
    {
      // Does nothing when the item is not in the collection.
      int index = IndexOf(color);
      if (index >= 0)
      {
        RemoveAt(index);
      }
    }

    /// <summary>
    /// Clears all objects in the collection object.
    /// </summary>
    public void Clear()
    {
      InternalClear();
    }
  }
}
