/*
 * Defines report parameters, the collection that holds them, and named values whose content can be
 * a script expression. Changes to a parameter's name, to the collection's contents or to a value
 * reach the owning report as a definition-changed call. Parameter changes go through
 * ReportParameterCollection.NotifyReportChanged, which a nesting suspend counter can silence. Each
 * ReportParameterValue hosts its own ScriptObjectValue, so script edits call back into
 * OnValueChanged and find the report through its collection's owner. Dependencies between
 * parameters are found by scanning the allowed-values binding and each value's and label's
 * expression for another parameter's name.
 */
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.Drawing.Design;


namespace C1.Win.FlexReport
{
	/// <summary>
	/// Defines the report parameter.
	/// </summary>
	public class ReportParameter : Parameter, IC1Serializable
	{
		#region Properties table

		/// <summary>
		/// One static table is shared by every ReportParameter; it registers only the
		/// AllowedValuesDefinition property, which Serialize and Deserialize below run through.
		/// </summary>
		static readonly PropsTable<ReportParameter> propsTable = new AllowedValuesPropsTable();

		class AllowedValuesPropsTable : PropsTable<ReportParameter>
		{
			private const string AllowedValuesDefinitionProp = "AllowedValuesDefinition";

			public AllowedValuesPropsTable()
			{
				// The reader is given the existing definition object as its target, so this relies
				// on the instance created in the constructor.
				RegisterProp(AllowedValuesDefinitionProp,
					(w, o) => w.WriteObject(AllowedValuesDefinitionProp, o.AllowedValuesDefinition, false, false, false),
					(r, o) => r.ReadObject(o.AllowedValuesDefinition, null)
					);
			}
		};

		#endregion Properties table

		// AllowedValuesDefinition.
		AllowedValuesDefinition allowedValuesDefinition;

		// DisplayText.
		string displayText;

		/// <summary>
		/// Creates an instance of the report parameter.
		/// </summary>
		public ReportParameter()
		{
			// The definition is created once with this parameter as its owner; the property has no
			// setter, so this instance stays for the parameter's lifetime.
			allowedValuesDefinition = new AllowedValuesDefinition(this);
		}

		#region Serialize

		/// <summary>
		/// Private ShouldSerialize and Reset methods follow the System.ComponentModel naming
		/// pattern that property descriptors find by name.
		/// </summary>
		private bool ShouldSerializeAllowedValuesDefinition()
		{
			return allowedValuesDefinition.ShouldSerialize();
		}

		/// <summary>
		/// Clears the content instead of replacing the object, so the owned instance is kept.
		/// </summary>
		private void ResetAllowedValuesDefinition()
		{
			allowedValuesDefinition.ResetContent();
		}

		#endregion Serialize

		#region Overriden members

		protected override IC1PropsTable GetPropsTable()
		{
			return propsTable;
		}

		/// <summary>
		/// A rename is passed on to the report as a definition change through OnPropertyChanged.
		/// </summary>
		protected override void SetName(string value)
		{
			base.SetName(value);
			this.OnPropertyChanged();
		}

		public BraneLia ParentReport
		{
			get
			{
				// Null when the document source is not a BraneLia.
				return this.DocumentSource as BraneLia;
			}
		}

		#endregion

		/// <summary>
		/// The base is not called; a parameter that is not in a ReportParameterCollection raises no
		/// notification.
		/// </summary>
		protected override void OnPropertyChanged()
		{
			if (this.Owner is ReportParameterCollection params_)
				params_.NotifyReportChanged();
		}

		/// <summary>
		/// Defines the list of available values of the report parameter.
		/// </summary>
		[C1Category("Behavior")]
		[C1Description("ReportParameter.AllowedValuesDefinition", "Specifies the list of available values of the report parameter .")]
		public AllowedValuesDefinition AllowedValuesDefinition
		{
			get { return this.allowedValuesDefinition; }
		}

		/// <summary>
		/// Gets the display text of the report parameter.
		/// </summary>
		public string DisplayText
		{
			get { return this.displayText; }
			// DisplayText is not in the props table and AssignFrom does not copy it.
			internal set { this.displayText = value; }
		}

		public override object CreateSame()
		{
			return new ReportParameter();
		}

		/// <summary>
		/// A source that is not a ReportParameter gets only the base copy; the allowed values are
		/// left unchanged.
		/// </summary>
		public override void AssignFrom(object source)
		{
			base.AssignFrom(source);

			var sourceTyped = source as ReportParameter;
			if (sourceTyped != null)
			{
				// AllowedValuesDefinition
				this.allowedValuesDefinition.AssignFrom(sourceTyped.allowedValuesDefinition);
			}
		}

		internal void Refresh()
		{
		}

		/// <summary>
		/// Invalidate drops each label's and value's cached result, parsed expression and error
		/// flag, so the next read parses and evaluates again.
		/// </summary>
		internal void InvalidateValues()
		{
			foreach (var v in this.allowedValuesDefinition.Values)
			{
				v.Label.Invalidate();
				v.Value.Invalidate();
			}
		}

		/// <summary>
		/// A label or value is checked only in expression mode; a constant never depends on a
		/// parameter.
		/// </summary>
		internal bool DependsOn(ReportParameter parameter) // Is the parameter name used in this parameter's scripts?
		{
			// Check AllowedValuesDefinition 
			if (this.allowedValuesDefinition.Binding.DependsOn(parameter))
				return true;

			foreach (var v in this.allowedValuesDefinition.Values)
			{
				if (v.Value.DependsOn(parameter))
					return true;
				if (v.Label.DependsOn(parameter))
					return true;
			}

			return false;
		}

		/// <summary>
		/// Returns the other parameters whose names this parameter's scripts use; for example, if
		/// its allowed values use =Country and the report holds Country and City, the result is
		/// [Country]. ParentReport must be set, because report.Parameters is read without a null
		/// check.
		/// </summary>
		internal List<ReportParameter> GetDependents()
		{
			var report = this.ParentReport;
			var paramList = new List<ReportParameter>();

			// The cast in foreach throws InvalidCastException if any item is a plain Parameter.
			foreach (ReportParameter p in report.Parameters)
			{
				if (p != this && this.DependsOn(p))
				{
					paramList.Add(p);
				}
			}

			return paramList;
		}

		void IC1Serializable.Serialize(C1WriterBase w)
		{
			propsTable.Serialize(w, this);
		}

		void IC1Serializable.Deserialize(C1ReaderBase r)
		{
			propsTable.Deserialize(r, this);
		}

		/// <summary>
		/// Empty because Deserialize reads through the props table.
		/// </summary>
		void IC1Serializable.ReadProp(C1ReaderBase r)
		{
		}

	} //end: class ReportParameter

	/// <summary>
	/// Represents collection of report parameter.
	/// </summary>
	public class ReportParameterCollection : ParameterCollection
	{
		/// <summary>
		/// Suspend and Resume calls nest: two Suspend calls need two Resume calls before
		/// notifications resume.
		/// </summary>
		private int suspendRefresh = 0;

		private bool IsSuspended
		{
			get
			{
				return suspendRefresh != 0;
			}
		}

		/// <summary>
		/// Notifies only while the counter is zero and the owner is a BraneLia.
		/// </summary>
		internal void NotifyReportChanged()
		{
			if (!this.IsSuspended)
			{
				var report = this.Report;

				if (report != null)
					report.OnReportDefinitionChanged();
			}
		}

		internal void Suspend() // On BeginInit
		{
			this.suspendRefresh++;
		}

		internal void Resume() // On EndInit
		{
			this.suspendRefresh--;
		}

		/// <summary>
		/// Clear runs ClearItems, which would notify, so it is wrapped in Suspend and Resume;
		/// Resume sends no notification afterwards.
		/// </summary>
		internal void ClearSilently()
		{
			this.Suspend();

			// Remove all report parameters
			this.Clear();

			this.Resume();
		}

		// ClearItems
		protected override void ClearItems()
		{
			// Each mutation override runs the base change first and then notifies, so the report
			// sees the updated list.
			base.ClearItems();
			this.NotifyReportChanged();
		}

		// InsertItem
		protected override void InsertItem(int index, Parameter item)
		{
			base.InsertItem(index, item);
			this.NotifyReportChanged();
		}

		// RemoveItem
		protected override void RemoveItem(int index)
		{
			base.RemoveItem(index);
			this.NotifyReportChanged();
		}

		// SetItem
		protected override void SetItem(int index, Parameter item)
		{
			base.SetItem(index, item);
			this.NotifyReportChanged();
		}

		/// <summary>
		/// Collection report 
		/// </summary>
		public BraneLia Report
		{
			get
			{
				return this.Owner as BraneLia;
			}
		}

		/// <summary>
		/// Gets report parameter collection item at specified position.
		/// </summary>
		public new ReportParameter this[int index]
		{
			get
			{
				// Throws InvalidCastException if the item at index is not a ReportParameter.
				return (ReportParameter)base[index];
			}
			set
			{
				base[index] = value;
			}
		}

		/// <summary>
		/// Gets report parameter collection item by the specified name.
		/// </summary>
		public new ReportParameter this[string name]
		{
			get
			{
				// The cast selects the base string indexer; calling this[name] here would recurse
				// into this property.
				return (ReportParameter)((ParameterCollection)this)[name];
			}
		}

	} //end: class ReportParameterCollection

	public class ReportParameterValue : NamedObject, IC1Serializable, IScriptOwner
	{
		#region Properties table

		/// Props names constants.
		private const string NameProp = "Name";
		private const string ValueProp = "Value";
		#endregion Properties table

		private ScriptObjectValue value;

		/// <summary>
		/// Creates an instance of the report parameter value.
		/// </summary>
		public ReportParameterValue()
		{
			// Hosting the value on this object sends script changes to NotifyChanged here and
			// takes the script context from the parent report.
			this.value = new ScriptObjectValue() { Host = this };
		}

		#region Serialize

		private bool ShouldSerializeValue()
		{
			return this.value.ShouldSerialize(null);
		}

		private void ResetValue()
		{
			this.value.Reset();
		}

		#endregion Serialize

		private void OnValueChanged()
		{
			// A value that is not in a collection with an owner changes without telling any
			// report.
			if (this.ParentReport != null)
				this.ParentReport.OnReportDefinitionChanged();
		}

		protected override void SetName(string value)
		{
			base.SetName(value);
			this.OnValueChanged();
		}

		public override object CreateSame()
		{
			return new ReportParameterValue();
		}

		public override void AssignFrom(object source)
		{
			var sourceTyped = source as ReportParameterValue;
			if (sourceTyped != null)
			{
				this.Name = sourceTyped.Name;
				this.value.AssignFrom(sourceTyped.value);
			}
		}

		/// <summary>
		/// Gets report to which object belongs.
		/// </summary>
		[Browsable(false)]
		public BraneLia ParentReport
		{
			// Follows value to its ReportParameterValues, then to that collection's owner, then to
			// the owner's Report; it is null if a link is missing.
			get { return (Owner != null && Owner.Owner != null) ? Owner.Owner.Report : null; }
		}

		/// <summary>
		/// Gets parent parameter value collection.
		/// </summary>
		[Browsable(false)]
		public ReportParameterValues Owner
		{
			get
			{
				return (ReportParameterValues)base.Owner;
			}
		}

		/// <summary>
		/// Gets or sets value of custom parameter.
		/// </summary>
		public ScriptObjectValue Value
		{
			get { return this.value; }
			set
			{
				// TryAssign throws ArgumentException on null, and ScriptValue does not override
				// Equals, so assigning the same instance is a no-op. Otherwise the content is
				// copied into the existing object and the argument itself is not kept.
				if (this.value.TryAssign(value))
				{
					this.OnValueChanged();
				}
			}
		}

		ScriptEngine.ReportScriptContextBase IScriptOwner.ScriptContext
		{
			get
			{
				// Null when the value has no parent report.
				return (this.ParentReport != null) ? this.ParentReport.ScopeStack : null;
			}
		}

		void IScriptOwner.NotifyChanged(object ScriptValue)
		{
			// On ScriptValue change, call:
			this.OnValueChanged();
		}

		void IC1Serializable.Serialize(C1WriterBase s)
		{
			// Name is written only when it is non-empty; Value is written only when it holds a
			// non-empty expression or a non-null constant.
			s.WriteIfNotNullOrEmpty(NameProp, base.Name);
			if (this.value.ShouldSerialize(null))
				s.WriteObject(ValueProp, this.value, false, false);

		}

		void IC1Serializable.Deserialize(C1ReaderBase r)
		{
			// No case handles other property names.
			while (r.ReadProp())
			{
				switch (r.PropName)
				{
					case NameProp:
						base.Name = r.ReadString();
						break;
					case ValueProp:
						r.ReadObject(this.value, null);
						break;
				}
			}
		}

		void IC1Serializable.ReadProp(C1ReaderBase r)
		{
		}

	}

	/// <summary>
	/// Represents collection of <see cref="ReportParameterValue"/> items.
	/// </summary>
	public class ReportParameterValues : ReportNamedCollection<ReportParameterValue>
	{
		/// <summary>
		/// Invalidate also drops the parsed expression and error flag, unlike Refresh below.
		/// </summary>
		internal void Deactivate()
		{
			foreach (var p in this)
				p.Value.Invalidate();
		}

		internal void Refresh()
		{
			// MarkStale only forces expression values to evaluate again; it keeps the parse unless
			// the expression depends on two-pass identifiers.
			foreach (var v in this)
				v.Value.MarkStale();
		}

		/// <summary>
		/// Gets the owner of the collection.
		/// </summary>
		[Browsable(false)]
		public IReportParameterValuesOwner Owner
		{
			// The setter is internal, so only this assembly attaches the collection to an owner.
			get { return (IReportParameterValuesOwner)base.Owner; }
			internal set { base.Owner = value; }
		}

		/// <summary>
		/// Gets the report to which the collection belongs.
		/// </summary>
		public override BraneLia Report
		{
			// Owner must be set; this reads Owner.Report without a null check.
			get { return this.Owner.Report; }
		}
	}
}
