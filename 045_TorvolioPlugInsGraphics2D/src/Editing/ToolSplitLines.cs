/*
 * Cuts a chosen line or polygon into pieces wherever it crosses other lines, polygons or guides on
 * the same foil, lets the user mark pieces to drop, and writes the remaining pieces back as edited
 * and new objects. The source comes from the constructor or OnDataReceived;
 * PrepareTargetRepresentation then computes every piece in view-manager coordinates into
 * inplaceLines and keeps uncrossed polygon edges aside in impossibleLines. Clicks go through
 * TransferPoint, which uses GetCurrentLine to toggle the piece under the snap point in the
 * cursor's SegmentsToDel. Holding Shift keeps collecting pieces; otherwise PerformOperation runs
 * at once. Finish and OnKeyDown run the same operation when the base class reports success and at
 * least one piece is marked.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
	/// <summary>
	/// Splits a line or polygon at its intersections with other objects.
	/// </summary>
	public class ToolSplitLines : Tool
	{
		/// <summary>
		/// PrepareCursorRepresentation compares against these by exact type, so a subclass of
		/// either listed type is rejected.
		/// </summary>
		public static Type[] SupportedObjectTypes = new Type[] { typeof(BaseLine), typeof(BasePoly) };

		#region Instance Fields

		/// <summary>
		/// The object being split; it is skipped when cutting edges are collected, so it never cuts
		/// itself.
		/// </summary>
		private BaseObject sourceObj = null;
		private ViewMan2D viewMan = null;
		/// <summary>
		/// Pieces are in view-manager coordinates and are rebuilt on each
		/// PrepareTargetRepresentation; GetResultingLines removes the marked pieces from this list
		/// in place.
		/// </summary>
		private readonly Line2List inplaceLines = new Line2List(); // lines that are split
		/// <summary>
		/// These edges pass unchanged into GetResultingLines, so the polygon rebuild still receives
		/// them.
		/// </summary>
		private readonly Line2List impossibleLines = new Line2List(); // lines that are not split

		#endregion

		#region Constructors

		/// <summary>
		/// Throws when the starting view is not 2D, because every computation uses ViewMan2D
		/// coordinates; without a source object the cursor is created later, in OnDataReceived.
		/// </summary>
		public ToolSplitLines(Document doc, BFoil foil, BaseObject sourceObject)
			: base(doc, foil, null, null, ExclusiveMode.Exclusive)
		{
			restrictToWorkingPlane = false;
			restrictToStartViewMap = true;

			flags |= ToolFlags.SupportsLtrSelection;

			viewMan = startViewMap.ViewMan as ViewMan2D;
			if(viewMan == null)
				throw new BaseNotSupportedException("The split lines tool only supports 2D-views.");

			if(sourceObject != null)
			{
				sourceObj = sourceObject;
				PrepareCursorRepresentation();
			}
		}

		#endregion

		#region Overrides of Tool

		/// <summary>
		/// The start view and its view manager are read again on activation, so conversions use the
		/// view that is active at that moment.
		/// </summary>
		public override void OnActivate()
		{
			base.OnActivate();

			startViewMap = Application.ActiveViewMap;
			currentViewMap = startViewMap;
			viewMan = startViewMap.ViewMan as ViewMan2D;

			UpdateAllViews(ViewUpdateReason.SelectionChanged);
		}

		/// <summary>
		/// A picked object replaces the source and rebuilds the pieces and the cursor;
		/// PrepareCursorRepresentation throws if the object is neither exactly BaseLine nor
		/// BasePoly.
		/// </summary>
		public override void OnDataReceived(Result result)
		{
			BaseObject resultObj = resultingObject as BaseObject;
			if(resultObj != null)
			{
				sourceObj = resultObj;
				PrepareCursorRepresentation();
				UpdateAllViews(ViewUpdateReason.SelectionChanged);
			}

			base.OnDataReceived(result);
		}

		/// <summary>
		/// An aborted finish never applies the split; a success with no marked piece returns Ignore
		/// and leaves the document untouched.
		/// </summary>
		public override Result Finish(bool aborted)
		{
			Result result = base.Finish(aborted);
			if(!aborted && ToolStack.Kind(result) == ToolStack.Kind(Result.Success))
			{
				CursorSplitLines loc = cursor as CursorSplitLines;
				if (loc == null || loc.SegmentsToDel.Count == 0)
					return Result.Ignore;
				PerformOperation();
			}
			return result;
		}

		/// <summary>
		/// Each click toggles one piece, so clicking a marked piece again unmarks it.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			UpdateAllViews(ViewUpdateReason.Update);
			currentPoint = point;

			CursorSplitLines cur = cursor as CursorSplitLines;
			if(cur == null)
				return Result.Success;

			// prepare the nearest line
			cur.CurrentSegment = null;
			Line2 current = GetCurrentLine();
			if (current != null)
			{
				if (cur.SegmentsToDel.Contains(current))
					cur.SegmentsToDel.Remove(current);
				else
					cur.SegmentsToDel.Add(current);
			}


			// With Shift held the tool continues, so several pieces can be marked before a single
			// PerformOperation; without Shift the one click is applied immediately.
			if ((Control.ModifierKeys & Keys.Shift) == Keys.Shift)
				return Result.Continue;

			PerformOperation();
			return Result.Success;
		}

		/// <summary>
		/// Only the start view highlights a piece, because the pieces are stored in that view's
		/// coordinates.
		/// </summary>
		public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
		{
			if(viewMap != startViewMap)
				return;

			if(!(viewMap is ViewMap2D))
				return;

			CursorSplitLines cur = cursor as CursorSplitLines;
			if (cur == null)
				return;

			cur.CurrentSegment = GetCurrentLine();
		}

		/// <summary>
		/// An empty inplaceLines means no crossing was found, so the status bar shows the split as
		/// impossible.
		/// </summary>
		public override void SetStatusbarText()
		{
			if (inplaceLines.Count == 0)
				Application.StatusbarText = ResourceHelper.GetString("strToolSplitImpossible");
			else
				Application.StatusbarText = ResourceHelper.GetString("strToolSplit");
		}

		/// <summary>
		/// Mirrors Finish for keys: a success from the base applies the marked pieces, or returns
		/// Ignore when none are marked.
		/// </summary>
		public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			
			Result result = base.OnKeyDown(sender, e, viewMap);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Success))
			{
				CursorSplitLines loc = cursor as CursorSplitLines;
				if (loc == null || loc.SegmentsToDel.Count == 0)
					return Result.Ignore;
				PerformOperation();
			}
			return result;
		}

		#endregion

		#region Methods

		/// <summary>
		/// Checks the source type before building pieces; the cursor is created only after the
		/// pieces exist.
		/// </summary>
		private void PrepareCursorRepresentation()
		{
			Type test = sourceObj.GetType();
			bool included = false;

			foreach(Type type in SupportedObjectTypes)
			{
				if (test == type)
				{
					included = true;
					break;
				}
			}

			if(!included)
				throw new BaseNotSupportedException("Selected object is not supported by the parallel copy tool.");

			PrepareTargetRepresentation();
			cursor = new CursorSplitLines(this);
		}

		/// <summary>
		/// Rebuilds both piece lists from scratch: first every cutting edge from the other foil
		/// objects is gathered into allLines, then the source is cut against them.
		/// </summary>
		private void PrepareTargetRepresentation()
		{
			inplaceLines.Clear();
			impossibleLines.Clear();
			Line2List allLines = new Line2List();   
			BasePoly currentPoly;

			foreach(IBaseObject obj in foil.BaseObjectList)
			{
				if (obj == sourceObj)
					continue;
				
				BaseLine baseLine = obj as BaseLine;
				if (baseLine != null)
				{
					// Lines are converted to view-manager coordinates so that crossings are found
					// in the 2D view plane.
					Line2 temp = new Line2(new Vector2(viewMan.WCtoViewManC(baseLine.StartPoint)), new Vector2(viewMan.WCtoViewManC(baseLine.EndPoint)));
					allLines.Add(temp);
					continue;
				}

				currentPoly = obj as BasePoly;
				if (currentPoly != null)
				{
					Poly2 temp = new Poly2(viewMan.WCtoViewManC(currentPoly.Polygon), Util.AxisType.XY);
					allLines.AddRange(temp.GetEdges());
					continue;
				}

				BGuide tempGuide = obj as BGuide;
				if(tempGuide != null)
				{					
					// Guides supply their cutting edges through their view-side V2D objects.
					V2DObjectList temporaryList = viewMan.ObjectV2DDictionary[tempGuide];
					if(temporaryList != null)
					{
						foreach (V2DObject currentGuides in temporaryList)
						{
							V2DLine guideLine = currentGuides as V2DLine;
							if (guideLine != null)
							{
								Line2 _temp = new Line2(guideLine.Line);
								if(tempGuide.Type== GuideType.Line && tempGuide.ExtensionType == GuideLineExtensionType.Infinity)
									_temp.Extend(100,100);
								allLines.Add(_temp);
								continue;
							}

							V2DPolygon _guideLine = currentGuides as V2DPolygon;
							if (_guideLine != null)
							{
								// Only the first contour of a polygon guide contributes edges.
								allLines.AddRange(_guideLine.Poly.Contours[0].GetEdges());
							}
						}
					}
				}
			}

			BaseLine line = sourceObj as BaseLine;
			if (line != null)
			{
				Line2 lineTest = new Line2(new Vector2(viewMan.WCtoViewManC(line.StartPoint)), new Vector2(viewMan.WCtoViewManC(line.EndPoint)));
				Vector2List resultingIntersectionPoints2 = new Vector2List();
				foreach(Line2 other in allLines)
				{
					IntersectionResult res = lineTest.Intersection(other);
					// Only crossings inside both segments count; a crossing at this line's own
					// ends is skipped, since it would leave a piece of zero length.
					if(res.IsIntersecting && res.LambdaA > 0 && res.LambdaA < 1 && res.LambdaB >= 0 && res.LambdaB <= 1)
					{
						resultingIntersectionPoints2.Add(res.Intersection2);
					}
				}
				
				// Sorting by distance from p1 orders the crossings along the line, so consecutive
				// points bound consecutive pieces. Example: crossings at distances 5 and 2 on a
				// 10-long line sort to 2 and 5 and give pieces 0–2, 2–5 and 5–10. With no
				// crossings no piece is added.
				resultingIntersectionPoints2.Sort(new VectorDistanceComparer(lineTest.p1));
				for(int i = 0; i < resultingIntersectionPoints2.Count; i++)
				{
					if(i == 0)
					{
						inplaceLines.Add(new Line2(lineTest.p1, resultingIntersectionPoints2[i]));
					}
					if(i == resultingIntersectionPoints2.Count -1)
					{
						inplaceLines.Add(new Line2(resultingIntersectionPoints2[i], lineTest.p2));
					}
					else
					{
						inplaceLines.Add(new Line2(resultingIntersectionPoints2[i], resultingIntersectionPoints2[i+1]));
					}
				}

			}

			BasePoly poly = sourceObj as BasePoly;
			if(poly != null)
			{
				Poly2 polyTest = new Poly2(viewMan.WCtoViewManC(poly.Polygon), Util.AxisType.XY);

				// Each polygon edge is cut separately; unlike the line case, a crossing at the
				// edge's own ends also counts, because both ranges are inclusive.
				foreach(Line2 edge in polyTest.GetEdges())
				{
					Vector2List resultingIntersectionPoints2 = new Vector2List();
					foreach(Line2 other in allLines)
					{
						IntersectionResult res = edge.Intersection(other);
						if(res.IsIntersecting && res.LambdaA >= 0 && res.LambdaA <= 1 && res.LambdaB >= 0 && res.LambdaB <= 1)
						{
							resultingIntersectionPoints2.Add(res.Intersection2);
						}
					}
					if(resultingIntersectionPoints2.Count > 1)
						resultingIntersectionPoints2.Sort(new VectorDistanceComparer(edge.p1));

					if(resultingIntersectionPoints2.Count > 0)
					{
						for(int i = 0; i < resultingIntersectionPoints2.Count; i++)
						{
							if(i == 0)
							{
								inplaceLines.Add(new Line2(edge.p1, resultingIntersectionPoints2[i]));
							}
							if(i == resultingIntersectionPoints2.Count -1)
							{
								inplaceLines.Add(new Line2(resultingIntersectionPoints2[i], edge.p2));
							}
							else
							{
								inplaceLines.Add(new Line2(resultingIntersectionPoints2[i], resultingIntersectionPoints2[i+1]));
							}
						}
					}
					else  
						impossibleLines.Add(edge);
				} 
			}
		}

		/// <summary>
		/// Uses only the first snap result. End and point snaps take the first piece with an end
		/// near the snap point; line and curve snaps take the piece nearest the cursor. Any other
		/// snap type, or no snap, gives null.
		/// </summary>
		private Line2 GetCurrentLine()
		{
			Line2 result = null;
			if (snapInfo != null && snapInfo.Count > 0)
			{
				if (snapInfo[0].Type == SnapData.SnapType.End || snapInfo[0].Type == SnapData.SnapType.Point)
				{
					foreach (Line2 line in inplaceLines)
					{
						if (line.p1.NearEqual(snapInfo[0].SnapPoint) || line.p2.NearEqual(snapInfo[0].SnapPoint))
						{
							result = line;
							break;
						}
					}
				}
				else if (snapInfo[0].Type == SnapData.SnapType.Curve || snapInfo[0].Type == SnapData.SnapType.Line)
				{
					Vector2 current = new Vector2(viewMan.WCtoViewManC(currentPoint));
					result = inplaceLines.GetNearestLine(current);
				}
			}
			return result;
		}

		/// <summary>
		/// Removing the marked pieces edits inplaceLines itself, so after this call the field holds
		/// only the kept pieces. The result lists the kept pieces first, then the uncrossed polygon
		/// edges.
		/// </summary>
		private Line2List GetResultingLines()
		{
			Line2List result = new Line2List();
			CursorSplitLines cur = cursor as CursorSplitLines;

			if (cur == null)
				return result;

			foreach (Line2 l in cur.SegmentsToDel)
			{
				inplaceLines.Remove(l);
			}

			result.AddRange(inplaceLines);
			result.AddRange(impossibleLines);
			return result;
		}

		/// <summary>
		/// The source object takes the first piece, or the first rebuilt polygon, in one Replace
		/// undo entry. Each further piece becomes a clone inserted in a second Add entry, and the
		/// entries are labelled step 1/2 and 2/2 when both exist.
		/// </summary>
		private void PerformOperation()
		{
			if(inplaceLines.Count == 0)
				return;

			Line2List resultingList = GetResultingLines();
			if(resultingList.Count == 0)
				return;

			// View managers are disabled during the edit and re-enabled in finally only if this
			// call was the one that disabled them.
			bool wasDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Tools | ViewManEnableToggleFlags.SnapPoints);
			try
			{
				BaseLine line = sourceObj as BaseLine;
				if(line != null)
				{
					string steptext = ResourceHelper.GetString("strToolSplitLines");
					string steptext2 = ResourceHelper.GetString("strToolStep");
					string strToolSplitLinesFull = resultingList.Count > 1 ? string.Format("{0} ({1} 1/2)", steptext, steptext2) : steptext;

					document.DocUndoManager.OpenEntry(UndoManager.UndoType.Replace, strToolSplitLinesFull, null);
					document.DocUndoManager.AddElement(line);

					document.ViewManRemove(line);
					// Pieces are converted back from view-manager to world coordinates before
					// being copied into the object's points.
					Line3 segment = viewMan.ViewManCtoWC(new Line3(resultingList[0]));
					line.StartPoint.CopyValuesFrom(segment.p1);
					line.EndPoint.CopyValuesFrom(segment.p2);
					document.ViewManInsert(line);

					document.DocUndoManager.CloseEntry();

					if(resultingList.Count > 1)
					{
						document.DocUndoManager.OpenEntry(UndoManager.UndoType.Add, string.Format("{0} ({1} 2/2)", steptext, steptext2), null);

						for(int i = 1; i < resultingList.Count; i++)
						{
							// Each further piece becomes a clone of the edited line with its
							// endpoints replaced.
							BaseLine clone = (BaseLine)line.Clone();
							Line3 resultingInWC = viewMan.ViewManCtoWC(new Line3(resultingList[i]));
							clone.StartPoint.CopyValuesFrom(resultingInWC.p1);
							clone.EndPoint.CopyValuesFrom(resultingInWC.p2);

							document.Insert(clone, foil, Document.UndoMode.Add);
						}

						document.DocUndoManager.CloseEntry();
					}
				}

				BasePoly poly = sourceObj as BasePoly;
				if(poly != null)
				{
					Poly2 resultingPoly = new Poly2(viewMan.WCtoViewManC(poly.Polygon), Util.AxisType.XY);
					// The kept edges are joined into polygons by CreatePolygons using the source's
					// winding; each resulting polygon becomes one object.
					Poly2List polyList = resultingList.CreatePolygons(false, resultingPoly.Winding);

					string steptext = ResourceHelper.GetString("strToolSplitLines");
					string steptext2 = ResourceHelper.GetString("strToolStep");
					string strToolSplitPolygonFull = polyList.Count > 1 ? string.Format("{0} ({1} 1/2)", steptext, steptext2) : steptext;


					document.DocUndoManager.OpenEntry(UndoManager.UndoType.Replace, strToolSplitPolygonFull, null);
					document.DocUndoManager.AddElement(poly);

					document.ViewManRemove(poly);
					poly.Polygon.CopyValuesFrom(viewMan.ViewManCtoWC(new Poly3(polyList[0])));
					document.ViewManInsert(poly);

					document.DocUndoManager.CloseEntry();

					if(polyList.Count > 1)
					{
						document.DocUndoManager.OpenEntry(UndoManager.UndoType.Add, string.Format("{0} ({1} 2/2)", steptext, steptext2), null);

						for(int i = 1; i < polyList.Count; i++)
						{
							BasePoly clone = (BasePoly)(poly.Clone());
							clone.Polygon.CopyValuesFrom(viewMan.ViewManCtoWC(new Poly3(polyList[i])));

							document.Insert(clone, foil, Document.UndoMode.Add);
						}

						document.DocUndoManager.CloseEntry();
					}
				}
			}
			finally
			{
				if(wasDisabled)
					document.EnableAllViewMans(true);
			}
		}
		#endregion
	}
}
