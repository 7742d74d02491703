using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.ScriptEngine;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// <para>
    /// Represents a report labeled value. A labeled value consists of two parts: a value converted to string 
    /// and a value, which can be of any type and is supported by the report parameter's
	/// <see cref="ReportParameter.MetaType"/>.
    /// </para>
    /// <para>
    /// Labeled values are stored in the report parameter's
    /// <see cref="AllowedValuesDefinition.Values"/> collection.
    /// </para>
    /// </summary>
    public class ReportLabeledValue : IOwnedObject, ICloneableObject, IC1Serializable, IScriptOwner
    {
		#region ** construction
		/// <summary>
		/// Initializes a new empty instance of the <see cref="ReportLabeledValue"/> class.
		/// </summary>
        public ReportLabeledValue()
		{
    		// Both script values are created at once and given this object as owner, so their
    		// changes are routed back through IScriptOwner.OnChanged.
    		_value = new ScriptObjectValue();
            _value.Host = this;
    		_label = new ScriptStringValue();
            _label.Host = this;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ReportLabeledValue"/> class with the specified values.
		/// </summary>
		/// <param name="value">Actual value of the labeled value.</param>
		/// <param name="label">Label of the labeled value, presentation visible to the user.</param>
		public ReportLabeledValue(object value, string label) : this()
		{
			_value.Value = value;
			_label.Value = label;
		}
        #endregion

		#region ** implementation
		internal void NotifyChanged()
		{
			BraneLia report = this.ParentReport;
			if (report != null)
				report.OnReportDefinitionChanged();
		}

        /// <summary>
        /// Copies the properties of a <see cref="ReportLabeledValue"/> to this instance.
        /// </summary>
        /// <param name="source">Source object to copy the properties from.</param>
        public void AssignFrom(ReportLabeledValue source)
        {
    		// Only the value and label are copied; the owner is left unchanged.
    		_value.AssignFrom(source._value);
    		_label.AssignFrom(source._label);
        }
		#endregion

		#region ** properties

		/// <summary>
		/// Gets a collection which owns this object.
		/// </summary>
    	public ReportLabeledValues Owner 
		{
			get { return _owner; }
		}

		/// <summary>
		/// Gets a report parameter who owns this collection.
		/// </summary>
    	public ReportParameter Parameter 
		{
			// This throws NullReferenceException if the labeled value is not yet in a collection,
			// unlike ParentReport, which returns null in that case.
			get { return _owner.Owner.Owner; }
		}

		/// <summary>
		/// Gets a report which owns this instance.
		/// </summary>
		/// <value></value>
		/// <returns> A report which owns this instance.</returns>
    	public BraneLia ParentReport 
		{
			get 
			{ 
				return _owner != null ? _owner.Report : null; 
			}
		}

		/// <summary>
		/// Actual value of the labeled value.
		/// </summary>
		public ScriptObjectValue Value
		{
			get { return _value; }
			set 
			{
				// The report is notified only when Update reports a change, so assigning an
				// unchanged value raises no notification.
				if (_value.TryAssign(value))
					NotifyChanged();
			}
		}

		/// <summary>
		/// Label of the labeled value, presentation visible to the user.
		/// </summary>
		public ScriptStringValue Label
		{
			get { return _label; }
			set 
			{
				if (_label.TryAssign(value))
					NotifyChanged();
			}
		}
        #endregion

        #region IOwnedObject Members and ICloneableObject Members

		ReportLabeledValues _owner;

		object IOwnedObject.Owner
		{
			get { return _owner; }
			// The cast requires the owner to be a ReportLabeledValues; any other type throws
			// InvalidCastException.
			set { _owner = (ReportLabeledValues)value; }
		}
    
        object ICloneableObject.CreateSame()
        {
            return new ReportLabeledValue();
        }

        void ICloneableObject.AssignFrom(object source)
        {
            this.AssignFrom((ReportLabeledValue)source);
        }
        #endregion

        #region IC1Serializable Members
		void IC1Serializable.Serialize(C1WriterBase writer)
        {
            _props.Serialize(writer, this);
        }

		void IC1Serializable.Deserialize(C1ReaderBase reader)
        {
            _props.Deserialize(reader, this);
        }

        void IC1Serializable.ReadProp(C1ReaderBase reader)
        {
        }

        #region IScriptOwner Members

        ReportScriptContextBase IScriptOwner.ScriptContext
        {
            // Scripts are evaluated in the report's scope stack; without a report there is no
            // context.
            get { return ParentReport != null ? ParentReport.ScopeStack : null; }
        }

        void IScriptOwner.NotifyChanged(object sender)
        {
            NotifyChanged();
        }

        #endregion

        #endregion

        #region ** members
        private ScriptObjectValue _value; 
		private ScriptStringValue _label;
		/// <summary>
		/// One static property table is shared by all instances; it holds only the read and write
		/// delegates, no per-instance state.
		/// </summary>
		static LabeledValueProps _props = new LabeledValueProps();
        #endregion

        // ** Serialization
		class LabeledValueProps : C1PropsTable<ReportLabeledValue>
    	{
    		#region Property names
            private const string Value = "Value";
            private const string Label = "Label";
    		#endregion

    		public LabeledValueProps()
    		{
    			RegisterProp(Value,
    				(w, o) => w.WriteObject(Value, o._value, false, false),
    				(r, o) => r.ReadObject(o._value));
    			RegisterProp(Label,
    				(w, o) => w.WriteObject(Label, o._label, false, false),
    				(r, o) => r.ReadObject(o._label));
    		}
        }
    }

	/// <summary>
	/// Represents a collection of report labeled values. It is owned by the report parameter's
	/// <see cref="AllowedValuesDefinition"/>.
	/// </summary>
    public class ReportLabeledValues : ReportOwnedCollection<ReportLabeledValue>
    {
		#region ** construction
		internal ReportLabeledValues(AllowedValuesDefinition owner)
        {
    		((IOwnedObject)this).Owner = owner;
        }
		#endregion

        #region ReportOwnedCollection<ReportLabeledValue> Members

        /// <summary>
        /// Gets an allowed values definition who owns this collection.
        /// </summary>
        public new AllowedValuesDefinition Owner
        {
            get { return (AllowedValuesDefinition)base.Owner; }
        }

		/// <summary>
		/// Gets a report which owns this collection.
		/// </summary>
		public override BraneLia Report
		{
			// This returns null until the collection's owner chain is set.
			get { return Owner != null ? Owner.Owner.ParentReport : null; }	// will be null if not assigned yet
		}

		#endregion
	}
}
