using System.Drawing;
using System.Drawing.Drawing2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Sketches;

/// <summary>
/// Angle dimension drawn as two legs, an arc and a degree or radian label around a fixed anchor
/// point. The angle is stored in degrees.
/// </summary>
public class SketchMeasureAngle : SketchMeasureLength
{
	private readonly Vector2 position;

	private double angle;

	private double rotation;

	private readonly Unit angleUnit;

	private int lineLength = 20;

	private Vector2 offset = new Vector2();

	public int LineLength
	{
		get
		{
			return lineLength;
		}
		set
		{
			lineLength = value;
		}
	}

	public double Rotation
	{
		get
		{
			return rotation;
		}
		set
		{
			rotation = value;
		}
	}

	public AngleAlignment Alignment
	{
		set
		{
			// The enum value is used directly as a rotation in degrees.
			rotation = (int)value;
		}
	}

	public Vector2 Offset
	{
		get
		{
			return offset;
		}
		set
		{
			offset = value;
		}
	}

	public SketchMeasureAngle(ISketchDynamic parentSketch, Vector2 position, double angle)
		: base(parentSketch)
	{
		// The constructor takes radians, but the angle is kept in degrees. Clone passes the stored
		// degrees back in, and CopyValues then overwrites angle with the original value.
		this.angle = Util.RadiansToDegrees(angle);
		this.position = (Vector2)position.Clone();
		lineProps.LineColor = Color.Red;
		brush = Brushes.Black;
		angleUnit = (Unit)GlobalConfig.Units[2].Clone();
	}

	public override object Clone()
	{
		SketchMeasureAngle sketchMeasureAngle = new SketchMeasureAngle(parent, position, angle);
		CopyValues(sketchMeasureAngle);
		return sketchMeasureAngle;
	}

	public override void Draw(Graphics g, SketchTransformation trans)
	{
		Pen pen = new Pen(lineProps.LineColor);
		lineProps.SetPenStyle(pen);
		Point point = trans.ViewManCtoDC(position);
		point.X += Util.RoundToInt(offset.x);
		point.Y += Util.RoundToInt(offset.y);
		Point point2 = new Point(point.X + lineLength, point.Y);
		Vector2 vector = new Vector2(point2.X, point2.Y);
		// Turns the second leg by the angle around the anchor. The sign depends on direction, so
		// the leg opens to one side or the other.
		vector.Rotate(new Vector2(point.X, point.Y), Util.DegreesToRadians((direction == MoveDirection.Left) ? angle : (0.0 - angle)));
		line = new Line2(position, vector);
		Point point3 = new Point(Util.RoundToInt(vector.x), Util.RoundToInt(vector.y));
		Matrix transform = g.Transform;
		Matrix matrix = new Matrix();
		matrix.Translate(-point.X, -point.Y, MatrixOrder.Append);
		matrix.Rotate((float)rotation, MatrixOrder.Append);
		matrix.Translate(point.X, point.Y, MatrixOrder.Append);
		// Rotates the drawing about the anchor point by first translating to the origin. This
		// replaces any existing transform until it is restored below.
		g.Transform = matrix;
		g.DrawLine(pen, point, point2);
		g.DrawLine(pen, point, point3);
		// The arc radius is 80% of the leg length. For example, a leg of 20 gives a radius of 16
		// and a 32x32 bounding box.
		int arcRadius = Util.RoundToInt((double)lineLength * 0.8);
		int arcLeft = point.X - arcRadius;
		int arcTop = point.Y - arcRadius;
		int angleSign = 1;
		if (angle < 0.0)
		{
			angleSign = -1;
		}
		if (direction == MoveDirection.Left)
		{
			g.DrawArc(pen, arcLeft, arcTop, arcRadius * 2, arcRadius * 2, (int)angle - 10 * -angleSign, -(int)angle + 15 * -angleSign);
		}
		else
		{
			g.DrawArc(pen, arcLeft, arcTop, arcRadius * 2, arcRadius * 2, 0 - (int)angle - 10 * angleSign, (int)angle + 15 * angleSign);
		}
		g.Transform = transform;
		transform.Dispose();
		matrix.Dispose();
		// The label shows the absolute value in degrees, but in radians it keeps the sign.
		double labelValue = Util.Abs(Util.Round(angle, angleUnit.PresentationDescription.DecimalPlaces));
		string text;
		if (angleUnit.PresentationDescription.Name == "Radian")
		{
			labelValue = Util.Round(Util.DegreesToRadians(angle), angleUnit.PresentationDescription.DecimalPlaces);
			text = labelValue + " arc";
		}
		else
		{
			text = labelValue + "°";
		}
		SizeF sizeF = g.MeasureString(text, font);
		Line2 line2 = new Line2(new Vector2(point.X, point.Y), new Vector2(point2.X, point2.Y));
		line2.Rotate(new Vector2(point.X, point.Y), Util.DegreesToRadians(rotation));
		Line2 line3 = new Line2(new Vector2(point.X, point.Y), new Vector2(point3.X, point3.Y));
		line3.Rotate(new Vector2(point.X, point.Y), Util.DegreesToRadians(rotation));
		Vector2 vector2 = new Vector2();
		if (line2.p1.x > line2.p2.x)
		{
			// When the rotated base leg points left, the label goes to the left of the leg's end,
			// clamped so x never goes below 0.
			vector2.x = line2.p2.x - (double)Util.RoundToInt(sizeF.Width) - 5.0 - (double)distance;
			if (vector2.x < 0.0)
			{
				vector2.x = 0.0;
			}
		}
		else
		{
			if (direction == MoveDirection.Left)
			{
				vector2.x = point.X - lineLength - (double)sizeF.Width;
				if (line3.p2.x < line3.p1.x)
				{
					vector2.x -= distance;
				}
			}
			else
			{
				vector2.x = point.X + lineLength;
			}
			if (line3.p2.x > line3.p1.x)
			{
				vector2.x += distance;
			}
		}
		line2 = new Line2(new Vector2(point2.X, point2.Y), new Vector2(point3.X, point3.Y));
		line2.Rotate(new Vector2(point.X, point.Y), Util.DegreesToRadians(rotation));
		// Shortens the chord between the two leg ends to half its length. Its end point is then
		// the chord's midpoint, which sets the label's vertical centre.
		line2.Extend(0.0, (0.0 - line2.Length) / 2.0);
		int chordMidY = Util.RoundToInt(line2.p2.y);
		vector2.y = chordMidY - Util.RoundToInt((double)sizeF.Height / 2.0);
		if (selected)
		{
			g.DrawString(text, font, Brushes.Red, (float)(int)vector2.x, (float)(int)vector2.y);
		}
		else
		{
			g.DrawString(text, font, brush, (float)(int)vector2.x, (float)(int)vector2.y);
		}
		selectPoly.Points.Clear();
		// The hit area is the label rectangle, widened by 5 pixels.
		selectPoly.Points.Add(new Vector2(vector2.x, vector2.y));
		selectPoly.Points.Add(new Vector2(vector2.x + (double)sizeF.Width + 5.0, vector2.y));
		selectPoly.Points.Add(new Vector2(selectPoly.Points[1].x, vector2.y + (double)sizeF.Height));
		selectPoly.Points.Add(new Vector2(selectPoly.Points[0].x, selectPoly.Points[2].y));
		pen.Dispose();
	}

	protected override void CopyValues(SketchPrimitive clone)
	{
		base.CopyValues(clone);
		if (!(clone is SketchMeasureAngle sketchMeasureAngle))
		{
			return;
		}
		sketchMeasureAngle.angle = angle;
		sketchMeasureAngle.rotation = rotation;
		sketchMeasureAngle.lineLength = lineLength;
		sketchMeasureAngle.offset = (Vector2)offset.Clone();
	}
}
