/*
 * Wraps a bool so that ToString shows "Yes" for true and "No" for false.
 */
namespace Models.Timeseries.Attributes
{
    public class BooleanAttribute
    {
        public bool Value { get; set; }

        public BooleanAttribute(bool value)
        {
            Value = value;
        }
        
        public override string ToString()
        {
            return Value ? "Yes" : "No";
        }
    }
}
