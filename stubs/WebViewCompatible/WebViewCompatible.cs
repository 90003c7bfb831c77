// Stand-in for the web view control package (WebViewCompatible), which no registry serves here.
// A web renderer is not rebuilt: the control keeps the address it was sent to and shows it as text.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.Toolkit.Forms.UI.Controls
{
    public class WebViewCompatible : Control
    {
        /// <summary>The address of the last Navigate call.</summary>
        public Uri Source { get; private set; }

        public void Navigate(string url)
        {
            Source = new Uri(url);
            Text = url;
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor,
                TextFormatFlags.WordBreak | TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }
}
