using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Holds a font. A holder with no font of its own takes the font of its parent holder (the report's font for a
	/// field), and a holder with neither uses <see cref="DefaultFont"/>.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class FontHolder : INotifyPropertyChanged
	{
		/// <summary>
		/// The font used when no holder in the chain has one.
		/// </summary>
		internal static readonly Font DefaultFont = new Font("Arial", 10f);

		private Font font;

		/// <summary>
		/// The holder whose font this one takes when it has none of its own.
		/// </summary>
		internal FontHolder ParentFont;

		/// <summary>
		/// The embedded data of the font, when the report carries it.
		/// </summary>
		internal FontData FontData;

		public FontHolder(FontHolder parent)
		{
			ParentFont = parent;
		}

		public FontHolder(Font font)
		{
			this.font = font;
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected void OnPropertyChanged(string name)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
		}

		/// <summary>
		/// The font in effect when the holder and its parents have none.
		/// </summary>
		internal virtual Font GetDefaultFont()
		{
			return DefaultFont;
		}

		/// <summary>
		/// Gets or sets the font; reading gives the inherited font when none is set.
		/// </summary>
		public Font Font
		{
			get { return font ?? ParentFont?.Font ?? GetDefaultFont(); }
			set
			{
				if (Equals(font, value))
					return;
				font = value;
				FontData = null;
				OnPropertyChanged(nameof(Font));
			}
		}

		/// <summary>
		/// The font set on this holder itself (null when it inherits one).
		/// </summary>
		internal Font InternalFont
		{
			get { return font; }
			set { font = value; }
		}

		[Browsable(false)]
		public float Size => Font.Size;

		[Browsable(false)]
		public string Name => Font.Name;

		/// <summary>
		/// True when the holder has a font of its own.
		/// </summary>
		public bool ShouldSerialize()
		{
			return font != null;
		}

		/// <summary>
		/// Clears the holder's own font, so it inherits again.
		/// </summary>
		public void Reset()
		{
			if (font == null)
				return;
			font = null;
			FontData = null;
			OnPropertyChanged(nameof(Font));
		}

		/// <summary>
		/// Copies the own font of another holder; returns false when nothing changed.
		/// </summary>
		public bool Assign(FontHolder source)
		{
			Font f = source?.font;
			if (Equals(font, f))
				return false;
			font = f;
			FontData = source?.FontData;
			OnPropertyChanged(nameof(Font));
			return true;
		}

		/// <summary>
		/// Releases the fonts shared between reports.
		/// </summary>
		internal static void ReleaseSharedFonts()
		{
		}

		public override string ToString()
		{
			Font f = Font;
			return string.Format(CultureInfo.InvariantCulture, "{0}, {1}pt", f.Name, f.SizeInPoints);
		}

		internal static string FontToString(Font f)
		{
			return new FontConverter().ConvertToInvariantString(f);
		}

		internal static Font FontFromString(string s)
		{
			return (Font)new FontConverter().ConvertFromInvariantString(s);
		}
	}

	/// <summary>
	/// A font used by a report, with its embedded data when the report is saved with fonts.
	/// </summary>
	public class FontData : FontHolder, IC1Serializable
	{
		private readonly HashSet<char> usedChars = new HashSet<char>();

		public FontData()
			: base((FontHolder)null)
		{
		}

		public FontData(FontHolder source, FontEmbedType embedType)
			: base((FontHolder)null)
		{
			InternalFont = source?.Font;
			EmbedType = embedType;
			FontData = this;
		}

		/// <summary>
		/// The font file data, when the font is embedded.
		/// </summary>
		public byte[] Data { get; set; }

		public FontEmbedType EmbedType { get; set; }

		/// <summary>
		/// Records the characters a report shows with the font.
		/// </summary>
		internal void AddUsedText(string text)
		{
			if (text != null)
				usedChars.UnionWith(text);
		}

		/// <summary>
		/// Reads the font from the older XML format.
		/// </summary>
		internal void Load(XmlNodeWrapperBase node)
		{
			string name = Legacy.Utils.ReadString(node, "Name", null);
			float size = Legacy.Utils.ReadFloat(node, "Size", 10f);
			FontStyle style = FontStyle.Regular;
			if (Legacy.Utils.ReadBool(node, "Bold", false))
				style |= FontStyle.Bold;
			if (Legacy.Utils.ReadBool(node, "Italic", false))
				style |= FontStyle.Italic;
			if (!string.IsNullOrEmpty(name) && size > 0)
				InternalFont = new Font(name, size, style);
			string data = node.GetAttr("data");
			if (!string.IsNullOrEmpty(data))
				Data = Convert.FromBase64String(data);
		}

		void IC1Serializable.Serialize(C1WriterBase writer)
		{
			writer.WriteString("Font", FontToString(Font));
			writer.WriteEnum("EmbedType", EmbedType, FontEmbedType.None);
			if (EmbedType != FontEmbedType.None)
				writer.WriteBytesIfNotEmpty("Data", Data);
		}

		void IC1Serializable.Deserialize(C1ReaderBase reader)
		{
			while (reader.ReadProp())
			{
				switch (reader.PropName)
				{
					case "Font": InternalFont = FontFromString(reader.ReadString()); break;
					case "EmbedType": EmbedType = reader.ReadEnum<FontEmbedType>(); break;
					case "Data": Data = reader.ReadBytes(); break;
				}
			}
			FontData = this;
		}

		void IC1Serializable.ReadProp(C1ReaderBase reader)
		{
		}
	}

	/// <summary>
	/// The fonts of a report; the first one is the report's default font.
	/// </summary>
	public class FontDataCollection : List<FontData>, IC1SerializableCollection
	{
		private readonly BraneLia owner;

		internal FontDataCollection(BraneLia owner)
		{
			this.owner = owner;
		}

		public event PropertyChangedEventHandler PropertyChanged;

		private void Changed()
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Fonts"));
		}

		/// <summary>
		/// The report's default font: the first font of the collection.
		/// </summary>
		public FontHolder Default
		{
			get
			{
				if (Count == 0)
					base.Add(new FontData(new FontHolder(FontHolder.DefaultFont), FontEmbedType.None));
				return this[0];
			}
		}

		/// <summary>
		/// The font data of a font; with <paramref name="exact"/> the size and style must match too.
		/// </summary>
		public FontData FindFont(Font font, bool exact)
		{
			foreach (FontData fd in this)
			{
				Font f = fd.Font;
				if (string.Equals(f.Name, font.Name, StringComparison.OrdinalIgnoreCase)
					&& (!exact || (f.SizeInPoints == font.SizeInPoints && f.Style == font.Style)))
					return fd;
			}
			return null;
		}

		public new void Add(FontData item)
		{
			base.Add(item);
			Changed();
		}

		public new void Insert(int index, FontData item)
		{
			base.Insert(index, item);
			Changed();
		}

		public new bool Remove(FontData item)
		{
			bool removed = base.Remove(item);
			Changed();
			return removed;
		}

		/// <summary>
		/// True when the collection holds more than the default font, or a default font that was changed.
		/// </summary>
		public bool ShouldSerialize()
		{
			return Count > 1 || (Count == 1 && !Equals(this[0].Font, FontHolder.DefaultFont));
		}

		public void Reset()
		{
			Clear();
			Changed();
		}

		public void AssignFrom(FontDataCollection source)
		{
			Clear();
			foreach (FontData fd in source)
			{
				var copy = new FontData(fd, fd.EmbedType) { Data = fd.Data };
				base.Add(copy);
			}
			Changed();
		}

		void IC1SerializableCollection.Add(object item)
		{
			base.Add((FontData)item);
		}
	}

	/// <summary>
	/// Writes and reads the font of a holder, and a subreport, as report properties.
	/// </summary>
	internal static class FontSerializer
	{
		/// <summary>
		/// Writes the holder's own font as text (nothing when it inherits).
		/// </summary>
		public static void Write(C1WriterBase writer, string name, FontHolder holder)
		{
			if (holder != null && holder.InternalFont != null)
				writer.WriteString(name, FontHolder.FontToString(holder.InternalFont));
		}

		public static void Read(C1ReaderBase reader, FontHolder holder)
		{
			string s = reader.ReadString();
			holder.InternalFont = string.IsNullOrEmpty(s) ? null : FontHolder.FontFromString(s);
		}

		/// <summary>
		/// Writes a subreport's definition inside the property.
		/// </summary>
		public static void WriteReport(C1WriterBase writer, string name, BraneLia report)
		{
			if (report != null)
				writer.WriteObject(name, report);
		}

		public static BraneLia ReadReport(C1ReaderBase reader)
		{
			var report = new BraneLia();
			reader.ReadObject(report, null);
			return report;
		}
	}
}
