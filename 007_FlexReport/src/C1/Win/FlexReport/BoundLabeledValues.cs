using System;
using System.Collections.Generic;
using C1.Win.Document;
using C1.Win.Document.Serialization;
using C1.Win.FlexReport.ScriptEngine;

namespace C1.Win.FlexReport
{
    /// <summary>
    /// Represents a pair of expressions that get a value and a label for labeled pairs used in 
    /// parameter allowed values and suggested values.
    /// </summary>
	public class BoundLabeledValues : IC1Serializable
	{
		/// <summary>
		/// Initializes a new empty instance of the <see cref="BoundLabeledValues"/> class.
		/// </summary>
        internal BoundLabeledValues(AllowedValuesDefinition owner)
        {
            _owner = owner;
        }

        internal bool ShouldSerialize()
        {
			// The binding is written only if at least one of its three strings is non-empty.
			return !(string.IsNullOrEmpty(_source) && string.IsNullOrEmpty(_value) && string.IsNullOrEmpty(_label));
        }

        internal void Reset()
        {
			_source = _value = _label = null;
        }

		internal void NotifyChanged()
		{
			BraneLia report = this.ParentReport;
			if (report != null)
				report.OnReportDefinitionChanged();
		}

    	/// <summary>
    	/// The check returns false unless the binding is complete, meaning a source, a value
    	/// expression and a label expression are all set and the named data source exists.
    	/// Otherwise it checks the data source first and then the identifiers in both expressions.
    	/// </summary>
    	internal bool ReferencesParameter(ReportParameter parameter)
        {
            if (string.IsNullOrEmpty(_source))
                return false;
            if (string.IsNullOrEmpty(_value) || string.IsNullOrEmpty(_label))
                return false;
            DataSource dataSource = this.DataSource;
            if (dataSource == null)
                return false;
            if (dataSource.IsParameterReferenced(parameter))
                return true;
            return StringParser.ContainsIdent(_value, parameter.Name)
                || StringParser.ContainsIdent(_label, parameter.Name);
        }

        /// <summary>
        /// Copies the properties of a <see cref="BoundLabeledValues"/> 
        /// to this instance.
        /// </summary>
        /// <param name="source">Source <see cref="BoundLabeledValues"/> object.</param>
        public void AssignFrom(BoundLabeledValues source)
        {
            // A plain copy of the three strings; the owner is left unchanged and no change
            // notification is raised.
            _source = source._source;
            _value = source._value;
            _label = source._label;
        }

        /// <summary>
        /// Gets the allowed values definition who owns this bounded collection.
        /// </summary>
        public AllowedValuesDefinition Owner { get { return _owner; } }

        /// <summary>
        /// Gets the parameter which owns this bounded collection.
        /// </summary>
        public ReportParameter Parameter { get { return _owner.Owner; } }

        /// <summary>
        /// Gets the report which owns this collection.
        /// </summary>
        public BraneLia ParentReport { get { return Parameter != null ? Parameter.ParentReport : null; } }

		/// <summary>
		/// Gets a <see cref="DataSource"/> used to bind labeled values to.
		/// </summary>
        public DataSource DataSource 
		{ 
			get 
			{ 
				// The data source is looked up by name on every access, so renaming or removing
				// the data source breaks the link silently and this property returns null.
				return string.IsNullOrEmpty(_source) || ParentReport == null ? null : ParentReport.DataSources.FindByName(_source);
			}
		}

		/// <summary>
		/// True when the value or label expression mentions the parameter's name.
		/// </summary>
		internal bool DependsOn(ReportParameter parameter)
		{
			return StringParser.ContainsIdent(ValueExpression, parameter.Name)
				|| StringParser.ContainsIdent(LabelExpression, parameter.Name);
		}

		/// <summary>
		/// Gets or sets the name of the data source used to bind report parameter's labeled values.
		/// </summary>
		public string DataSourceName
        {
            get { return _source; }
            // Setting the same string again raises no change notification.
            set { if (_source != value) { _source = value; NotifyChanged(); } }
        }
        
		/// <summary>
		/// Gets or sets the expression used to obtain values from data source to bind to report parameter labeled values.
		/// </summary>
		public string ValueExpression
        {
            get { return _value; }
            set { if (_value != value) { _value = value; NotifyChanged(); } }
        }

		/// <summary>
		/// Gets or sets the expression used to obtain labels from data source to bind to report parameter labeled values.
		/// </summary>
		public string LabelExpression
        {
            get { return _label; }
            set { if (_label != value) { _label = value; NotifyChanged(); } }
        }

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
        #endregion
        #region ** members
        private AllowedValuesDefinition _owner;
		private string _source;
		private string _value;
		private string _label;  
        #endregion

        static readonly BoundLabeledValuesProps _props = new BoundLabeledValuesProps();

		#region ** Serialization

        class BoundLabeledValuesProps : C1PropsTable<BoundLabeledValues>
    	{
    		#region Property names
            private const string DataSourceName = "DataSourceName";
            private const string ValueExpression = "ValueExpression";
            private const string LabelExpression = "LabelExpression";
    		#endregion

    		public BoundLabeledValuesProps()
    		{
    			RegisterProp(DataSourceName,
    				(w, o) => w.WriteIfNotNullOrEmpty(DataSourceName, o._source), 
					(r, o) => o._source = r.ReadString());
    			RegisterProp(ValueExpression,
    				(w, o) => w.WriteString(ValueExpression, o._value),
    				(r, o) => o._value = r.ReadString());
    			RegisterProp(LabelExpression,
    				(w, o) => w.WriteString(LabelExpression, o._label),
    				(r, o) => o._label = r.ReadString());
    		}
        }
		#endregion
	}

    /// <summary>
    /// Represents a definition of allowed values for parameter.
    /// </summary>
	public class AllowedValuesDefinition : IC1Serializable
	{
		#region ** construction
		/// <summary>
		/// Initializes a new instance of the <see cref="AllowedValuesDefinition"/> class.
		/// </summary>
        internal AllowedValuesDefinition(ReportParameter owner)
        {
            _owner = owner;
    		this.Binding = new BoundLabeledValues(this);
    		this.Values = new ReportLabeledValues(this);
        }
		#endregion

		#region ** implementation
        internal bool ShouldSerialize()
        {
            // The definition is written only if the binding has content or there is at least one
            // static value.
            return Binding.ShouldSerialize() || Values.Count > 0;
        }

    	internal void ResetContent()
    	{
    		this.Binding.Reset();
			this.Values.Clear();
    	}

		// this method validates a value evaluated from the items list or expression, according to the special rules.
    	private static bool IsValid(ReportParameter parameter, object value)
    	{
			// Multi-value parameters accept every value here.
			if (parameter.MultiValue)
				return true;
			// An empty value is accepted only when the parameter is nullable.
			if (C1.Win.Document.Utils.IsEmpty(value))
				return parameter.Nullable;
            // Check for zero-length string specifically, as this is the only case when IsEmpty returns false,
            // but the value can still not be valid.
            if (parameter.DataType == ParameterType.String && !parameter.AllowBlank && string.IsNullOrEmpty(parameter.ParentReport.ScopeStack.ValueToString(value)))
    			return false;
            return true;
    	}
        
		/// <summary>
		/// Static values take precedence. When Values holds any item, the binding is ignored even
		/// if it is complete. The method returns null when there are no static values and the
		/// binding is incomplete, and an empty array when the bound data source has no rows.
		/// </summary>
		internal IList<LabeledValue> GetLabeledValues()
		{
			ReportParameter p = this.Owner;
			if (Values.Count > 0)	// static values
			{
				List<LabeledValue> coll = new List<LabeledValue>();
				for (int i = 0; i < Values.Count; i++)
				{
					ReportLabeledValue item = Values[i];
					// update script
					item.Value.Evaluate();
					object value = item.Value.Value;
					if (!IsValid(p, value))
						continue;

					item.Label.Evaluate();
					coll.Add(new LabeledValue(value, item.Label.Value));
				}
				return coll;
			}
			// bound pairs
			DataSource ds = this.Binding.DataSource;
			if (ds == null || string.IsNullOrEmpty(this.Binding.ValueExpression) || string.IsNullOrEmpty(this.Binding.LabelExpression))
				return null;
			// The data source is opened here and always closed in the outer finally, including on
			// the early return for an empty source.
			ds.Open(null);
			try
			{
				DataHandler dh = ds.DataHandler;
				dh.MoveFirst();
				if (dh.EOF())
					return new LabeledValue[] {};
				// set scope
				ScriptExecutor context = Owner.ParentReport.ScopeStack;
                context.PushDataScope(new HandlerDataScope(dh, ds, ds.Name));
				try
				{
					// Both expressions are parsed once before the loop and then evaluated for each
					// row.
					ExpressionInfo valueInfo = context.Parse(this.Binding.ValueExpression);
					ExpressionInfo labelInfo = context.Parse(this.Binding.LabelExpression);
					List<LabeledValue> coll = new List<LabeledValue>();
					while (!dh.EOF())
					{
						// check value
						object value;
						context.Evaluate(valueInfo.Expression, null, out value);
						// Rows whose value fails IsValid are skipped, and their label is never
						// evaluated.
						if (IsValid(p, value))
						{
							object label;
							context.Evaluate(labelInfo.Expression, null, out label);
							coll.Add(new LabeledValue(value, context.ValueToString(label)));
						}
						dh.MoveNext();
					}
					return coll;
				}
				finally
				{
					context.PopDataScope();
				}
			}
			finally
			{
				ds.Close();
			}
		}
		#endregion

		#region ** Object model

    	/// <summary>
    	/// Copies the properties of a <see cref="AllowedValuesDefinition"/> 
    	/// to this instance.
    	/// </summary>
    	/// <param name="source">Source <see cref="AllowedValuesDefinition"/> object.</param>
    	public void AssignFrom(AllowedValuesDefinition source)
    	{
    		this.Binding.AssignFrom(source.Binding);
			// The static values are copied through the collection's own AssignFrom.
			this.Values.AssignFrom(source.Values);
    	}

		/// <summary>
		/// Gets the report parameter who owns this definition.
		/// </summary>
		public ReportParameter Owner { get { return _owner; } }
		
		/// <summary>
		/// Gets a value indicating whether the definition has neither static values
		/// nor a complete binding.
		/// </summary>
		public bool Empty
		{
			get 
			{
				// The definition counts as empty when it has no static values and its binding
				// cannot produce pairs, because the data source was not found or one of the
				// expressions is empty.
				return Values.Count <= 0 && (Binding.DataSource == null
					|| string.IsNullOrEmpty(Binding.LabelExpression)
					|| string.IsNullOrEmpty(Binding.ValueExpression));
			}
		}

		/// <summary>
		/// Gets a bound pairs collection.
		/// </summary>
		public BoundLabeledValues Binding { get; private set; }

		/// <summary>
		/// Gets a static collection of items.
		/// </summary>
		public ReportLabeledValues Values { get; private set; }

		#endregion

		#region ** members
        ReportParameter _owner;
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
		#endregion


		#region ** Serialization

		static readonly AllowedValuesDefinitionProps _props = new AllowedValuesDefinitionProps();

		private class AllowedValuesDefinitionProps : C1PropsTable<AllowedValuesDefinition>
		{
			#region Property names
			private const string Binding = "Binding";
			private const string Values = "Values";
			#endregion

			public AllowedValuesDefinitionProps()
			{
				RegisterProp(Binding,
					(w, o) => { if (o.Binding.ShouldSerialize()) w.WriteObject(Binding, o.Binding, false, false); }, 
					(r, o) => r.ReadObject(o.Binding));
				RegisterProp(Values,
					(w, o) => w.WriteCollection(Values, o.Values, false, false, false, true), 
					(r, o) => r.ReadCollection(o.Values));
			}
		}
		#endregion
	}
}
