/*
 * Holds one measurement as a document object: a start and an end handle point, its measuring type,
 * and a copy of its MeasuringProperties in the object's property list. Polygon and angle
 * measurements also keep a cloned 3D polyline. Insert2DRep draws two-point measurements as a line
 * with a filled arrowhead at each end and two labels, one for the length and one for the direction
 * angle. Polylines are handed to InsertPolyRep, which draws every segment and one centred label.
 * Geometry is worked out in view-manager coordinates and turned back into world coordinates for
 * insertion. The arrow sizes come from CursorMeasuring, so a stored measurement matches the live
 * cursor tag.
 */
namespace Torvolio.CyCore.Measuring
{
	using Torvolio.CyCore;
	using Torvolio.CyCore.Text;
	using Torvolio.CyCore.V2D;
	using Torvolio.CyGUI;
	using Torvolio.PrilaZo;
	using Torvolio.CyMath;
	using Geo2D = Torvolio.CyMath.Geo2D;

	/// <summary>
	/// The BMeasuring class.
	/// </summary>
	public class BMeasuring : BaseObject
	{
		private readonly MeasuringType measuringType;					// type of object, e.g. Distance or angle
		
		private readonly Vector3 start;									// start handle point of measurement
		private readonly Vector3 end;									// end handle point of measurement
		/// <summary>
		/// When this is set, Insert2DRep draws through InsertPolyRep instead of the two-arrow line.
		/// </summary>
		private readonly Torvolio.CyMath.Geo3D.Poly3 poly;				// measured polygon (Polygon) or arms (Angle); null for two points

		/// <summary>
		/// Stores the handles as given and adds a clone of the properties to objectProps, using
		/// fresh defaults when null is passed; Props reads that entry back.
		/// </summary>
		public BMeasuring(Document doc, bool viewSpecific, Vector3 sp, Vector3 ep,
			MeasuringType measuringType, MeasuringProperties properties) : base(doc)
		{
			this.measuringType = measuringType;
			this.start = sp;
			this.end = ep;
			
			if (properties == null)
				properties = new MeasuringProperties();
            int index = this.objectProps.Add((MeasuringProperties) properties.Clone());
			
			this.objectViewSpecific = viewSpecific;
			this.DrawingPriority = 20;
		} // constructor

		/// <summary>
		/// A measuring of a polygon (its length, and its area when closed) or of an angle (the
		/// points: end of the first arm, vertex, end of the second arm).
		/// </summary>
		public BMeasuring(Document doc, bool viewSpecific, Torvolio.CyMath.Geo3D.Poly3 poly,
			MeasuringType measuringType, MeasuringProperties properties)
			: this(doc, viewSpecific, new Vector3(poly.Points[0]), new Vector3(poly.Points[poly.Points.Count - 1]), measuringType, properties)
		{
			// The chained constructor has already taken the polyline's first and last points as
			// start and end, so poly must be non-null and hold at least one point; a clone is kept
			// rather than the caller's instance.
			this.poly = (Torvolio.CyMath.Geo3D.Poly3)poly.Clone();
		} // constructor

		public override object Clone()
		{
			return null;
		}

		public override bool IsMutableBy(Modifications modification)
		{
			return false;
		}

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
		}

		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
		}

		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
		}

		public override void Mirror(Plane plane, bool createUndoEntry)
		{
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
		}

		/// <summary>
		/// Two-point path: draws the segment, then the arrowheads, then the length label and the
		/// angle label. The labels need the active view to be a Form so the text can be measured;
		/// otherwise only the line and the arrows are inserted.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// A view-specific measuring is drawn in the view it was made in (its view foil shows in no
			// other), the plan too; a general one only where the view's new objects are general.
			if (viewMan.PrefersViewSpecific && !IsViewSpecific)
				return;

			if (this.poly != null)
			{
				InsertPolyRep(viewMan);
				return;
			}

			viewMan.InsertLineSegment(this,
				this.start, this.end, Props.LineProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);

			// All arrow and label geometry below is in view-manager coordinates, so d is the
			// on-plan distance used for arrow sizing and for the length text.
			Vector2 startv2 = new Vector2(viewMan.WCtoViewManC(this.start));// Convert Vector3 to Vector2
			Vector2 endv2 = new Vector2(viewMan.WCtoViewManC(this.end));

			double d = startv2.GetDistanceTo(endv2);
			Vector2 e = endv2.SubtractNormalized(startv2);
			// p lies CursorArrowLength(d) back from the end along the line, and q and r sit
			// CursorArrowWidth(d) to either side of p. For example, d = 1 gives a length of 0.1
			// and a width of 0.025; d = 0.2 gives 0.05 and 0.0125.
			Vector2 p = endv2.AddedToPoint(CursorMeasuring.CursorArrowLength(d), e.Inverted());
			Vector2 q = p.AddedToPoint(CursorMeasuring.CursorArrowWidth(d), e.Perpendiculared());
			Vector2 r = p.AddedToPoint(CursorMeasuring.CursorArrowWidth(d), e.PerpendicularedRight());


			// The triangle end, q, r is the end arrowhead; the same Poly2 is cleared and reused
			// for the start arrowhead.
			Geo2D.Poly2 poly = new Geo2D.Poly2();
			poly.Closed = true;
			poly.Points.Add(endv2);
			poly.Points.Add(q);
			poly.Points.Add(r);
			viewMan.InsertPoly2(this, poly,
				Props.LineProps, Props.FillProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);

			// This mirrors the end arrowhead through 180 degrees: m steps inward from the start
			// along e, and q and r swap sides, so both triangles keep the same winding.
			Vector2 m = startv2.AddedToPoint(CursorMeasuring.CursorArrowLength(d), e);
			q = m.AddedToPoint(CursorMeasuring.CursorArrowWidth(d), e.PerpendicularedRight());
			r = m.AddedToPoint(CursorMeasuring.CursorArrowWidth(d), e.Perpendiculared());
			poly.Points.Clear();
			poly.Points.Add(startv2);
			poly.Points.Add(q);
			poly.Points.Add(r);
			viewMan.InsertPoly2(this, poly,
				Props.LineProps, Props.FillProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);

			// Set Distance Value
			Vector2 textPos1 = startv2.MidPoint(endv2);
			TextProperties textProps1 = new TextProperties(typeof(BMeasuring), 0);
			// If no unit is configured, the value is formatted with a resource format string
			// instead.
			Unit lengthUnit = Application.Settings.Unit.Units[1];
			if (lengthUnit != null)
			{
				textProps1.Text = lengthUnit.FormatValue(d, true);
			}
			else
			{
				textProps1.Text = string.Format(A.PP.L(16748), d, A.PP.L(16769));
			}
			// The text angle is the segment's direction in view-manager coordinates; the angle
			// label further down reuses it both as its rotation and as its value.
			textProps1.Angle = endv2.Subtracted(startv2).Angle;
			System.Windows.Forms.Form f = Application.ActiveView as System.Windows.Forms.Form;
			if(f == null)	return;
			// Used only to measure the label boxes and disposed at the end of the method.
			System.Drawing.Graphics g = f.CreateGraphics();
			double width1 = 0.0;
			double height1 = 0.0;
			double scale1 = 1.0;
			if(V2DText.GetTextBoxDIN(g, textProps1.Font, textProps1.Text, ref width1, ref height1))
			{
				double s = viewMan.Scale;
				// Adapt font size if text is too long
				double h = height1 * s;
				// This shrinks both labels when the scaled text height exceeds twice the segment
				// length, but never below a quarter. For example, d = 1 and h = 4 give a scale of
				// 0.5; h = 20 would give 0.1, which is clamped to 0.25.
				if(h > 2 * d)
				{
					scale1 = System.Math.Max(0.25, 2 * d / h);
					width1 *= scale1;
					height1 *= scale1;
				}
				// The distance label is offset half its height against e and one full width to the
				// Perpendiculared side of the midpoint.
				textPos1 = textPos1.AddedToPoint(s * height1 / 2, e.Inverted());
				textPos1 = textPos1.AddedToPoint(s * width1, e.Perpendiculared());
				Vector3 vpoint = viewMan.ViewManCtoWC(new Vector3(textPos1));
				viewMan.InsertText(this, vpoint, textProps1.Text, textProps1.Font,
					s * width1, s * height1, textProps1.Angle, textProps1.Color, textProps1.LineCount,
					V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
			}


			// Set Angle Value
			textPos1 = startv2.MidPoint(endv2);
			// The second label shows the segment's direction in degrees and starts again from the
			// midpoint.
			textProps1.Text = string.Format(A.PP.L(16772), Util.RadiansToDegrees(textProps1.Angle), A.PP.L(16793));
			width1 = 0.0;
			height1 = 0.0;
			if(V2DText.GetTextBoxDIN(g, textProps1.Font, textProps1.Text, ref width1, ref height1))
			{
				double s = viewMan.Scale;
				// This applies the same shrink factor as the distance label, so both texts stay
				// the same size.
				if(scale1 < 1.0)
				{
					width1 *= scale1;
					height1 *= scale1;
				}
				textPos1 = textPos1.AddedToPoint(s * height1 / 2, e.Inverted());
				// This moves half a width to the other perpendicular side, so the angle text does
				// not overlap the distance text.
				textPos1 = textPos1.AddedToPoint(s * width1 / 2, e.PerpendicularedRight());
				Vector3 vpoint = viewMan.ViewManCtoWC(new Vector3(textPos1));
				viewMan.InsertText(this, vpoint, textProps1.Text, textProps1.Font,
					s * width1, s * height1, textProps1.Angle, textProps1.Color, textProps1.LineCount,
					V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
			}
			g.Dispose();
		} // Insert2DRep


		/// <summary>
		/// Draws the measured polygon or angle and writes its value: the length of the polygon
		/// (and its area when it is closed) at its middle, the angle at the vertex.
		/// </summary>
		private void InsertPolyRep(ViewMan2D viewMan)
		{
			// The polyline is projected into view-manager coordinates, where lengths, areas and
			// the angle are measured.
			Geo2D.Poly2 poly2 = new Geo2D.Poly2();
			foreach (Vector3 point in this.poly.Points)
			{
				poly2.Points.Add(new Vector2(viewMan.WCtoViewManC(point)));
			}
			// An angle's arms are never closed, even if the source polyline is.
			poly2.Closed = this.poly.Closed && this.measuringType == MeasuringType.Polygon;

			// A closed polyline has one segment per point and an open one has one fewer; the
			// modulo on the next line wraps the closing segment. For example, four closed points
			// give 0-1, 1-2, 2-3 and 3-0.
			int segmentCount = poly2.Closed ? poly2.Points.Count : poly2.Points.Count - 1;
			for (int i = 0; i < segmentCount; i++)
			{
				Vector2 a = poly2.Points[i];
				Vector2 b = poly2.Points[(i + 1) % poly2.Points.Count];
				viewMan.InsertLineSegment(this, viewMan.ViewManCtoWC(new Vector3(a)), viewMan.ViewManCtoWC(new Vector3(b)),
					Props.LineProps, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
			}

			Unit lengthUnit = Application.Settings.Unit.Units[1];
			string text;
			Vector2 textPosition;
			// With fewer than three points an angle measurement falls through to the length
			// branch.
			if (this.measuringType == MeasuringType.Angle && poly2.Points.Count >= 3)
			{
				Vector2 vertex = poly2.Points[1];
				Vector2 arm1 = poly2.Points[0].SubtractNormalized(vertex);
				Vector2 arm2 = poly2.Points[2].SubtractNormalized(vertex);
				// Atan2 of the cross and dot products gives the signed angle between the unit
				// arms, and Abs folds it into 0..π. For example, arms (1,0) and (0,1) give a cross
				// of 1 and a dot of 0, so π/2, shown as 90.0°.
				double angle = System.Math.Abs(System.Math.Atan2(arm1.x * arm2.y - arm1.y * arm2.x, arm1 * arm2));
				text = string.Format("{0:F1}\u00B0", Util.RadiansToDegrees(angle));
				Vector2 bisector = arm1 + arm2;
				double armLength = System.Math.Min(vertex.GetDistanceTo(poly2.Points[0]), vertex.GetDistanceTo(poly2.Points[2]));
				// The label goes half the shorter arm's length out along the normalized bisector.
				// For opposite arms (180°) the bisector has zero length, so the label sits on the
				// vertex.
				textPosition = bisector.Length > Util.Epsilon ?
					vertex.AddedToPoint(0.5 * armLength, bisector.SubtractNormalized(new Vector2())) : new Vector2(vertex);
			}
			else
			{
				double length = poly2.Length;
				text = lengthUnit != null ? lengthUnit.FormatValue(length, true) : length.ToString("F2");
				if (poly2.Closed && poly2.Points.Count >= 3)
				{
					// Abs makes the area independent of the point order.
					double area = System.Math.Abs(poly2.Area);
					string token = lengthUnit != null && lengthUnit.PresentationDescription != null ?
						lengthUnit.PresentationDescription.Token : string.Empty;
					// The presentation factor is squared because area scales with the square of
					// length. For example, a factor of 1000 turns an area of 2 into 2000000.
					double factor = lengthUnit != null ? lengthUnit.GetPresentationValue(1.0) : 1.0;
					text += "\n" + (area * factor * factor).ToString("F2") + " " + token + "\u00B2";
				}
				// A closed polygon is labelled at its centre, an open one at the middle of its
				// middle segment. For example, three points give segmentCount 2 and the label
				// lands on segment 1-2.
				textPosition = poly2.Closed ? poly2.GetCenter() : poly2.Points[segmentCount / 2].MidPoint(poly2.Points[segmentCount / 2 + 1]);
			}

			TextProperties textProps = new TextProperties(typeof(BMeasuring), 0);
			textProps.Text = text;
			textProps.TextData.HAlign = CyGUI.Drawing.HAlignment.Center;
			textProps.TextData.VAlign = CyGUI.Drawing.VAlignment.Center;
			// Text sizing uses the first view map's view, or null when the manager holds none.
			IView view = viewMan.Count > 0 ? viewMan[0].View : null;
			double worldHeight = 0.0;
			double worldWidth = 0.0;
			// If the text dimensions cannot be computed, the segments stay drawn without a label.
			if (!textProps.UpdateWorldDimensions(view, ref worldHeight, ref worldWidth))
				return;
			// Unscaled text dimensions are multiplied by the view scale, as Insert2DRep does with
			// s.
			if (!textProps.TextData.Scaled)
			{
				worldHeight *= viewMan.Scale;
				worldWidth *= viewMan.Scale;
			}
			viewMan.InsertText(this, viewMan.ViewManCtoWC(new Vector3(textPosition)), textProps, worldHeight, worldWidth,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable, this.DrawingPriority);
		} // InsertPolyRep


		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override object CloneUndo()
		{
			return null;
		}

		/// <summary>
		/// Returns the entry the constructor added, or null if objectProps holds no
		/// MeasuringProperties.
		/// </summary>
		public MeasuringProperties Props
		{
			get
			{
				return this.objectProps.GetTypedObject(typeof(MeasuringProperties)) as MeasuringProperties;
			}
		}

		public MeasuringType Type
		{
			get { return this.measuringType; }
		}

		/// <summary>
		///  Gets the first measuing point which is the measuing start.
		/// </summary>
		public Vector3 P1
		{
			get { return this.start; }
		}

		/// <summary>
		/// Gets the second measuing point which is the measuing end.
		/// </summary>
		public Vector3 P2
		{
			get { return this.end; }
		}
	} // BMeasuring-Class
} // BMeasuring-namespace
