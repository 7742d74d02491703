/*
 * Base for chart objects that carry a name. Setting Name goes through SetName, which lets an owner
 * that implements INamedObjectOwner check the old and new name before the field changes. Clone
 * builds a blank instance of the concrete type with CreateSame and fills it with AssignFrom. A
 * shared properties table writes the name only when it is not null or empty, and reads it straight
 * into the field, so reading skips the owner's name check.
 */
using C1.Win.Document;
using C1.Win.Document.Serialization;
using System.ComponentModel;

namespace C1.Win.FlexReport.FlexChart
{
	public abstract class ChartNamedObject : ChartObject, C1.Win.Document.INamedObject
	{
		private string _name;

		#region C1NamedObject

		/// <summary>
		/// The owner check runs before the assignment, so if CheckName throws, _name keeps its old
		/// value.
		/// </summary>
		protected virtual void SetName(string value)
		{
			INamedObjectOwner owner = this.Owner as INamedObjectOwner;
			if (owner != null)
				owner.CheckName(this, _name, value);

			_name = value;
		}

		public ChartNamedObject Clone()
		{
			// The concrete type of the copy comes from the subclass's CreateSame, and AssignFrom
			// then copies this object's state into it.
			ChartNamedObject copy = (ChartNamedObject)this.CreateSame();
			copy.AssignFrom(this);
			return copy;
		}

		#endregion

		#region Presentation Properties (browsable)

		[DefaultValue(null)]
		[C1Category("Design")]
		[C1Description("FlexChartNamedObject.Name", "Specifies the name of the object.")]
		[ParenthesizePropertyName(true)]
		[MergableProperty(false)]
		public string Name
		{
			get { return _name; }
			set
			{
				// Assigning the current name returns early, so the owner is not asked to check a
				// name that does not change.
				if (_name == value)
					return;

				SetName(value);
			}
		}

		#endregion

		#region ** serialization

		#region ** properties table

		static readonly NamedObjectPropsTable<ChartNamedObject> PropsTable = new NamedObjectPropsTable<ChartNamedObject>();
		internal class NamedObjectPropsTable<T> : C1PropsTable<T> where T : ChartNamedObject
		{
			// common
			public const string NameProp = "Name";

			public NamedObjectPropsTable()
			{
				// NamedObject properties
				RegisterProp(NameProp,
					delegate(C1WriterBase w, T o) { w.WriteIfNotNullOrEmpty(NameProp, o._name); },
					delegate(C1ReaderBase r, T o) { o._name = r.ReadString(); });
			}
		}

		#endregion ** end properties table


		#endregion ** end serialization
	}
}
