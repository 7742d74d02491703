// Stand-in for C1.Win.Interop.Unit: a length with its unit; 005 and 007 add the conversions they call.
namespace C1.Win.Interop
{
    public partial class Unit
    {
        public double Value;

        public Unit(double value)
        {
            Value = value;
        }
    }
}
