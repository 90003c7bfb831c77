/*
 * Token for a piece of parsed text recognised as a link; it keeps the text unchanged and always
 * reports IsHyperlink as true.
 */
namespace SeriesDescription.HyperlinksParser
{
    public class HyperlinkToken : IParsedToken
    {
        private string _value;

        public HyperlinkToken(string value)
        {
            _value = value;
        }
        
        public string Value
        {
            get { return _value; }
        }

        public bool IsHyperlink
        {
            get { return true; }
        }
    }
}
