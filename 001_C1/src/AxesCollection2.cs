using System.Collections;
using C1.Win.C1Chart;

internal class AxesCollection2 : CollectionBase {
  public AxesCollection2() {
  }

  /// <summary>
  /// Copies the axes in the order the source enumerates them.
  /// </summary>
  public AxesCollection2(AxesCollection a) {
    foreach (Axis b in a) {
      base.InnerList.Add(b);
    }
  }

  public Axis this[int index] {
    get {
      return (Axis)InnerList[index];
    }
  }
}
