// Stand-in for the outside date editor: a WinForms date picker with a Value and the border style its callers set.
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.Calendar
{
    public class C1DateEdit : DateTimePicker, ISupportInitialize
    {
        public C1DateEdit() { Format = DateTimePickerFormat.Short; }
        public BorderStyle BorderStyle { get; set; }
        public bool AllowSpinLoop { get; set; }
        /// <summary>The date; a value that is not a date leaves today.</summary>
        public new object Value
        {
            get { return base.Value; }
            set { if (value is DateTime) base.Value = (DateTime)value; else { DateTime d; if (value != null && DateTime.TryParse(value.ToString(), out d)) base.Value = d; } }
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
