/*
 * Trims or extends two picked lines so that they meet where their infinite extensions cross. The
 * source comes from the constructor or from the first ToolChooseObject result, and the target from
 * a second chooser pushed by OnActivate or OnDataReceived. Once both exist,
 * PrepareCursorRepresentation builds the cursor, and PrepareTargetRepresentation classifies the
 * crossing into trimResult and fills the preview segments. For a crossing inside a line, the flag
 * outSide, updated in ModifyCursorOnReplace, chooses which part is cut away. TransferObject
 * applies pure extensions at once and otherwise waits for a click, after which PerformOperation
 * moves the endpoints within one undo entry.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

using Torvolio.CyMath.Geo2D;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
	/// <summary>
	/// Trims or extends two lines to their common intersection point.
	/// </summary>
	public class ToolTrimTwoLines : Tool
	{
		/// <summary>
		/// PrepareCursorRepresentation compares against these by exact type; the target list also
		/// limits what ToolChooseObject offers.
		/// </summary>
		public static Type[] SupportedObjectTypes = new Type[] { typeof(BaseLine) };
		public static Type[] SupportedTargetTypes = new Type[] { typeof(BaseLine) };

		#region Instance Fields

		/// <summary>
		/// Ensures the target chooser is pushed only on the first activation, so reactivation after
		/// the chooser returns does not push another one.
		/// </summary>
		private bool isFirstStart = true;

		private BaseObject sourceObj = null;
		private BaseObject targetObj = null;

		/// <summary>
		/// Holds at most the single crossing of source and target; PerformOperation checks first
		/// whether it is empty and does nothing if so.
		/// </summary>
		private readonly List<IntersectionResult> intResults = new List<IntersectionResult>(2);
		private ViewMan2D viewMan = null;
		/// <summary>
		/// The target line in view-manager coordinates, rebuilt on each preparation.
		/// </summary>
		private Line2 targetLine = null;

		/// <summary>
		/// True when the cursor lies to the left of targetLine; it selects which part of a crossed
		/// line is removed.
		/// </summary>
		private bool outSide = false;
		/// <summary>
		/// Set by PrepareTargetRepresentation; TransferObject branches on it.
		/// </summary>
		private TrimResultState trimResult;

		#endregion

		#region Constructors

		/// <summary>
		/// Throws for a non-2D start view; only the source is stored here, and the cursor waits
		/// until a target is known.
		/// </summary>
		public ToolTrimTwoLines(Document doc, BFoil foil, BaseObject sourceObject)
			: base(doc, foil, null, null, ExclusiveMode.Exclusive)
		{
			restrictToWorkingPlane = false;
			restrictToStartViewMap = true;

			viewMan = startViewMap.ViewMan as ViewMan2D;
			if (viewMan == null)
				throw new BaseNotSupportedException("The trim lines tool only supports 2D-views.");

			if (sourceObject != null)
				sourceObj = sourceObject;
		}

		#endregion

		#region Overrides of Tool

		public override void OnActivate()
		{
			base.OnActivate();

			startViewMap = Application.ActiveViewMap;
			currentViewMap = startViewMap;

			viewMan = startViewMap.ViewMan as ViewMan2D;

			if (isFirstStart)
			{
				isFirstStart = false;

				// With a source from the constructor, the target is requested by pushing a chooser
				// limited to the target types.
				if (sourceObj != null && targetObj == null)
				{
					ToolChooseObject tool = new ToolChooseObject(document, foil, string.Empty);
					foreach (Type type in SupportedTargetTypes)
						tool.DetectionArgs.IncludeTypes.Add(type);

					document.ToolStack.Push(tool);
				}
			}
		}

		/// <summary>
		/// The first picked object becomes the source and a chooser for the target is pushed; the
		/// second becomes the target and builds the preview. Objects received after that change
		/// neither line.
		/// </summary>
		public override void OnDataReceived(Result result)
		{
			BaseObject resultObj = resultingObject as BaseObject;
			if (resultObj != null)
			{
				if (sourceObj == null)
				{
					sourceObj = resultObj;

					ToolChooseObject tool = new ToolChooseObject(document, foil, string.Empty);
					foreach (Type type in SupportedTargetTypes)
						tool.DetectionArgs.IncludeTypes.Add(type);

					document.ToolStack.Push(tool, true);
				}

				else if (targetObj == null)
				{
					targetObj = resultObj;
					PrepareCursorRepresentation();
					UpdateAllViews(ViewUpdateReason.SelectionChanged);
				}
			}

			base.OnDataReceived(result);
		}

		/// <summary>
		/// A click applies the trim only when both lines and the target line exist; otherwise it
		/// fails.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			UpdateAllViews(ViewUpdateReason.Update);
			currentPoint = point;

			CursorTrimTwoLines cur = cursor as CursorTrimTwoLines;
			if (cur == null)
				return Result.Failure;

			if (sourceObj == null || targetObj == null || targetLine == null)
				return Result.Failure;

			PerformOperation();
			return Result.Success;
		}

		/// <summary>
		/// Clipping cases return Continue so that a later click chooses the side. A pure extension
		/// has no side to choose and is applied at once. NothingToDo ends with no change, and
		/// NoIntersection falls through to the base class.
		/// </summary>
		public override Result TransferObject()
		{
			if (trimResult == TrimResultState.Clipping || trimResult == TrimResultState.ClipAndExtend)
				return Result.Continue;
			if(trimResult == TrimResultState.Extension)
			{
				PerformOperation();
				return Result.Success;
			}
			if(trimResult == TrimResultState.NothingToDo)
				return Result.Success;

			return base.TransferObject();
		}

		/// <summary>
		/// Recomputes outSide from the cursor position and rebuilds the preview only when the side
		/// flips.
		/// </summary>
		public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
		{
			if (viewMap != currentViewMap)
				return;

			// prepare the target line
			if (targetLine != null)
			{
				bool tempVal = outSide;
				outSide = targetLine.OnLeftSide(new Vector2(viewMan.WCtoViewManC(currentPoint)));

				if (outSide != tempVal)
					PrepareTargetRepresentation();
			}
		}

		public override void SetStatusbarText()
		{
			Application.StatusbarText = ResourceHelper.GetString("strToolTrimStep2");
		}

		#endregion

		#region Row prepareCursorRepresentation()
		/// <summary>
		/// Both types must match exactly. The cursor is created before PrepareTargetRepresentation,
		/// which returns early without it.
		/// </summary>
		private void PrepareCursorRepresentation()
		{
			Type test = sourceObj.GetType();
			Type test2 = targetObj.GetType();
			bool included = false;
			bool included2 = false;

			foreach (Type type in SupportedObjectTypes)
			{
				if (test == type)
				{
					included = true;
					break;
				}
			}

			foreach (Type type in SupportedTargetTypes)
			{
				if (test2 == type)
				{
					included2 = true;
					break;
				}
			}

			if (!(included && included2))
				throw new BaseNotSupportedException("Selected object is not supported by the trim tool.");

			cursor = new CursorTrimTwoLines(this);

			PrepareTargetRepresentation();
		}
		#endregion

		#region void prepareTargetRepresentation()
		/// <summary>
		/// Classifies the crossing and builds the preview: SegmentsToAdd holds extensions and
		/// SegmentsToDel holds the parts that will be cut off.
		/// </summary>
		private void PrepareTargetRepresentation()
		{
			CursorTrimTwoLines cur = cursor as CursorTrimTwoLines;
			if (cur == null)
				return;

			cur.SegmentsToAdd.Clear();
			cur.SegmentsToDel.Clear();
			intResults.Clear();

			BaseLine srcLine = targetObj as BaseLine;

			if (srcLine == null)
				return;

			Vector3 pt = viewMan.WCtoViewManC(srcLine.StartPoint);
			Vector3 pt2 = viewMan.WCtoViewManC(srcLine.EndPoint);
			targetLine = new Line2(pt.x, pt.y, pt2.x, pt2.y);

			BaseLine line = sourceObj as BaseLine;
			if (line != null)
			{
				Line2 lineB = new Line2(new Vector2(viewMan.WCtoViewManC(line.StartPoint)), new Vector2(viewMan.WCtoViewManC(line.EndPoint)));
				// LambdaA and LambdaB give the crossing's position along each line, 0 at p1 and 1
				// at p2; values outside that range put it beyond an end.
				IntersectionResult res = lineB.Intersection(targetLine);
				intResults.Add(res);
				if (!res.IsIntersecting)
				{
					// lines that do not meet (the same line chosen twice) show nothing and leave a click nothing to trim
					trimResult = TrimResultState.NoIntersection;
					intResults.Clear();
					return;
				}
				else
				{
					// When both lines already end at the crossing, there is nothing to trim or
					// extend.
					if ((Util.NearEqual(res.LambdaA, 0) && lineB.p1.NearEqual(res.Intersection2)) || (Util.NearEqual(res.LambdaA, 1) && lineB.p2.NearEqual(res.Intersection2)))
					{
						if ((Util.NearEqual(res.LambdaB, 0) && targetLine.p1.NearEqual(res.Intersection2)) || (Util.NearEqual(res.LambdaB, 1) && targetLine.p2.NearEqual(res.Intersection2)))
						{
							trimResult = TrimResultState.NothingToDo;
							return;
						}
					}
					// If both lambdas are outside the range, both lines are extended; if both are
					// inside, both are clipped; otherwise one is clipped and the other extended.
					if (((res.LambdaA < 0 || res.LambdaA > 1) && (res.LambdaB < 0 || res.LambdaB > 1)))
					{
						trimResult = TrimResultState.Extension;
					}
					else
					{
						if ((res.LambdaA >= 0 && res.LambdaA <= 1) && (res.LambdaB >= 0 && res.LambdaB <= 1))
						{
							trimResult = TrimResultState.Clipping;
						}
						else
						{
							trimResult = TrimResultState.ClipAndExtend;
						}
					}
				}

				// Example: LambdaA = -0.5 puts the crossing before p1 at half the line's length,
				// so the added piece runs from the crossing to p1.
				if (res.LambdaA < 0 || res.LambdaA > 1)
				{
					Line2 segment;
					if (res.LambdaA < 0)
							segment = new Line2(res.Intersection2, lineB.p1);
					else
							segment = new Line2(lineB.p2, res.Intersection2);

					cur.SegmentsToAdd.Add(segment);
				}

				if (res.LambdaB < 0 || res.LambdaB > 1)
				{
					Line2 segment;
					if (res.LambdaB < 0)
							segment = new Line2(res.Intersection2, targetLine.p1);
					else
							segment = new Line2(targetLine.p2, res.Intersection2);

					cur.SegmentsToAdd.Add(segment);
				}

				// The part to remove is p1 to the crossing when p1's side of the target agrees
				// with outSide, and the crossing to p2 otherwise.
				if (res.LambdaA >= 0 && res.LambdaA <= 1)
				{
					bool tempLeft = targetLine.OnLeftSide(lineB.p1);
					Line2 segment;
					if ((tempLeft && outSide) || (!tempLeft && !outSide))
						segment = new Line2(lineB.p1, res.Intersection2);
					else
						segment = new Line2(res.Intersection2, lineB.p2);

					cur.SegmentsToDel.Add(segment);
				}

				if (res.LambdaB >= 0 && res.LambdaB <= 1)
				{
					// The target is tested by the side of its p1 relative to the source line,
					// compared with the same outSide flag.
					bool tempLef = lineB.OnLeftSide(targetLine.p1);
					Line2 segmentB;
					if ((tempLef && outSide) || (!tempLef && !outSide))
						segmentB = new Line2(targetLine.p1, res.Intersection2);
					else
						segmentB = new Line2(res.Intersection2, targetLine.p2);

					cur.SegmentsToDel.Add(segmentB);
				}


			}
		}
		#endregion

		#region row performOperation()
		/// <summary>
		/// Applies the preview rules to the real lines. Both lines are recorded in one Replace undo
		/// entry, removed from the views, edited, and then reinserted.
		/// </summary>
		private void PerformOperation()
		{
			if (intResults.Count == 0)
				return;

			bool wasDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Tools | ViewManEnableToggleFlags.SnapPoints);
			try
			{
				BaseLine line = sourceObj as BaseLine;
				BaseLine collidingLine = targetObj as BaseLine;

				if (line != null && collidingLine != null && intResults.Count >= 1)
				{
					Line2 lineA = new Line2(new Vector2(viewMan.WCtoViewManC(line.StartPoint)), new Vector2(viewMan.WCtoViewManC(line.EndPoint)));

					// first line
					document.DocUndoManager.OpenEntry(UndoManager.UndoType.Replace, ResourceHelper.GetString("strToolTrimLinesUndo"), null);
					document.DocUndoManager.AddElement(line);
					document.DocUndoManager.AddElement(collidingLine);

					document.ViewManRemove(line);
					document.ViewManRemove(collidingLine);
					IntersectionResult intRes = intResults[0];
					// The crossing is converted back to world coordinates once and copied into
					// whichever endpoints move.
					Vector3 p = viewMan.ViewManCtoWC(new Vector3(intRes.Intersection2));

					// An extension moves the endpoint nearer the crossing: the start when the
					// crossing lies before p1, the end when it lies beyond p2.
					if (intRes.LambdaA < 0 || intRes.LambdaA > 1)
					{
						if (intRes.LambdaA < 0)
							line.StartPoint.CopyValuesFrom(p);
						else
							line.EndPoint.CopyValuesFrom(p);
					}

					if (intRes.LambdaB < 0 || intRes.LambdaB > 1)
					{
						if (intRes.LambdaB < 0)
							collidingLine.StartPoint.CopyValuesFrom(p);
						else
							collidingLine.EndPoint.CopyValuesFrom(p);
					}

					

					// For clipping, the endpoint on the removed side moves to the crossing,
					// matching SegmentsToDel. lineA and targetLine were built before any edit, so
					// the side tests use the original positions.
					if(intRes.LambdaA >= 0 && intRes.LambdaA <= 1)
					{
						bool tempLeft = targetLine.OnLeftSide(lineA.p1);

						if ((tempLeft && outSide) || (!tempLeft && !outSide))
							line.StartPoint.CopyValuesFrom(p);
						else
							line.EndPoint.CopyValuesFrom(p);
					}
					if(intRes.LambdaB >= 0 && intRes.LambdaB <= 1)
					{
						bool tempLeft2 = lineA.OnLeftSide(targetLine.p1);

						if ((tempLeft2 && outSide) || (!tempLeft2 && !outSide))
							collidingLine.StartPoint.CopyValuesFrom(p);
						else
							collidingLine.EndPoint.CopyValuesFrom(p);
					}

					document.ViewManInsert(collidingLine);
					document.ViewManInsert(line);
					document.DocUndoManager.CloseEntry();
				}
			}
			finally
			{
				// Views are re-enabled only if this call disabled them, even when an edit throws.
				if (wasDisabled)
					document.EnableAllViewMans(true);
			}
		}
		#endregion
	}
}
