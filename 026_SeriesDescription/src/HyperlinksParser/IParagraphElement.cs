/*
 * Contract for anything that yields a WPF Inline for a paragraph.
 */
namespace SeriesDescription.HyperlinksParser
{
    using System.Windows.Documents;

    public interface IParagraphElement
    {
        Inline InlineElement
        {
            get;
        }
    }
}
