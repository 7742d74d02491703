/*
 * Base for chart parts that are owned objects and are serialized through a properties table for
 * each type. Subclasses supply GetPropsTable and the Field they belong to, and Serialize and
 * Deserialize simply hand this object to that table. Change notification and ParentReport both go
 * up through Field and do nothing, or return null, when no field is set.
 */
using C1.Win.Document;
using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.FlexChart
{
    /// <exclude/>
	public abstract class ChartObject : OwnedObject, IC1Serializable
	{
		#region Descendant's interface

		internal abstract IC1PropsTable GetPropsTable();
		public abstract FlexChartFieldBase Field { get; }

		/// <summary>
		/// Notifies owner that object had changed.
		/// </summary>
		protected virtual void OnPropertyChanged()
		{
			FlexChartFieldBase owner = this.Field;
			if (owner != null)
				owner.OnPropertyChanged();
		}

		#endregion

		#region ** public properties

		/// <summary>
		/// Gets parent report.
		/// For internal use only.
		/// </summary>
		public BraneLia ParentReport
		{
			get
			{
				FlexChartFieldBase owner = this.Field;
				if (owner != null)
					return owner.ParentReport;
				return null;
			}
		}

		#endregion

		#region Serialization

		void IC1Serializable.Deserialize(C1ReaderBase reader)
		{
			this.GetPropsTable().Deserialize(reader, this);
		}

		/// <summary>
		/// Per-property reads are not handled here; Deserialize hands all reading to the properties
		/// table.
		/// </summary>
		void IC1Serializable.ReadProp(C1.Win.Document.Serialization.C1ReaderBase reader)
		{
		}

		void IC1Serializable.Serialize(C1WriterBase writer)
		{
            this.GetPropsTable().Serialize(writer, this);
		}

		#endregion
	}
}
