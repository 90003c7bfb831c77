/*
 * Builds a clickable link shown as underlined text with one space of padding on each side, then
 * passes the unpadded text to the shared setup as the target address.
 */
namespace SeriesDescription.HyperlinksParser
{
    using System;
    using System.Windows;
    using System.Windows.Documents;

    public class TextHyperlinkElement : HyperlinkElement
	{	 
		public TextHyperlinkElement(string text)
		{
            var inLine = new Run(" " + text + " ");

            inLine.TextDecorations = TextDecorations.Underline;
	
			// If the address is bad, the error appears in a message box and the element is still
			// created.
			try
			{
                _hyperlink = new Hyperlink(inLine);
                _hyperlink.TextDecorations = TextDecorations.Underline;;
				setHyperlinkCommons(text);	
			}
			catch (Exception exception)
			{
				MessageBox.Show(exception.ToString());
			}
		}
	}
}
