/*
 * Checks that the hyperlink parser splits a long label into alternating text and link tokens that
 * lose no characters.
 */
using System.Linq;
using SeriesDescription.HyperlinksParser;
using Xunit;

namespace Browser.Tests
{
    /// <summary>The series description's long label: web addresses become links, the rest stays text.</summary>
    public class HyperlinkParserTests
    {
        [Fact]
        public void AddressesBecomeLinksBetweenTextTokensThatRebuildTheLabel()
        {
            // The comma, period and closing parenthesis next to each address must end up in the
            // text tokens, not in the links.
            const string label = "Source: see http://data.example.org/gdp?x=1, or www.stats.example.com. Also (https://a.example/b).";

            var tokens = new ParserRegExForHyperlinks().ParseHyperlinks(label);

            Assert.Equal(label, string.Concat(tokens.Select(t => t.Value)));
            Assert.Equal(new[] { "http://data.example.org/gdp?x=1", "www.stats.example.com", "https://a.example/b" },
                tokens.Where(t => t.IsHyperlink).Select(t => t.Value));
            // Seven tokens: text, link, ", or ", link, ". Also (", link, ").".
            Assert.Equal(new[] { false, true, false, true, false, true, false }, tokens.Select(t => t.IsHyperlink));
        }

        [Fact]
        public void TextWithoutAddressesIsOneTextToken()
        {
            // "www" and "http" without the rest of an address stay plain text.
            var tokens = new ParserRegExForHyperlinks().ParseHyperlinks("Gross domestic product, www or http alone");

            Assert.Single(tokens);
            Assert.False(tokens[0].IsHyperlink);
        }
    }
}
