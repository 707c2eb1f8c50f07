/*
 * A sketch primitive that paints a text label for a Windows Forms control at a position kept in
 * view manager coordinates. Draw converts that position to device pixels on each call and picks
 * the brush from the control's enabled state and the selection flag. It then rebuilds the
 * selection polygon as the rectangle of the measured text, so hit testing matches the last painted
 * label.
 */
using System.Windows.Forms;
using System.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyGUI.Sketches
{
	public class SketchControl : SketchPrimitive
	{	// Attributes
		private readonly Control sketchedControl;
		private readonly string labelText;
		/// <summary>
		/// Brush for an enabled, unselected label; selected labels use red and disabled ones gray
		/// whatever this value is.
		/// </summary>
		protected Brush brush = Brushes.Blue;
		private readonly Font labelFont;
		private readonly Vector2 labelPosition;
		/// <summary>
		/// Guards Dispose so the cloned font is released only once.
		/// </summary>
		private bool isDisposed = false;

		public SketchControl(ISketchDynamic parentSketch, Control control, string text, Vector2 position)
			: base(parentSketch)
		{
			parent = parentSketch;
			sketchedControl = control;
			labelText = text;
			labelPosition = new Vector2(position);
			// The font is copied from the control, style included; this class owns and disposes the
			// copy.
			labelFont = (Font)control.Font.Clone();
		}

		public SketchControl(ISketchDynamic parentSketch, Control control, string text, Point position)
			: base(parentSketch)
		{
			parent = parentSketch;
			sketchedControl = control;
			labelText = text;
			// Converts a device pixel point to view manager coordinates through the parent's base
			// sketch, so that base sketch must already exist.
			labelPosition = parentSketch.BaseSketch.Transformation.DCtoViewManC(position);
			labelFont = (Font)control.Font.Clone();
		}

		//--------------------------------------------------------------------------------
		//	Clone
		//--------------------------------------------------------------------------------
		public override object Clone()
		{
			// Passing the stored view position selects the Vector2 constructor, so the position is
			// copied without another device conversion.
			SketchControl cloned = new SketchControl(parent, sketchedControl, labelText, labelPosition);
			CopyValues(cloned);
			return cloned;
		}
		//--------------------------------------------------------------------------------
		//	Overridden version of Dispose standard pattern
		//--------------------------------------------------------------------------------
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (!isDisposed)
				{
					if (disposing && labelFont != null)
						labelFont.Dispose();
				}
				isDisposed = true;
			}
			finally
			{
				// Runs in finally so the base cleanup happens even if releasing the font throws.
				base.Dispose(disposing);
			}
		}
		//--------------------------------------------------------------------------------
		//	Draw (g, trans)
		//--------------------------------------------------------------------------------
		/// <summary> Draws the Drawing primitive region </summary>
		/// <param name = "trans"> View transformation </param>
		public override void Draw(Graphics g, SketchTransformation trans)
		{
			Point ptm = trans.ViewManCtoDC(labelPosition);
			Vector2 pt = new Vector2(ptm.X, ptm.Y);
			
			// A disabled control wins over selection: its label is gray even when selected.
			if (sketchedControl.Enabled)
			{
				if (selected)
					g.DrawString(labelText, labelFont, Brushes.Red, (float)pt.x, (float)pt.y);
				else
					g.DrawString(labelText, labelFont, brush, (float)pt.x, (float)pt.y);
			}
			else
				g.DrawString(labelText, labelFont, Brushes.Gray, (float)pt.x, (float)pt.y);

			SizeF size			= g.MeasureString(labelText, labelFont);
			// The polygon is in device pixels, the space SketchDynamic.FindSketchItem tests mouse
			// points in; e.g. pt (10,20) with text 40 by 12 gives corners (10,20), (50,20),
			// (50,32), (10,32).
			selectPoly.Points.Clear();
			selectPoly.Points.Add(new Vector2(pt.x, pt.y));
			selectPoly.Points.Add(new Vector2(pt.x + size.Width, pt.y));
			selectPoly.Points.Add(new Vector2(
				selectPoly.Points[1].x,
				selectPoly.Points[1].y + size.Height));
			selectPoly.Points.Add(new Vector2(
				selectPoly.Points[0].x,
				selectPoly.Points[2].y));
		}
	}
}
