/*
 * Shows the move of a detail tool as three labels, dx, dy and dz, stacked 20 pixels apart; each
 * Current property setter stores its value and rewrites all three labels.
 */
using System.Globalization;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Shows the move of the detail extension tools (dx, dy, dz).
	/// </summary>
	public class ExtendPsiDetailOptionsControl : ToolOptionsControl
	{
		private readonly Label lblDX = new Label();
		private readonly Label lblDY = new Label();
		private readonly Label lblDZ = new Label();
		private double dx;
		private double dy;
		private double dz;

		public ExtendPsiDetailOptionsControl(Tool parentTool)
			: base(parentTool)
		{
			lblDX.SetBounds(4, 4, 140, 18);
			lblDY.SetBounds(4, 24, 140, 18);
			lblDZ.SetBounds(4, 44, 140, 18);
			Controls.AddRange(new Control[] { lblDX, lblDY, lblDZ });
			Height = 66;
			Width = 150;
			// Fills the labels at once, so they show 0.000 until the first move is set.
			ShowValues();
		}

		public double CurrentDX
		{
			get { return dx; }
			set { dx = value; ShowValues(); }
		}

		public double CurrentDY
		{
			get { return dy; }
			set { dy = value; ShowValues(); }
		}

		public double CurrentDZ
		{
			get { return dz; }
			set { dz = value; ShowValues(); }
		}

		private void ShowValues()
		{
			// Three decimals in the current culture; for example 0.05 shows as "dx = 0.050", with
			// the culture's decimal separator.
			lblDX.Text = "dx = " + dx.ToString("0.000", CultureInfo.CurrentCulture);
			lblDY.Text = "dy = " + dy.ToString("0.000", CultureInfo.CurrentCulture);
			lblDZ.Text = "dz = " + dz.ToString("0.000", CultureInfo.CurrentCulture);
		}
	}
}
