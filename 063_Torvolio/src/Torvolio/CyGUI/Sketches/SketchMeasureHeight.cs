/*
 * Draws a height measurement for a line. When Detailed is off it falls back to the base length
 * drawing. When Detailed is on, it marks the endpoint with the larger y: a horizontal tick, a red
 * triangle with a short line off its upper corner, and the scaled length as blue text above.
 * direction places the whole marker to the right or left of that point.
 */
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Sketches;

public class SketchMeasureHeight : SketchMeasureLength
{
	private bool detailed;

	public bool Detailed
	{
		get
		{
			return detailed;
		}
		set
		{
			detailed = value;
		}
	}

	public SketchMeasureHeight(ISketchDynamic parentSketch, Line2 line2, MoveDirection direction)
		: base(parentSketch)
	{
		line.CopyValuesFrom(line2);
		base.direction = direction;
	}

	public override object Clone()
	{
		SketchMeasureHeight sketchMeasureHeight = new SketchMeasureHeight(parent, line, direction);
		CopyValues(sketchMeasureHeight);
		return sketchMeasureHeight;
	}

	public override void Draw(Graphics g, SketchTransformation trans)
	{
		if (!detailed)
		{
			base.Draw(g, trans);
			return;
		}
		// The text is the model length times the parent's UnitFactor, rounded to its
		// DecimalPlaces; the unit name is appended when drawText is set.
		base.text = Util.Round(line.Length * parent.UnitFactor, parent.DecimalPlaces).ToString();
		if (drawText)
		{
			base.text = base.text + " " + parent.UnitName;
		}
		Pen pen = new Pen(lineProps.LineColor);
		lineProps.SetPenStyle(pen);
		// Ten times the direction's integer value. A negative result mirrors the marker to the
		// left of the point.
		int markerOffset = 10 * (int)direction;
		Vector2 topEnd = ((line.p1.y > line.p2.y) ? line.p1 : line.p2);
		Point markerPoint = trans.ViewManCtoDC(topEnd);
		Point tickEnd = new Point(markerPoint.X + 2 * markerOffset, markerPoint.Y);
		g.DrawLine(pen, markerPoint, tickEnd);
		Point[] triangle = new Point[3];
		// Example: markerOffset 10 at (100,50) gives tick end (120,50), a triangle at (110,50),
		// (105,40) and (115,40), and a top line out to (125,40). The text sits just above
		// (105,40).
		triangle[0] = new Point(markerPoint.X + markerOffset, markerPoint.Y);
		triangle[1] = new Point(triangle[0].X - markerOffset / 2, markerPoint.Y - 10);
		triangle[2] = new Point(triangle[0].X + markerOffset / 2, markerPoint.Y - 10);
		g.FillPolygon(Brushes.Red, triangle);
		g.DrawPolygon(pen, triangle);
		g.DrawLine(pen, triangle[2], new Point(triangle[2].X + markerOffset, triangle[2].Y));
		SizeF textSize = g.MeasureString(base.text, font);
		Point textPosition = new Point(0, triangle[1].Y - Util.RoundToInt(textSize.Height));
		if (markerOffset < 0)
		{
			textPosition.X = triangle[1].X - Util.RoundToInt(textSize.Width);
		}
		else
		{
			textPosition.X = triangle[1].X;
		}
		g.DrawString(base.text, font, Brushes.Blue, (PointF)textPosition);
		// The selectable rectangle spans the tick horizontally and runs from the tick up to the
		// triangle's top; the text lies outside it.
		selectPoly.Points.Clear();
		selectPoly.Points.Add(new Vector2(markerPoint.X, markerPoint.Y));
		selectPoly.Points.Add(new Vector2(tickEnd.X, tickEnd.Y));
		selectPoly.Points.Add(new Vector2(tickEnd.X, triangle[2].Y));
		selectPoly.Points.Add(new Vector2(markerPoint.X, triangle[2].Y));
		pen.Dispose();
	}

	protected override void CopyValues(SketchPrimitive clone)
	{
		// Only detailed is added to the base copy; the line and direction reach the clone through
		// the constructor in Clone.
		base.CopyValues(clone);
		if (clone is SketchMeasureHeight sketchMeasureHeight)
		{
			sketchMeasureHeight.detailed = detailed;
		}
	}
}
