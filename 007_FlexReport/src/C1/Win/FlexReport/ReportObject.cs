using System;
using System.ComponentModel;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Base of the named objects of a report definition (sections, sub-sections, fields, groups, paragraph items).
	/// It carries the name and tag, raises the report's definition-changed notification and saves itself through
	/// the property table its class registers.
	/// </summary>
	public abstract class ReportObject : IC1Serializable
	{
		internal string _name;
		internal object _tag;

		/// <summary>
		/// Property table of the members every report object saves: Name and Tag.
		/// </summary>
		internal class PropertyTable<T> : C1PropsTable<T> where T : ReportObject
		{
			public PropertyTable()
			{
				RegisterProp("Name", (w, o) => w.WriteIfNotNullOrEmpty("Name", o._name), (r, o) => o._name = r.ReadString());
				RegisterProp("Tag", (w, o) => { if (o._tag != null) w.WriteObject("Tag", o._tag); }, (r, o) => o._tag = r.ReadObject(null, null));
			}
		}

		/// <summary>
		/// Gets or sets the name of the object.
		/// </summary>
		[C1Category("Design")]
		[C1Description("ReportObject.Name", "The name of the object.")]
		[ParenthesizePropertyName(true)]
		public virtual string Name
		{
			get { return _name; }
			set
			{
				if (_name == value)
					return;
				ValidateName(value);
				_name = value;
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Gets or sets data associated with the object.
		/// </summary>
		[Browsable(false)]
		[DefaultValue(null)]
		public object Tag
		{
			get { return _tag; }
			set
			{
				_tag = value;
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Gets or sets the report that contains the object.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual BraneLia ParentReport
		{
			get { return null; }
			set { }
		}

		/// <summary>
		/// Checks a new name; a plain report object accepts any name.
		/// </summary>
		internal virtual void ValidateName(string value)
		{
		}

		/// <summary>
		/// Reports a change of the definition to the parent report.
		/// </summary>
		protected internal virtual void OnPropertyChanged()
		{
			ParentReport?.OnReportDefinitionChanged();
		}

		/// <summary>
		/// Creates a blank object of the same type.
		/// </summary>
		protected internal abstract ReportObject CreateSame();

		/// <summary>
		/// Copies the properties of another object, and its name when <paramref name="assignName"/> is true.
		/// </summary>
		public virtual void AssignFrom(ReportObject source, bool assignName)
		{
			if (assignName)
				_name = source._name;
			_tag = source._tag;
		}

		/// <summary>
		/// The property table the object is saved with.
		/// </summary>
		internal virtual IC1PropsTable GetPropsTable()
		{
			return null;
		}

		/// <summary>
		/// The property table used when the object is saved in a report definition; by default the object's own table.
		/// </summary>
		internal virtual IC1PropsTable GetFullPropsTable()
		{
			return GetPropsTable();
		}

		/// <summary>
		/// Reads the object from the older XML format.
		/// </summary>
		internal virtual void ReadLegacyXml(XmlNodeWrapperBase node)
		{
			_name = Legacy.Utils.ReadString(node, "Name", _name);
			_tag = Legacy.Utils.ReadTag(node, "Tag", _tag);
		}

		void IC1Serializable.Serialize(C1WriterBase writer)
		{
			GetFullPropsTable().Serialize(writer, this);
		}

		void IC1Serializable.Deserialize(C1ReaderBase reader)
		{
			GetFullPropsTable().Deserialize(reader, this);
		}

		void IC1Serializable.ReadProp(C1ReaderBase reader)
		{
		}

		/// <summary>
		/// Returns the name of the object.
		/// </summary>
		public override string ToString()
		{
			return _name ?? GetType().Name;
		}
	}
}
