using System.Collections;
using System.Collections.Generic;

using System.Windows.Forms;

namespace C1.Win.C1Chart {
  /// <summary>
  /// Represents a strongly typed collection of <see cref="C1.Win.C1Chart.Axis"/> objects.
  /// </summary>
  public class AxesCollection : System.Collections.ReadOnlyCollectionBase {
    internal ChartAreaCore chart;

    internal AxesCollection(ChartAreaCore parentArea) {
      this.chart = parentArea;

      Area area = Area.FromCore(this.chart);
      // The fixed order X, Y, Y2 gives indices 0, 1 and 2, which the name indexer relies on.
      InnerList.AddRange(new Axis[] { area.AxisX, area.AxisY, area.AxisY2 });
      InnerList.TrimToSize();
    }
    /// <summary>
    /// Gets the specified axis by index.
    /// </summary>
    /// <param name="index">Zero-based index of the axis to be returned.</param>
    [LocalizedDescription("Gets the specified axis by index.")]
    public Axis this[int index] {
      get { return (Axis)InnerList[index]; }
    }

    /// <summary>
    /// Gets the specified axis by name.
    /// </summary>
    /// <param name="AxisName">Name of the axis to be returned ('x','X', etc.).</param>
    [LocalizedDescription("Gets the specified axis by name.")]
    public Axis this[string AxisName] {
      // Only "Y"/"y" and "Y2"/"y2" are recognised. Any other name, including null or the empty
      // string, returns the X axis rather than failing.
      get {
        int index = 0;
        switch (AxisName) {
          case "Y":
          case "y":
            index = 1;
            break;

          case "Y2":
          case "y2":
            index = 2;
            break;
        }
        return this[index];
      }
    }

    /// <summary>
    /// Returns a copy of the collection of axes.
    /// </summary>
    internal AxisList ToAxisList() {
      // The new list holds the same items in the same order. Later changes to this collection do
      // not affect it.
      return new AxisList(this);
    }
  }

  /// <summary>
  /// Provides data for axis scrolling events of the <see cref="C1.Win.C1Chart.C1Chart"/> class.
  /// </summary>
  /// <remarks>
  /// When an event handler receives an event, the event handler inspects the event data
  /// contained in an <see cref="C1.Win.C1Chart.AxisScrollEventArgs"/> object to determine the current axis and the scroll value.
  /// </remarks>
  public class AxisScrollEventArgs {
    private double _newValue;
    private double _oldValue;
    private ScrollOrientation _orientation;
    private ScrollEventType _type;
    private AxisIdEnum _xAxisIndex;

    /// <summary>
    /// Kept private so an instance cannot be created without an axis id.
    /// </summary>
    private AxisScrollEventArgs() {
    }

    /// <summary>
    /// Initialize a new instance of the <see cref="C1.Win.C1Chart.AxisScrollEventArgs"/> class.
    /// </summary>
    /// <param name="id">Axis ID</param>
    public AxisScrollEventArgs(AxisIdEnum id) {
      // Without scroll details, the values default to zero, the orientation to horizontal, and the
      // event type to First.
      this._xAxisIndex = id;
      this._newValue = 0;
      this._oldValue = 0;
      this._orientation = ScrollOrientation.HorizontalScroll;
      this._type = ScrollEventType.First;
    }

    /// <summary>
    /// Initialize a new instance of the <see cref="C1.Win.C1Chart.AxisScrollEventArgs"/> class.
    /// </summary>
    /// <param name="id">Axis ID</param>
    /// <param name="type">A <see cref="T:System.Windows.Forms.ScrollEventType"/> value.</param>
    /// <param name="oldValue">Previous value of the scroll control.</param>
    /// <param name="newValue">New position of the scroll control.</param>
    /// <param name="orientation">A <see cref="T:System.Windows.Forms.ScrollOrientation"/> value.</param>
    public AxisScrollEventArgs(AxisIdEnum id, ScrollEventType type, double oldValue, double newValue, ScrollOrientation orientation) {
      this._xAxisIndex = id;
      this._newValue = newValue;
      this._oldValue = oldValue;
      this._orientation = orientation;
      this._type = type;
    }

    /// <summary>
    /// Gets the value of the scroll box before scrolling occcured.
    /// </summary>
    public double OldValue {
      get { return this._oldValue; }
    }

    /// <summary>
    /// Gets the identifier of the axis.
    /// </summary>
    public AxisIdEnum AxisId {
      get { return this._xAxisIndex; }
    }

    /// <summary>
    /// Gets the orientation of the scroll bar.
    /// </summary>
    public ScrollOrientation ScrollOrientation {
      get { return this._orientation; }
    }

    /// <summary>
    /// Gets the type of scroll event that occurred.
    /// </summary>
    public ScrollEventType ScrollEventType {
      get { return this._type; }
    }

    /// <summary>
    /// Gets or sets the new position of the scroll box.
    /// </summary>
    public double NewValue {
      get { return this._newValue; }
      set { this._newValue = value; }
    }
  }
}
