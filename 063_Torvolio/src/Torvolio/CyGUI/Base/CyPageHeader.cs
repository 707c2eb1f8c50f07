using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The title line above the page a page container shows: the page's text with a line below.
	/// </summary>
	[ToolboxItem(false)]
	public class CyPageHeader : Label
	{
		public CyPageHeader()
		{
			AutoSize = false;
			TextAlign = ContentAlignment.MiddleLeft;
			SetStyle(ControlStyles.ResizeRedraw, true);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			using (Pen pen = new Pen(ForeColor))
				e.Graphics.DrawLine(pen, 0, Height - 1, Width, Height - 1);
		}
	}
}
