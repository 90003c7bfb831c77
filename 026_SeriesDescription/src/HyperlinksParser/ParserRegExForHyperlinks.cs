namespace SeriesDescription.HyperlinksParser
{
    using System.Collections.Generic;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Finds web addresses (http://, https:// or www.) in a text. A link ends before white space
    /// and does not take the punctuation that closes a sentence.
    /// </summary>
    public class ParserRegExForHyperlinks : IParserForHyperlinks
    {
        private static readonly Regex Hyperlink =
            new Regex(@"(?:https?://|www\.)[^\s<>""]*[^\s<>"".,;:!?)\]]", RegexOptions.IgnoreCase);

        public List<IParsedToken> ParseHyperlinks(string text)
        {
            var tokens = new List<IParsedToken>();
            var position = 0;
            foreach (Match match in Hyperlink.Matches(text))
            {
                if (match.Index > position)
                    tokens.Add(new StringToken(text.Substring(position, match.Index - position)));
                tokens.Add(new HyperlinkToken(match.Value));
                position = match.Index + match.Length;
            }
            if (position < text.Length)
                tokens.Add(new StringToken(text.Substring(position)));
            return tokens;
        }
    }
}
