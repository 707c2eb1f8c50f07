// Stand-in for the Chromium browser control: no web engine; it keeps the address it was given and
// draws that address, so a window that hosts it opens and lays out as with the real control.
using System.Drawing;
using System.Windows.Forms;

namespace CefSharp.WinForms
{
    public class ChromiumWebBrowser : Control
    {
        private string address;

        /// <summary>Creates the control for the page at the given address.</summary>
        public ChromiumWebBrowser(string address)
        {
            this.address = address;
            this.Text = address;
        }

        /// <summary>Gets the address of the page the control shows.</summary>
        public string Address
        {
            get { return this.address; }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            TextRenderer.DrawText(e.Graphics, this.address, this.Font, this.ClientRectangle, this.ForeColor,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
        }
    }
}
