using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Brivelin.PrilaZo;

namespace Brivelin.CyGUI.Controls
{
    /// <summary>
    /// Provides a label control for paths with ellipsis in the middle of the string
    /// represented by the control.
    /// </summary>
    /// <seealso cref="System.Windows.Forms.Label"/>
    /// <seealso cref="System.Drawing.StringTrimming"/>
    [ToolboxBitmap(typeof(PathLabel), "Brivelin.CyGUI.Controls.PathLabel.bmp")]
    [ToolboxItem(true)]
    public class PathLabel : Label
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of the PathLabel.
        /// </summary>
        public PathLabel() : base()
        {
        }

        #endregion


        #region Overrides

        /// <summary>
        /// Ensures that the control has been prepared to be painted. 
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaint(PaintEventArgs e)
        {
            Brush backgroundBrush = new SolidBrush(this.BackColor);
            Brush foregroundBrush = new SolidBrush(this.ForeColor);

            // The background is filled only within the clip rectangle that needs repainting.
            e.Graphics.FillRectangle(backgroundBrush, e.ClipRectangle);

            StringFormat format = new StringFormat();
            format.FormatFlags = StringFormatFlags.NoWrap;
            // EllipsisPath trims in the middle of a path, keeping the start and the file name
            // visible.
            format.Trimming = StringTrimming.EllipsisPath;
            format.Alignment = StringAlignment.Near;
            format.LineAlignment = StringAlignment.Center;

            // Text is laid out in the client rectangle, so a partial repaint lays it out in the
            // same place as a full repaint.
            e.Graphics.DrawString(this.Text, Font,
                foregroundBrush, this.ClientRectangle, format);

            backgroundBrush.Dispose();
            foregroundBrush.Dispose();
            format.Dispose();
        }

        #endregion
    }
}
