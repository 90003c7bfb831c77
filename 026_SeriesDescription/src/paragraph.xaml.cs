/*
 * Paragraph that parses text for links and appends the result as plain runs and hyperlinks. Each
 * AddText call adds to what is already there, and ClearValue removes everything.
 */
namespace SeriesDescription
{
    using System.Linq;
    using System.Windows;
    using System.Windows.Documents;
    using System.Collections.Generic;

    using SeriesDescription.HyperlinksParser;
    
    public partial class HyperlinkParagraph : Paragraph
    {
        public bool UseImages { get; set; }

        public HyperlinkParagraph()
        {
            this.InitializeComponent();
        }
        
        protected void addParsedTokensToParagraph(List<IParsedToken> tokens)
        {
            // Only the last token gets insertImage set, and only when UseImages is true.
            var lastParsedToken = tokens.Last(x => true);
            foreach (var token in tokens)
            {
                var insertImage = UseImages && token == lastParsedToken ;
                var parsedElement = ParagraphElementsFactory.Create(token, insertImage);
                this.Inlines.Add(parsedElement.InlineElement);
            }
        }

        internal void ClearValue()
        {
            Inlines.Clear();
        }

        public void AddText(string text)
        {
            // Null or empty text adds nothing and skips parsing.
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            var parser = new ParserRegExForHyperlinks();

            var tokens = parser.ParseHyperlinks(text);

            addParsedTokensToParagraph(tokens);
        }
    }
}
