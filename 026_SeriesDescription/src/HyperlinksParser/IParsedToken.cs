/*
 * A parsed piece of text, and whether it is a link.
 */
namespace SeriesDescription.HyperlinksParser
{
    public interface IParsedToken
    {
        string Value
        {
            get;
        }

        bool IsHyperlink
        {
            get;
        }
    }
}
