/*
 * Keeps a list of elements in step with a SortedList that maps each element's Index to the
 * element. Every insert, replace, remove and clear goes through the overrides, and each one
 * updates both structures. Insertion also sets the element's Owner to this collection's canvas and
 * rejects an Index that is already present.
 */
using C1.C1Word;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

internal class ElementCollection : System.Collections.ObjectModel.Collection<Element2>
{
  private SortedList<int, Element2> elementsById;
  private Canvas2 owner;

  internal ElementCollection(Canvas2 owner)
  {
    this.elementsById = new SortedList<int, Element2>();
    this.owner = owner;
  }

  public Canvas2 Owner
  {
    get
    {
      return this.owner;
    }
  }

  /// <summary>
  /// Finds the element by id in the map and then its position in the list. Returns -1 when the id
  /// is absent.
  /// </summary>
  public int IndexOfKey(int id)
  {
    if (this.elementsById.ContainsKey(id))
      return this.IndexOf(this.elementsById[id]);
    return -1;
  }

  public bool RemoveByKey(int id)
  {
    if (this.elementsById.ContainsKey(id))
      return this.Remove(this.elementsById[id]);
    return false;
  }

  /// <summary>
  /// The clones keep their source Index values. Add runs Validate on each clone, which sets its
  /// Owner to the new canvas.
  /// </summary>
  public ElementCollection CloneFor(Canvas2 owner)
  {
    ElementCollection copy = new ElementCollection(owner);
    foreach (Element2 element in this)
      copy.Add(element.Clone());
    return copy;
  }

  private void Validate(Element2 item)
  {
    if (item == null)
      throw new ArgumentNullException();
    // New elements all start with Index -1, so a second element that was never numbered is
    // rejected here.
    if (this.elementsById.ContainsKey(item.Index))
      throw new ArgumentException(Strings.Errors.ExistShape);
    item.Owner = this.owner;
  }

  protected override void InsertItem(int index, Element2 item)
  {
    this.Validate(item);
    base.InsertItem(index, item);
    this.elementsById.Add(item.Index, item);
  }

  protected override void SetItem(int index, Element2 item)
  {
    this.Validate(item);
    // Validate has already run, so putting in an element whose Index equals that of the one it
    // replaces throws before anything changes.
    int oldIndex = this.Items[index].Index;
    if (this.elementsById.ContainsKey(oldIndex))
      this.elementsById.Remove(oldIndex);
    base.SetItem(index, item);
    this.elementsById.Add(item.Index, item);
  }

  protected override void RemoveItem(int index)
  {
    // The Index is read before removal, because the item is gone from Items afterwards.
    int oldIndex = this.Items[index].Index;
    base.RemoveItem(index);
    if (this.elementsById.ContainsKey(oldIndex))
      this.elementsById.Remove(oldIndex);
  }

  protected override void ClearItems()
  {
    base.ClearItems();
    this.elementsById.Clear();
  }
}
