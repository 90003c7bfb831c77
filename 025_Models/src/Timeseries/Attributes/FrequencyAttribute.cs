/*
 * Pairs an int code with a display name; ToString returns only Name, so Value never appears in
 * displayed text.
 */
namespace Models.Timeseries.Attributes
{
    public class FrequencyAttribute
    {

        public int  Value { get; set;}

        public string Name { get; set; }

        public FrequencyAttribute(int value, string name)
        {
            Value = value;
            Name = name;
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
