using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace Torvolio.CyGUI.Controls
{
	/// <summary>
	/// This label paints a "...ht\label.cs"-path, showing only the very end of a longer path &amp; filename.
	/// </summary>
	/// <remarks>
	/// .NET's AutoEllipsis is not able to do exactly that, hence this little class. 
	/// </remarks>
	[ToolboxItem(true)]
	[ToolboxBitmap(typeof(PathLabel), "Torvolio.CyGUI.Controls.PathLabel.bmp")]
	public class PathLabel : Label
	{
		/// <summary>
		/// OnPaint.
		/// </summary>
		/// <remarks>
		/// Paints a background, when paint event occurs for <see cref="System.Windows.Forms.Label.BackColor"/>.
		/// </remarks>
		protected override void OnPaint(PaintEventArgs e)
		{
			// Disabled labels are painted with system grey colors instead of BackColor and
			// ForeColor.
			Brush background = new SolidBrush(Enabled ? BackColor : SystemColors.ControlLight);
			Brush foreground = new SolidBrush(Enabled ? ForeColor : SystemColors.InactiveCaptionText);

			e.Graphics.FillRectangle(background, e.ClipRectangle);

			StringFormat format = new StringFormat();
			format.FormatFlags = StringFormatFlags.NoWrap;
			// EllipsisPath trims the middle of the path so the file name at its end stays visible.
			// NoWrap keeps the text on one line.
			format.Trimming = StringTrimming.EllipsisPath;
			format.Alignment = StringAlignment.Near;
			format.LineAlignment = StringAlignment.Center;

			e.Graphics.DrawString(Text, Font, foreground, ClientRectangle, format);

			background.Dispose();
			foreground.Dispose();
			format.Dispose();
		}
	}
}
