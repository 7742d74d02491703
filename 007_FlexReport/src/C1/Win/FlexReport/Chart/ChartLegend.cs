/*
 * Models the legend of a chart field: where it sits, its text, style, entry orientation and the
 * options for 2D and 3D legends. Each option is a private field behind a property that raises a
 * change notification only when the value really changes. One static props table maps each
 * serialized name to a write delegate and a read delegate, so loading sets the fields directly and
 * skips the setters. IsDefault, AssignFrom and the props table each list every field, so adding a
 * field means updating all three.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.FlexReport.Chart;

public class ChartLegend : ChartRect
{
	/// <summary>
	/// Registers one writer and one reader for each serialized name; a single instance is shared by
	/// every legend through the static propsTable field.
	/// </summary>
	private class ChartLegendPropsTable : ChartRect.RectPropsTable<ChartLegend>
	{
		public ChartLegendPropsTable()
		{
			RegisterProp("Compass", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				// ChartCompass.East, the field's initial value, is passed to the writer as the
				// default argument; the reader assigns the field with no change notification.
				w.WriteEnum(CompassPropName, o.compass, ChartCompass.East);
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				o.compass = r.ReadEnum<ChartCompass>();
			});
			RegisterProp("Text", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				// Text is written only when it is neither null nor empty, which matches the empty
				// initial value that IsDefault checks.
				w.WriteIfNotNullOrEmpty(TextPropName, o.text);
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				o.text = r.ReadString();
			});
			RegisterProp("Style", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				// Style is written only when it differs from its defaults, and it is read into the
				// existing object because the field is readonly and keeps the base style and
				// subscription set up in Initialize.
				if (o.ShouldSerializeStyle())
				{
					w.WriteObject("Style", o.style);
				}
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				r.ReadObject(o.style);
			});
			RegisterProp("Orientation", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				w.WriteEnum(OrientationPropName, o.orientation, ChartLegendOrientation.Auto);
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				o.orientation = r.ReadEnum<ChartLegendOrientation>();
			});
			RegisterProp("Reversed", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				w.WriteBool(ReversedPropName, o.legend2DReversed, false);
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				o.legend2DReversed = r.ReadBool();
			});
			RegisterProp("Separator", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				w.WriteEnum(SeparatorPropName, o.legend3DSeparator, Chart3DLegendSeparator.Ellipsis);
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				o.legend3DSeparator = r.ReadEnum<Chart3DLegendSeparator>();
			});
			RegisterProp("Type", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				w.WriteEnum(TypePropName, o.legend3DType, Chart3DLegendType.Continuous);
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				o.legend3DType = r.ReadEnum<Chart3DLegendType>();
			});
			RegisterProp("FormatString", delegate(C1.Win.Document.Serialization.C1WriterBase w, ChartLegend o)
			{
				// An empty string is passed as the writer's default, the same as the field's
				// initial value and the IsDefault check.
				w.WriteString(FormatStringPropName, o.legend3DFormatString, "");
			}, delegate(C1.Win.Document.Serialization.C1ReaderBase r, ChartLegend o)
			{
				o.legend3DFormatString = r.ReadString();
			});
		}
	}

	private const string CompassPropName = "Compass";

	private const string TextPropName = "Text";

	private const string OrientationPropName = "Orientation";

	private const string ReversedPropName = "Reversed";

	private const string SeparatorPropName = "Separator";

	private const string TypePropName = "Type";

	private const string FormatStringPropName = "FormatString";

	/// <summary>
	/// Owning chart field; Initialize reads its DefaultStyle, so it must not be null.
	/// </summary>
	private readonly ChartField field;

	private ChartCompass compass = ChartCompass.East;

	/// <summary>
	/// Created once and never replaced, so both loading and AssignFrom copy values into this
	/// instance instead of swapping it.
	/// </summary>
	private readonly ChartStyle style = new ChartStyle();

	private string text = "";

	private ChartLegendOrientation orientation;

	private bool legend2DReversed;

	private Chart3DLegendSeparator legend3DSeparator;

	private Chart3DLegendType legend3DType = Chart3DLegendType.Continuous;

	private string legend3DFormatString = "";

	private static readonly ChartLegendPropsTable propsTable = new ChartLegendPropsTable();

	internal ChartField OwnerField => this.field;

	[C1Description("ChartLegend.Compass", "Gets or sets the general positioning of the legend.")]
	[DefaultValue(ChartCompass.East)]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public ChartCompass Compass
	{
		get
		{
			return compass;
		}
		set
		{
			// Assigning the current value again raises nothing.
			if (compass != value)
			{
				compass = value;
				OnPropertyChanged("Compass");
			}
		}
	}

	[C1Description("ChartLegend.Style", "The legend style.")]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public ChartStyle Style => style;

	[C1Description("ChartLegend.Text", "The legend text.")]
	[DefaultValue("")]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public string Text
	{
		get
		{
			return text;
		}
		set
		{
			if (!(text == value))
			{
				text = value;
				OnPropertyChanged("Text");
			}
		}
	}

	[C1Description("ChartLegend.Orientation", "The orientation of the legend entries.")]
	[DefaultValue(ChartLegendOrientation.Auto)]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public ChartLegendOrientation Orientation
	{
		get
		{
			return orientation;
		}
		set
		{
			if (orientation != value)
			{
				orientation = value;
				OnPropertyChanged("Orientation");
			}
		}
	}

	[C1Description("ChartLegend.Legend2DReversed", "The order of the ChartGroups2D in the legend of a 2D chart.")]
	[DefaultValue(false)]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public bool Legend2DReversed
	{
		get
		{
			return legend2DReversed;
		}
		set
		{
			if (legend2DReversed != value)
			{
				legend2DReversed = value;
				// The notification name here is the serialized name "Reversed", not the property
				// name, and the same holds for Separator, Type and FormatString below, so
				// listeners must match those names.
				OnPropertyChanged("Reversed");
			}
		}
	}

	[C1Description("ChartLegend.Legend3DSeparator", "The separator between range values of a stepped legend of a 3D chart.")]
	[DefaultValue(Chart3DLegendSeparator.Ellipsis)]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public Chart3DLegendSeparator Legend3DSeparator
	{
		get
		{
			return legend3DSeparator;
		}
		set
		{
			if (legend3DSeparator != value)
			{
				legend3DSeparator = value;
				OnPropertyChanged("Separator");
			}
		}
	}

	[C1Description("ChartLegend.Legend3DType", "The type of a 3D chart legend.")]
	[DefaultValue(Chart3DLegendType.Continuous)]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public Chart3DLegendType Legend3DType
	{
		get
		{
			return legend3DType;
		}
		set
		{
			if (legend3DType != value)
			{
				legend3DType = value;
				OnPropertyChanged("Type");
			}
		}
	}

	[C1Description("ChartLegend.Legend3DFormatString", "The 3D chart legend format string for numerical values.")]
	[DefaultValue("")]
	[NotifyParentProperty(true)]
	[RefreshProperties(RefreshProperties.All)]
	public string Legend3DFormatString
	{
		get
		{
			return legend3DFormatString;
		}
		set
		{
			if (!(legend3DFormatString == value))
			{
				legend3DFormatString = value;
				OnPropertyChanged("FormatString");
			}
		}
	}

	internal override bool IsDefault
	{
		get
		{
			// True only when the base rectangle and every legend field still hold their initial
			// values; for example, setting Text to "Sales" alone makes it false.
			if (base.IsDefault && compass == ChartCompass.East && style.IsDefault && text == "" && orientation == ChartLegendOrientation.Auto && !legend2DReversed && legend3DSeparator == Chart3DLegendSeparator.Ellipsis && legend3DType == Chart3DLegendType.Continuous)
			{
				return legend3DFormatString == "";
			}
			return false;
		}
	}

	internal ChartLegend(ChartField field)
	{
		this.field = field;
		Initialize();
	}

	private void Initialize()
	{
		// A new legend starts out hidden.
		SetVisibleValue(false);
		style.SetBaseStyle(field.DefaultStyle);
		// Any change inside the style reaches the legend's listeners as a single "Style" change.
		style.PropertyChanged += delegate
		{
			OnPropertyChanged("Style");
		};
	}

	/// <summary>
	/// ShouldSerializeStyle and ResetStyle follow the WinForms naming pattern that the designer
	/// finds by reflection for the Style property.
	/// </summary>
	private bool ShouldSerializeStyle()
	{
		return !style.IsDefault;
	}

	private void ResetStyle()
	{
		style.Reset();
	}

	public override void AssignFrom(ChartObject source)
	{
		base.AssignFrom(source);
		// Fields are copied directly, skipping the setters, so no per-property notifications are
		// raised; if the source is not a ChartLegend, only the base part is copied.
		ChartLegend chartLegend = source as ChartLegend;
		if (chartLegend != null)
		{
			compass = chartLegend.compass;
			text = chartLegend.text;
			style.AssignFrom(chartLegend.style);
			orientation = chartLegend.orientation;
			legend2DReversed = chartLegend.legend2DReversed;
			legend3DSeparator = chartLegend.legend3DSeparator;
			legend3DType = chartLegend.legend3DType;
			legend3DFormatString = chartLegend.legend3DFormatString;
		}
	}

	/// <summary>
	/// Hands the serializer the shared static table for this type.
	/// </summary>
	internal override C1.Win.Document.Serialization.IC1PropsTable GetPropsTable()
	{
		return propsTable;
	}
}
