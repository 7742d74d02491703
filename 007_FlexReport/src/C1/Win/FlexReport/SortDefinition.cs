/*
 * Describes one sort key of a data source as a script-valued expression and a script-valued
 * direction, both hosted by the SortDefinition so their changes come back through
 * IScriptOwner.NotifyChanged. A DataSource owns the SortDefinitionCollection, and the ParentReport
 * properties walk from definition to collection to DataSource to reach the report. The report is
 * told through OnReportDefinitionChanged of each assignment that actually changes a value.
 * Serialization goes through a static props table that writes a value only when ShouldSerialize
 * allows it.
 */
using System;
using C1.Win.Document;
using System.ComponentModel;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.ScriptEngine;

namespace C1.Win.FlexReport
{
	/// <summary>
	/// Object describing sort order.
	/// </summary>
	public class SortDefinition : IOwnedObject, ICloneableObject, IC1Serializable, IScriptOwner
	{
		/// <summary>
		/// Passed to ShouldSerialize so that the direction is left out of the output when it still
		/// matches this default.
		/// </summary>
		internal const SortDirection DefaultDirection = SortDirection.Ascending;

		SortDefinitionCollection _owner;
		ScriptStringValue _expression;
		ScriptEnumValue<SortDirection> _direction;

		/// <summary>
		/// Constructs the <see cref="SortDefinition"/>.
		/// </summary>
		public SortDefinition()
		{
			// Setting Host to this gives the script values a route to this object's ScriptContext
			// and NotifyChanged.
			_expression = new ScriptStringValue() { Host = this };
			_direction = new ScriptEnumValue<SortDirection>() { Host = this, Value = SortDirection.Ascending };
		}

		/// <summary>
		/// Constructs the <see cref="SortDefinition"/> with a specified source and sorting direction.
		/// </summary>
		/// <param name="expression">The BraneLia script expression to sort by.</param>
		/// <param name="direction">The <see cref="SortDirection"/> to sort in.</param>
		public SortDefinition(string expression, SortDirection direction) : this()
		{
			// Runs after the parameterless constructor, so both value objects already exist.
			_expression.Value = expression;
			_direction.Value = direction;
		}

		/// <summary>
		/// Does nothing while the definition is detached, because ParentReport is null until a
		/// collection owning it is tied to a report.
		/// </summary>
		void OnPovertyChanged()
		{
			var rpt = ParentReport;
			if (rpt != null)
				rpt.OnReportDefinitionChanged();
		}

		internal void Refresh()
		{
			_expression.MarkStale();
			_direction.MarkStale();
		}

		internal void Reset()
		{
			// Invalidates both values before marking them stale, which Refresh does not do.
			_expression.Invalidate();
			_direction.Invalidate();
			_expression.MarkStale();
			_direction.MarkStale();
		}

		/// <summary>
		/// Assign from another object.
		/// </summary>
		public void AssignFrom(SortDefinition source)
		{
			_expression.AssignFrom(source._expression);
			_direction.AssignFrom(source._direction);
		}

		/// <summary>
		/// Parent report to the object graph root.
		/// </summary>
		[Browsable(false)]
		public BraneLia ParentReport
		{
			get
			{
				if (Owner != null)
					return Owner.Report;
				else
					return null;
			}
		}

		/// <summary>
		/// <see cref="SortDefinitionCollection"/> containing the definition.
		/// </summary>
		[Browsable(false)]
		public SortDefinitionCollection Owner
		{
			get
			{
				return _owner;
			}
		}

		/// <summary>
		/// Source field, summary or script.
		/// </summary>
		public ScriptStringValue Expression
		{
			get
			{
				return _expression;
			}
			set
			{
				// Notifies only when TryAssign reports a change, so assigning an equal value
				// raises nothing.
				if (_expression.TryAssign(value))
				{
					OnPovertyChanged();
				}
			}
		}

		/// <summary>
		/// Sorting direction.
		/// </summary>
		public ScriptEnumValue<SortDirection> Direction
		{
			get
			{
				return _direction;
			}
			set
			{
				if (_direction.TryAssign(value))
				{
					OnPovertyChanged();
				}
			}
		}

		#region interfaces

		/// <summary>
		/// The owning collection sets this through the interface, and the cast throws
		/// InvalidCastException for any other owner type.
		/// </summary>
		object IOwnedObject.Owner { get { return _owner; } set { _owner = (SortDefinitionCollection)value; } }
		/// <summary>
		/// Cloning creates a blank definition and then copies both values with AssignFrom.
		/// </summary>
		object ICloneableObject.CreateSame() { return new SortDefinition(); }
		void ICloneableObject.AssignFrom(object source) { AssignFrom((SortDefinition)source); }

		#region serialization

		private static readonly SortDefinitionPropsTable _pt = new SortDefinitionPropsTable();

		private class SortDefinitionPropsTable : C1PropsTable<SortDefinition>
		{
			private const string _expressionProp = "Expression";
			private const string _directionProp = "Direction";

			public SortDefinitionPropsTable()
			{
				// The expression is checked against a null default, while the direction below uses
				// DefaultDirection.
				RegisterProp(_expressionProp,
					delegate(C1WriterBase w, SortDefinition o){if(o._expression.ShouldSerialize(null)) w.WriteObject(_expressionProp,o._expression);},
					delegate(C1ReaderBase r, SortDefinition o){r.ReadObject(o._expression);});
				RegisterProp(_directionProp,
					delegate(C1WriterBase w, SortDefinition o){if(o._direction.ShouldSerialize(DefaultDirection)) w.WriteObject(_directionProp,o._direction);},
					delegate(C1ReaderBase r, SortDefinition o){r.ReadObject(o._direction);});
			}
		}

		void IC1Serializable.Serialize(C1WriterBase writer)
		{
			_pt.Serialize(writer, this);
		}

		void IC1Serializable.Deserialize(C1ReaderBase reader)
		{
			_pt.Deserialize(reader, this);
		}

		void IC1Serializable.ReadProp(C1ReaderBase reader)
		{
		}

		#endregion

		C1.Win.FlexReport.ScriptEngine.ReportScriptContextBase IScriptOwner.ScriptContext
		{
			// Script values evaluate in the report's ScopeStack, so this requires an owner chain
			// that reaches a report.
			get { return ParentReport.ScopeStack; }
		}

		void IScriptOwner.NotifyChanged(object val)
		{
			OnPovertyChanged();
		}

		#endregion
	}

	/// <summary>
	/// SortDefinition collection.
	/// </summary>
	public class SortDefinitionCollection : ReportOwnedCollection<SortDefinition>
	{
		internal SortDefinitionCollection(DataSource owner)
		{
			((IOwnedObject)this).Owner = owner;
		}

		/// <summary>
		/// False for an empty collection; each expression is cast to string, so only non-empty text
		/// counts.
		/// </summary>
		internal bool HasExpressions()
		{
			foreach (SortDefinition d in this)
			{
				if (!string.IsNullOrEmpty((string)d.Expression))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Parent data source section.
		/// </summary>
		public DataSource Owner { get { return (DataSource)((IOwnedObject)this).Owner; } }

		/// <summary>
		/// Parent report to the object graph root.
		/// </summary>
		public override BraneLia Report
		{
			// Two hops, collection to DataSource and then DataSource to report; either link
			// missing gives null.
			get
			{
				if (Owner != null)
					return Owner.ParentReport;
				else
					return null;
			}
		}
	}
}
