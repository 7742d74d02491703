// Stand-in for the outside input controls: a text box with a Value, a button and a label, on WinForms.
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.Input
{
    public class C1TextBox : TextBox, ISupportInitialize
    {
        /// <summary>The value shown; the text is its string form.</summary>
        public object Value { get { return Text; } set { Text = value == null ? "" : value.ToString(); } }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class C1Button : Button, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class C1Label : Label, ISupportInitialize
    {
        public object Value { get { return Text; } set { Text = value == null ? "" : value.ToString(); } }
        public void BeginInit() { }
        public void EndInit() { }
    }
}
