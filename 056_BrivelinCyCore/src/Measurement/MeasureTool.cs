/*
 * Lets the user place measure objects in a 2D view by clicking points. Placed points arrive in
 * TransferPoint, which, by measure type, waits for more points, projects and collects points along
 * a line, shows a temporary helper measure, or builds the final object. DefinitiveTransfer and its
 * height overload create a BMeasure or BMeasureCumulative and insert it into the document, using
 * the view map captured on the first mouse down. Cumulative types work in two stages:
 * DefinitivePartialCumulativeTransfer draws a view-specific helper with red guide lines and pushes
 * a line constraint, and PartialCumulativeCleanUp must remove both before the final object is
 * made. Enter, Finish and Escape move the N-point types into a line-placing phase (lineMoving) or
 * reset the shared point lists.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// Measure tool
	/// </summary>
	public class MeasureTool : 
		Torvolio.CyCore.Tools.ToolNPoints                            // builds on a multi-point tool
	{
		/// <summary>
		/// Phase counter for the N-point types. Only 0 and nSteps are ever assigned here, and in
		/// CumulativeNPoints the value nSteps sends the next click to the branch that finishes the
		/// measure.
		/// </summary>
		private int                   steps                        = 0;
		/// <summary>
		/// Set to 1 for Single and 2 for every other type by the constructor, so steps == nSteps-1
		/// means 0 for Single and 1 otherwise.
		/// </summary>
		private int                   nSteps                       = 2;
		/// <summary>
		/// p1 holds the first accepted N-point click, and the N-point branches shift the collected
		/// points toward it. Locals named p1 and p2 in TransferPoint and OnKeyDown hide these
		/// fields, so that code reaches the field through this.p1.
		/// </summary>
		private Vector3               p1, p2;      
		private MeasureType           type;
		/// <summary>
		/// Points accepted by the N-point types, mirrored in Points at the same indices. It stays
		/// empty for the Auto, Single and Height types, so offsets derived from it are zero there.
		/// </summary>
		private Vector3List           measurePoints;
		/// <summary>
		/// Unit 2D vector from the first to the second N-point point, built from raw x and y rather
		/// than view coordinates.
		/// </summary>
		private Vector2                direction;
		private MeasureProperties     props;
		/// <summary>
		/// True while an N-point measure waits for the click or key that places its dimension line.
		/// Finish and OnKeyDown set it, and TransferPoint and OnKeyDown clear it after the object
		/// is created.
		/// </summary>
		private bool                  lineMoving                   = false;
        /// <summary>
        /// Temporary view-specific measure shown between the two stages of a cumulative measure.
        /// While it exists, PartialCumulativeCleanUp must run before anything else is inserted.
        /// </summary>
        private BMeasure              helper                       = null;
        /// <summary>
        /// Line constraint pushed along the helper measure. Cleanup pops it only while it is still
        /// on top of ToolConstraintStack, so a constraint pushed later is never removed by mistake.
        /// </summary>
        private ToolConstraintLine    helperConstraint             = null;
        /// <summary>
        /// Distinct end points of the helper's measure lines, filled by InsertHeightPoint. The
        /// final click is matched against these points.
        /// </summary>
        private Vector3List           heightPoints                 = null;
        /// <summary>
        /// Height point picked for the final cumulative object, translated back by the display
        /// offset. It is null when nothing has been picked.
        /// </summary>
        private Vector3               targetHelper                 = null;
        /// <summary>
        /// Index of targetHelper within heightPoints, or -1 when none has been picked.
        /// </summary>
        private int                   indexHelper                  = -1;


		public MeasureTool(
			Document doc, 
			BFoil foil,
			string undoText,
			Torvolio.CyCore.Cursors.Cursor cursor,
			int nPoints,
            MeasureType measureType) 
        : base(doc, foil, undoText, cursor, Tool.ExclusiveMode.Exclusive, nPoints)
		{
			// Points are not limited to the working plane, since height and section measures need
			// their real z values.
			restrictToWorkingPlane = false;
			// Reuses the stored properties for this measure type, keyed by the BMeasure type and
			// the enum value, and falls back to fresh defaults when none are stored.
			props = (MeasureProperties)Application.BaseProps.FindBaseProperties(typeof(BMeasure), (int)measureType);
			if (props == null) props = new MeasureProperties(measureType);
			steps = 0;
			nSteps = 1;
			type = measureType;
			// Single finishes in one step; every other type needs two.
			if (type != MeasureType.Single) nSteps = 2;
			// Only the N-point types end their point input with Enter, because they take any
			// number of points.
			if (type == MeasureType.MultiNPoints || type == MeasureType.CumulativeNPoints)
				flags = flags | ToolFlags.DoneByEnter;
			measurePoints = new Vector3List();

			// cursor
			CreateCursor();
			// status bar text
			Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure1");

			// Turns on display of measures and measure texts in the active view, so the new object
			// is visible once it is inserted.
			Tool.EnsureVisibiliy(Application.ActiveView, typeof(BMeasure));
			Tool.EnsureVisibiliy(Application.ActiveView, typeof(BMeasureText));
		}






		public override Torvolio.CyCore.Collections.BasePropertiesCollList Properties
		{
			get
			{
				Torvolio.CyCore.Collections.BasePropertiesCollList lst = new BasePropertiesCollList();
				// The tool exposes exactly one properties object, props, which is the same
				// instance that later transfers modify and pass to new measures.
				int idx =lst.Add(props);
				return lst;
			}
		}

			
		public Vector3 P1
		{
			get
			{
				return p1;
			}
			set
			{
				p1 = value;
			}
		}

		public Vector3 P2
		{
			get
			{
				return p2;
			}
			set
			{
				p2 = value;
			}
		}

		public MeasureType Type
		{
			get
			{
				return type;
			}
			set
			{
				type = value;
			}
		}


		public Vector3List MeasurePoints
		{
			get
			{
				return measurePoints;
			}
		}


		public Vector2 Direction
		{
			get
			{
				return direction;
			}
		}

		public MeasureProperties Props
		{
			get
			{
				return props;
			}
		}


		public int NSteps
		{
			get
			{
				return nSteps;
			}
		}


		public int Steps
		{
			get
			{
				return steps;
			}
		}

		public bool LineMoving
		{
			get
			{
				return lineMoving;
			}
		}

		/// <summary>
		/// Create the tool's cursor
		/// </summary>
		public virtual void CreateCursor()
		{
			cursor = new CursorMeasure(this);
		}
		
		/// <summary>
		/// Mouse down event handler
		/// </summary>
		public override Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			// The first click records the active view map as startViewMap, and every later
			// transfer takes the target view and the insertion map from it. Later clicks use the
			// map that comes with the event.
			if (Count == 0)
			{
                startViewMap = Application.ActiveViewMap;
                return base.OnMouseDown(sender, e, startViewMap as IViewMapGeo);
			}
			else
                return base.OnMouseDown(sender, e, viewMap);  
		}

		/// <summary>
		/// Finish the measurement
		/// </summary>
		public override Result Finish(bool aborted)
		{
			// For the N-point types, the first Finish switches to the line-placing phase and
			// returns GoOn, and only a second Finish ends the tool. Every other type ends at once.
			if (aborted) return Result.Abort;
			if (type == MeasureType.MultiNPoints || type == MeasureType.CumulativeNPoints)
			{
				if (!lineMoving)
				{
					lineMoving = true;
					return Result.GoOn;
				}
			}
			return Result.Done;
		}

		/// <summary>
		/// Transfer last point
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			// The base class records the point first, so Points and Count already include it when
			// the checks below run.
			base.TransferPoint(point);
			ViewMap2D viewMap = currentViewMap as ViewMap2D;
			// Every branch below needs view coordinates from a 2D map, so any other map leaves the
			// point stored and does nothing more.
			if (viewMap == null) return Result.GoOn;
			if (Count == 1)
			{
				if (type == MeasureType.Height1 || type == MeasureType.Height2)
					Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure2");
				else if (type == MeasureType.MultiNPoints || type == MeasureType.CumulativeNPoints) 
					Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasurenPoint2");
				else
					Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure3D");
			}
			else if (Count == 2)
			{
				if (type == MeasureType.MultiAuto || type == MeasureType.CumulativeAuto)
					Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure2");
			}
		
			else if (Count == 3)
			{
				if (type == MeasureType.MultiAuto || type == MeasureType.CumulativeAuto)
					Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure3");
			}
			// Each case decides whether the click completes a measure. Completing cases reset
			// Points and Count to 0, so the tool immediately starts the next measure.
			switch (type)
			{
				case MeasureType.Single:
				case MeasureType.MultiAuto:
				{
					// remove a point that equals its preceding point
					if (Count == 2)
					{
						// A second click that falls on the first one is dropped, because it would
						// give a zero-length measure with no usable angle.
						if (Points[0].NearEqual(Points[1]))
						{
							Points.RemoveAt(1);
							--Count;
							return Result.GoOn;
						}
					}
					if (Count == 3)
					{
                        // The text angle follows the first segment in view coordinates. For
                        // example, (0,0) to (0,5) gives a vertical text angle.
                        Vector2 previousPoint = viewMap.L(Points[0]);
						Vector2 c = viewMap.L(Points[1]).SubtractNormalized(previousPoint);
						props.TextProps.Angle = c.Angle;
						DefinitiveTransfer();
						Points.Clear();
						Count = 0;
					}
				}
					break;

				case MeasureType.CumulativeAuto:
				{
					// remove a point that equals its preceding point
					if (Count == 2)
					{
						if (Points[0].NearEqual(Points[1]))
						{
							Points.RemoveAt(1);
							--Count;
							return Result.GoOn;
						}
					}
					if (Count == 3)
					{
						// The third click shows the helper measure with its guide lines and
						// constrains the next click to a line along it. The fourth click, below,
						// picks the height point and creates the final object.
						DefinitivePartialCumulativeTransfer();
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure3");
					}
					else if (Count == 4)
					{
						PartialCumulativeCleanUp();
						// find the points of the target segment having a minimum distance to the 
						// current point
						int minIndex = 0;
						double minDistance = double.MaxValue;
						int minPointIndex = -1;
						// The helper was drawn shifted by measurePoints[0]-Points[0], so the
						// picked point is moved back by the opposite offset. measurePoints is
						// empty for CumulativeAuto, so the offset is zero here.
						Vector3 offset = measurePoints.Count > 0 ? Points[0] - measurePoints[0] : Vector3.zeroVector;	// offset for translation
						indexHelper = -1;
						targetHelper = null;
						// An exact hit on a helper end point is taken directly. Otherwise the
						// nearest one is chosen. For example, with height points (0,0), (5,0),
						// (9,0) and a click at (6,1), the distances are 6.08, 1.41 and 3.16, so
						// index 1 is chosen.
						foreach (Vector3 target in heightPoints)
						{
							if (target == CurrentPoint)
							{	// found the point
								targetHelper = target.Translated(offset);
								indexHelper = minIndex;
								break;
							}
							double distance = CurrentPoint.GetDistanceTo(target);
							if (distance < minDistance)
							{
								minDistance = distance;
								minPointIndex = minIndex;
							}
							++minIndex;
						}
						if (targetHelper == null && minPointIndex >= 0)
						{	// did not find the point
							targetHelper = heightPoints[minPointIndex].Translated(offset);
							indexHelper = minPointIndex;
						}
						Vector2 a = viewMap.L(Points[0]);
						Vector2 c = viewMap.L(Points[1]).SubtractNormalized(a);
						props.TextProps.Angle = c.Angle;
						DefinitiveTransfer();
						Points.Clear();
						Count = 0;
					}
				}
					break;

				case MeasureType.MultiNPoints:
				{
					// This branch places the dimension line: either the final step has been
					// reached, or Enter or Finish started the line-placing phase.
					if (steps == nSteps-1 || lineMoving)
					{
						Vector2 p1 = viewMap.L(measurePoints[0]);
						Vector2 p2 = viewMap.L(measurePoints[measurePoints.Count-1]).SubtractNormalized(p1);
						props.TextProps.Angle = p2.Angle;
						if (!lineMoving)
						{
							// Points gets back the collected points at their original positions.
							// Each entry of measurePoints is then moved by the distance from
							// measurePoints[0] to the field p1, along that direction. The offset
							// between the two lists becomes the distance passed by
							// DefinitiveTransfer.
							Points.Clear();
							for (int i = 0; i < measurePoints.Count; ++i)
							{
								Points.Add(measurePoints[i]);
							}
							Vector2 dir = new Vector2(this.p1).SubtractNormalized(new Vector2(measurePoints[0]));
							double dist = this.p1.GetDistanceTo(measurePoints[0]);
							for (int i = 0; i < measurePoints.Count; ++i)
							{
								Vector2 p = new Vector2(measurePoints[i]).AddedToPoint(dist, dir);
								measurePoints[i] = new Vector3(p);
							}
						}
						else
						{
							// In the line-placing phase the click only triggers creation, so it is
							// removed and Points keeps just the collected points.
							Points.RemoveAt(Points.Count-1);
						}
						// Takes the top constraint off ToolConstraintStack before the measure is
						// created.
						ToolConstraint c = ToolConstraintStack.Pop();
						DefinitiveTransfer();
						Points.Clear();
						measurePoints.Clear();
						steps = 0;
						Count = 0;
						lineMoving = false;
					}
					else
					{
						
						// The checks run from the largest count down. Each block adds a point and
						// raises measurePoints.Count, so a click is handled by at most one block.
						// In the reverse order, the first click would reach the Count == 1 test,
						// match itself and be removed.
						if (measurePoints.Count >= 2)
						{
							// From the third point on, clicks are projected onto the line through
							// the first two points. A projection is kept only if it lies beyond
							// the last accepted point. For example, with (0,0) and (10,0), a click
							// at (25,3) becomes (25,0) and is accepted, while (5,2) becomes (5,0)
							// and is rejected because (10,0) is not on the segment from (0,0) to
							// (5,0).
							Vector3 corrP1 = new Line3(measurePoints[0], measurePoints[1]).Project(currentPoint);
							if (measurePoints[measurePoints.Count-1].NearEqual(corrP1))
							{
								// In Points, the new click sits at index measurePoints.Count,
								// right after the mirrored points, so that is the entry to discard
								// or replace.
								Points.RemoveAt(measurePoints.Count);
								--Count;
								return Result.GoOn;
							}
							if (!(new Line3(measurePoints[0], corrP1).OnLineSegment(measurePoints[measurePoints.Count-1])))
							{
								Points.RemoveAt(measurePoints.Count);
								--Count;
								return Result.GoOn;
							}
							Points[measurePoints.Count] = corrP1;
							int idx = measurePoints.Add(corrP1);
						}
						if (measurePoints.Count == 1)
						{
							if (measurePoints[0].NearEqual(currentPoint))
							{
								Points.RemoveAt(measurePoints.Count);
								--Count;
								return Result.GoOn;
							}
							Points[measurePoints.Count] = currentPoint;
							int idx = measurePoints.Add(currentPoint);
							direction = new Vector2(measurePoints[1]).SubtractNormalized(new Vector2(measurePoints[0]));
						}
						if (measurePoints.Count == 0)
						{
							Points[measurePoints.Count] = currentPoint;
							int idx = measurePoints.Add(currentPoint);
							p1 = currentPoint;
						}
						// Count is kept at 1 however many points are collected; the real number of
						// points lives in measurePoints.
						Count = 1;
					}
				}
				break;

				case MeasureType.CumulativeNPoints:
				{
					if (steps == nSteps-1 || lineMoving)
					{
						Vector2 p1 = viewMap.L(measurePoints[0]);
						Vector2 p2 = viewMap.L(measurePoints[measurePoints.Count-1]).SubtractNormalized(p1);
						props.TextProps.Angle = p2.Angle;
						if (!lineMoving)
						{
							Points.Clear();
							for (int i = 0; i < measurePoints.Count; ++i)
							{
								Points.Add(measurePoints[i]);
							}
							Vector2 dir = new Vector2(this.p1).SubtractNormalized(new Vector2(measurePoints[0]));
							double dist = this.p1.GetDistanceTo(measurePoints[0]);
							for (int i = 0; i < measurePoints.Count; ++i)
							{
								Vector2 p = new Vector2(measurePoints[i]).AddedToPoint(dist, dir);
								measurePoints[i] = new Vector3(p);
							}
						}
						else
						{
							Points.RemoveAt(Points.Count-1);
						}
						// Unlike MultiNPoints, no object is created yet. A helper is shown, and
						// steps = nSteps sends the next click to the branch below, which picks the
						// height point.
						DefinitivePartialCumulativeTransfer();
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure3");
						steps = nSteps;
						lineMoving = false;
					}
					else if (steps == nSteps)
					{
						// The click that picked the target is not part of the measure, so it is
						// removed before the helper is cleaned up and the object is created.
						Points.RemoveAt(Points.Count-1);
						PartialCumulativeCleanUp();
						// find the points of the target segment having a minimum distance to the 
						// current point
						int minIndex = 0;
						double minDistance = double.MaxValue;
						int minPointIndex = -1;
						// The opposite of the shift used to draw the helper, so the chosen point
						// is moved back to the original measure position.
						Vector3 offset = Points[0] - measurePoints[0];	// offset for translation
						indexHelper = -1;
						targetHelper = null;
						foreach (Vector3 target in heightPoints)
						{
							if (target == CurrentPoint)
							{	// found the point
								targetHelper = target.Translated(offset);
								indexHelper = minIndex;
								break;
							}
							double distance = CurrentPoint.GetDistanceTo(target);
							if (distance < minDistance)
							{
								minDistance = distance;
								minPointIndex = minIndex;
							}
							++minIndex;
						}
						if (targetHelper == null && minPointIndex >= 0)
						{	// did not find the point
							targetHelper = heightPoints[minPointIndex].Translated(offset);
							indexHelper = minPointIndex;
						}
						DefinitiveTransfer();
						Points.Clear();
						measurePoints.Clear();
						steps = 0;
						Count = 0;
						lineMoving = false;
					}
					else
					{
						if (measurePoints.Count >= 2)
						{
							Vector3 corrP1 = new Line3(measurePoints[0], measurePoints[1]).Project(currentPoint);
							if (measurePoints[measurePoints.Count-1].NearEqual(corrP1))
							{
								Points.RemoveAt(measurePoints.Count);
								--Count;
								return Result.GoOn;
							}
							if (!(new Line3(measurePoints[0], corrP1).OnLineSegment(measurePoints[measurePoints.Count-1])))
							{
								Points.RemoveAt(measurePoints.Count);
								--Count;
								return Result.GoOn;
							}
							Points[measurePoints.Count] = corrP1;
							measurePoints.Add(corrP1);
						}
						if (measurePoints.Count == 1)
						{
							if (measurePoints[0].NearEqual(currentPoint))
							{
								// As in the MultiNPoints branch, Count is decremented here.
								Points.RemoveAt(measurePoints.Count);
								--Count;
								return Result.GoOn;
							}
							Points[measurePoints.Count] = currentPoint;
							int idx = measurePoints.Add(currentPoint);
							direction = new Vector2(measurePoints[1]).SubtractNormalized(new Vector2(measurePoints[0]));
						}
						if (measurePoints.Count == 0)
						{
							Points[measurePoints.Count] = currentPoint;
							measurePoints.Add(currentPoint);
							p1 = currentPoint;
						}
						Count = 1;
					}
				}
				break;

				case MeasureType.Height1:
				case MeasureType.Height2:
				{
					ViewMan2D viewMan2 = viewMap.ViewMan as ViewMan2D;
					// Height measures need a 2D view manager. The kind of view decides how many
					// clicks complete the measure.
					if (viewMan2 == null) return Result.GoOn;
					if (viewMan2 is ViewManTopView)
					{
						// In a top view, a single click is enough: the overload duplicates the
						// point and reads the height from the foil.
						if (Count == 1)
						{
							DefinitiveTransfer(false);
							Points.Clear();
							Count = 0;
						}
					}
					if (viewMan2 is ViewManSection)
					{
						// In a section view, a third click sets which way the indicator points.
						// For example, with v0 at (0,0), v1 at (10,0) and a click at (5,-3), the
						// segment runs right and the click is below it, so the indicator points
						// down. When the segment runs left, a click above points it down. Equal x
						// keeps it up.
						if (Count >= 2)
						{
							Vector2 v0 = viewMap.L(Points[0]);
							Vector2 v1 = viewMap.L(Points[1]);
							Vector2 p = viewMap.L(point);
							bool indicatorUp = true;
							if (v1.x > v0.x)
							{
								if (p.y < v0.y) indicatorUp = false;
							}
							else if (v0.x > v1.x)
							{
								if (p.y > v0.y) indicatorUp = false;
							}
							DefinitiveTransfer(indicatorUp);
							Points.Clear();
							Count = 0;
						}
					}
				}
					break;
			}
			return Result.GoOn;
		}

		public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			// The base handles the key first. For the N-point types, a Done result from Enter is
			// turned into the two-phase line placement rather than ending the tool.
			Result result = base.OnKeyDown(sender, e, viewMap);
			if (type == MeasureType.Single) return result;
			if (type == MeasureType.MultiNPoints || type == MeasureType.CumulativeNPoints)
			{
				if (result == Result.Done)
				{
					if (!lineMoving)
					{
						lineMoving = true;
						return Result.GoOn;
					}
					else
					{
						lineMoving = false;
						// Here the angle uses raw world x and y, not view coordinates as in
						// TransferPoint.
						Vector2 p1 = new Vector2(measurePoints[0]);
						Vector2 p2 = new Vector2(measurePoints[measurePoints.Count-1]);
                        Vector2 c = p2.SubtractNormalized(p1);
						props.TextProps.Angle = c.Angle;
						DefinitiveTransfer();
						Points.Clear();
						measurePoints.Clear();
						steps = 0;
						Count = 0;
						return Result.GoOn;
					}
				}
			}
			// Escape removes any cumulative helper. With more than one collected point, it
			// discards the measure in progress and returns Abort; otherwise it returns Done.
			// Single returned earlier, so it never reaches this handling.
			if (e.KeyCode == Keys.Escape)
			{	// special case measure tool
				if (type == MeasureType.CumulativeAuto || type == MeasureType.CumulativeNPoints)
				{	// clean up
					PartialCumulativeCleanUp();
				}
				if (measurePoints.Count > 1)
				{
					Points.Clear();
					measurePoints.Clear();
					steps = 0;
					Count = 0;
					return Result.Abort;
				}
				else
				{
					return Result.Done;
				}
			}
			return result;
		}

		/// <summary>
		/// Update the status bar text
		/// </summary>
		public override void SetStatusbarText()
		{
			// Chooses the prompt for the next click from Count and type. The same strings are used
			// by TransferPoint after each point.
			if (Count == 0)
			{
				Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure1");
			}
			else
			{
				if (Count == 1)
				{
					if (type == MeasureType.Height1 || type == MeasureType.Height2)
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure2");
					else if (type == MeasureType.MultiNPoints || type == MeasureType.CumulativeNPoints) 
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasurenPoint2");
					else
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure3D");
				}
				else if (Count == 2)
				{
					if (type == MeasureType.MultiNPoints || type == MeasureType.CumulativeNPoints)
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasurenPoint2");
					else
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure2");
				}
				else if (Count == 3)
				{
					if (type == MeasureType.MultiAuto || type == MeasureType.CumulativeAuto)
						Application.StatusbarText = ResourceHelper.GetString("Strings.NewMeasure3");
				}
			}
		}

        #region Definitive Transfers

        private void DefinitiveTransfer()
		{
			// Clears the cursor drawing from all views before the object is built, so no cursor
			// image is left in the views.
			UpdateAllViews(ViewUpdateReason.ClearCursor);
            ViewMap2D viewMap = startViewMap as ViewMap2D;
            // Creation depends on the view map captured on the first click. Without a 2D map and a
            // view manager, nothing is inserted.
            if (viewMap == null || viewMap.ViewMan == null)
                return;
            bool viewSpecific = viewMap.ViewMan.PrefersViewSpecific;

			SetStatusbarText();

			// Height measures are created by the bool overload, so nothing is done for them here.
			if (type == MeasureType.Height1 || type == MeasureType.Height2)
			{
				;	// the height transfers require a special transfer mode
			}
			else
			{
				double distance = 0;
				bool left = false;
				if (measurePoints.Count > 0)
				{
					// distance is the shift between the original and the moved first point, and
					// left tells on which side of the base segment the moved point lies. Both
					// decide where the dimension line is drawn. This step needs at least two
					// entries in Points.
					distance = measurePoints[0].GetDistanceTo(Points[0]);
                    Vector2 corrP1 = viewMap.L(measurePoints[0]);
                    Vector2 startPoint = viewMap.L(Points[0]);
                    Vector2 endPoint = viewMap.L(Points[1]);
					left = corrP1.OnLeftSide(startPoint, endPoint);
				}
				bool left2 = left;
				// An undo entry is opened before the object is built. It is closed on failure as
				// well, so a failed creation never leaves it open.
				document.DocUndoManager.OpenEntry(UndoManager.UndoType.Inserted, undoText);
				BMeasure obj = null;
				try
				{
                    if (type == MeasureType.MultiNPoints)
                    {
                        obj = new BMeasure(document, startViewMap.View, viewSpecific, Points, distance, left, type, props);
                    }
                    else
                    if (type == MeasureType.CumulativeNPoints)
                    {
                        // Cumulative objects need cumulative properties. If the stored props are
                        // of another type, defaults for the type are used and props itself is left
                        // unchanged.
                        MeasureCumulativeProperties cprops = props as MeasureCumulativeProperties;
                        if (cprops == null)
                            cprops = new MeasureCumulativeProperties(MeasureType.CumulativeNPoints);
                        obj = new BMeasureCumulative(document, startViewMap.View, viewSpecific, Points, distance, left, cprops, targetHelper);
                    }
                    else
                    if (type == MeasureType.CumulativeAuto)
					{
                        MeasureCumulativeProperties cprops = props as MeasureCumulativeProperties;
                        if (cprops == null)
						    cprops = new MeasureCumulativeProperties(MeasureType.CumulativeAuto);
						obj = new BMeasureCumulative(document, startViewMap.View, viewSpecific, Points[0], Points[1], distance, left, cprops, targetHelper);
					}
					else
					{
						obj = new BMeasure(document, startViewMap.View, viewSpecific, Points[0], Points[1], distance, left, type, props);
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, "LogEntry.MeasureCreation", ex, LoggingType.Error);
					document.DocUndoManager.CloseEntry();
					return;
				}
				// View-specific measures are inserted only into the starting view map. Others go
				// onto the tool's foil.
				if (obj.IsViewSpecific)
					document.InsertExclusively(obj, startViewMap, Document.UndoMode.CreateItem);
				else
					document.Insert(obj, foil, Document.UndoMode.CreateItem);
				document.DocUndoManager.CloseEntry();
				UpdateAllViews(ViewUpdateReason.InvalidateView);
			}
		}

		private void DefinitiveTransfer(bool indicatorUp)
		{
			UpdateAllViews(ViewUpdateReason.ClearCursor);
			// Height measures are view-specific only in a section view. This cast expects
			// startViewMap to be a 2D map.
			bool viewSpecific = (startViewMap as ViewMap2D).ViewMan is ViewManSection;

			SetStatusbarText();

			// A top-view height measure has one point, so it is duplicated to give the two end
			// points the constructor needs.
			if (Points.Count == 1)
			{
				int idx = Points.Add(Points[0]);
			}

			props.TextProps.TextData.HAlign = HAlignment.Center;
			props.TextProps.TextData.VAlign = VAlignment.Bottom;
			// In a section view, the height is the first point's z. Otherwise it is the foil's
			// drop level at the second point. Height2 instead uses the working-plane z in a
			// section view and the first point's z elsewhere.
			double height = viewSpecific ? Points[0].z : foil.GetDropLevel(Points[1].x, Points[1].y);
			if (type == MeasureType.Height2)
			{
				height = viewSpecific ? foil.WorkingPlane.PlanePoint.z : Points[0].z;
			}
			// The formatted height becomes the measure text. Setting it on the shared props
			// changes what later measures start with.
			props.TextProps.Text = props.GetFormatedText(height);
			BMeasure obj = new BMeasure(document, startViewMap.View, viewSpecific, Points[0], Points[1], 0, indicatorUp, type, props);
			if (obj.IsViewSpecific)
				document.InsertExclusively(obj, startViewMap, undoText);
			else
				document.Insert(obj, foil, undoText);
		}

        #endregion

        #region Definitive Transfer for cumulative measure types

        private void DefinitivePartialCumulativeTransfer()
		{
			UpdateAllViews(ViewUpdateReason.ClearCursor);
            // Only one helper may exist, so any earlier helper and its constraint are removed
            // first.
            if (helper != null)
            {
                PartialCumulativeCleanUp();
                helper = null;
            }
            ViewMap2D viewMap = startViewMap as ViewMap2D;
            if (viewMap == null)
                return;
            ViewMan2D viewMan = viewMap.ViewMan2D;
			if (viewMan == null) return;
			ViewManSection viewManSection = viewMan as ViewManSection;

			double distance = 0;
			bool left = false;
			if (measurePoints.Count > 0)
			{
				distance = measurePoints[0].GetDistanceTo(Points[0]);
                Vector2 corrP1 = viewMap.L(measurePoints[0]);
                Vector2 startPoint = viewMap.L(Points[0]);
                Vector2 endPoint = viewMap.L(Points[1]);
                left = corrP1.OnLeftSide(startPoint, endPoint);
			}
			// CumulativeAuto measures between Points[0] and Points[1]; the N-point types span from
			// the first to the last point.
			int last = type == MeasureType.CumulativeAuto ? 1 : Points.Count-1;
            // The helper is drawn at the moved position of the N-point measure, so its end points
            // are translated by measurePoints[0]-Points[0]. This offset is zero when measurePoints
            // is empty.
            Vector3 offset = measurePoints.Count > 0 ? measurePoints[0] - Points[0] : Vector3.zeroVector;
			Vector3 trP1 = new Vector3(Points[0]);
			Vector3 trPLast = new Vector3(Points[last]);

            if (trP1 == null || trPLast == null) return;

			trP1.Translate(offset);
			trPLast.Translate(offset);

            // Following clicks are constrained to the helper's base line, so the final pick lands
            // on or along the helper.
            helperConstraint = new ToolConstraintLine(new Line3(trP1, trPLast), false);
            ToolConstraintStack.Push(helperConstraint);
 			try
			{
                if (type == MeasureType.MultiNPoints || type == MeasureType.CumulativeNPoints)
                    helper = new BMeasure(document, startViewMap.View, true, Points, distance, left, type, props);
                else
                    helper = new BMeasure(document, startViewMap.View, true, Points[0], Points[1], distance, left, type, props);
                helper.Foil = viewMap.ActiveFoil;
            }
			catch (Exception ex)
			{
				Logging.Log(this, "LogEntry.MeasureCreation", ex, LoggingType.Error);
				// On failure, the constraint is popped only if it is still on top, and the helper
				// fields are cleared, so a later cleanup has nothing to remove.
				if ((object)helperConstraint == ToolConstraintStack.Peek())
					ToolConstraintStack.Pop();
				helperConstraint = null;
				helper = null;
				return;
			}

            // Drawing is disabled while the helper segments are added, and the finally block
            // re-enables it even if an insert throws.
            viewMan.Disable(true);
			try
			{
				// The helper segments are visible and snappable, so the final click can snap to a
				// guide end point that then matches a height point exactly.
				const V2DObjectBehaviorFlags behavior = V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Snapable;
				if (viewManSection != null)
				{
					viewManSection.InsertLineSegmentNoClip(helper, trP1, trPLast, LineProperties.Default, behavior);
				}
				else
				{
					viewMan.InsertLineSegment(helper, trP1, trPLast, LineProperties.Default, behavior);
				}

				MeasureLineList lines = helper.Lines;
				Vector3 direction = trPLast - trP1;
				direction.Normalize();
				LineProperties helpLineProps = new LineProperties(LineProperties.Default);
				helpLineProps.LineColor = Color.Red;

				// A fresh list is started for each helper, so only end points of the current
				// helper can be picked.
				heightPoints = new Vector3List();

				foreach (BMeasureLine line in lines)
				{
					if (line != null)
					{
						Vector3 guideP1Rp = line.P1.Translated(offset);
						Vector3 guideP2Rp = line.P2.Translated(offset);
						InsertHeightPoint(guideP1Rp);
						InsertHeightPoint(guideP2Rp);

						if (guideP1Rp != null)
						{
                            // Each measure-line end point gets a red guide line of GuideLength,
                            // perpendicular to the measure direction. Section views use the
                            // non-clipping insert.
                            Line3 helpLine = GetHelperLine(viewMan, guideP1Rp, direction, helper.Props.GuideLength);
							if (viewManSection != null)
							{
								viewManSection.InsertLineSegmentNoClip(helper, helpLine.p1, helpLine.p2, helpLineProps, behavior);
							}
							else
							{
								viewMan.InsertLineSegment(helper, helpLine.p1, helpLine.p2, helpLineProps, behavior);
							}
						}

						if (guideP2Rp != null)
                        {
                            Line3 helpLine = GetHelperLine(viewMan, guideP2Rp, direction, helper.Props.GuideLength);
							if (viewManSection != null)
							{
								viewManSection.InsertLineSegmentNoClip(helper, helpLine.p1, helpLine.p2, helpLineProps, behavior);
							}
							else
							{
								viewMan.InsertLineSegment(helper, helpLine.p1, helpLine.p2, helpLineProps, behavior);
							}
						}
					}
				}
			}
			finally
			{
                viewMan.Enable(true);
			}

		}

        /// <summary>
        /// Cleanup for a cumulative measurement
        /// </summary>
        private void PartialCumulativeCleanUp()
        {
            // Does nothing without a helper. If the view map or view manager is gone, the helper
            // and constraint are left in place.
            if (helper == null)
                return;
            ViewMap2D viewMap = startViewMap as ViewMap2D;
            if (viewMap == null)
                return;
            ViewMan2D viewMan = viewMap.ViewMan2D;
            if (viewMan == null)
                return;

            // remove the helper measure
			if (helper != null)
			{
				viewMan.RemoveBaseObject(helper, false);
                helper = null;
			}

            // get rid of the constraint
			if (helperConstraint != null && (object)helperConstraint == ToolConstraintStack.Peek())
			{
				ToolConstraint c = ToolConstraintStack.Pop();
				helperConstraint = null;
			}
        }

		/// <summary>
		/// Get the end points of a helper line of the given guide length, centered on the point
		/// and perpendicular to the direction in the view manager's coordinates.
		/// </summary>
        private Line3 GetHelperLine(ViewMan2D viewMan, Vector3 point, Vector3 direction, double guideLength)
		{
            // get Viewman c coordinates (which clip away depth information)
            Vector2 p1V2D = new Vector2(viewMan.WCtoViewManC(point));
            // The direction goes through the same conversion as the point. It is normalized
            // because only its orientation matters in view-manager coordinates.
            Vector2 dir = new Vector2(viewMan.WCtoViewManC(direction));
            double viewManLength = dir.Normalize();

            // calculate orthogonal points on the target line
            Vector3 helperP1 = viewMan.ViewManCtoWC(new Vector3(p1V2D.AddedToPoint(guideLength/2, dir.PerpendicularedRight())));
            // The end points lie guideLength/2 to the right and to the left of the point. For
            // example, the point (0,0) with direction (1,0) and length 4 gives end points at
            // (0,-2) and (0,2) in view-manager coordinates, converted back to world coordinates.
            Vector3 helperP2 = viewMan.ViewManCtoWC(new Vector3(p1V2D.AddedToPoint(guideLength/2, dir.Perpendiculared())));

            return new Line3(helperP1, helperP2);
		}

		/// <summary>
		/// Insert the point into the array of special points if it is not already present
		/// </summary>
		/// <param name="point">point to be inserted</param>
		private void InsertHeightPoint(Vector3 point)
		{
			// Null points are skipped, and nothing is stored until
			// DefinitivePartialCumulativeTransfer has created the list.
			if (point == null) return;
			if (heightPoints == null) return;
			bool doAdd = true;
			// A linear search keeps the list free of duplicates, so an end point shared by two
			// measure lines is stored once.
			foreach (Vector3 p in heightPoints)
			{
				if (point == p)
				{
					doAdd = false;
					break;
				}
			}
			if (doAdd)
			{
				int index = heightPoints.Add(point);
			}
		}

        #endregion
    }
}
