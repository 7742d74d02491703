/*
 * Turns chart styles into text and back for saving. Each NamedStyle either wraps a live Style2,
 * whose Name, ParentName and StyleData are computed when written, or holds strings read back,
 * which populateStyle turns into attributes on a new Style2. StyleData is a run of "Key=value;"
 * pairs converted through TypeConverters in the invariant culture. A border is written as
 * "Border=style,colour,thickness;" and corner radii as a trailing "Rounding=" entry.
 * NamedStyleCollection fills itself from a sheet with Reload when saving, and ApplyStyles rebuilds
 * a sheet from loaded entries.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using System.Drawing;
using System.Drawing.Design;

namespace C1.Win.C1Chart
{
	#region NamedStyle

	/// <summary>
	/// NamedStyle class.
	/// </summary>
	internal class NamedStyle
	{
		/// <summary>
		/// Set only by the two-argument constructor. When present it overrides the stored strings
		/// in all three properties.
		/// </summary>
		private Style2 m_style;

		private string m_name = string.Empty;
		private string m_parentName = string.Empty;
		private string m_styleData = string.Empty;
		private string m_borderData = string.Empty;

		public NamedStyle()
		{
		}

		public NamedStyle(string name, Style2 style)
		{
			m_name = name;
			m_style = style;
		}

		[System.Xml.Serialization.XmlAttribute()]
		public string Name
		{
			get { return (m_style != null ? m_style.Name : m_name); }
			set { m_name = value; }
		}

		[System.Xml.Serialization.XmlAttribute()]
		public string ParentName
		{
			// A wrapped style without a parent falls through to the stored field, empty by
			// default, so ApplyStyles links no parent for it.
			get { return (m_style != null && m_style.ParentStyle != null ? m_style.ParentStyle.Name : m_parentName); }
			set { m_parentName = value; }
		}

		[System.Xml.Serialization.XmlAttribute()]
		[DefaultValue(@"")]
		public string StyleData
		{
			// Recomputed from the wrapped style on every read; the setter only affects an entry
			// that wraps no style.
			get { return (m_style != null ? buildString(m_style) : m_styleData); }
			set { m_styleData = value; }
		}

		/// <summary>
		/// Writes "Border=&lt;style&gt;,&lt;colour&gt;,&lt;thickness&gt;;". The colour part may
		/// itself contain commas, which is why createBorder rejoins the middle pieces.
		/// </summary>
		internal void buildBorder(StringBuilder sb, object val)
		{
			Border2 bs = null;
			if (val is Border2)
				bs = (Border2)val;
			if (bs != null)
			{
				sb.Append("Border=");
				sb.Append(toString(bs.BorderStyle));
				sb.Append(',');
				sb.Append(toString(bs.Color));
				sb.Append(',');
				sb.Append(bs.Thickness);
				sb.Append(';');
			}
		}

		/// <summary>
		/// Walks the style's attributes in the SortedList's key order, and each key's text must
		/// name a StyleAttributesEnum member or Enum.Parse throws. Styles whose name starts with
		/// "Axis" leave out Border, Opaque and Spacing. Rounded-corner radii are held back and
		/// appended once, as "Rounding=bl br tr tl;", after every other pair.
		/// </summary>
		internal string buildString(Style2 style)
		{
			StringBuilder sb = new StringBuilder();
			IDictionaryEnumerator enumerator = new SortedList(style.Attributes).GetEnumerator();
			string rounding = string.Empty;
			bool isAxis = style.Name.StartsWith("Axis");
			while (enumerator.MoveNext())
			{
				string key = toString(enumerator.Key);
				object val = enumerator.Value;
				C1.Util.Styles.StyleAttributesEnum attr = 
					(C1.Util.Styles.StyleAttributesEnum)Enum.Parse(typeof(C1.Util.Styles.StyleAttributesEnum), key);
				if (!(isAxis &&
					(attr == C1.Util.Styles.StyleAttributesEnum.Border ||
					attr == C1.Util.Styles.StyleAttributesEnum.Opaque ||
					attr == C1.Util.Styles.StyleAttributesEnum.Spacing)))
				{
					string strval;
					if (attr == C1.Util.Styles.StyleAttributesEnum.Border)
					{
						if (val is Border2)
						{
							Border2 bs = (Border2)val;
							// Radii are recorded only for a Border2 with rounded corners; a plain
							// border produces no Rounding entry.
							if (bs.HasRoundedCorners)
							{
								rounding = string.Format("{0} {1} {2} {3};",
									bs.BottomLeftRadius, bs.BottomRightRadius, bs.TopRightRadius, bs.TopLeftRadius);
							}
						}
						buildBorder(sb, val);
					}
					else
					{
						// Exact type test, so only a SolidBrush is reduced to its colour.
						// populateStyle turns that colour back into a SolidBrush for BackColor and
						// ForeColor.
						if (val.GetType().Equals(typeof(SolidBrush)))
							val = ((SolidBrush)val).Color;
						strval = toString(val);
						sb.Append(key);
						sb.Append('=');
						sb.Append(strval);
						sb.Append(';');
					}
				}
			}
			if (rounding.Length > 0)
			{
				sb.Append("Rounding=");
				sb.Append(rounding);
			}
			return sb.ToString();
		}

		/// <summary>
		/// A value whose colour reads "255, 0, 0" and whose thickness is 2 splits into five parts.
		/// The first part is the style, the last gives thickness 2, and parts 1 to 3 are rejoined
		/// with commas into "255, 0, 0" for the colour.
		/// </summary>
		internal object createBorder(string str)
		{
			string[] parts = str.Split(',');
			BorderStyleEnum style = (BorderStyleEnum)fromString(parts[0], typeof(BorderStyleEnum));
			string strColor = parts[1];
			Color color;
			int thickness;
			if (parts.Length > 3)
			{
				for (int i = 2; i < parts.Length - 1; ++i)
					strColor += "," + parts[i];
			}
			color = (Color)fromString(strColor, typeof(Color));
			thickness = (int)fromString(parts[parts.Length - 1], typeof(int));
			return BorderFactory.Create((C1.Util.Styles.Borders.BorderStyleEnum)style, color, thickness);
		}

		/// <summary>
		/// Splits on whitespace and applies the four radii in the order buildString writes them.
		/// Any other count of parts leaves the border unchanged, and a non-numeric part makes
		/// int.Parse throw.
		/// </summary>
		internal void createRounding(Border2 b, string s)
		{
			string[] parts = s.Split(null);
			if (parts.Length == 4)
			{
				b.BottomLeftRadius = int.Parse(parts[0]);
				b.BottomRightRadius = int.Parse(parts[1]);
				b.TopRightRadius = int.Parse(parts[2]);
				b.TopLeftRadius = int.Parse(parts[3]);
			}
		}

		/// <summary>
		/// Reads body one pair at a time: the key runs to the first '=', the value to the first
		/// ';', and parsing continues after that ';'. Values therefore cannot contain ';', and text
		/// that is not a series of complete "key=value;" pairs makes Substring throw. The Rounding
		/// value is kept aside and applied after the loop to the last border created, since it is
		/// written after the Border pair.
		/// </summary>
		internal void populateStyle(string body, Style2 style)
		{
			Border2 border = null;
			string rounding = string.Empty;
			while (body.Length > 0)
			{
				int eq = body.IndexOf('=');
				string key = body.Substring(0, eq);
				int sep = body.IndexOf(';');
				string val = body.Substring(eq + 1, sep - eq - 1);
				body = body.Substring(sep + 1);
				if (key == "Rounding")
					rounding = val;
                else
                {
                    C1.Util.Styles.StyleAttributesEnum attr =
                        (C1.Util.Styles.StyleAttributesEnum)fromString(key, typeof(C1.Util.Styles.StyleAttributesEnum));
                    object attrVal = null;
                    switch (attr)
                    {
                        // Colours for BackColor and ForeColor come back wrapped in a SolidBrush,
                        // mirroring buildString; BackColor2 below stays a plain Color.
                        case C1.Util.Styles.StyleAttributesEnum.BackColor:
                            attrVal = new SolidBrush((Color)fromString(val, typeof(Color)));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.ForeColor:
                            attrVal = new SolidBrush((Color)fromString(val, typeof(Color)));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Opaque:
                            attrVal = fromString(val, typeof(bool));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Font:
                            attrVal = fromString(val, typeof(Font));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Trimming:
                            attrVal = fromString(val, typeof(StringTrimming));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Wrap:
                            attrVal = fromString(val, typeof(bool));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.VerticalText:
                            attrVal = fromString(val, typeof(bool));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Margins:
                            attrVal = fromString(val, typeof(System.Drawing.Printing.Margins));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Padding:
                            attrVal = fromString(val, typeof(System.Drawing.Printing.Margins));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Border:
                            border = (Border2)createBorder(val);
                            attrVal = border;
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.AlignHorz:
                            attrVal = fromString(val, typeof(C1.Util.Styles.AlignHorzEnum));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.AlignVert:
                            attrVal = fromString(val, typeof(C1.Util.Styles.AlignVertEnum));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.AlignImage:
                            attrVal = fromString(val, typeof(C1.Util.Styles.AlignImageEnum));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Spacing:
                            attrVal = fromString(val, typeof(int));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.Rotation:
                            attrVal = fromString(val, typeof(C1.Util.Styles.RotationEnum));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.BackColor2:
                            attrVal = fromString(val, typeof(Color));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.GradientStyle:
                            attrVal = fromString(val, typeof(C1.Util.Styles.GradientStyleEnum));
                            break;
                        case C1.Util.Styles.StyleAttributesEnum.HatchStyle:
                            attrVal = fromString(val, typeof(C1.Util.Styles.HatchStyleEnum));
                            break;
                    }
                    // Attributes not handled by the switch, and values with no string converter,
                    // give null and are left unset on the style.
                    if (attrVal != null)
                        style.SetAttribute(attr, attrVal);
                }
			}
			if (border != null && rounding.Length > 0)
				createRounding(border, rounding);
		}

		/// <summary>
		/// Converts through the object's TypeConverter with the invariant culture, so the saved
		/// text does not depend on the machine's culture. Types whose converter cannot produce a
		/// string fall back to ToString.
		/// </summary>
		internal string toString(object o)
		{
			TypeConverter tc = TypeDescriptor.GetConverter(o);
			if (tc != null && tc.CanConvertTo(null, typeof(string)))
				return tc.ConvertToString(null, System.Globalization.CultureInfo.InvariantCulture, o);
			else
				return o.ToString();
		}

		/// <summary>
		/// Counterpart of toString; returns null instead of throwing when the type has no converter
		/// from string.
		/// </summary>
		internal object fromString(string s, Type type)
		{
			TypeConverter tc = TypeDescriptor.GetConverter(type);
			if (tc != null && tc.CanConvertFrom(null, typeof(string)))
				return tc.ConvertFromString(null, System.Globalization.CultureInfo.InvariantCulture, s);
			else
				return null;
		}
	}

	#endregion
}

internal class NamedStyleCollection : CollectionBase
{
	#region Designer data

	private C1.Win.C1Chart.C1Chart m_owner;

	/// <summary>
	/// The sheet this collection fills and returns when it has no owner.
	/// </summary>
	private StyleSheet m_styles;

	/// <summary>
	/// Unlike the parameterless constructor, this gives the fresh sheet's base style no centred
	/// alignments.
	/// </summary>
	internal void Reset()
	{
		m_owner = null;
		m_styles = new StyleSheet();
	}

	/// <summary>
	/// Both Reload and ApplyStyles work on this sheet: the owner's live ChartStyles when an owner
	/// is set, otherwise the collection's own sheet.
	/// </summary>
	public StyleSheet ActiveSheet
	{
		get
		{
			return (m_owner == null) ? m_styles :
				m_owner.ChartStyles;
		}
	}

	#endregion

	private string m_version = string.Empty;

	/// <summary>
	/// An ownerless collection starts with its base style centred vertically, horizontally and for
	/// images.
	/// </summary>
	public NamedStyleCollection()
	{
		m_styles = new StyleSheet();
		Style2 baseStyle = m_styles.BaseStyle;
		baseStyle.SetAttribute(C1.Util.Styles.StyleAttributesEnum.AlignVert, C1.Util.Styles.AlignVertEnum.Center);
		baseStyle.SetAttribute(C1.Util.Styles.StyleAttributesEnum.AlignHorz, C1.Util.Styles.AlignHorzEnum.Center);
		baseStyle.SetAttribute(C1.Util.Styles.StyleAttributesEnum.AlignImage, C1.Util.Styles.AlignImageEnum.Center);
	}

	/// <summary>
	/// Leaves m_styles unset, so reads and writes reach the owner's ChartStyles through
	/// ActiveSheet.
	/// </summary>
	public NamedStyleCollection(C1.Win.C1Chart.C1Chart owner)
	{
		m_owner = owner;
	}

	/// <summary>
	/// Rebuilds the list from scratch, with one wrapping NamedStyle per style in the active sheet,
	/// in the order its Styles collection yields them.
	/// </summary>
	public void Reload()
	{
		Clear();
		// Every style is written, also the leaf styles named "Style..." that labels name.
		foreach (Style2 style in ActiveSheet.Styles.Values)
			List.Add(new C1.Win.C1Chart.NamedStyle(style.Name, style));
	}

	[IndexerName("NamedStyleItem")]
	public C1.Win.C1Chart.NamedStyle this[string name]
	{
		get
		{
			int count = Count;
			for (int i = 0; i < count; ++i)
			{
				C1.Win.C1Chart.NamedStyle ns = (C1.Win.C1Chart.NamedStyle)List[i];
				if (ns.Name == name)
					return ns;
			}
			return null;
		}
	}

	/// <summary>
	/// Runs in two passes: the first adds every named style to the active sheet and fills it from
	/// StyleData, and the second sets each parent by name. Linking only after all styles exist lets
	/// a child appear before its parent in the list. Entries without a name are skipped in the
	/// first pass. The returned sheet is the collection's own, which is ActiveSheet only when no
	/// owner is set.
	/// </summary>
	public StyleSheet ApplyStyles()
	{
		int count = Count;
		for (int i = 0; i < count; ++i)
		{
			C1.Win.C1Chart.NamedStyle ns = (C1.Win.C1Chart.NamedStyle)List[i];
			if (ns != null && ns.Name != null && ns.Name.Length > 0)
			{
				Style2 style = ActiveSheet.AddStyle(ns.Name);
				ns.populateStyle(ns.StyleData, style);
			}
		}

		for (int i = 0; i < count; ++i)
		{
			C1.Win.C1Chart.NamedStyle ns = (C1.Win.C1Chart.NamedStyle)List[i];
			if (ns != null && ns.ParentName != null && ns.ParentName.Length > 0)
			{
				Style2 style = ActiveSheet.GetStyle(ns.Name);
				Style2 parentStyle = ActiveSheet.GetStyle(ns.ParentName);
				style.SetParent(parentStyle, false);
			}
		}

		return m_styles;
	}
}
