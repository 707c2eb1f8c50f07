namespace Brivelin.CyCore.Measuring
{
	using Brivelin.CyCore;
	using Brivelin.CyCore.Text;
	using Brivelin.CyCore.V2D;
	using Brivelin.CyGUI;
	using Brivelin.PrilaZo;
	using Brivelin.CyMath;
	using Geo2D = Brivelin.CyMath.Geo2D;

	/// <summary>
	/// The BMeasuring class.
	/// </summary>
	public class BMeasuring : BaseObject
	{
		private readonly MeasuringType measuringType;					// type of object, e.g. Distance or angle
		
		private readonly Vector3 start;									// start handle point of measurement
		private readonly Vector3 end;									// end handle point of measurement

		public BMeasuring(Document doc, bool viewSpecific, Vector3 sp, Vector3 ep,
			MeasuringType measuringType, MeasuringProperties properties) : base(doc)
		{
			this.measuringType = measuringType;
			this.start = sp;
			this.end = ep;
			
			// A null properties argument falls back to the default properties; the object always
			// keeps its own clone, so later edits to the caller's instance do not affect it.
			if (properties == null)
				properties = new MeasuringProperties();
            int index = this.objectProps.Add((MeasuringProperties) properties.Clone());
			
			this.objectViewSpecific = viewSpecific;
			this.DrawingPriority = 20;
		} // constructor

		/// <summary>
		/// Clone and CloneUndo return null, and the transform methods do nothing; callers must cope
		/// with these objects not being copied or moved.
		/// </summary>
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

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Drawn only where the view's preference matches this object's view-specific flag.
			if ((viewMan.PrefersViewSpecific && !IsViewSpecific) ||
				(!viewMan.PrefersViewSpecific && IsViewSpecific))
				return;

			viewMan.InsertLineSegment(this,
				this.start, this.end, Props.LineProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);

			Vector2 startv2 = new Vector2(viewMan.WCtoViewManC(this.start));// Convert Vector3 to Vector2
			Vector2 endv2 = new Vector2(viewMan.WCtoViewManC(this.end));

			// Arrow size is derived from the on-screen length d; a zero-length measurement gives
			// no direction for the arrow heads.
			double d = startv2.GetDistanceTo(endv2);
			Vector2 e = endv2.SubtractNormalized(startv2);
			// End arrow: tip at the end point, base centred one arrow length back toward the
			// start, half-width CursorArrowWidth(d) to each side.
			Vector2 p = endv2.AddedToPoint(CursorMeasuring.CursorArrowLength(d), e.Inverted());
			Vector2 q = p.AddedToPoint(CursorMeasuring.CursorArrowWidth(d), e.Perpendiculared());
			Vector2 r = p.AddedToPoint(CursorMeasuring.CursorArrowWidth(d), e.PerpendicularedRight());


			Geo2D.Poly2 poly = new Geo2D.Poly2();
			poly.Closed = true;
			poly.Points.Add(endv2);
			poly.Points.Add(q);
			poly.Points.Add(r);
			viewMan.InsertPoly2(this, poly,
				Props.LineProps, Props.FillProps,
				V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);

			// Start arrow mirrors the end arrow; the sides are swapped so both triangles keep the
			// same winding.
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
			// Falls back to a plain localized format when no length unit is configured at index 1.
			Unit lengthUnit = Application.Settings.Unit.Units[1];
			if (lengthUnit != null)
			{
				textProps1.Text = lengthUnit.FormatValue(d, true);
			}
			else
			{
				textProps1.Text = string.Format(Lang.PP.L(16748), d, Lang.PP.L(16769));
			}
			textProps1.Angle = endv2.Subtracted(startv2).Angle;
			System.Windows.Forms.Form f = Application.ActiveView as System.Windows.Forms.Form;
			// Text size is measured with the active form's Graphics; without an active form the
			// labels are skipped.
			if(f == null)	return;
			System.Drawing.Graphics g = f.CreateGraphics();
			double width1 = 0.0;
			double height1 = 0.0;
			double scale1 = 1.0;
			if(V2DText.GetTextBoxDIN(g, textProps1.Font, textProps1.Text, ref width1, ref height1))
			{
				double s = viewMan.Scale;
				// Adapt font size if text is too long
				double h = height1 * s;
				// Text taller than twice the length is shrunk to fit, but never below a quarter:
				// height 10 and d 2 give scale 0.4.
				if(h > 2 * d)
				{
					scale1 = System.Math.Max(0.25, 2 * d / h);
					width1 *= scale1;
					height1 *= scale1;
				}
				// The distance label sits half a text height toward the start side and one text
				// width to the left of the midpoint.
				textPos1 = textPos1.AddedToPoint(s * height1 / 2, e.Inverted());
				textPos1 = textPos1.AddedToPoint(s * width1, e.Perpendiculared());
				Vector3 vpoint = viewMan.ViewManCtoWC(new Vector3(textPos1));
				viewMan.InsertText(this, vpoint, textProps1.Text, textProps1.Font,
					width1, height1, textProps1.Angle, textProps1.Color, textProps1.LineCount,
					V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
			}


			// Set Angle Value
			textPos1 = startv2.MidPoint(endv2);
			// Uses the angle stored for the distance label, so both labels are aligned with the
			// line.
			textProps1.Text = string.Format(Lang.PP.L(16772), Util.RadiansToDegrees(textProps1.Angle), Lang.PP.L(16793));
			width1 = 0.0;
			height1 = 0.0;
			if(V2DText.GetTextBoxDIN(g, textProps1.Font, textProps1.Text, ref width1, ref height1))
			{
				double s = viewMan.Scale;
				// The angle label reuses the distance label's shrink factor so both labels keep
				// the same size.
				if(scale1 < 1.0)
				{
					width1 *= scale1;
					height1 *= scale1;
				}
				textPos1 = textPos1.AddedToPoint(s * height1 / 2, e.Inverted());
				textPos1 = textPos1.AddedToPoint(s * width1 / 2, e.PerpendicularedRight());
				Vector3 vpoint = viewMan.ViewManCtoWC(new Vector3(textPos1));
				viewMan.InsertText(this, vpoint, textProps1.Text, textProps1.Font,
					width1, height1, textProps1.Angle, textProps1.Color, textProps1.LineCount,
					V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
			}
		} // Insert2DRep


		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override object CloneUndo()
		{
			return null;
		}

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
