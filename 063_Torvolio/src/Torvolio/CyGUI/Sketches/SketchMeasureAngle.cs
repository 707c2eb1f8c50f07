/*
 * Draws an angle measurement: two legs from a device-space anchor, an arc between them and a text
 * label. The whole figure can be turned about the anchor by a rotation. The angle is held in
 * degrees, direction decides which way the second leg turns, and the unit taken from GlobalConfig
 * decides whether the label shows degrees or radians. Draw recomputes the legs, the label
 * placement and the selectable rectangle on every call.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI.Sketches;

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
			// Write-only; stores the enum's integer value as the rotation, which Draw uses as
			// degrees.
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
		// Stored through Util.RadiansToDegrees; Draw and the label convert it back with
		// DegreesToRadians.
		this.angle = Util.RadiansToDegrees(angle);
		this.position = (Vector2)position.Clone();
		lineProps.LineColor = Color.Red;
		brush = Brushes.Black;
		// The unit is cloned. Clone gets a fresh copy from GlobalConfig through the constructor
		// instead of copying this one.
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
		// The anchor is the position in device pixels shifted by offset, so offset is in pixels.
		// The first leg runs lineLength pixels to the right of the anchor.
		Point anchor = trans.ViewManCtoDC(position);
		anchor.X += Util.RoundToInt(offset.x);
		anchor.Y += Util.RoundToInt(offset.y);
		Point firstLegEnd = new Point(anchor.X + lineLength, anchor.Y);
		Vector2 secondLegTip = new Vector2(firstLegEnd.X, firstLegEnd.Y);
		// The second leg's tip is the first leg's end turned about the anchor by angle, with the
		// sign flipped unless direction is Left.
		secondLegTip.Rotate(new Vector2(anchor.X, anchor.Y), Util.DegreesToRadians((direction == MoveDirection.Left) ? angle : (0.0 - angle)));
		line = new Line2(position, secondLegTip);
		Point secondLegEnd = new Point(Util.RoundToInt(secondLegTip.x), Util.RoundToInt(secondLegTip.y));
		Matrix previousTransform = g.Transform;
		Matrix pivotRotation = new Matrix();
		// Translate, rotate, then translate back turns everything drawn next about the anchor by
		// rotation degrees. The matrix replaces g.Transform instead of composing with it, and the
		// saved transform is restored after the arc.
		pivotRotation.Translate(-anchor.X, -anchor.Y, MatrixOrder.Append);
		pivotRotation.Rotate((float)rotation, MatrixOrder.Append);
		pivotRotation.Translate(anchor.X, anchor.Y, MatrixOrder.Append);
		g.Transform = pivotRotation;
		g.DrawLine(pen, anchor, firstLegEnd);
		g.DrawLine(pen, anchor, secondLegEnd);
		// The arc radius is 80% of the leg length: for the default 20 it is 16 pixels, inside a 32
		// by 32 square.
		int arcRadius = Util.RoundToInt((double)lineLength * 0.8);
		int arcLeft = anchor.X - arcRadius;
		int arcTop = anchor.Y - arcRadius;
		int angleSign = 1;
		if (angle < 0.0)
		{
			angleSign = -1;
		}
		// Start and sweep run 10 degrees past one leg and 5 past the other. Example: angle 30 and
		// not Left gives start -40 and sweep 45, while Left gives start 40 and sweep -45, the
		// mirror image. angleSign keeps the overshoot outside the angle when the angle is
		// negative.
		if (direction == MoveDirection.Left)
		{
			g.DrawArc(pen, arcLeft, arcTop, arcRadius * 2, arcRadius * 2, (int)angle - 10 * -angleSign, -(int)angle + 15 * -angleSign);
		}
		else
		{
			g.DrawArc(pen, arcLeft, arcTop, arcRadius * 2, arcRadius * 2, 0 - (int)angle - 10 * angleSign, (int)angle + 15 * angleSign);
		}
		g.Transform = previousTransform;
		previousTransform.Dispose();
		pivotRotation.Dispose();
		// The degree label shows the rounded absolute value. A unit named Radian instead shows the
		// signed value converted to radians, with an arc suffix.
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
		SizeF labelSize = g.MeasureString(text, font);
		Line2 line2 = new Line2(new Vector2(anchor.X, anchor.Y), new Vector2(firstLegEnd.X, firstLegEnd.Y));
		line2.Rotate(new Vector2(anchor.X, anchor.Y), Util.DegreesToRadians(rotation));
		Line2 line3 = new Line2(new Vector2(anchor.X, anchor.Y), new Vector2(secondLegEnd.X, secondLegEnd.Y));
		line3.Rotate(new Vector2(anchor.X, anchor.Y), Util.DegreesToRadians(rotation));
		Vector2 labelPosition = new Vector2();
		// Label x comes from the legs turned by rotation, the same way the figure was drawn. If
		// the turned first leg points left, the label goes left of its tip, clamped at x 0.
		// Otherwise it sits left or right of the legs according to direction, and distance pushes
		// it further out depending on which way the second leg points.
		if (line2.p1.x > line2.p2.x)
		{
			labelPosition.x = line2.p2.x - (double)Util.RoundToInt(labelSize.Width) - 5.0 - (double)distance;
			if (labelPosition.x < 0.0)
			{
				labelPosition.x = 0.0;
			}
		}
		else
		{
			if (direction == MoveDirection.Left)
			{
				labelPosition.x = anchor.X - lineLength - (double)labelSize.Width;
				if (line3.p2.x < line3.p1.x)
				{
					labelPosition.x -= distance;
				}
			}
			else
			{
				labelPosition.x = anchor.X + lineLength;
			}
			if (line3.p2.x > line3.p1.x)
			{
				labelPosition.x += distance;
			}
		}
		// The chord between the two leg ends is rotated, then cut back by half its Length at its
		// far end; that end's y becomes the label's vertical centre.
		line2 = new Line2(new Vector2(firstLegEnd.X, firstLegEnd.Y), new Vector2(secondLegEnd.X, secondLegEnd.Y));
		line2.Rotate(new Vector2(anchor.X, anchor.Y), Util.DegreesToRadians(rotation));
		line2.Extend(0.0, (0.0 - line2.Length) / 2.0);
		int chordMidY = Util.RoundToInt(line2.p2.y);
		labelPosition.y = chordMidY - Util.RoundToInt((double)labelSize.Height / 2.0);
		if (selected)
		{
			g.DrawString(text, font, Brushes.Red, (float)(int)labelPosition.x, (float)(int)labelPosition.y);
		}
		else
		{
			g.DrawString(text, font, brush, (float)(int)labelPosition.x, (float)(int)labelPosition.y);
		}
		// Only the label rectangle, 5 pixels wider than the text, is selectable; the legs and the
		// arc are not.
		selectPoly.Points.Clear();
		selectPoly.Points.Add(new Vector2(labelPosition.x, labelPosition.y));
		selectPoly.Points.Add(new Vector2(labelPosition.x + (double)labelSize.Width + 5.0, labelPosition.y));
		selectPoly.Points.Add(new Vector2(selectPoly.Points[1].x, labelPosition.y + (double)labelSize.Height));
		selectPoly.Points.Add(new Vector2(selectPoly.Points[0].x, selectPoly.Points[2].y));
		pen.Dispose();
	}

	protected override void CopyValues(SketchPrimitive clone)
	{
		// position reaches the clone through the constructor in Clone, and the rest of the drawing
		// state is copied here. offset is cloned so the two objects do not share one Vector2.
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
