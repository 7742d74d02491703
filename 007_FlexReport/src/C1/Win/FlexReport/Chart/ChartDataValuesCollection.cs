using System;

namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Represents a collection of series data values.
    /// </summary>
    public class ChartDataValuesCollection : ChartObjectCollection<ChartDataValue>
    {
        /// <summary>
        /// The cast throws if value is not a ChartDataValue.
        /// </summary>
        internal override void AddUntyped(object value)
        {
            ChartDataValue dvl = (ChartDataValue)value;
            InternalAdd(dvl);
        }

        internal override void InsertItem(int i, ChartDataValue value)
        {
            // A value may belong to only one collection at a time, so it has to be removed from
            // its old owner before it is added here.
            if (value.OwnerCollection != null)
                throw new ArgumentException(string.Format(Strings.ChartFieldExceptionItemNotBelong, "DataValue"));
            base.InsertItem(i, value);
            // The owner is set only after the base insert succeeds, so a failed insert leaves the
            // value unowned.
            value.OwnerCollection = this;
        }

        internal override void RemoveItem(int i, ChartDataValue value)
        {
            base.RemoveItem(i, value);
            value.OwnerCollection = null;
        }

        internal override void ClearItems()
        {
            base.ClearItems();
            // Clears owners by walking this collection after base.ClearItems has run. It reaches
            // the items only if the base still enumerates them at that point; otherwise they keep
            // a stale owner and adding them elsewhere will throw.
            foreach (ChartDataValue item in this) item.OwnerCollection = null;
        }

        /// <summary>
        /// Adds a ChartDataValue object to the end of this collection.
        /// </summary>
        public void Add(ChartDataValue dataValue)
        {
            InternalAdd(dataValue);
        }

        /// <summary>
        /// Adds a new ChartDataValue object with the specified value expression to the end of this collection.
        /// </summary>
        public ChartDataValue AddNewValue(string valueExpression)
        {
            ChartDataValue dv = new ChartDataValue();
            dv.ValueExpression = valueExpression;
            Add(dv);

            return dv;
        }

        /// <summary>
        /// Adds a new ChartDataValue object to the end of this collection.
        /// </summary>
        public ChartDataValue AddNewValue()
        {
            ChartDataValue dv = new ChartDataValue();
            Add(dv);

            return dv;
        }

        /// <summary>
        /// Removes the data value at the specified index
        /// </summary>
        public void RemoveAt(int index)
        {
            InternalRemoveAt(index);
        }

        /// <summary>
        /// Removes the first occurrence of a specific ChartDataValue object from the collection.
        /// </summary>
        public void Remove(ChartDataValue dataValue)
        {
            int index = IndexOf(dataValue);
            // An item that is not in the collection is ignored rather than treated as an error.
            if (index >= 0) RemoveAt(index);
        }

        /// <summary>
        /// Removes all data values from the collection.
        /// </summary>
        public void Clear()
        {
            InternalClear();
        }
    }
}
