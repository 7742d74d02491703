/*
 * Holds one series data value as a name and a value expression. Each setter raises a
 * property-change notification only when it receives a different string. ChartDataValuesCollection
 * links each instance back to itself through OwnerCollection. A shared static property table reads
 * and writes both strings under the same keys the setters report.
 */
using System.ComponentModel;

using C1.Win.Document.Serialization;

namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Represents a series data value.
    /// </summary>
    public class ChartDataValue : ChartObject
    {
        #region ** fields
        /// <summary>
        /// ChartDataValuesCollection.InsertItem throws if this is already set and then sets it, and
        /// RemoveItem resets it to null, so a value sits in at most one collection.
        /// </summary>
        private ChartDataValuesCollection _parent;
        private string _name = "";
        private string _expression = "";        // Value expression
        /// <summary>
        /// These keys serve both as persistence names and as the names passed to OnPropertyChanged,
        /// so renaming one changes both.
        /// </summary>
        private const string PropName = "Name";
        private const string PropValueExpression = "ValueExpression";
        private const string DefaultName = "";
        private const string DefaultValueExpression = "";
        #endregion // ** fields

        #region ** properties
        internal ChartDataValuesCollection OwnerCollection
        {
            get { return this._parent; }
            set { this._parent = value; }
        }

        /// <summary>
        /// Gets or sets the name of the data value.
        /// </summary>
        [DefaultValue("")]
        [C1Description("ChartDataValue.Name", "The name of the data value.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public string Name
        {
            get { return this._name; }
            set
            {
                if (this._name == value)
                {
                    return;
                }
                this._name = value;
                OnPropertyChanged(PropName);
            }
        }

        /// <summary>
        /// Gets or sets the expression of the data value.
        /// </summary>
        [DefaultValue("")]
        [C1Description("ChartDataValue.ValueExpression", "The expression of the data value.")]
        [NotifyParentProperty(true)]
        [RefreshProperties(RefreshProperties.All)]
        public string ValueExpression
        {
            get { return this._expression; }
            set
            {
                if (this._expression == value)
                {
                    return;
                }
                this._expression = value;
                OnPropertyChanged(PropValueExpression);
            }
        }
        #endregion // ** properties

        #region ** overrides

        internal override bool IsDefault
        {
            // The value is default only when the base part is default and both strings equal their
            // empty defaults; a name of "A" alone makes it non-default.
            get { return base.IsDefault && this._name == DefaultName && this._expression == DefaultValueExpression; }
        }
        #endregion // ** overrides

        #region ** methods
        /// <summary>
        /// Copies all object properties from another object.
        /// </summary>
        public override void AssignFrom(ChartObject source)
        {
            // Base state is copied first; if source is not a ChartDataValue, the cast yields null
            // and only that base part is copied.
            base.AssignFrom(source);
            ChartDataValue cs = source as ChartDataValue;
            if (cs == null)
                return;

            // Fields are assigned directly, skipping the setters, so copying raises no
            // OnPropertyChanged.
            this._name = cs._name;
            this._expression = cs._expression;
        }
        #endregion // ** methods

        #region ** persistence
        /// <summary>
        /// One static table serves every instance, and each reader assigns the field directly, so
        /// loading raises no change notification.
        /// </summary>
        private static readonly IC1PropsTable _props = new DataValuePropsTable();

        private class DataValuePropsTable : C1PropsTable<ChartDataValue>
        {
            public DataValuePropsTable()
            {
                RegisterProp(PropName, 
                    (w, o) => w.WriteIfNotNullOrEmpty(PropName, o._name), 
                    (r, o) => o._name = r.ReadString());
                RegisterProp(PropValueExpression,
                    (w, o) => w.WriteIfNotNullOrEmpty(PropValueExpression, o._expression), 
                    (r, o) => o._expression = r.ReadString());
            }
        }

        internal override IC1PropsTable GetPropsTable() { return _props; }
        #endregion // ** persistence
    }
}
