/*
 * Builds a cumulative running-length dimension, either along P1–P2 or along an explicit point
 * list, and supplies label data for each point to child texts. Construction and deserialization
 * fill linePoints in one of two ways: they copy the stored points, or they intersect P1–P2 with
 * objects on the active foil of a 2D view. labelValues then hold signed lengths measured from
 * cumulativeOrigin, and labelPositions place a label beside each point. Insert2DRep draws the
 * offset line, guide lines and margin marks. The GetAuto* methods answer queries by child text
 * index and rebuild missing lists on demand.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// Each child text index maps to one entry of linePoints, labelValues, labelPositions and
	/// labelModifiers, and all four keep the same point order.
	/// </summary>
	[Serializable]
	public class BMeasureCumulative : BMeasure, IChildTextProvider
	{
		/// <summary>
		/// Point from which label values count: points before it along the line get negative values
		/// and points after it get positive ones.
		/// </summary>
		Vector3 cumulativeOrigin;
		/// <summary>
		/// Ordered dimension points; in the auto case P1 is first and P2 is last, and each point's
		/// index is its child text index.
		/// </summary>
		Vector3List linePoints;
		/// <summary>
		/// Signed running length for each entry of linePoints, rebuilt by ComputeLabelValues.
		/// </summary>
		DoubleList labelValues;
		/// <summary>
		/// World-coordinate label anchor for each entry of linePoints, rebuilt by
		/// ComputeLabelPositions.
		/// </summary>
		Vector3List labelPositions;
		/// <summary>
		/// Text modifier for each label; the array is reallocated empty whenever labelValues is
		/// rebuilt, and GetAutoText fills it one slot at a time.
		/// </summary>
		V2DTextModifier[] labelModifiers;
		public BMeasureCumulative(Document doc, IView view, bool viewSpecific, Vector3 p1, Vector3 p2, double distance, bool onLeftSide, MeasureCumulativeProperties properties, Vector3 cumulativeOrigin)
			: base(doc, viewSpecific, p1, p2, distance, onLeftSide, MeasureType.CumulativeAuto, properties)
		{
			// A null origin falls back to a copy of P1, so label values start at zero on the first
			// point.
			if (cumulativeOrigin != null)
			{
				this.cumulativeOrigin = cumulativeOrigin;
			}
			else
			{
				this.cumulativeOrigin = new Vector3(p1);
			}
			// Lines must exist before the label texts, because CreateLabelTexts does nothing while
			// linePoints is empty.
			CreateLines();
			CreateLabelTexts();
		}
		public BMeasureCumulative(Document doc, IView view, bool viewSpecific, Vector3List points, double distance, bool onLeftSide, MeasureCumulativeProperties properties, Vector3 cumulativeOrigin)
			: base(doc, viewSpecific, points, distance, onLeftSide, MeasureType.CumulativeNPoints, properties)
		{
			if (cumulativeOrigin != null)
			{
				this.cumulativeOrigin = cumulativeOrigin;
			}
			else
			{
				// With no origin given, a copy of the first supplied point is used, so points must
				// hold at least one entry.
				this.cumulativeOrigin = new Vector3(points[0]);
			}
			CreateLines();
			CreateLabelTexts();
		}
		/// <summary>
		/// Copies only the origin; lines, values and positions stay null until Insert2DRep or a
		/// GetAuto* method rebuilds them on first use.
		/// </summary>
		public BMeasureCumulative(BMeasureCumulative source)
			: base(source)
		{
			cumulativeOrigin = source.cumulativeOrigin;
		}
		protected BMeasureCumulative(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// The key must match the one written in GetObjectData.
			cumulativeOrigin = (Vector3)info.GetValue("CumulativeOrigin", typeof(Vector3));
		}
		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			// Stored points are reused as line points when present, and lines are recomputed
			// otherwise; the first path leaves labelPositions unset, so GetAutoPosition later
			// calls CreateLines.
			if (Points != null)
			{
				if (Points.Count > 0)
				{
					linePoints = new Vector3List(Points);
					return;
				}
			}
			CreateLines();
		}
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("CumulativeOrigin", this.cumulativeOrigin);
		}
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Draws only when the view manager's view-specific preference matches this measure's
			// own flag; either kind of mismatch draws nothing.
			if (viewMan.PrefersViewSpecific && !IsViewSpecific || !viewMan.PrefersViewSpecific && IsViewSpecific) return;
			ViewManSection viewManSection = viewMan as ViewManSection;
			// Rebuilds lines and positions when no lines have been computed yet, for example after
			// the copy constructor.
			if (linePoints == null || linePoints.Count <= 0)
			{
				ComputeLinePoints(viewMan);
				ComputeLabelPositions(viewMan);
				if (linePoints == null || linePoints.Capacity <= 0)
				{
					return;
				}
			}
			Vector2 p1View = new Vector2(viewMan.WCtoViewManC(P1));
			Vector2 p2View = new Vector2(viewMan.WCtoViewManC(P2));
			// direction is the unit vector from P1 to P2 in view coordinates, and the two normals
			// give the two offset sides.
			Vector2 direction = p2View.SubtractNormalized(p1View);
			Vector2 leftNormal = direction.Perpendiculared();
			Vector2 rightNormal = direction.PerpendicularedRight();
			Vector2 lineStart;
			Vector2 lineEnd;
			if (OnLeftSide)
			{
				lineStart = p1View.AddedToPoint(Distance, leftNormal);
				lineEnd = p2View.AddedToPoint(Distance, leftNormal);
			}
			else
			{
				lineStart = p1View.AddedToPoint(Distance, rightNormal);
				lineEnd = p2View.AddedToPoint(Distance, rightNormal);
			}
			// The dimension line is shifted Distance toward the chosen side and extended by
			// ExtensionLength past both ends before it is converted back to world coordinates.
			Vector3 extendedStart = viewMan.ViewManCtoWC(new Vector3(lineStart + direction.Inverted() * Props.ExtensionLength));
			Vector3 extendedEnd = viewMan.ViewManCtoWC(new Vector3(lineEnd + direction * Props.ExtensionLength));
			// Section view managers get the NoClip variants, and every primitive below makes the
			// same choice.
			if (viewManSection != null)
			{
				viewManSection.InsertLineSegmentNoClip(this, extendedStart, extendedEnd, LineProperties.Default, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
			}
			else
			{
				viewMan.InsertLineSegment(this, extendedStart, extendedEnd, LineProperties.Default, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
			}
			IVector3Enumerator enumerator = linePoints.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Vector3 current = enumerator.Current;
					Vector2 pointView = new Vector2(viewMan.WCtoViewManC(current));
					Vector2 stripStart = new Vector2(pointView);
					// The selection strip starts 0.05 behind the point, is 0.1 wide across the
					// line and distanceToText long along it, and is drawn only while selected.
					stripStart.AddToPoint(0.05, direction.Inverted());
					Poly2 poly = new Poly2();
					poly.Points.Add(stripStart.AddedToPoint(0.05, leftNormal));
					poly.Points.Add(stripStart.AddedToPoint(0.05, rightNormal));
					poly.Points.Add(poly.Points[1].AddedToPoint(BMeasure.distanceToText, direction));
					poly.Points.Add(poly.Points[0].AddedToPoint(BMeasure.distanceToText, direction));
					poly.Closed = true;
					viewMan.InsertPoly2(this, poly, LineProperties.Default, BMeasure.fillProps, V2DObjectBehaviorFlags.DrawSelectedOnly);
					// Moves the point onto the offset dimension line, where a guide line of
					// GuideLength is centred across the line.
					pointView.AddToPoint(Distance, OnLeftSide ? leftNormal : rightNormal);
					Vector3 firstPoint = viewMan.ViewManCtoWC(new Vector3(pointView.AddedToPoint(Props.GuideLength / 2.0, rightNormal)));
					Vector3 secondPoint = viewMan.ViewManCtoWC(new Vector3(pointView.AddedToPoint(Props.GuideLength / 2.0, leftNormal)));
					if (viewManSection != null)
					{
						viewManSection.InsertLineSegmentNoClip(this, firstPoint, secondPoint, Props.GuideLineProps, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
					}
					else
					{
						viewMan.InsertLineSegment(this, firstPoint, secondPoint, Props.GuideLineProps, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
					}
					if (Props.MarginStyle == MarginStyle.Line)
					{
						// Equal steps along direction and the left normal make tickDirection the
						// unit diagonal at 45° between them, so a tick of length MarginLength
						// crosses the point obliquely.
						Vector2 tickDirection = pointView.AddedToPoint(Props.GuideLength / 2.0, direction).AddedToPoint(Props.GuideLength / 2.0, leftNormal).SubtractNormalized(pointView);
						Vector3 firstPoint2 = viewMan.ViewManCtoWC(new Vector3(pointView.AddedToPoint(Props.MarginLength / 2.0, tickDirection)));
						Vector3 secondPoint2 = viewMan.ViewManCtoWC(new Vector3(pointView.AddedToPoint(Props.MarginLength / 2.0, tickDirection.Inverted())));
						if (viewManSection != null)
						{
							viewManSection.InsertLineSegmentNoClip(this, firstPoint2, secondPoint2, Props.MarginLineProps, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
						}
						else
						{
							viewMan.InsertLineSegment(this, firstPoint2, secondPoint2, Props.MarginLineProps, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
						}
					}
					else
					{
						// Any other margin style draws a circle of diameter MarginLength,
						// approximated by 32 segments.
						Poly2 marginCircle = new Circle2(pointView, Props.MarginLength / 2.0).Discretize(32);
						if (viewManSection != null)
						{
							viewManSection.InsertPoly2ExNoClip(this, new Poly2Ex(marginCircle), LineProperties.Default, FillProperties.Empty, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
						}
						else
						{
							viewMan.InsertPoly2Ex(this, new Poly2Ex(marginCircle), LineProperties.Default, FillProperties.Empty, V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable);
						}
					}
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}
		public Vector3 GetAutoPosition(int childTextIndex)
		{
			// Rebuilds when either list is missing; it throws if positions are still null, which
			// happens when no 2D view manager was found, or if the index is past the end.
			if (linePoints == null || labelPositions == null)
			{
				CreateLines();
			}
			if (labelPositions == null)
			{
				throw new BaseNullReferenceException("List of calculated label positions is null. Program flow error within BMeasureCumulative.cs.");
			}
			if (childTextIndex >= labelPositions.Count)
			{
				throw new BaseIndexOutOfRangeException("childTextIndex higher then list of label positions.");
			}
			return new Vector3(labelPositions[childTextIndex]);
		}
		public string GetAutoText(int childTextIndex)
		{
			// Values are computed lazily, and lines are built first when they are missing.
			if (labelValues == null)
			{
				if (linePoints == null)
				{
					CreateLines();
				}
				ComputeLabelValues();
			}
			if (labelValues == null)
			{
				throw new BaseNullReferenceException("List of calculated label values is null. Program flow error within BMeasureCumulative.cs.");
			}
			if (labelValues.Count <= childTextIndex)
			{
				throw new BaseIndexOutOfRangeException("childTextIndex higher then list of label positions.");
			}
			double textValue = labelValues[childTextIndex];
			// The text is the formatted signed length for this point, for example -5 for a point 5
			// units before the origin.
			string formatedText = Props.GetFormatedText(textValue);
			// Moves the modifier currently set on Props into this label's slot and clears it on
			// Props, so only the first label requested after it was set receives it; failures are
			// logged at debug level.
			if (Props.TextModifier != null && labelModifiers != null)
			{
				try
				{
					labelModifiers[childTextIndex] = Props.TextModifier;
					Props.TextModifier = null;
				}
				catch (Exception ex)
				{
					Logging.Log(this, "Failed to copy text modifier and set parent text modifier to null", ex, LoggingType.Debug);
				}
			}
			return formatedText;
		}
		public double GetAutoAngle(int childTextIndex)
		{
			// Folds the angle so labels read upright: values in [3π/2, 2π] lose 2π, values at or
			// below -π/2 gain π, and values above π/2 lose π. For example, 2.0 becomes about -1.14
			// and 5.0 becomes about -1.28.
			double angle = Props.TextProps.Angle;
			if (angle >= 4.71238898038469 && angle <= 6.283185307179586)
			{
				angle -= 6.283185307179586;
			}
			else if (angle < -1.5707963267948966 || Util.NearEqual(angle, -1.5707963267948966))
			{
				angle += 3.141592653589793;
			}
			else if (angle > 1.5707963267948966)
			{
				angle -= 3.141592653589793;
			}
			return angle;
		}
		public HAlignment GetAutoHAlign(int childTextIndex)
		{
			// Top aligns text left, Bottom aligns it right, and Middle or any other behaviour
			// centres it; the index is not used.
			HAlignment result = HAlignment.Center;
			if (Props.TextBehavior == TextBehavior.Top)
			{
				result = HAlignment.Left;
			}
			else
			{
				if (Props.TextBehavior == TextBehavior.Bottom)
				{
					result = HAlignment.Right;
				}
			}
			return result;
		}
		public VAlignment GetAutoVAlign(int childTextIndex)
		{
			return VAlignment.Bottom;
		}
		public Torvolio.CyCore.V2D.V2DTextModifier GetAutoModifier(int childTextIndex)
		{
			// Returns null when no modifiers are allocated or the index is past the array; an
			// exception during the lookup is logged and also gives null.
			Torvolio.CyCore.V2D.V2DTextModifier result = null;
			if (labelModifiers != null)
			{
				if (labelModifiers.Length > childTextIndex)
				{
					try
					{
						result = labelModifiers[childTextIndex];
					}
					catch (Exception ex)
					{
						result = null;
						Logging.Log(this, "Failed to get label modifier", ex, LoggingType.Debug);
					}
				}
			}
			return result;
		}
		public override void CreateLines()
		{
			// Takes the active view map if it is 2D, or else the first document view whose map is
			// 2D; viewMan2D may stay null, and the compute methods then return early.
			ViewMan2D viewMan2D = null;
			ViewMap2D viewMap2D = Application.ActiveViewMap as ViewMap2D;
			if (viewMap2D == null)
			{
				IIViewEnumerator enumerator = Document.Views.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						IView current = enumerator.Current;
						viewMap2D = (current.ViewMap as ViewMap2D);
						if (viewMap2D != null)
						{
							viewMan2D = (viewMap2D.ViewMan as ViewMan2D);
							break;
						}
					}
				}
				finally
				{
					IDisposable disposable = enumerator as IDisposable;
					if (disposable != null)
					{
						disposable.Dispose();
					}
				}
			}
			else
			{
				viewMan2D = (viewMap2D.ViewMan as ViewMan2D);
			}
			// An explicit point list is copied as it is, even without a view manager; only the
			// auto type searches for intersections.
			if (Type == MeasureType.CumulativeNPoints)
			{
				if (Points != null)
				{
					if (Points.Count > 0)
					{
						linePoints = new Vector3List(Points);
					}
				}
				ComputeLabelPositions(viewMan2D);
				return;
			}
			if (Type == MeasureType.CumulativeAuto)
			{
				ComputeLinePoints(viewMan2D);
				ComputeLabelPositions(viewMan2D);
			}
		}
		/// <summary>
		/// Overrides the base handler with no action.
		/// </summary>
		protected override void OnViewCreated(ViewEventArgs e)
		{
		}
		void ComputeLinePoints(ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return;
			}
			// Returns when the manager prefers view-specific objects and this measure is not one;
			// unlike Insert2DRep, the reverse mismatch still computes.
			if (viewMan.PrefersViewSpecific && !IsViewSpecific)
			{
				return;
			}
			if (Type == MeasureType.CumulativeNPoints)
			{
				if (Points != null)
				{
					if (Points.Count > 0)
					{
						linePoints = new Vector3List(Points);
					}
				}
				return;
			}
			// Intersections are looked up in the manager's first view map, which must be 2D.
			ViewMap2D viewMap2D = viewMan[0] as ViewMap2D;
			if (viewMap2D == null)
			{
				return;
			}
			BaseObjectCollList usedObjects = new BaseObjectCollList();
			Vector3List intersectionPoints = new Vector3List();
			Line3 line = new Line3(this.P1, this.P2);
			BaseObjectCollList crossedObjects = viewMan.ObjectsIntersectedByLine(viewMap2D, line, null);
			// With no crossed objects the line consists of only P1 and P2.
			if (crossedObjects == null)
			{
				linePoints = new Vector3List();
				linePoints.Add(P1);
				linePoints.Add(P2);
				return;
			}
			IIBaseObjectEnumerator enumerator = crossedObjects.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					BaseObject baseObject = (BaseObject)enumerator.Current;
					// Only objects on the active foil that can report measure intersections
					// contribute, and each contributing object is recorded once for referencing
					// later.
					if (baseObject.Foil == viewMap2D.ActiveFoil && baseObject is IMeasureIntersectionLinesProvider)
					{
						Vector3List objectPoints = new Vector3List();
						if (viewMap2D.GetMeasureIntersectionPoints(baseObject, line, objectPoints))
						{
							if (objectPoints.Count > 0)
							{
								intersectionPoints.AddRange(objectPoints);
							}
							if (!usedObjects.Contains(baseObject))
							{
								usedObjects.Add(baseObject);
							}
						}
					}
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
			Vector3List sortedPoints = new Vector3List();
			Vector2 p1View = new Vector2(viewMan.WCtoViewManC(this.P1));
			Vector2 p2View = new Vector2(viewMan.WCtoViewManC(this.P2));
			// Repeatedly takes the remaining point closest to P1 in view coordinates, so points
			// come out ordered from P1. A point coinciding with P1 or P2 is dropped, because both
			// ends are added separately. For example, distances 7, 2, 0 and 4 from P1 give 2, 4,
			// 7.
			while (intersectionPoints.Count > 0)
			{
				bool isEndPoint = false;
				// Starting bound is unlimited, so the nearest remaining point is always chosen and
				// removed on each pass.
				double nearestDistance = double.MaxValue;
				int nearestIndex = -1;
				for (int i = 0; i < intersectionPoints.Count; i++)
				{
					Vector2 pointView = new Vector2(viewMan.WCtoViewManC(intersectionPoints[i]));
					isEndPoint = (pointView.NearEqual(p1View) || pointView.NearEqual(p2View));
					if (isEndPoint)
					{
						nearestIndex = i;
						break;
					}
					if (p1View.GetDistanceTo(pointView) < nearestDistance)
					{
						nearestDistance = p1View.GetDistanceTo(pointView);
						nearestIndex = i;
					}
				}
				if (nearestIndex != -1)
				{
					if (!isEndPoint)
					{
						sortedPoints.Add(intersectionPoints[nearestIndex]);
					}
					intersectionPoints.RemoveAt(nearestIndex);
				}
			}
			// Removes repeated intersection points before P1 and P2 are placed at the two ends.
			sortedPoints.RemoveDuplicates();
			linePoints = new Vector3List();
			linePoints.Add(P1);
			linePoints.AddRange(sortedPoints);
			linePoints.Add(P2);
			// Each contributing object gets a reference from this measure unless it already has
			// one.
			enumerator = usedObjects.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					BaseObject baseObject = (BaseObject)enumerator.Current;
					if (!IsAlreadyReferenced(baseObject))
					{
						AddReferenceTo(baseObject);
					}
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}
		void CreateLabelTexts()
		{
			if (linePoints == null || linePoints.Count <= 0)
			{
				return;
			}
			// Uses the same view lookup as CreateLines but also needs the IView, and does nothing
			// unless both are found.
			ViewMan2D viewMan2D = null;
			IView view = null;
			ViewMap2D viewMap2D = Application.ActiveViewMap as ViewMap2D;
			if (viewMap2D == null)
			{
				IIViewEnumerator enumerator = Document.Views.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						IView current = enumerator.Current;
						viewMap2D = (current.ViewMap as ViewMap2D);
						if (viewMap2D != null)
						{
							viewMan2D = (viewMap2D.ViewMan as ViewMan2D);
							view = current;
							break;
						}
					}
				}
				finally
				{
					IDisposable disposable = enumerator as IDisposable;
					if (disposable != null)
					{
						disposable.Dispose();
					}
				}
			}
			else
			{
				viewMan2D = (viewMap2D.ViewMan as ViewMan2D);
				view = viewMap2D.View;
			}
			if (viewMan2D == null || view == null)
			{
				return;
			}
			// Fills labelValues and allocates labelModifiers before any text asks for them.
			ComputeLabelValues();
			Vector2 p1View = new Vector2(viewMan2D.WCtoViewManC(P1));
			Vector2 p2View = new Vector2(viewMan2D.WCtoViewManC(P2));
			// offsetDirection is the unit normal on the configured side, computed before the side
			// flag is flipped below.
			Vector2 offsetDirection = p2View.SubtractNormalized(p1View);
			bool onLeftSide = OnLeftSide;
			if (onLeftSide)
			{
				offsetDirection.Perpendicular();
			}
			else
			{
				offsetDirection.PerpendicularRight();
			}
			// When P1 has a larger view x or y than P2, the side is flipped, but only for the text
			// angle.
			if (p1View.x > p2View.x || p1View.y > p2View.y)
			{
				onLeftSide = !onLeftSide;
			}
			double angle = Props.TextProps.Angle;
			// Turns the text a quarter turn and folds it with the same rules as GetAutoAngle; the
			// result is written back into the shared Props.TextProps, so GetAutoAngle reports it
			// too.
			angle += (onLeftSide ? -1.5707963267948966 : 1.5707963267948966);
			if (angle >= 4.71238898038469 && angle <= 6.283185307179586)
			{
				angle -= 6.283185307179586;
			}
			else if (angle < -1.5707963267948966 || Util.NearEqual(angle, -1.5707963267948966))
			{
				angle += 3.141592653589793;
			}
			else if (angle > 1.5707963267948966)
			{
				angle -= 3.141592653589793;
			}
			Props.TextProps.Angle = angle;
			int textIndex = 0;
			IVector3Enumerator enumerator2 = linePoints.GetEnumerator();
			try
			{
				while (enumerator2.MoveNext())
				{
					Vector3 current = enumerator2.Current;
					Vector2 labelView = new Vector2(viewMan2D.WCtoViewManC(current));
					labelView.AddToPoint(Distance, offsetDirection);
					// Creates one BMeasureText per line point, each with its own copy of the text
					// properties and with the point's index, placed Distance off the line.
					BMeasureText measureText = new BMeasureText(Document, this, view, new TextProperties(Props.TextProps), textIndex);
					measureText.Transformation.Reset();
					measureText.Transformation.MoveTo(viewMan2D.ViewManCtoWC(new Vector3(labelView)));
					textIndex++;
				}
			}
			finally
			{
				IDisposable disposable = enumerator2 as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}
		void ComputeLabelValues()
		{
			// Values are running lengths from the first point, unless a later point matches
			// cumulativeOrigin; then all values are recomputed relative to that point. For
			// example, points at 0, 2, 5, 9 with the origin at the third give 0, 2, then -5, -3,
			// 0, 4. An origin on the first point is never tested but gives the same result.
			if (linePoints == null || linePoints.Count <= 0)
			{
				return;
			}
			if (labelValues == null)
			{
				labelValues = new DoubleList();
			}
			else
			{
				labelValues.Clear();
			}
			double runningLength = 0.0;
			labelValues.Add(runningLength);
			int pointIndex = 1;
			while (pointIndex < linePoints.Count)
			{
				if (cumulativeOrigin.NearEqual(linePoints[pointIndex]))
				{
					runningLength = 0.0;
					int originIndex = pointIndex;
					double[] valuesFromOrigin = new double[linePoints.Count];
					valuesFromOrigin[pointIndex] = 0.0;
					// Walks back from the origin subtracting segment lengths, then forward adding
					// them; the outer loop stops after this.
					while (pointIndex > 0)
					{
						double segmentLength = (linePoints[pointIndex] - linePoints[pointIndex - 1]).Length;
						runningLength -= segmentLength;
						valuesFromOrigin[pointIndex - 1] = runningLength;
						pointIndex--;
					}
					pointIndex = originIndex + 1;
					runningLength = 0.0;
					while (pointIndex < linePoints.Count)
					{
						double segmentLength = (linePoints[pointIndex] - linePoints[pointIndex - 1]).Length;
						runningLength += segmentLength;
						valuesFromOrigin[pointIndex] = runningLength;
						pointIndex++;
					}
					labelValues.Clear();
					labelValues.AddRange(valuesFromOrigin);
					break;
				}
				runningLength += (linePoints[pointIndex] - linePoints[pointIndex - 1]).Length;
				labelValues.Add(runningLength);
				pointIndex++;
			}
			// Allocating here discards any modifiers that GetAutoText moved in earlier.
			labelModifiers = new V2DTextModifier[labelValues.Count];
		}
		void ComputeLabelPositions(ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return;
			}
			if (labelPositions == null)
			{
				labelPositions = new Vector3List();
			}
			labelPositions.Clear();
			Vector2 p1View = new Vector2(viewMan.WCtoViewManC(P1));
			Vector2 p2View = new Vector2(viewMan.WCtoViewManC(P2));
			Vector2 offsetDirection = p2View.SubtractNormalized(p1View);
			bool onLeftSide = OnLeftSide;
			if (onLeftSide)
			{
				offsetDirection.Perpendicular();
			}
			else
			{
				offsetDirection.PerpendicularRight();
			}
			if (p1View.x > p2View.x || p1View.y > p2View.y)
			{
				onLeftSide = !onLeftSide;
			}
			// Half the guide length shifts each label. With GuideLength 4, Top gives +2 on the
			// left side and -2 on the right, Bottom gives the reverse, Middle gives 0, and any
			// other behaviour gives +2.
			double labelOffset = Props.GuideLength / 2.0;
			if (Props.TextBehavior == TextBehavior.Top && !onLeftSide)
			{
				labelOffset *= -1.0;
			}
			else
			{
				if (Props.TextBehavior == TextBehavior.Top && onLeftSide)
				{
					labelOffset *= 1.0;
				}
				else
				{
					if (Props.TextBehavior == TextBehavior.Bottom && !onLeftSide)
					{
						labelOffset *= 1.0;
					}
					else
					{
						if (Props.TextBehavior == TextBehavior.Bottom && onLeftSide)
						{
							labelOffset *= -1.0;
						}
						else
						{
							if (Props.TextBehavior == TextBehavior.Middle)
							{
								labelOffset = 0.0;
							}
						}
					}
				}
			}
			IVector3Enumerator enumerator = linePoints.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Vector3 current = enumerator.Current;
					Vector2 labelView = new Vector2(viewMan.WCtoViewManC(current));
					// The final anchor is the point moved Distance plus labelOffset along
					// offsetDirection, then converted back to world coordinates.
					labelView.AddToPoint(Distance, offsetDirection);
					labelView.AddToPoint(labelOffset, offsetDirection);
					labelPositions.Add(viewMan.ViewManCtoWC(new Vector3(labelView)));
				}
			}
			finally
			{
				IDisposable disposable = enumerator as IDisposable;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}
	}
}
