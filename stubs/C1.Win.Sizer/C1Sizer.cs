// Stand-in for the outside sizer: a panel holding its controls; the grid definition string is kept as given.
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.Sizer
{
    public class C1Sizer : Panel, ISupportInitialize
    {
        public string GridDefinition { get; set; } = "";
        public void BeginInit() { }
        public void EndInit() { }
    }
}
