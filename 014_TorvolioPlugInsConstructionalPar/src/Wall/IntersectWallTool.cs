/*
 * Lets the user join two walls at a fixed intersection by clicking one wall and then a second one.
 * Clicking near a wall end that already has a fixed intersection removes that intersection
 * instead. While a second wall is hovered, CreateCursorLines3D works out stretched top-view
 * outlines for both walls into w1Edges and w2Edges and decides wallsCanAdjust. The next click in
 * TransferPoint copies those outlines into the walls, rewires the fixed intersections and rebuilds
 * the center lines, all behind one undo entry, so the preview must run before the committing
 * click. allWalls lists the walls whose top edges are shown while the tool is active, and undo and
 * redo keep it current.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.UndoRedo;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
	/// <summary>
	/// Picking moves from no wall, to wall1 chosen, to a commit on the next valid click. wall2 is
	/// non-null only during a preview pass or the committing click.
	/// </summary>
	public class IntersectWallTool : ChooseWallTool
	{
		/// <summary>
		/// First picked wall. It stays set until a commit runs through without an exception.
		/// </summary>
		protected BaseWall wall1 = null;
		/// <summary>
		/// Second wall. It is set for the length of a preview computation and by the committing
		/// click.
		/// </summary>
		protected BaseWall wall2 = null;
		/// <summary>
		/// Reset to true on every preview rebuild. It turns false when side-by-side walls cannot be
		/// joined, which shows the No cursor and blocks the commit.
		/// </summary>
		protected bool wallsCanAdjust = true;
		/// <summary>
		/// Preview outline of wall1, with the end nearest the meeting point moved. Corners 0 and 3
		/// form the begin end and corners 1 and 2 the far end, as the center-line rebuild in
		/// TransferPoint shows.
		/// </summary>
		protected Poly2 w1Edges = new Poly2();
		/// <summary>
		/// Preview outline of wall2, using the same corner layout as w1Edges.
		/// </summary>
		protected Poly2 w2Edges = new Poly2();
		/// <summary>
		/// Walls whose top-view edges the tool switches on. It is filled on activation and patched
		/// on undo and redo.
		/// </summary>
		protected BaseObjectCollList allWalls = new BaseObjectCollList();

		/// <summary>
		/// The base is asked for ChooseType.Both, and the tool runs in exclusive mode.
		/// </summary>
		public IntersectWallTool(Document doc, BFoil foil, string undoText) : base(doc, foil, undoText, ChooseType.Both)
		{
			exclusivityMode = Tool.ExclusiveMode.Exclusive;
		}

		public BaseWall Wall1
		{
			get { return wall1; }
		}

		public BaseWall Wall2
		{
			get { return wall2; }
		}

		protected override Tool.Result TransferPoint(Vector3 point)
		{
			// Only a click that the base reports as a finished choose over a wall can pick or
			// remove. Any other click falls through to the commit check with whatever walls are
			// already picked.
			if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Tool.Result.CHOOSE_FINISH) && CurrentWall != null)
			{
				if (CurrentWall.HasFixedIntersection())
				{
					// The end nearer the click decides which fixed intersection is meant. For
					// example, 1 from p1 and 5 from p2 selects the begin end (w1_w2) if it has
					// one. Equal distances leave None, so the click picks the wall instead.
					double w1Dist = CurrentWall.CenterLine.p1.GetDistanceTo(point);
					double w2Dist = CurrentWall.CenterLine.p2.GetDistanceTo(point);
					IntersectionLocation location = IntersectionLocation.None;
					if (w1Dist < w2Dist && CurrentWall.HasFixedIntersection(true))
						location = IntersectionLocation.w1_w2;
					else if (w2Dist < w1Dist && CurrentWall.HasFixedIntersection(false))
						location = IntersectionLocation.w2_w1;
					if (location != IntersectionLocation.None)
					{
						// Whether the user answers OK or Cancel, the method returns None, so this
						// click never picks a wall.
						if (MessageBox.Show(ResourceHelper.GetString("msgRemoveFixedIntersection"), ResourceHelper.GetString("strWallFixedIntersection"),
							MessageBoxButtons.OKCancel, MessageBoxIcon.Question) == DialogResult.OK)
						{
							BaseWall connectedWall = CurrentWall.GetConnectedWall(location);
							// Disable the viewmen...
							bool viewManDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Undoable);
							try
							{
								// The entry snapshots both walls before any change and is closed
								// right away, so undo brings back the joined state.
								document.DocUndoManager.OpenEntry(UndoManager.UndoType.Modify, ResourceHelper.GetString("strFixedIntersectionRemoved"), null, false);
								if (connectedWall != null)
									document.DocUndoManager.AddElement(connectedWall);
								document.DocUndoManager.AddElement(CurrentWall);
								document.DocUndoManager.CloseEntry();

								// Walls leave the view managers before the change and are
								// reinserted after it, so their display is rebuilt from the new
								// geometry.
								if (connectedWall != null)
									document.ViewManRemove(connectedWall, false);
								document.ViewManRemove(CurrentWall, false);
								CurrentWall.DisconnectFixedIntersection(location);
								if (connectedWall != null)
									document.ViewManInsert(connectedWall, false);
								document.ViewManInsert(CurrentWall, false);
							}
							catch (Exception e)
							{
								Logging.Log(this, e);
							}
							finally
							{
								// Views are turned back on only if this call was the one that
								// disabled them.
								if (viewManDisabled)
									document.EnableAllViewMans(true);
							}
						}
						return Tool.Result.None;
					}
				}
				// The first qualifying click only records wall1 and waits for a second one.
				if (wall1 == null)
				{
					wall1 = CurrentWall;
					return Tool.Result.None;
				}
				else if (wall2 == null)
				{
					// A wall parallel to wall1 is refused with an error. wall1 stays picked, so
					// another wall can be tried.
					if (CurrentWall.CenterLine.IsParallelTo(wall1.CenterLine))
					{
						MessageBox.Show(ResourceHelper.GetString("msgNoParallelFixedIntersections"), ResourceHelper.GetString("strWallFixedIntersection"),
							MessageBoxButtons.OK, MessageBoxIcon.Error);
						return Tool.Result.None;
					}
					wall2 = CurrentWall;
				}
			}
			// A commit needs both walls and a preview that allowed adjustment.
			if (wall1 != null && wall2 != null && wallsCanAdjust)
			{
				// While another undo entry is open, success is reported and nothing is changed.
				if (document.DocUndoManager.CurrentEntry != null)
					return Tool.Result.Successful;
				bool enableViewMans = document.DisableAllViewMans(ViewManEnableToggleFlags.Undoable);
				try
				{
					document.DocUndoManager.OpenEntry(UndoManager.UndoType.Modify, ResourceHelper.GetString("strFixedIntersectionInserted"), null, false);
					document.DocUndoManager.AddElement(wall1);
					document.DocUndoManager.AddElement(wall2);
					document.DocUndoManager.CloseEntry();

					// Picking two walls already fixed to each other removes their intersection
					// instead of adding one.
					if (wall1.HasFixedIntersection(wall2))
					{	// This is not an insert, it is just a connect of the walls, change it and return!
						wall1.DisconnectFixedIntersection(wall2);
						AECManager.ChangeElement(wall1, false);
					}
					else
					{
						BaseObjectCollList oldConnectedWalls = new BaseObjectCollList();
						// The outlines from the most recent preview replace the walls' top-view
						// edges.
						wall1.TopViewEdges.CopyValuesFrom(w1Edges);
						wall2.TopViewEdges.CopyValuesFrom(w2Edges);
						// w1loc says which end of wall1 meets wall2, and w2loc says the same for
						// wall2. The value w1_w2 matches the begin end
						// (FixedIntersectedWallBeginning), and any other value matches the far
						// end.
						IntersectionLocation w1loc = WallIntersector.GetIntersectionLocationW1W2(wall1, wall2, false);
						IntersectionLocation w2loc = WallIntersector.GetIntersectionLocationW1W2(wall2, wall1, false);
						// An end already fixed to a third wall is freed first. Reset rebuilds the
						// edges, so the preview outline is copied in again afterwards, and the old
						// partner is kept to be refreshed later.
						if (wall1.HasFixedIntersection(w1loc == IntersectionLocation.w1_w2))
						{
							BaseWall oldWall = (w1loc == IntersectionLocation.w1_w2) ? wall1.FixedIntersectedWallBeginning : wall1.FixedIntersectedWallEnd;
							wall1.DisconnectFixedIntersection(w1loc);
							wall1.Reset();
							oldConnectedWalls.Add(oldWall);
							wall1.TopViewEdges.CopyValuesFrom(w1Edges);
						}
						if (wall2.HasFixedIntersection(w2loc == IntersectionLocation.w1_w2))
						{
							BaseWall oldWall = (w2loc == IntersectionLocation.w1_w2) ? wall2.FixedIntersectedWallBeginning : wall2.FixedIntersectedWallEnd;
							wall2.DisconnectFixedIntersection(w2loc);
							wall2.Reset();
							oldConnectedWalls.Add(oldWall);
							wall2.TopViewEdges.CopyValuesFrom(w2Edges);
						}
						// Links the chosen end of wall1 to the chosen end of wall2.
						wall1.ConnectFixedIntersection(w1loc, wall2, w2loc);
						// Adjust wall1 and wall2 lengths
						wall1.CenterLine.p1.CopyValuesFrom(new Vector3(wall1.TopViewEdges[0].MidPoint(wall1.TopViewEdges[3]), wall1.CenterLine.p1.z));
						wall1.CenterLine.p2.CopyValuesFrom(new Vector3(wall1.TopViewEdges[1].MidPoint(wall1.TopViewEdges[2]), wall1.CenterLine.p2.z));
						wall1.AdjustLength();
						wall2.CenterLine.p1.CopyValuesFrom(new Vector3(wall2.TopViewEdges[0].MidPoint(wall2.TopViewEdges[3]), wall2.CenterLine.p1.z));
						wall2.CenterLine.p2.CopyValuesFrom(new Vector3(wall2.TopViewEdges[1].MidPoint(wall2.TopViewEdges[2]), wall2.CenterLine.p2.z));
						wall2.AdjustLength();

						// Here ChangeElement is called for wall1 and for the freed former
						// partners.
						AECManager.ChangeElement(wall1, false);
						foreach (object oldConnected in oldConnectedWalls)
						{
							BaseWall oldConnectedWall = oldConnected as BaseWall;
							if (oldConnectedWall == null)
								continue;
							// Freed partners are reset so they drop the shape they had from the
							// removed intersection.
							oldConnectedWall.Reset();
							AECManager.ChangeElement(oldConnectedWall, false);
						}
					}
					// This is reached only if nothing threw. After a logged exception, both picks
					// stay set.
					wall1 = null;
					wall2 = null;
				}
				catch (Exception e)
				{
					Logging.Log(this, e);
				}
				finally
				{
					if (enableViewMans)
						document.EnableAllViewMans(true);
				}
			}
			return Tool.Result.None;
		}

		/// <summary>
		/// Asks for the first wall, then the second. Once both are set, the text is left unchanged.
		/// </summary>
		public override void SetStatusbarText()
		{
			if (wall1 == null)
				Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strStatusIntersectWall1");
			if (wall1 != null && wall2 == null)
				Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strStatusIntersectWall2");
		}

		public override void OnActivate()
		{
			// Walls are gathered before the edges are shown, because SetTopEdgesVisible only
			// touches allWalls.
			base.OnActivate();
			SetVisible();
			SetTopEdgesVisible(true);
		}

		public override void OnDeactivate(Tool.Result result)
		{
			base.OnDeactivate(result);
			// With the document disposed or no view visible, nothing is refreshed and the edge
			// flags stay as they are.
			if (document.IsDisposed || document.VisibleViewCount == 0)	// Security
				return;
			UpdateAllViews(ViewUpdateReason.None);
			// A picked wall1 has transparency turned off and is reinserted, so views draw it solid
			// again.
			if (wall1 != null)
			{
				document.ViewManRemove(wall1, true);
				wall1.TransparentVisualization = false;
				document.ViewManInsert(wall1, true);
			}
			SetTopEdgesVisible(false);
		}

		public override void OnUndoRedo(UndoRedoData undoRedoData)
		{
			base.OnUndoRedo(undoRedoData);
			
			// Walks the entry's original and cloned stacks side by side and stops at the shorter
			// one. This keeps allWalls pointing at the instances now in the document, so
			// deactivation hides the right edges.
			System.Collections.IEnumerator myOrgObjStackEnumerator = undoRedoData.UndoRedoEntry.ObjStack.GetEnumerator();
			System.Collections.IEnumerator myCloneObjStackEnumerator = undoRedoData.UndoRedoEntry.ClonedObjStack.GetEnumerator();

			while (myOrgObjStackEnumerator.MoveNext() && myCloneObjStackEnumerator.MoveNext())
			{
				switch (undoRedoData.UndoRedoEntry.TheType)
				{
					case UndoManager.UndoType.Modify:
						// For Modify, the clone takes the original's place in the list and takes
						// over showing the edges.
						BaseWall orgWall = myOrgObjStackEnumerator.Current as BaseWall;
						BaseWall clnWall = myCloneObjStackEnumerator.Current as BaseWall;
						if (orgWall != null && clnWall != null)
						{
							int orgIndex = allWalls.IndexOf(orgWall);
							if (orgIndex >= 0)
							{
								orgWall.ShowTopViewEdges = false;
								allWalls[orgIndex] = clnWall;
								clnWall.ShowTopViewEdges = true;
							}
						}
						break;
					case UndoManager.UndoType.Inserted:
						// For Inserted, a listed wall is dropped and its edges hidden. For
						// Deleted, an unlisted wall is added back with its edges shown.
						BaseWall wll1 = myOrgObjStackEnumerator.Current as BaseWall;
						if (wll1 != null)
						{
							int index2 = allWalls.IndexOf(wll1);
							if (index2 >= 0)
							{
								wll1.ShowTopViewEdges = false;
								allWalls.RemoveAt(index2);
							}
						}
						break;
					case UndoManager.UndoType.Deleted:
						BaseWall wll2 = myOrgObjStackEnumerator.Current as BaseWall;
						if (wll2 != null && allWalls.IndexOf(wll2) < 0)
						{
							wll2.ShowTopViewEdges = true;
							allWalls.Add(wll2);
						}
						break;
				}
			}
		}

		protected override void CreateCursorLines3D(IViewMapGeo viewMap)
		{
			// If the cursor is not an object chooser, drawing falls back to the base tool.
			CursorChooseObject cursor = Cursor as CursorChooseObject;
			if (cursor == null)
			{	// Cant be!
				base.CreateCursorLines3D(viewMap);
				return;
			}
			FormCursor = System.Windows.Forms.Cursors.Default;
			// wallsCanAdjust is worked out again on each rebuild, and only the parallel branch
			// below clears it.
			wallsCanAdjust = true;
			cursor.Lines3DClear();
			// With nothing picked, the hovered wall is outlined at its top level. With only wall1
			// picked and nothing hovered, wall1 is outlined.
			if (wall1 == null && CurrentWall != null)
			{
				cursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[0].x, CurrentWall.TopViewEdges[0].y, CurrentWall.UpperLevel,
					CurrentWall.TopViewEdges[1].x, CurrentWall.TopViewEdges[1].y, CurrentWall.UpperLevel));
				cursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[1].x, CurrentWall.TopViewEdges[1].y, CurrentWall.UpperLevel,
					CurrentWall.TopViewEdges[2].x, CurrentWall.TopViewEdges[2].y, CurrentWall.UpperLevel));
				cursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[2].x, CurrentWall.TopViewEdges[2].y, CurrentWall.UpperLevel,
					CurrentWall.TopViewEdges[3].x, CurrentWall.TopViewEdges[3].y, CurrentWall.UpperLevel));
				cursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[3].x, CurrentWall.TopViewEdges[3].y, CurrentWall.UpperLevel,
					CurrentWall.TopViewEdges[0].x, CurrentWall.TopViewEdges[0].y, CurrentWall.UpperLevel));
			}
			else if (wall1 != null && CurrentWall == null)
			{
				cursor.Lines3DAddLine(new Line3(wall1.TopViewEdges[0].x, wall1.TopViewEdges[0].y, wall1.UpperLevel,
					wall1.TopViewEdges[1].x, wall1.TopViewEdges[1].y, wall1.UpperLevel));
				cursor.Lines3DAddLine(new Line3(wall1.TopViewEdges[1].x, wall1.TopViewEdges[1].y, wall1.UpperLevel,
					wall1.TopViewEdges[2].x, wall1.TopViewEdges[2].y, wall1.UpperLevel));
				cursor.Lines3DAddLine(new Line3(wall1.TopViewEdges[2].x, wall1.TopViewEdges[2].y, wall1.UpperLevel,
					wall1.TopViewEdges[3].x, wall1.TopViewEdges[3].y, wall1.UpperLevel));
				cursor.Lines3DAddLine(new Line3(wall1.TopViewEdges[3].x, wall1.TopViewEdges[3].y, wall1.UpperLevel,
					wall1.TopViewEdges[0].x, wall1.TopViewEdges[0].y, wall1.UpperLevel));
			}
			else if (wall1 != null && CurrentWall != null)
			{
				// wall2 is set only for this computation. The finally block clears it, so
				// TransferPoint still treats the second pick as pending.
				wall2 = CurrentWall;
				try
				{
					// Try to find a projection...
					bool showEdges = false;
					// Starts from the current outlines, so the ends that are not moved keep their
					// corners.
					w1Edges.CopyValuesFrom(wall1.TopViewEdges);
					w2Edges.CopyValuesFrom(wall2.TopViewEdges);
					Vector2 w1p1 = new Vector2(wall1.CenterLine.p1), w1p2 = new Vector2(wall1.CenterLine.p2);
					Vector2 w2p1 = new Vector2(wall2.CenterLine.p1), w2p2 = new Vector2(wall2.CenterLine.p2);
					Intersection2.LineIntersectionResult intersectionResult = Intersection2.IntersectionTwoLines(w1p1, w1p2, w2p1, w2p2);
					if (intersectionResult.Hit)
					{
						double d1 = w1p1.GetDistanceTo(intersectionResult.IntersectionPoint);
						double d2 = w1p2.GetDistanceTo(intersectionResult.IntersectionPoint);
						double d3 = w2p1.GetDistanceTo(intersectionResult.IntersectionPoint);
						double d4 = w2p2.GetDistanceTo(intersectionResult.IntersectionPoint);
						Vector2 dif;
						// For each wall, the end nearer the meeting point moves its two corners
						// toward it. Example: wall1 runs (0,0)-(4,0) and wall2 (6,-3)-(6,3),
						// meeting at (6,0). Then d1=6 and d2=2, so wall1's corners 1 and 2 move 2
						// along (1,0). For wall2, d3=d4=3, and the tie moves corners 1 and 2 by 3
						// along (0,-1).
						if (d1 < d2)
						{	// Change wall1p1
							dif = intersectionResult.IntersectionPoint.SubtractNormalized(w1p1);
							w1Edges[0] = w1Edges[0].AddedToPoint(d1, dif);
							w1Edges[3] = w1Edges[3].AddedToPoint(d1, dif);
						}
						else
						{	// Change wall1p2
							dif = intersectionResult.IntersectionPoint.SubtractNormalized(w1p2);
							w1Edges[1] = w1Edges[1].AddedToPoint(d2, dif);
							w1Edges[2] = w1Edges[2].AddedToPoint(d2, dif);
						}
						if (d3 < d4)
						{	// Change wall2p1
							dif = intersectionResult.IntersectionPoint.SubtractNormalized(w2p1);
							w2Edges[0] = w2Edges[0].AddedToPoint(d3, dif);
							w2Edges[3] = w2Edges[3].AddedToPoint(d3, dif);
						}
						else
						{	// Change wall2p2
							dif = intersectionResult.IntersectionPoint.SubtractNormalized(w2p2);
							w2Edges[1] = w2Edges[1].AddedToPoint(d4, dif);
							w2Edges[2] = w2Edges[2].AddedToPoint(d4, dif);
						}
						showEdges = true;
					}
					if (!showEdges)
					{
						// With no center-line hit and equal or opposite directions, the walls are
						// joined side by side. Wall2's long edges (0-1, 2-3) are tested against
						// wall1's end edges (3-0, 1-2).
						if (wall1.Direction.NearEqual(wall2.Direction) || wall1.Direction.NearEqual(wall2.Direction.Inverted()))
						{
							showEdges = true;
							// Try connectiong the two walls from start and end...
							Intersection2.LineIntersectionResult int11 = Intersection2.IntersectionTwoLines(
								wall2.TopViewEdges[0], wall2.TopViewEdges[1], wall1.TopViewEdges[3], wall1.TopViewEdges[0]);
							Intersection2.LineIntersectionResult int12 = Intersection2.IntersectionTwoLines(
								wall2.TopViewEdges[2], wall2.TopViewEdges[3], wall1.TopViewEdges[3], wall1.TopViewEdges[0]);
							Intersection2.LineIntersectionResult int21 = Intersection2.IntersectionTwoLines(
								wall2.TopViewEdges[0], wall2.TopViewEdges[1], wall1.TopViewEdges[1], wall1.TopViewEdges[2]);
							Intersection2.LineIntersectionResult int22 = Intersection2.IntersectionTwoLines(
								wall2.TopViewEdges[2], wall2.TopViewEdges[3], wall1.TopViewEdges[1], wall1.TopViewEdges[2]);
							// If no pair crosses at all, the walls cannot be joined. The outlines
							// are still drawn, but with the No cursor.
							if (!int11.Hit && !int12.Hit && !int21.Hit && !int22.Hit)
								wallsCanAdjust = false;
							else
							{
								Vector2 dir = new Vector2(wall2.Direction);
								// Both crossings on edge 0-1 must hit with a type other than
								// direct. The one nearer wall2's center-line midpoint is used, and
								// wall2's nearer end moves by that distance along its direction or
								// the reverse, while wall1 keeps its shape.
								if (int11.Hit && int11.Type != Intersection2.LineIntersectionType.direct &&
									int21.Hit && int21.Type != Intersection2.LineIntersectionType.direct)
								{
									Vector2 intPoint;
									if (w2p1.MidPoint(w2p2).GetDistanceTo(int11.IntersectionPoint) < w2p1.MidPoint(w2p2).GetDistanceTo(int21.IntersectionPoint))
										intPoint = int11.IntersectionPoint;
									else
										intPoint = int21.IntersectionPoint;
									double d1 = wall2.TopViewEdges[0].GetDistanceTo(intPoint);
									double d2 = wall2.TopViewEdges[1].GetDistanceTo(intPoint);
									if (d1 < d2)
									{
										w2Edges[0] = w2Edges[0].AddedToPoint(d1, dir.Inverted());
										w2Edges[3] = w2Edges[3].AddedToPoint(d1, dir.Inverted());
									}
									else
									{
										w2Edges[1] = w2Edges[1].AddedToPoint(d2, dir);
										w2Edges[2] = w2Edges[2].AddedToPoint(d2, dir);
									}
								}
								else if (int12.Hit && int12.Type != Intersection2.LineIntersectionType.direct &&
									int22.Hit && int22.Type != Intersection2.LineIntersectionType.direct)
								{
									Vector2 intPoint;
									if (w2p1.MidPoint(w2p2).GetDistanceTo(int12.IntersectionPoint) < w2p1.MidPoint(w2p2).GetDistanceTo(int22.IntersectionPoint))
										intPoint = int12.IntersectionPoint;
									else
										intPoint = int22.IntersectionPoint;
									double d1 = wall2.TopViewEdges[3].GetDistanceTo(intPoint);
									double d2 = wall2.TopViewEdges[2].GetDistanceTo(intPoint);
									if (d1 < d2)
									{
										w2Edges[0] = w2Edges[0].AddedToPoint(d1, dir.Inverted());
										w2Edges[3] = w2Edges[3].AddedToPoint(d1, dir.Inverted());
									}
									else
									{
										w2Edges[1] = w2Edges[1].AddedToPoint(d2, dir);
										w2Edges[2] = w2Edges[2].AddedToPoint(d2, dir);
									}
								}
								else
									wallsCanAdjust = false;
							}
						}
					}
					// Both preview outlines are drawn at each wall's top level, whether or not the
					// walls can be adjusted.
					if (showEdges)
					{
						if (!wallsCanAdjust)
							FormCursor = System.Windows.Forms.Cursors.No;
						cursor.Lines3DAddLine(new Line3(w1Edges[0].x, w1Edges[0].y, wall1.UpperLevel,
							w1Edges[1].x, w1Edges[1].y, wall1.UpperLevel));
						cursor.Lines3DAddLine(new Line3(w1Edges[1].x, w1Edges[1].y, wall1.UpperLevel,
							w1Edges[2].x, w1Edges[2].y, wall1.UpperLevel));
						cursor.Lines3DAddLine(new Line3(w1Edges[2].x, w1Edges[2].y, wall1.UpperLevel,
							w1Edges[3].x, w1Edges[3].y, wall1.UpperLevel));
						cursor.Lines3DAddLine(new Line3(w1Edges[3].x, w1Edges[3].y, wall1.UpperLevel,
							w1Edges[0].x, w1Edges[0].y, wall1.UpperLevel));

						cursor.Lines3DAddLine(new Line3(w2Edges[0].x, w2Edges[0].y, wall2.UpperLevel,
							w2Edges[1].x, w2Edges[1].y, wall2.UpperLevel));
						cursor.Lines3DAddLine(new Line3(w2Edges[1].x, w2Edges[1].y, wall2.UpperLevel,
							w2Edges[2].x, w2Edges[2].y, wall2.UpperLevel));
						cursor.Lines3DAddLine(new Line3(w2Edges[2].x, w2Edges[2].y, wall2.UpperLevel,
							w2Edges[3].x, w2Edges[3].y, wall2.UpperLevel));
						cursor.Lines3DAddLine(new Line3(w2Edges[3].x, w2Edges[3].y, wall2.UpperLevel,
							w2Edges[0].x, w2Edges[0].y, wall2.UpperLevel));
					}
				}
				finally
				{
					wall2 = null;
				}
			}
		}

		private void SetVisible()
		{
			// Rebuilds the list from the walls visible on this foil in the current and lower
			// levels. If no environment exists, the list stays empty.
			allWalls.Clear();
			BEnvironment myEnv = AECManager.GetEnvironment(document);
			if (myEnv == null)
				return;
			BaseObjectCollList myColl = myEnv.GetObjects(ObjectSearchScope.VisibleObjectsInCurrentAndUnderneathLevels, foil, typeof(BaseWall));
			if (myColl != null)
				allWalls.AddRange(myColl);
		}

		private void SetTopEdgesVisible(bool visible)
		{
			// Each wall leaves the view managers around the flag change so its display is rebuilt.
			// An exception is logged, and the walls after it keep their old flag.
			bool viewManDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.Undoable);
			try
			{
				foreach (BaseWall wall in allWalls)
				{
					document.ViewManRemove(wall, false);
					wall.ShowTopViewEdges = visible;
					document.ViewManInsert(wall, false);
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
			}
			finally
			{
				if (viewManDisabled)
					document.EnableAllViewMans(true);
			}
		}
	}
}
