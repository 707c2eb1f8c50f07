/*
 * Two WinForms controls. CyLinkLabel makes its whole caption a single link to a given target,
 * shows that target as a tooltip, and on a click either starts it through the shell or shows a
 * localized message. CyPanel fills its client area with a linear gradient running from ForeColor
 * to BackColor. The gradient is chosen by GradientMode and, in GradientAngle mode, by
 * GradientAngle. Both setters and every resize invalidate the panel, so OnPaintBackground rebuilds
 * the brush on each repaint.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;



namespace Torvolio.CyGUI.Controls
{
    /// <seealso cref="System.Windows.Forms.LinkLabel"/>
    [ToolboxItem(true), ToolboxBitmap(typeof(CyLinkLabel), "Torvolio.CyGUI.Controls.CyLinkLabel.bmp")]
    public class CyLinkLabel : LinkLabel
    {
        /// <summary>
        /// The control owns this tooltip and releases it in Dispose.
        /// </summary>
        private readonly ToolTip toolTip = new ToolTip();

        /// <summary>
        /// Initializes a new instance of the <see cref="Torvolio.CyGUI.Controls.CyLinkLabel"/> class.
        /// </summary>
        public CyLinkLabel()
        {
            // The handler is attached once, for the life of the control.
            base.LinkClicked += OnLinkClicked;
        }

        protected override void Dispose(bool disposing)
        {
            // The tooltip is released only on an explicit dispose, not from a finalizer.
            if (disposing)
                toolTip.Dispose();
            base.Dispose(disposing);
        }


        /// <summary>
        /// Sets the new link for the current Label.Text.
        /// </summary>
        /// <param name="link">Link.</param>
        public void SetLink(string link)
        {
            // Old links are cleared first, so a null link leaves the label with no clickable area.
            Links.Clear();
            if (link == null)
                return;
            // The link starts at character 0, and its length comes from Util.Max of the link's
            // length and the caption's length.
            Links.Add(0, Util.Max(link.Length, this.Text.Length), link);
            toolTip.SetToolTip(this, link);
        }

        /// <summary>
        /// Sets the new link and the Label.Text seperately.
        /// </summary>
        /// <param name="link">Link.</param>
        /// <param name="linkText">Text for link.</param>
        public void SetValues(string link, string linkText)
        {
            Links.Clear();
            // A null caption falls back to the link text itself.
            if (linkText == null)
                linkText = link;
            // On a null link the old links are already gone, and Text and the tooltip stay
            // unchanged.
            if (link == null)
                return;
            this.Text = linkText;
            Links.Add(0, Util.Max(link.Length, this.Text.Length), link);
            toolTip.SetToolTip(this, link);
        }

        private void OnLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The clicked link is looked up in the collection and marked visited, so it takes the
            // visited color.
            Links[Links.IndexOf(e.Link)].Visited = true;
            string str = e.Link.LinkData as string;
            // Only string targets beginning with "www" or "http" are started. Any other target,
            // including non-string LinkData, falls through to the message.
            if ((str != null) && (str.StartsWith("www") || str.StartsWith("http")))
            {
                Process.Start(str);
                return;
            }
            MessageBox.Show(string.Format("{0}{1}({2}){1}", ResourceHelper.GetString("msgInvalidLink"), Environment.NewLine, str));
        }
    }
}

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// Panel whose background can be a gradient, set in the designer's Appearance category.
    /// </summary>
    public class CyPanel : Panel
    {
        /// <summary>
        /// The PanelGradientMode for background drawing.
        /// </summary>
        public enum PanelGradientMode
        {
            /// <summary>
            /// None. No background gradient.
            /// </summary>
            None = 4,
            /// <summary>
            /// GradientAngle. Gradient in specified angle.
            /// </summary>
            GradientAngle = 5,
            /// <summary>
            /// BackwardDiagonal.
            /// </summary>
            BackwardDiagonal = 3,
            /// <summary>
            /// ForwardDiagonal.
            /// </summary>
            ForwardDiagonal = 2,
            /// <summary>
            /// Horizontal.
            /// </summary>
            Horizontal = 0,
            /// <summary>
            /// Vertical.
            /// </summary>
            Vertical = 1
        }

        float gradientAngle = 0f;
        /// <summary>
        /// Values 0 to 3 match System.Drawing.Drawing2D.LinearGradientMode, so they can be cast
        /// directly. None (4) and GradientAngle (5) are handled separately.
        /// </summary>
        PanelGradientMode gradientMode = PanelGradientMode.None;


        /// <summary>
        /// The PanelGradientMode to draw this control with.
        /// </summary>
        [DefaultValue(PanelGradientMode.None)]
        [System.ComponentModel.Description("The PanelGradientMode to draw this control with.")]
        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.Category("Appearance")]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)]
        public PanelGradientMode GradientMode
        {
            get { return this.gradientMode; }
            set
            {
                this.gradientMode = value;
                // Forces a repaint so the new mode shows at once.
                this.Invalidate();
            }
        }


        /// <summary>
        /// The angle for GradientMode 'GradientAngle'.
        /// </summary>
        [System.ComponentModel.Browsable(true)]
        [DefaultValue(0.0f)]
        [System.ComponentModel.Category("Appearance")]
        [System.ComponentModel.Description("The angle for GradientMode 'GradientAngle'.")]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)]
        public float GradientAngle
        {
            get { return this.gradientAngle; }
            set { this.gradientAngle = value; this.Invalidate(); }
        }


        protected override void OnPaintBackground(PaintEventArgs pevent)
        {
            base.OnPaintBackground(pevent);
            // In None mode only the plain base background is drawn.
            if (this.gradientMode == PanelGradientMode.None)
                return;
            // A LinearGradientBrush cannot be built from a zero-sized rectangle.
            if (this.ClientRectangle.Height == 0 || this.ClientRectangle.Width == 0)
                return;

            // A new brush is made and disposed on every paint, since it depends on the current
            // size and colors.
            using (System.Drawing.Brush b = this.GetGradientBackgroundBrush())
            {
                pevent.Graphics.FillRectangle(b, this.ClientRectangle);
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // The gradient spans the whole client rectangle, so any size change needs a full
            // repaint.
            this.Invalidate();
        }

        private System.Drawing.Brush GetGradientBackgroundBrush()
        {
            if (this.gradientMode == PanelGradientMode.None)
                return null;
            else if (this.gradientMode == PanelGradientMode.GradientAngle)
                return new System.Drawing.Drawing2D.LinearGradientBrush(this.ClientRectangle, this.ForeColor, this.BackColor, this.gradientAngle, true);
            // Reached only for values 0 to 3, which the cast turns into the matching
            // LinearGradientMode.
            return new System.Drawing.Drawing2D.LinearGradientBrush(this.ClientRectangle, this.ForeColor, this.BackColor, (System.Drawing.Drawing2D.LinearGradientMode)this.gradientMode);
        }
    }
}
