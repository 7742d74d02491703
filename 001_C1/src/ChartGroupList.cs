using System.Collections;
using C1.Win.C1Chart;

/// <summary>
/// The list of chart groups a saved chart holds. Saving reads the chart's groups into it; loading
/// fills it with new groups, which are then copied into the chart's own.
/// </summary>
internal class ChartGroupList : CollectionBase {
  public ChartGroupList() {
  }

  public void Add(ChartGroup group) {
    InnerList.Add(group);
  }

  public ChartGroup this[int index] {
    get {
      return (ChartGroup)InnerList[index];
    }
  }
}
