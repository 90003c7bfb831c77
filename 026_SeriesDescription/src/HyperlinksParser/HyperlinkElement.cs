/*
 * Base for clickable link inlines: a subclass builds _hyperlink, then calls setHyperlinkCommons to
 * set its address and wire events. Clicks and left-button presses both go through goToLink, which
 * hands the address to a background worker that opens it with Process.Start. Mouse enter and leave
 * swap a hand cursor in and back out.
 */
namespace SeriesDescription.HyperlinksParser
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Input;

 	public abstract class HyperlinkElement : IParagraphElement
	{	
        protected Hyperlink _hyperlink;
 
        BackgroundWorker backgound = new BackgroundWorker();
 
		private Cursor _oldCursor;
 
		public virtual Inline InlineElement
		{
            get { return _hyperlink; }
		}

		protected void setHyperlinkCommons(string text)
		{
			if (text.StartsWith("http") == false)
				text = "http://" + text;
 
			_hyperlink.NavigateUri = new Uri(text);
 
            _hyperlink.IsEnabled = true;
            _hyperlink.MouseEnter += Hyperlink_MouseEnter;
            _hyperlink.MouseLeave += Hyperlink_MouseLeave;
 
			// An empty collection replaces the hyperlink's own decorations, but an underline set
			// on a child Run still shows.
			_hyperlink.TextDecorations = new TextDecorationCollection();
 
			_hyperlink.Click += hyperlink_Click;
            _hyperlink.MouseLeftButtonDown += mouseLeftButtonDownClicked;

            backgound.DoWork += backgound_DoWork;
		}

        void mouseLeftButtonDownClicked(object sender, MouseButtonEventArgs e)
        {
            goToLink(sender as Hyperlink);
        }

        void backgound_DoWork(object sender, DoWorkEventArgs e)
        {
            Process.Start(e.Argument.ToString());
        }

        /// <summary>
        /// If starting the worker throws, for example while it is still busy with an earlier
        /// launch, the exception is swallowed and the click does nothing.
        /// </summary>
        private void goToLink(Hyperlink link)
        { 
 		    try
            {
                if (link != null)
                {
                    backgound.RunWorkerAsync(link.NavigateUri.ToString());
                }
            }
            catch (Exception)
            {
            }
        }

        private void hyperlink_Click(object sender, RoutedEventArgs e)
        {
            goToLink(sender as Hyperlink);
        }

        void Hyperlink_MouseEnter(object sender, MouseEventArgs e)
        {
            _oldCursor = Mouse.OverrideCursor;
            Mouse.OverrideCursor = Cursors.Hand;
        }

        void Hyperlink_MouseLeave(object sender, MouseEventArgs e)
        {
            Mouse.OverrideCursor = _oldCursor;
        }
 	}
}
