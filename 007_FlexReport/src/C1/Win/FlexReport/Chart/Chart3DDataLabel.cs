using System;
using System.ComponentModel;
using System.Drawing.Design;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
	/// <summary>
	/// Defines a formatted data label for a point in a 3D chart. 
	/// </summary>
	public class Chart3DDataLabel : ChartObject
	{
		/// <summary>
		/// Set and cleared by Chart3DDataLabelsCollection. A non-null value means the label is
		/// already in a collection and cannot be inserted into another.
		/// </summary>
		private Chart3DDataLabelsCollection _Owner;

		/// <summary>
		/// These strings are both the saved property keys and the names in change notices. Renaming
		/// one means values saved under the old key no longer match on load.
		/// </summary>
		private const string index = "Index";
		private const string text = "Text";

		private const int _DefIndex = 0;
		private const string _DefText = @"";

		private int _Index = _DefIndex;
		private string _Text = _DefText;

		internal Chart3DDataLabelsCollection Owner
		{
			get
			{
				return _Owner;
			}
			set
			{
				_Owner = value;
			}
		}

		/// <summary>
		/// Indicates the chart data label index. The index represents the row (RowLabels) or column (ColumnLabels) number.
		/// </summary>
		[
		C1Description("Chart3DDataLabel.Index", "The label index. Represents the row (RowLabels) or column (ColumnLabels) number."),
		DefaultValue(_DefIndex),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public int Index
		{
			get
			{
				return _Index;
			}
			set
			{
				// No change notice is raised when the value is unchanged.
				if (_Index == value)
					return;
				_Index = value;
				OnPropertyChanged(index);
			}
		}

		/// <summary>
		/// Indicates the chart data label text.
		/// </summary>
		[
		C1Description("Chart3DDataLabel.Text", "The label text."),
		DefaultValue(_DefText),
		NotifyParentProperty(true),
		RefreshProperties(RefreshProperties.All)
		]
		public string Text
		{
			get
			{
				return _Text;
			}
			set
			{
				if (_Text == value)
					return;
				_Text = value;
				OnPropertyChanged(text);
			}
		}

		internal override bool IsDefault
		{
			get
			{
				return base.IsDefault &&
					_Index == _DefIndex &&
					_Text == _DefText;
			}
		}

		/// <summary>
		/// Assigns the formatting properties from the object specified.
		/// </summary>
		/// <param name="source">The <see cref="ChartObject"/> instance to assign formatting properties from.</param>
		public override void AssignFrom(ChartObject source)
		{
			base.AssignFrom(source);
			// A source of another ChartObject type copies only the base part. Fields are assigned
			// directly, so no change notice is raised for Index or Text.
			Chart3DDataLabel label = source as Chart3DDataLabel;
			if (label == null)
				return;
			_Index = label._Index;
			_Text = label._Text;

		}

		/// <summary>
		/// One table is shared by all labels, so properties are registered once per type, not per
		/// instance.
		/// </summary>
		private static readonly DataLabelPropsTable _Table = new DataLabelPropsTable();
		internal override IC1PropsTable GetPropsTable()
		{
			return _Table;
		}

		class DataLabelPropsTable : C1PropsTable<Chart3DDataLabel>
		{
			public DataLabelPropsTable()
			{
				// Readers assign fields directly, so loading raises no change notices.
				RegisterProp(index,
					delegate(C1WriterBase w, Chart3DDataLabel o) { w.WriteInt(index, o._Index, _DefIndex); },
					delegate(C1ReaderBase r, Chart3DDataLabel o) { o._Index = r.ReadInt(); });
				RegisterProp(text,
					delegate(C1WriterBase w, Chart3DDataLabel o) { w.WriteString(text, o._Text, _DefText); },
					delegate(C1ReaderBase r, Chart3DDataLabel o) { o._Text = r.ReadString(); });
			}
		}
	}
}
