/*
 * Wraps a plain piece of text in a Run so it can be added to a paragraph's inlines unchanged.
 */
namespace SeriesDescription.HyperlinksParser
{
    using System.Windows.Documents;
        
    public class InlineText : IParagraphElement
    {
        private Run run;

        public InlineText(string text)
        {
            run = new Run(text);
        }

        public Inline InlineElement
        {
            get { return run; }
        }
    }
}
