/*
 * Turns each parsed token into its paragraph element: a plain token becomes an InlineText run, and
 * a link token becomes a TextHyperlinkElement built from the token's text.
 */
namespace SeriesDescription.HyperlinksParser
{
    using System.Windows.Controls;

    public static class ParagraphElementsFactory
    {
        public static IParagraphElement Create(IParsedToken token, bool insertImages)
        {
            if (!token.IsHyperlink)
            {
                return new InlineText(token.Value);
            }
            else if (token.IsHyperlink)
            {
                return new TextHyperlinkElement(token.Value);
            }
            return null;
        }
    }
}
