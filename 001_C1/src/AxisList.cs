/*
 * Copies a chart's axes, in enumeration order, into a separate list with a typed read-only
 * indexer.
 */
using System.Collections;
using C1.Win.C1Chart;

internal class AxisList : CollectionBase {
  public AxisList() {
  }

  public AxisList(AxesCollection axes) {
    foreach (Axis axis in axes) {
      base.InnerList.Add(axis);
    }
  }

  public Axis this[int index] {
    get {
      return (Axis)InnerList[index];
    }
  }
}
