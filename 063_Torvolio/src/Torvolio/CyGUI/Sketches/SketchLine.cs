/*
 * Draws a sketch primitive made of one straight segment held in a Line2, and supplies its bounding
 * box and a pixel hit area for selection. Draw maps both ends to device coordinates with the given
 * transformation and rebuilds selectPoly from them on each call.
 */
using System;
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Sketches;

public class SketchLine : SketchPrimitive
{
	private const int diam = 3;

	protected Line2 line = new Line2();

	public Line2 Line => line;

	public SketchLine(ISketchDynamic parentSketch)
		: base(parentSketch)
	{
		// Takes its transformation from the parent's base sketch.
		base.transformation = parent.BaseSketch.Transformation;
	}

	public SketchLine(ISketchDynamic parentSketch, Line2 line2)
		: this(parentSketch)
	{
		// Fills its own Line2 through CopyValuesFrom instead of keeping line2; Clone relies on
		// this when it passes in the current line.
		line.CopyValuesFrom(line2);
	}

	public override object Clone()
	{
		SketchLine sketchLine = new SketchLine(parent, line);
		CopyValues(sketchLine);
		return sketchLine;
	}

	public override BBox2 GetBox()
	{
		try
		{
			return new BBox2(line.p1, line.p2);
		}
		catch (Exception exc)
		{
			// Logs the error and returns null, so callers must be ready for a missing box.
			Logging.Log(this, "GetBox", exc, LoggingType.Error);
			return null;
		}
	}

	public override void Draw(Graphics g, SketchTransformation trans)
	{
		Pen pen = lineProps.CreatePen(g);
		if (pen == null)
		{
			// With no pen nothing is drawn, and selectPoly keeps its previous points.
			return;
		}
		if (selected)
		{
			pen.Color = Color.Red;
		}
		Point[] array = new Point[2];
		array[0] = trans.ViewManCtoDC(line.p1);
		array[1] = trans.ViewManCtoDC(line.p2);
		g.DrawLine(pen, array[0], array[1]);
		// Rebuilds the hit area as a band 3 pixels either side of the drawn segment. It is
		// refreshed on every draw, so it follows the current view transform.
		selectPoly.Points.Clear();
		double dx = array[1].X - array[0].X;
		double dy = array[1].Y - array[0].Y;
		double len = Math.Sqrt(dx * dx + dy * dy);
		// The offset is the unit normal times 3. Example: device ends (0,0) and (10,0) give len
		// 10, ox 0 and oy 3, a band 10 by 6. A zero-length segment falls back to a vertical band
		// of 6 pixels.
		double ox = len > 0 ? -dy / len * 3 : 0;
		double oy = len > 0 ? dx / len * 3 : 3;
		selectPoly.Points.Add(new Vector2(array[0].X + ox, array[0].Y + oy));
		selectPoly.Points.Add(new Vector2(array[1].X + ox, array[1].Y + oy));
		selectPoly.Points.Add(new Vector2(array[1].X - ox, array[1].Y - oy));
		selectPoly.Points.Add(new Vector2(array[0].X - ox, array[0].Y - oy));
		pen.Dispose();
	}
}
