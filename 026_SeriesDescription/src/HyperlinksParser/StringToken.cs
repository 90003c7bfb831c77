/*
 * Token for a piece of parsed text that is not a link; it keeps the text as given and always
 * reports IsHyperlink as false.
 */
namespace SeriesDescription.HyperlinksParser
{
    public class StringToken : IParsedToken
    {
        private string _value;

        public StringToken(string value)
        {
            _value = value;
        }
        
        public string Value
        {
            get { return _value; }
        }

        public bool IsHyperlink
        {
            get { return false; }
        }
    }
}
