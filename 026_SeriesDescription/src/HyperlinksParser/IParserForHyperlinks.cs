/*
 * Splits text into an ordered list of plain and link tokens.
 */
namespace SeriesDescription.HyperlinksParser
{
    using System.Collections.Generic;

    public interface IParserForHyperlinks
    {
        List<IParsedToken> ParseHyperlinks(string text);    
    }
}
