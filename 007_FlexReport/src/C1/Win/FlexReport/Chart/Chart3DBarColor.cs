/*
 * Holds one color entry for 3D chart bars: a color plus the row and column it is keyed to. Each
 * value is a plain field whose setter raises a property change only when the value actually
 * differs. The designer attributes and the private ShouldSerializeColor/ResetColor pair let a
 * property grid show and reset the color, while IsDefault and the shared props table decide what
 * is persisted. AssignFrom and the table's readers write the fields directly, so copying or
 * loading raises no change notifications.
 */
namespace C1.Win.FlexReport.Chart
{
    /// <summary>
    /// Hold the color property for 3D Chart series.
    /// </summary>
    public class Chart3DBarColor : ChartObject
    {
        #region Properties

        /// <summary>
        /// Internal link to a colors collection, set and read from outside this class; it takes no
        /// part in IsDefault, AssignFrom or serialization.
        /// </summary>
        private Chart3DBarColorsCollection colors;
        internal Chart3DBarColorsCollection Colors
        {
            get { return colors; }

            set { colors = value; }
        }

        /// <summary>
        /// Starts at defaultColor (Transparent); that static readonly field is initialized before
        /// any instance is built, even though it is declared further down.
        /// </summary>
        private System.Drawing.Color color = defaultColor;

        /// <summary>
        /// Gets or sets a color.
        /// </summary>
        [
        C1Description("Chart3DBarColor.Color", "The bar color."),
        System.ComponentModel.NotifyParentPropertyAttribute(true),
        System.ComponentModel.RefreshPropertiesAttribute(System.ComponentModel.RefreshProperties.All)
        ]
        public System.Drawing.Color Color
        {
            get { return color; }
            set
            {
                // Uses C1Colors.AreColorsEqual instead of ==, since System.Drawing.Color's == also
                // compares how a color was named; an equal value returns early without raising a
                // change.
                if (C1.Win.Interop.C1Colors.AreColorsEqual(color, value))
                    return;
                color = value;
                OnPropertyChanged(colorProp);
            }
        }
        /// <summary>
        /// Found by name through the designer's ShouldSerialize convention and also used by
        /// IsDefault; true whenever the color differs from Transparent.
        /// </summary>
        private bool ShouldSerializeColor()
        {
            return !C1.Win.Interop.C1Colors.AreColorsEqual(color, defaultColor);
        }
        /// <summary>
        /// Goes through the Color setter, so resetting a non-default color raises the Color change
        /// event.
        /// </summary>
        private void ResetColor()
        {
            Color = defaultColor;
        }

        private int row = defaultRow;

        /// <summary>
        /// Gets or sets row for the property
        /// </summary>
        [
        C1Description("Chart3DBarColor.Row", "The bar row. -1 applies color to all rows."),
        System.ComponentModel.DefaultValue(defaultRow),
        System.ComponentModel.NotifyParentPropertyAttribute(true),
        System.ComponentModel.RefreshPropertiesAttribute(System.ComponentModel.RefreshProperties.All)
        ]
        public int Row
        {
            get { return row; }
            set
            {
                // Plain int comparison; any int, including negatives, is stored as given.
                if (row == value)
                    return;
                row = value;
                OnPropertyChanged(rowProp);
            }
        }

        private int column = defaultColumn;

        /// <summary>
        /// Gets or sets column for the property
        /// </summary>
        [
        C1Description("Chart3DBarColor.Column", "The bar column. -1 applies color to all columns."),
        System.ComponentModel.DefaultValue(defaultColumn),
        System.ComponentModel.NotifyParentPropertyAttribute(true),
        System.ComponentModel.RefreshPropertiesAttribute(System.ComponentModel.RefreshProperties.All)
        ]
        public int Column
        {
            get { return column; }
            set
            {
                if (column == value)
                    return;
                column = value;
                OnPropertyChanged(columnProp);
            }
        }

        /// <summary>
        /// True only when the base state is default, the color is Transparent and both row and
        /// column are 0; one differing value makes the entry non-default.
        /// </summary>
        internal override bool IsDefault
        {
            get
            {
                return base.IsDefault
                    && !ShouldSerializeColor()
                    && row == defaultRow
                    && column == defaultColumn;
            }
        }
        #endregion

        /// <summary>
        /// Assigns this object with another one.
        /// </summary>
        /// <param name="source">ChartObject object to load properties from.</param>
        public override void AssignFrom(ChartObject source)
        {
            // The base copy runs even when the source is another ChartObject type; in that case
            // the early return leaves this entry's color, row and column untouched.
            base.AssignFrom(source);

            Chart3DBarColor o = source as Chart3DBarColor;
            if (o == null)
                return;

            // Fields are assigned directly, bypassing the setters, so no Color, Row or Column
            // change event fires during a copy.
            color = o.color;
            row = o.row;
            column = o.column;
        }

        #region Serialization

#pragma warning disable 1591
        internal override C1.Win.Document.Serialization.IC1PropsTable GetPropsTable()
        {
            return propsTable;
        }

        private const string colorProp = "Color";
        private static readonly System.Drawing.Color defaultColor = C1.Win.Interop.C1Colors.Transparent;

        private const string rowProp = "Row";
        private const int defaultRow = 0;

        private const string columnProp = "Column";
        private const int defaultColumn = 0;

        /// <summary>
        /// One table instance is shared by every Chart3DBarColor; it holds no per-object state,
        /// only the registered read and write delegates.
        /// </summary>
        private static readonly Chart3DBarColorPropsTable propsTable = new Chart3DBarColorPropsTable();

        private sealed class Chart3DBarColorPropsTable : C1.Win.Document.Serialization.C1PropsTable<Chart3DBarColor>
        {
            public Chart3DBarColorPropsTable()
            {
                // Each registration pairs a property name with a writer that hands the serializer
                // the current value together with its default, and a reader that stores straight
                // into the field without change events.
                base.RegisterProp(colorProp, (C1.Win.Document.Serialization.C1WriterBase w, Chart3DBarColor o) => { w.WriteColor(colorProp, o.color, defaultColor); },
                    (C1.Win.Document.Serialization.C1ReaderBase r, Chart3DBarColor o) => { o.color = r.ReadColor(); });
                base.RegisterProp(rowProp, (C1.Win.Document.Serialization.C1WriterBase w, Chart3DBarColor o) => { w.WriteInt(rowProp, o.row, defaultRow); },
                    (C1.Win.Document.Serialization.C1ReaderBase r, Chart3DBarColor o) => { o.row = r.ReadInt(); });
                base.RegisterProp(columnProp, (C1.Win.Document.Serialization.C1WriterBase w, Chart3DBarColor o) => { w.WriteInt(columnProp, o.column, defaultColumn); },
                    (C1.Win.Document.Serialization.C1ReaderBase r, Chart3DBarColor o) => { o.column = r.ReadInt(); });
            }
        }
#pragma warning restore 1591

        #endregion
    }
}
