/*
 * Keeps walls on neighbouring stories cut by the openings that cross story boundaries, reacts to
 * events from the parent and from child openings, repairs wall-join references after an undone
 * delete, and builds this wall's derived geometry. Most members share the plan polygons
 * (topViewEdges, topViewEdgesIntersected, innerPoly) and the wallSides segment lists, so
 * InitPolygons must have created them before any builder reads them. ConstructVisuSolid sweeps the
 * plan outline into the visual solid bpi. CalculateWallLayerSolid turns one layer slice into a
 * closed solid, taking face materials from matching wall segments, and appends it to solids.
 * Changes to the geometry are bracketed by view-manager remove and insert calls.
 */
using System;
using System.Security.Permissions;
using System.Collections;

using Torvolio.PrilaZo.Attributes;

using CyMath = Torvolio.CyMath;
using CyVisu = Torvolio.CyVisu;
using CySolid = Torvolio.CySolid;
using CyCore = Torvolio.CyCore;
using CaltaRa = Torvolio.CaltaRa;
using static Torvolio.CyMath.Util;

namespace Torvolio.CaltaRa.Elements
{
	public partial class BaseWall : AECElement,
		CyCore.IAnchorPointsProvider,
		CyCore.IMeasureIntersectionLinesProvider,
		CyCore.Quantities.IVolumeProvider, CyCore.Quantities.IAreaProvider,
		CyCore.Editing.AssignProperties.IChooseTargetOptionsProvider,
		CyCore.ICustomTaskProvider, CyCore.IReshapeable, CyCore.ISnapable
	{
		/// <summary>
		/// After the base removal, collects this wall's openings that overlap the story of Foil,
		/// then asks each adjacent-story wall reached through such an opening to update itself so
		/// it is still cut correctly. Note that the Foil property is tested, not the foil argument.
		/// </summary>
		public override void FinalizeRemove(bool sendEvents, CyCore.BFoil foil)
		{
			base.FinalizeRemove (sendEvents, foil);

			#region cut out openings
			bool hasOverlappingOpenings = false;
			CaltaRa.Collections.BaseOpeningList overlappingOpenings = new Collections.BaseOpeningList();
			foreach(BaseOpening o in Openings)
			{
				// if one of our opening overlaps its story then we have overlapping openings!
				if(AECManager.OpeningOverlapsStory(o, Foil))
				{
					hasOverlappingOpenings = true;
					overlappingOpenings.Add (o);
				}
			}

			if(hasOverlappingOpenings)
			{
				// for each overlapping opening
				foreach(CaltaRa.Elements.BaseOpening ow in overlappingOpenings)
				{
					// find walls of adjacent stories this wall may cut
					CaltaRa.Collections.BaseWallList wallsToCut = GetWallsFromAdjacentStory(ow, true, true);

					// A null or empty list means no wall on a neighbouring story is reached by
					// this opening, so nothing is updated.
					if(wallsToCut != null && wallsToCut.Count > 0)
					{
						foreach(BaseWall wl in wallsToCut)
						{
							// make sure the wall cuts the door (could hit but not go completly through)
							AECManager.UpdateOneWall(wl, true);
						}
					}
				}
			}
			#endregion
		}

		/// <summary>
		/// Works in two passes while all view managers are disabled. The first pass pushes this
		/// wall's story-crossing openings into the walls of adjacent stories. The second pass pulls
		/// openings of adjacent walls that cross into this story and hit this wall into this wall.
		/// </summary>
		public override void FinalizeTransform()
		{
			base.FinalizeTransform ();
			
			CyCore.Document document = this.Document;
			// The returned flag records whether updates were enabled before; the finally block
			// re-enables them only in that case, so an exception during cutting cannot leave the
			// views disabled, and a caller that had already disabled them keeps them disabled.
			bool viewManUpdatesWereEnabled = document.DisableAllViewMans(ViewManUpdateFlags);
			try
			{
                #region cut out openings
                bool hasOverlappingOpenings = false;
                CaltaRa.Collections.BaseOpeningList overlappingOpenings = new Collections.BaseOpeningList();
                //
                // Update that wall if there are doors or windows in the wall
                //
                foreach (BaseOpening o in Openings)
                {
                    // if one of our opening overlaps its story then we have overlapping openings!
                    if (AECManager.OpeningOverlapsStory(o, Foil))
                    {
                        overlappingOpenings.Add(o);
                        hasOverlappingOpenings = true;
                    }
                }

                if (hasOverlappingOpenings)
                {
                    // for each overlapping opening
                    foreach (CaltaRa.Elements.BaseOpening ow in overlappingOpenings)
                    {
                        // find walls of adjacent stories this wall may cut
                        CaltaRa.Collections.BaseWallList wallsToCut = GetWallsFromAdjacentStory(ow, true, true);

                        if (wallsToCut != null && wallsToCut.Count > 0)
                        {
                            foreach (BaseWall wl in wallsToCut)
                            {
                                // make sure the wall cuts the door (could hit but not go completly through)
                                AECManager.UpdateOneWall(wl, true, true);

                                // Each adjacent wall is taken out of the view manager before
                                // CutOutOpening and put back afterwards, the same bracket used
                                // everywhere in this file around a change to geometry.
                                document.ViewManRemove(wl);
                                wl.CutOutOpening(ow);
                                document.ViewManInsert(wl);
                            }
                        }
                    }
                }
                #endregion
                #region check for openings which start outside but end inside
                // The flag and list are reset and reused for the second pass, which collects
                // openings owned by other walls.
                hasOverlappingOpenings = false;
                overlappingOpenings.Clear();
                // Called with no opening, so the walls come from the adjacent stories without
                // being tied to any single opening.
                CaltaRa.Collections.BaseWallList adjacentWalls = GetWallsFromAdjacentStory(null, false, true);
                if (adjacentWalls != null && adjacentWalls.Count > 0)
                {
                    foreach (BaseWall wl in adjacentWalls)
                    {
                        foreach (BaseOpening o in wl.Openings)
                        {
                            // An opening is taken only if it both crosses into this wall's story
                            // and actually hits this wall; openings that merely overlap the story
                            // elsewhere are ignored.
                            if (AECManager.OpeningOverlapsStory(o, Foil)&&
                            AECManager.OpeningHitsWall(o, this))
                            {
                                overlappingOpenings.Add(o);
                                hasOverlappingOpenings = true;
                            }
                        }
                    }
                    if (hasOverlappingOpenings)
                    {
                        //
                        // Rebuild the Walls
                        // 
                        document.ViewManRemove(this);
                        foreach (BaseOpening oo in overlappingOpenings)
                        {
                            CutOutOpening(oo);
                        }
                        document.ViewManInsert(this);
                    }
                }
                #endregion
			}
			finally
			{
				if(viewManUpdatesWereEnabled)
				{
					document.EnableAllViewMans(true);
				}
			}
		}
		
		#region Events and Template pattern overrides

		

		/// <summary>
		/// Handles two kinds of sender: this wall's parent and this wall's own children such as
		/// doors and windows. Events from any other sender fall through with nothing done beyond
		/// the base handling.
		/// </summary>
		protected override void OnBaseObjectNotification(CyCore.BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (Parent == eventArgs.Sender)
			{
				switch(eventArgs.Description)
				{
						
					case CyCore.BaseObjectEventDescription.Changed:
						// Because the sender is the parent here, this reacts only when the parent
						// is a dormer that changed; other parents and other descriptions are
						// ignored.
						if(eventArgs.Sender as BaseDormer!=null)
						AECManager.ChangeElement(this, false);
						break;
				}
				// Returning here keeps parent events out of the child handling below.
				return;
			}

			//
			// need to change bounding for sieblings that were modified by our wall
			//
			AECElement sender = eventArgs.Sender as AECElement;
			if (sender != null && sender.Parent == this) // are the messages from doors and winows??
			{
				// Description changed is to be ignored - due to the fact that moving an element causes it to be fired twice 
				// first due to the actual move and second due to the coordinate system change in plan view we ignore it!
				if(eventArgs.Description == CyCore.BaseObjectEventDescription.CSChanged)
					return;


				switch(eventArgs.Description)
				{
					case CyCore.BaseObjectEventDescription.Changed:
					case CyCore.BaseObjectEventDescription.Added:
					case CyCore.BaseObjectEventDescription.Removed:
					case CyCore.BaseObjectEventDescription.ParentChanged:
					case CyCore.BaseObjectEventDescription.ChildChanged:
// Reactive notifications are skipped so that changes caused by this handler are not handled again.
// The order matters: the wall leaves the view manager, adjacent-story walls are rebuilt for a
// moved opening, the solid geometry and room floors are rebuilt, the wall goes back into the view
// manager, and only then is Changed fired with the child as sender.
if (!eventArgs.Reactive)
{
Document.ViewManRemove(this);
RealignOpenings(sender, true, true);
ConstructSolidGeometry ();
ChangeRoomZWalls();
Document.ViewManInsert(this);
FireBaseObjectModifiedEvent(CyCore.BaseObjectEventDescription.Changed, sender);
}
						break;
				}
				// A second, separate switch: its cases never overlap the first, so a child event
				// is handled by at most one of them.
				switch(eventArgs.Description)
				{
					case CyCore.BaseObjectEventDescription.Msg_AlignWall:
					case CyCore.BaseObjectEventDescription.Msg_AlignCutOut:
						FireBaseObjectModifiedEvent(CyCore.BaseObjectEventDescription.Changed, sender);
						break;
					// A non-reactive transfer clears the bpl flag before the element is changed
					// through AECManager.
					case CyCore.BaseObjectEventDescription.Transferred:
						if(!eventArgs.Reactive)
						{
							bpl=false;
							AECManager.ChangeElement(this, false);
						}
						break;
				}
				return;
			}
		}
		


		/// <summary>
		/// Acts only on undo or redo of a Delete entry, only when this wall is joined to a
		/// beginning or ending wall, and only when this wall itself is not among the deleted
		/// objects.
		/// </summary>
		protected override void OnDocumentUndoRedo(CyCore.Document sender, CyCore.UndoRedo.UndoRedoData undoRedoData)
		{
			base.OnDocumentUndoRedo (sender, undoRedoData);

			if(undoRedoData==null || undoRedoData.UndoRedoEntry==null ||
				undoRedoData.UndoRedoEntry.TheType!= CyCore.UndoRedo.UndoManager.UndoType.Delete)
				return;

			if(beginningWall==null && endingWall==null)
				return;

			if(undoRedoData.UndoRedoEntry.ObjStack.Contains(this))
				return;

			IEnumerator origEn= 
				undoRedoData.UndoRedoEntry.ObjStack.GetEnumerator();
			IEnumerator cloneEn=
				undoRedoData.UndoRedoEntry.ClonedObjStack.GetEnumerator();

			// The original and cloned stacks are walked in step and paired by position, so the
			// code relies on both being in the same order; the loop stops at the end of the
			// shorter stack.
			while(origEn.MoveNext() && cloneEn.MoveNext())
			{
				BaseWall orig= origEn.Current as BaseWall;
				BaseWall clone= cloneEn.Current as BaseWall;

				if(orig!=null && clone!=null)
				{
					// After an undone delete, a beginningWall or endingWall that still points at a deleted original
					// is moved to its clone. This keeps the reference on an object that is
					// actually in the document.
					if(beginningWall ==orig)
					{
						beginningWall =clone;
					}
					if(endingWall ==orig)
					{
						endingWall =clone;
					}
				}
			}
		}
		#endregion

        

        /// <summary>
		/// Create a solid for this object
		/// </summary>
		private void ConstructVisuSolid()
		{
			// These guards return before bpi is touched, so a zero-length or zero-height wall, a
			// missing outline or a degenerate centre line keeps whatever solid it had before.
			if (CyMath.Util.NearZero(Length) || Props.Height <= 0 || topViewEdgesIntersected == null)
				return;
			if(CyMath.Util.NearZero(centerLine.p1.GetDistanceTo(centerLine.p2)))
				return;
			// sweep!

			if (bpi != null) // Already a solid here?
				bpi.Dispose(); // ...throw it away.

			// From here the old solid is gone; if the shape below turns out invalid, bpi remains
			// an empty Solid rather than null.
			bpi = new CySolid.Solid();

			CyMath.Geo2D.Poly2 shapePoly=new CyMath.Geo2D.Poly2(topViewEdgesIntersected);
            //if points are USELESS in this list they can create effects when wall is swept
            //and results in a wrongly swept wall
            shapePoly.Points.RemoveDuplicates(0.001);
            // Redundant points are removed only from outlines that still have at least four points
            // after dropping duplicates within 0.001.
            if(shapePoly.PointCount >= 4)   shapePoly.RemoveUnnecessaryPoints();
            // Three or fewer points cannot form the wall outline, so the unintersected top view
            // outline is used instead; Clear runs first so CopyValuesFrom starts from an empty
            // list.
            if(shapePoly.PointCount <= 3)
            {
                shapePoly.Points.Clear();
                shapePoly.CopyValuesFrom(topViewEdges);
            }
			// Clockwise 
			shapePoly.Winding = CyMath.Util.WindingRule.Positive;

			// The outline is placed at the wall's base z and swept straight up by Props.Height,
			// giving a prism whose top is at base plus height.
			if( shapePoly.IsValid)
				bpi.Sweep( new CyMath.Geo3D.Poly3(shapePoly, this.transformation.Matrix.Origin.z), new CyMath.Vector3(0, 0, Props.Height), -1, -1, -1);
		}

		/// <summary>
		/// For each room segment that references a BRoom, the room floor recomputes its contour
		/// around openings, inside its own view-manager bracket. Segments with no reference, or
		/// with a reference that is not a room, are skipped.
		/// </summary>
		private void ChangeRoomZWalls()
		{
			CaltaRa.Collections.WallSegmentList segs = GetRoomSegments();
			for (int i = 0; i < segs.Count; ++i)
				if (segs[i].Reference != null)
				{
					CaltaRa.Model.BRoom room = segs[i].Reference as CaltaRa.Model.BRoom;
					if(room!=null)
					{
						room.Floor.Document.ViewManRemove(room.Floor);
						room.Floor.AdjustContourToOpenings(true, null);
						room.Floor.Document.ViewManInsert(room.Floor);
					}
				}
		}

		/// <summary>
		/// Acts only when the modified object is an opening that crosses into this wall's story;
		/// each wall on an adjacent story reached through it is rebuilt.
		/// </summary>
		private void RealignOpenings(IAECElement modifiedObject, bool fromChildChanged, bool rePlace)
		{
		  if(!(modifiedObject is BaseOpening))	return;

		  BaseOpening theOpening = modifiedObject as BaseOpening;
		  if (!AECManager.OpeningOverlapsStory(theOpening, this.Foil))
			return;
		  CaltaRa.Collections.BaseWallList wallsToCut = GetWallsFromAdjacentStory(theOpening, true, true);
		  if (wallsToCut == null || wallsToCut.Count == 0)
			return;

		  foreach(BaseWall wl in wallsToCut)
		    wl.Rebuild(false,false);
		}

		/// <summary>
		/// Chooses the visual materials for both faces of an opening by shooting two plan probes
		/// from the opening origin, one along RefNormal and one against it, each one wall thickness
		/// long, and taking the material of the wall segment each probe crosses. Example: thickness
		/// 0.3, origin (0,0), normal (0,1) gives probes to (0,0.3) and (0,-0.3).
		/// </summary>
		private void ManageOpeningHolding(BaseOpening theOpening)
		{

		  CaltaRa.Elements.Wall.BaseWallProperties props = Props;
		  if (props == null)	return;

		  CyMath.Vector3 p= theOpening.Transformation.ExtractTranslate();

		  CyMath.Vector2 p1=new CyMath.Vector2(p);
		  CyMath.Vector3 thePNormal = theOpening.RefNormal;
		  CyMath.Vector2 p2=new CyMath.Vector2(p + thePNormal * props.Thickness);
		  CyMath.Vector2 p3=new CyMath.Vector2(p + thePNormal.Inverted() * props.Thickness);

		  // Both faces default to the lateral material when no probe hits a segment.
		  int colorIDHit1 = lateralMatID;
		  int colorIDHit2 = lateralMatID;
		  CyMath.Geo2D.Intersection2.LineIntersectionResult res;

		  // For a cut-out both probes become the same line, half the thickness along the normal;
		  // with thickness 0.3 both end at (0,0.15).
		  if (theOpening is CaltaRa.Elements.BaseCutOut )
		  {
			double offset = 0.5 * props.Thickness;
			p2 = new CyMath.Vector2(p + thePNormal * offset);
		    p3=p2;
		  }

		  //
		  // get visu material for first side
		  //
		  foreach(CaltaRa.Elements.Wall.WallSegment seg in wallSides[(int)WallFaceLocation.Left].Segments)
		  {
			// Segments whose MatID lies beyond the materials list are skipped. Each loop stops at
			// its first hit, so on one side a hit by the first probe ends the search before the
			// second probe is tested there.
			if (seg.MatID < props.Materials.Count)
			{
			  res = CyMath.Geo2D.Intersection2.IntersectionTwoLines(p1, p2, seg.p1, seg.p2);
			  if (res.Hit  && res.Type == CyMath.Geo2D.Intersection2.LineIntersectionType.AsSegment)
			  {
				colorIDHit1 = props.Materials[seg.MatID].VisuMaterialIndex;
				break;
			  }

			  res = CyMath.Geo2D.Intersection2.IntersectionTwoLines(p1, p3, seg.p1, seg.p2);
			  if (res.Hit && res.Type == CyMath.Geo2D.Intersection2.LineIntersectionType.AsSegment)
			  {
				colorIDHit2 = props.Materials[seg.MatID].VisuMaterialIndex;
				break;
			  }
			}
		  }
		  //
		  // get visu material for second side
		  //
		  foreach(CaltaRa.Elements.Wall.WallSegment seg in wallSides[(int)WallFaceLocation.Right].Segments)
		  {
			if (seg.MatID < props.Materials.Count)
			{
			  res = CyMath.Geo2D.Intersection2.IntersectionTwoLines(p1, p2, seg.p1, seg.p2);
			  if (res.Hit  && res.Type == CyMath.Geo2D.Intersection2.LineIntersectionType.AsSegment)
			  {
				colorIDHit1 = props.Materials[seg.MatID].VisuMaterialIndex;
				break;
			  }

			  res = CyMath.Geo2D.Intersection2.IntersectionTwoLines(p1, p3, seg.p1, seg.p2);
			  if (res.Hit && res.Type == CyMath.Geo2D.Intersection2.LineIntersectionType.AsSegment)
			  {
				colorIDHit2 = props.Materials[seg.MatID].VisuMaterialIndex;
				break;
			  }
			}
		  }
		  theOpening.SetOpeningSolidMaterialIDs(colorIDHit1, colorIDHit2);
		}

		/// <summary>
		/// Rebuilds anchorPoints from scratch, starting the corner order at index bpr and wrapping
		/// after index 3, so the outline is treated as having four corners.
		/// </summary>
		private void ConstructAnchorPoints()
		{
			anchorPoints.Clear();
			double zLevel = transformation.Matrix.Origin.z;
			double height = Height;
			// Example: bpr = 2 lists the bottom corners in the order 2, 3, 0, 1, and the top
			// corners in the same order.
			int rotate = bpr;

			for (int i=0; i<topViewEdgesIntersected.PointCount; i++)
			{
				anchorPoints.Add( new CyMath.Vector3(topViewEdgesIntersected[rotate], zLevel) );
				rotate++;
				if(rotate>3) rotate=0;
			}

			rotate = bpr;
			for (int i=0; i<topViewEdgesIntersected.PointCount; i++)
			{
				anchorPoints.Add( new CyMath.Vector3(topViewEdgesIntersected[rotate], zLevel+height) );
				rotate++;
				if(rotate>3) rotate=0;
			}
		
			// The layout of anchorPoints is fixed, because later points read earlier ones by index. Indices
			// 0–3 are the bottom corners and 4–7 the top corners. 8–9 are the centre-line ends at
			// the bottom and 10–11 the same ends at the top. Then come the bottom and top
			// midpoints of two opposite edges, and last the corner midpoints half way up.
			anchorPoints.Add( new CyMath.Vector3(centerLine.p1.x, centerLine.p1.y, zLevel) );
			anchorPoints.Add( new CyMath.Vector3(centerLine.p2.x, centerLine.p2.y, zLevel) );

			anchorPoints.Add( new CyMath.Vector3(centerLine.p1.x, centerLine.p1.y, zLevel+height) );
			anchorPoints.Add( new CyMath.Vector3(centerLine.p2.x, centerLine.p2.y, zLevel+height) );

			rotate = bpr;
			anchorPoints.Add( new CyMath.Vector3(topViewEdgesIntersected[rotate].MidPoint(topViewEdgesIntersected[rotate+1]), zLevel) );
			anchorPoints.Add( new CyMath.Vector3(topViewEdgesIntersected[rotate].MidPoint(topViewEdgesIntersected[rotate+1]), zLevel+height) );
			// The second edge midpoint is taken two corners further on: with bpr = 0 the edges 0–1
			// and 2–3 are used, and bpr = 2 becomes 4, wraps to 0, and uses 2–3 then 0–1.
			rotate += 2;
			if( rotate>=4 )	
				rotate = 0;
			anchorPoints.Add( new CyMath.Vector3(topViewEdgesIntersected[rotate].MidPoint(topViewEdgesIntersected[rotate+1]), zLevel) );
			anchorPoints.Add( new CyMath.Vector3(topViewEdgesIntersected[rotate].MidPoint(topViewEdgesIntersected[rotate+1]), zLevel+height) );
		
			// These depend on indices 0–7 already holding the bottom and top corners in matching
			// order, so each midpoint lies on a vertical corner edge.
			anchorPoints.Add(anchorPoints[0].MidPoint(anchorPoints[4]));
			anchorPoints.Add(anchorPoints[1].MidPoint(anchorPoints[5]));
			anchorPoints.Add(anchorPoints[2].MidPoint(anchorPoints[6]));
			anchorPoints.Add(anchorPoints[3].MidPoint(anchorPoints[7]));
		}

		/// <summary>
		/// Rebuilds measureIntersectionLines: for each wall side that has segments, one line from
		/// the start of its first segment to the end of its last at the base height, then the same
		/// lines at the top height, then one vertical line at each outline point. Sides without
		/// segments add nothing, so the count varies.
		/// </summary>
		private void CalculateMeasurementLines()
		{
			measureIntersectionLines.Clear();
			double zLevel = transformation.Matrix.Origin.z;
			double height = Height;

			foreach(CaltaRa.Elements.Wall.WallSide side in wallSides)
			{
				if( side.Segments.Count==0 )
					continue;
				CyMath.Vector3 begin = new CyMath.Vector3(side.Segments[0].p1, zLevel);
				CyMath.Vector3 end =  new CyMath.Vector3(side.Segments[side.Segments.Count-1].p2, zLevel);
				measureIntersectionLines.Add( new CyMath.Geo3D.Line3(begin, end ) );
			}

			foreach(CaltaRa.Elements.Wall.WallSide side in wallSides)
			{
				if( side.Segments.Count==0 )
					continue;
				CyMath.Vector3 begin = new CyMath.Vector3(side.Segments[0].p1, zLevel+height);
				CyMath.Vector3 end =  new CyMath.Vector3(side.Segments[side.Segments.Count-1].p2, zLevel+height);
				measureIntersectionLines.Add( new CyMath.Geo3D.Line3(begin, end ) );
			}

			for (int i=0; i<topViewEdgesIntersected.PointCount; i++)
			{
				CyMath.Vector3 begin = new CyMath.Vector3(topViewEdgesIntersected[i], zLevel);
				CyMath.Vector3 end = new CyMath.Vector3(topViewEdgesIntersected[i], zLevel+height);
				measureIntersectionLines.Add( new CyMath.Geo3D.Line3(begin, end ) );
			}
		}


		/// <summary>
		/// Matches on MatID and returns the first match in side order, or null; segments sharing a
		/// material cannot be told apart.
		/// </summary>
		private CaltaRa.Elements.Wall.WallSegment FindSegmentById(int segId)
		{
			foreach(CaltaRa.Elements.Wall.WallSide seq in wallSides)
			{
				foreach(CaltaRa.Elements.Wall.WallSegment seg in seq.Segments)
				{
					if(seg.MatID == segId)
						return seg;
				}
			}
			return null;
		}

		/// <summary>
		/// Returns the first segment, in side order, that the point lies on according to
		/// OnLineSegment, or null.
		/// </summary>
		private CaltaRa.Elements.Wall.WallSegment FindSegmentByCoords(CyMath.Vector2 point)
		{
			foreach(CaltaRa.Elements.Wall.WallSide seq in wallSides)
			{
				foreach(CaltaRa.Elements.Wall.WallSegment seg in seq.Segments)
				{
					if( point.OnLineSegment(seg.p1, seg.p2, true) )
						return seg;
				}
			}
			return null;
		}

		/// <summary>
		/// find a vertex of a wall 
		/// </summary>
		/// <param name="seqType">indicates a position of the vertex: 0 means left side; 1 means right side; 2 or 3 indicate outside or inside side respectively</param>
		/// <returns>a position of the vertex</returns>
		private CyMath.Vector2 FindSegmentAtSide(int seqType)
		{
			CyMath.Vector2 point = null;
			CyMath.Vector2 vector = null;
			int pts = 0;
			switch(seqType)
			{
				case 0:
					if( wallSides[0].Segments.Count>0 )
					{
						// A new Vector2 is made here so the CopyValuesFrom below changes this
						// copy, never the segment's own point.
						point = new CyMath.Vector2( wallSides[0].Segments[0].p1 );
					}
					else
					{
						point = new CyMath.Vector2( topViewEdgesIntersected[0] );
					}
					pts = 1;
					vector = topViewEdgesIntersected[0].SubtractNormalized( topViewEdgesIntersected[1] );
					break;
				case 1:
					if( wallSides[0].Segments.Count>0 )
					{
						point = new CyMath.Vector2( wallSides[0].Segments[wallSides[0].Segments.Count-1].p2 );
					}
					else
					{
						point = new CyMath.Vector2( topViewEdgesIntersected[0] );
					}
					pts = 0;
					vector = topViewEdgesIntersected[1].SubtractNormalized( topViewEdgesIntersected[0] );
					break;
				case 2:
					if( wallSides[2].Segments.Count>0 )
					{
						point = new CyMath.Vector2( wallSides[2].Segments[0].p1 );
					}
					else
					{
						point = new CyMath.Vector2( topViewEdgesIntersected[2] );
					}
					pts = 3;
					// A three-point outline has no corner 3, so corner 0 takes its place for both
					// the base corner and the edge direction.
					if(topViewEdgesIntersected.PointCount==3)
					{
						pts = 0;
						vector = topViewEdgesIntersected[2].SubtractNormalized( topViewEdgesIntersected[0] );
					}
					else
					{
						vector = topViewEdgesIntersected[2].SubtractNormalized( topViewEdgesIntersected[3] );
					}
					break;
				case 3:
					if( wallSides[2].Segments.Count>0 )
					{
						point = new CyMath.Vector2( wallSides[2].Segments[wallSides[2].Segments.Count-1].p2 );
					}
					else
					{
						point = new CyMath.Vector2( topViewEdgesIntersected[3] );
					}
					pts = 2;
					if(topViewEdgesIntersected.PointCount==3)
					{
						vector = topViewEdgesIntersected[0].SubtractNormalized( topViewEdgesIntersected[2] );
					}
					else
					{
						vector = topViewEdgesIntersected[3].SubtractNormalized( topViewEdgesIntersected[2] );
					}
					break;
			}

			// flagged keeps the inner polygon's point order, which is what makes first and last
			// meaningful below.
			ArrayList flagged = new ArrayList();
			bool found= false;
			foreach(CyMath.Vector2 vt in innerPoly.Points)
			{
				if( vt.SubtractNormalized(topViewEdgesIntersected[pts]).NearEqual( vector) )
				{
					found = true;
					flagged.Add(vt);
				}
			}
			
			if(found && point!=null )
			{
				switch(seqType)
				{
					case 0:
						point.CopyValuesFrom((CyMath.Vector2)flagged[0]);
						break;
					case 1:
						point.CopyValuesFrom((CyMath.Vector2)flagged[flagged.Count-1]);
						break;
					case 2:
						point.CopyValuesFrom((CyMath.Vector2)flagged[0]);
						break;
					case 3:
						point.CopyValuesFrom((CyMath.Vector2)flagged[flagged.Count-1]);
						break;
				}
			}
			return point;
		}

		/// <summary>
		/// find a segment which is equal to a given line entirely 
		/// </summary>
		/// <param name="ln">a given line</param>
		/// <returns>a segment which is completely equal to a given line or null</returns>
		private CaltaRa.Elements.Wall.WallSegment MatchSegmentAndLine(CyMath.Geo2D.Line2 ln)
		{
			// Tests sides 0 to 3 in order and accepts a segment in either direction; returns the
			// first match or null.
			if(ln==null)
				return null;
			for(int s = 0; s<4; s++)
			{
				for(int t = 0; t<wallSides[s].Segments.Count; t++)
				{
					if(ln.NearEqual(wallSides[s].Segments[t]) || ln.NearEqual(new CyMath.Geo2D.Line2(wallSides[s].Segments[t].p2, wallSides[s].Segments[t].p1)))
					{
						return wallSides[s].Segments[t];
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Finds the first edge of pl that ln.p1, or failing that ln.p2, lies on within 0.001 and
		/// inserts that point just after the edge's start vertex. At most one point is inserted per
		/// call; true means one was inserted.
		/// </summary>
		private bool InsertNewVertex(CyMath.Geo2D.Poly2 pl, CyMath.Geo2D.Line2 ln)
		{
			CyMath.Collections.Line2List lns = pl.GetEdges();
			for(int i=0;i<lns.Count; i++)
			{
				if( lns[i].OnLineSegmentEx(ln.p1, false, 0.001) )
				{
					// The edge's start is located in the point list by near-equality, so the new
					// point goes directly after it, splitting that edge.
					pl.InsertPoint(pl.Points.FindIndex(point => point.NearEqual(lns[i].p1))+1, ln.p1);
					return true;
				}
				if( lns[i].OnLineSegmentEx(ln.p2, false, 0.001) )
				{
					pl.InsertPoint(pl.Points.FindIndex(point => point.NearEqual(lns[i].p1))+1, ln.p2);
					return true;
				}
			}
			return false;
		}

		private CyMath.Geo2D.Line2[] FindWallLines()
		{
			CyMath.Vector2[] vecs = new CyMath.Vector2[4];
			for(int i = 0; i<4; i++)
			{
				vecs[i] =  FindSegmentAtSide(i);
			}
			
			CyMath.Geo2D.Line2[] lns = new CyMath.Geo2D.Line2[4];
			for(int i = 0; i<4; i++)
			{
				lns[i] = new CyMath.Geo2D.Line2(vecs[i], new CyMath.Vector2(vecs[(i+1)%4]));
			}
			return lns;
		}

		/// <summary>
		/// create 3D poly from components of a given Poly2 and OnOut calculate its materiaql ID
		/// </summary>
		/// <param name="pl">a reference to 2D shape of a contour horisontal slice at some layer</param>
		private void CalculateWallLayerSolid(CyMath.Geo2D.Poly2 pl, int onoutIndex)
		{
			CaltaRa.Elements.Wall.BaseWallProperties props = Props;
			if(props==null)
				return;
			
			bool flagLevel = true;
			CaltaRa.Elements.Layer.BaseLayoutProperties layout = LayoutProps;
			if( layout!=null )
			{
				// Only the outermost layers, index 0 and the last, or every slice when there is no
				// layout, take part in vertex matching and edge tagging; for inner layers both
				// loops break at once.
				flagLevel = (onoutIndex==0 || onoutIndex==layout.Layers.Count-1);
			}

			int matL = props.Materials.Count;
			double zLevelBottom = transformation.Matrix.Origin.z;
			double zLevelHeight = zLevelBottom + props.Height;
			CyMath.Collections.Poly3List pl3 = new CyMath.Collections.Poly3List();
			ArrayList visusId = new ArrayList();
			
			// A slice that is invalid after cleanup returns without adding a solid.
			pl.RemoveUnnecessaryPoints(); 
			if(!pl.IsValid)
				return;
            pl.Winding = CyMath.Util.WindingRule.Positive;


            try
            {
                ///sometimes illegal contour 
                ///sometimes overlaps dont touch just a tiny bit
                ///in which the wall is missing and we get a hole
                ///this is to make sure that the vertices on the wall sides have 
                ///one to one correspondance with the vertices of cutout of a floor
                ///this is primarily done to make sure that 
                ///gaps are not created when a slap is modified after walls are constructed
                for (int i = 0; i< 4;i++)
                {
                    ///if pl is illegal or if we are not looking at the base level 
                    ///of the wall then we dont need to do this
                    if (!flagLevel)
                        break;
                    for (int j = 0; j < wallSides[i].Segments.Count; j++)
                    {
                        CaltaRa.Elements.Wall.WallSegment curSeg = wallSides[i].Segments[j];
                        ///vectors are equal means that this is not a valid contour!!
                        if (curSeg.p1.NearEqual(curSeg.p2))
                            continue;

                        int ind1 = pl.Points.FindIndex(point => point.NearEqual(curSeg.p1));
                        int ind2 = pl.Points.FindIndex(point => point.NearEqual(curSeg.p2));



                        // Segment endpoints that are already slice vertices need no change.
                        if ((ind1 >= 0) && (ind2 >= 0))
                            ///both vertexes have a correspondance in the pl contour
                            continue;


                        // Exactly one endpoint is a vertex, at curInd; the other one, vect, is
                        // inserted on whichever neighbouring edge it lies on. Example: slice
                        // [A,B,C,D], curInd 1: if vect lies on A–B it goes in at index 1 giving
                        // [A,vect,B,C,D]; if on B–C, at index 2 giving [A,B,vect,C,D].
                        if ((ind1 >= 0 && ind2 < 0) || (ind1 < 0 && ind2 >= 0))
                        {
                            ///only one of them has a correspondance
                            ///see if the other is on the contour if so use it
                            int curInd = ind2 >= 0 ? ind2 : ind1;
                            CyMath.Vector2 vect = ind2 >= 0 ? curSeg.p1 : curSeg.p2;

                            // The previous edge index wraps with modulo, so for curInd 0 it is the
                            // last edge; an open polygon has no such edge and gives null.
                            CyMath.Geo2D.Line2 line1 = (pl.Closed || curInd > 0) ? pl.GetEdge((curInd + pl.PointCount - 1) % pl.PointCount) : null;
                            // The edge starting at curInd exists only when curInd is below
                            // EdgeCount; with either neighbour missing the segment is skipped.
                            CyMath.Geo2D.Line2 line3 = curInd < pl.EdgeCount ? pl.GetEdge(curInd) : null;

                            if (line1 == null || line3 == null)
                                continue;

                            if (line1.OnLineSegmentEx(vect))
                            {
                                pl.InsertPoint(curInd, new CyMath.Vector2(vect));
                                continue;
                            }
                            
                            if (line3.OnLineSegmentEx(vect))
                            {
                                pl.InsertPoint(curInd + 1, new CyMath.Vector2(vect));
                            }
                            continue;

                        }
                        else if (ind1 < 0 && ind2 < 0)
                        {
                            ///both dont exist in contour
                            ///find if any of them are on the contour one-by-one
                            ///find out where these two are and insert them in the correct place
                            ///until both of them are in receive no more insertions


                            for (int k = 0; k < 10; k++)
                            {
                                // Neither endpoint is a vertex, so points are inserted one per
                                // call until a call inserts nothing or ten calls have been made.
                                if (!InsertNewVertex(pl, curSeg))
                                    break;
                            }
                        }
                    }
                }
            }
            catch (Exception exep)
            {
                // On any failure the slice is tidied again and the exception logged, and
                // construction carries on with whatever the slice holds at that point.
                pl.RemoveUnnecessaryPoints();
                Torvolio.PrilaZo.Logging.Log(this, exep);
            }

			// The edges are read after all insertions, so each inserted vertex splits an edge and
			// can match a wall segment exactly.
			CyMath.Collections.Line2List segs = pl.GetEdges();

			CyMath.Geo2D.Line2[] lns = FindWallLines();

			for(int i = 0; i<segs.Count; i++)
			{
				if (!flagLevel)
					break;
				CaltaRa.Elements.Wall.WallSegment wp = MatchSegmentAndLine(segs[i]);
				if(wp !=null )
				{
					segs[i].Tag = wp;
				}
				else
				{
					for (int j = 0; j < 4; j++)
					{
						// An edge that is not a whole segment but has both ends on wall line j is
						// tagged with wallSides[j], treating index j of the lines as belonging to
						// side j.
						if (lns[j].GetLocation(segs[i].p1) == VectorSide.None &&
						    lns[j].GetLocation(segs[i].p2) == VectorSide.None)
						{
							segs[i].Tag = wallSides[j];
							break;
						}
					}
				}
			}

			// Each slice edge becomes a vertical quad: bottom p1, bottom p2, top p2, top p1.
			foreach(CyMath.Geo2D.Line2 ls in segs)
			{
				CyMath.Geo3D.Poly3 p3 = new CyMath.Geo3D.Poly3();
				p3.Points.Add(new CyMath.Vector3(ls.p1, zLevelBottom));
				p3.Points.Add(new CyMath.Vector3(ls.p2, zLevelBottom));
				p3.Points.Add(new CyMath.Vector3(ls.p2, zLevelHeight));
				p3.Points.Add(new CyMath.Vector3(ls.p1, zLevelHeight));
				pl3.Add(p3);

				int vid = -1;
				CaltaRa.Elements.Wall.WallSegment wsg = ls.Tag as CaltaRa.Elements.Wall.WallSegment;
				//
				//segemnts
				//
				if (wsg != null)
				{
					// A segment with a MatID outside the materials list falls back to the lateral
					// material when that index is in range; otherwise vid stays -1.
					if(wsg.MatID < 0 || wsg.MatID >= matL)
					{
						if(lateralMatID>=0 && lateralMatID<matL)
							vid = props.Materials[lateralMatID].VisuMaterialIndex;
					}
					else
					{
						vid = props.Materials[wsg.MatID].VisuMaterialIndex;
					}
				}
				//
				// lids
				//
				if(ls.Tag is CaltaRa.Elements.Wall.WallSide)
				{
					if(lateralMatID>=0 && lateralMatID<matL)
						vid = props.Materials[lateralMatID].VisuMaterialIndex;
				}
				// visusId is kept parallel to pl3, one material entry per face, so the two must be
				// added to in step.
				visusId.Add(vid);
			}

			// The top cap uses the positive winding set above; the winding is then set to negative
			// for the bottom cap so it faces the other way. This changes pl itself, so the
			// caller's polygon comes back with negative winding.
			pl3.Add((new CyMath.Geo3D.Poly3(pl, zLevelHeight)));
			visusId.Add(topMatID);

            //levels
            pl.Winding = CyMath.Util.WindingRule.Negative;
            pl3.Add((new CyMath.Geo3D.Poly3(pl, zLevelBottom)));
            visusId.Add(bottomMatID);

            int[] visuarray = new int[visusId.Count];
            visusId.CopyTo(visuarray);

            CySolid.Solid wallSolid = new CySolid.Solid();
            wallSolid.Construct(pl3, visuarray);
            // The texture matrix is built from the centre line, so textures follow the wall's
            // direction.
            wallSolid.TextureMatrixInverted = new CyMath.Matrix34(centerLine.p1, centerLine.p2, true);
            if (layout != null)
            {
                if (layout.Layers.Count > 0)
                {
                    // A layer index beyond the list falls back to the first layer, and the same
                    // rule applies to the materials below.
                    if (onoutIndex >= layout.Layers.Count)
                        wallSolid.Tag = layout.Layers[0];
                    else
                        wallSolid.Tag = layout.Layers[onoutIndex];
                }
                if (layout.Materials.Count > 0)
                {
                    if (onoutIndex >= layout.Materials.Count)
                        wallSolid.MaterialInfo = layout.Materials[0];
                    else
                        wallSolid.MaterialInfo = layout.Materials[onoutIndex];
                }
            }

            // Solids are only appended here, so callers must clear solids before rebuilding all
            // layers.
            solids.Add(wallSolid);
		}

		private void CalculateWallLayerSolidForContourOverOpening()
		{
			
		}

		/// <summary>
		/// Replaces the shared plan polygons and the wall side array with fresh empty ones; the
		/// geometry builders above index into these.
		/// </summary>
		private void InitPolygons()
		{
			topViewEdges = new CyMath.Geo2D.Poly2();
            innerPoly = new CyMath.Geo2D.Poly2();
            topViewEdgesIntersected = new CyMath.Geo2D.Poly2();
			wallSides = new CaltaRa.Elements.Wall.WallSideArray();
		}

		/// <summary>
		/// Builds a strip from pl1 to pl2, extended by 2 along the wall direction at both ends, as
		/// wide as layer l toward the chosen side, and clips it to innerPoly; the first contour is
		/// returned, or null when the clip is empty.
		/// </summary>
		private CyMath.Geo2D.Poly2 MakeOffsetFromLayerOutofCenterLine(int l, CyMath.Vector2 pl1, CyMath.Vector2 pl2, WallFaceLocation side)
		{
			CyMath.Vector2 wallDir = new CyMath.Vector2(direction);
			CyMath.Vector2 normal = wallDir.Perpendiculared();
			if( side == WallFaceLocation.Left)
				normal = wallDir.PerpendicularedRight();

			CyMath.Geo2D.Poly2 wrk = new CyMath.Geo2D.Poly2();
			wrk.Points.Add( pl1.AddedToPoint(2, wallDir.Inverted()) );
			wrk.Points.Add( pl2.AddedToPoint(2, wallDir) );
			//widen to left
			wrk.Points.Add( wrk.Points[1].AddedToPoint(LayoutProps.Layers[l].Width, normal ) );
			wrk.Points.Add( wrk.Points[0].AddedToPoint(LayoutProps.Layers[l].Width, normal ) );
            wrk.Closed = true;
			CyMath.Geo2D.Poly2Ex wrkUnion = new CyMath.Geo2D.Poly2Ex();
			wrkUnion.Contours.Add(wrk);

			CyMath.Geo2D.Poly2Ex innerClip;

            try
            {
                innerClip = CyMath.Geo2D.Poly2Clipper.Clip(
                   Torvolio.CyMath.Geo2D.Poly2Clipper.OperationType.ctIntersection,
                   wrkUnion, new CyMath.Geo2D.Poly2Ex(innerPoly));
            }
            catch
            {
                innerClip = wrkUnion;
            }
			// pl1 and pl2 are moved outward by the layer width as a side effect, so consecutive
			// calls for layers 0, 1, 2 walk across the wall. Example: widths 0.1 and 0.2 give
			// strips from 0 to 0.1 and from 0.1 to 0.3.
			pl1.AddToPoint(LayoutProps.Layers[l].Width, normal );
			pl2.AddToPoint(LayoutProps.Layers[l].Width, normal );
			if(innerClip!=null && innerClip.Contours!=null && innerClip.ContourCount>0)
			{
				innerClip.Contours[0].RemoveUnnecessaryPoints();
				return innerClip.Contours[0];
			}
			return null;
		}

		/// <summary>
		/// For each opening, returns its transformed plan outline when one of its edges lies on
		/// outline edge 0–1 or 2–3, with that edge moved by DefaultOpeningExtrudeFaces; otherwise
		/// returns the horizontal faces, with normal near +Z, of its opening solid. Returns an
		/// empty list when there is no intersected outline.
		/// </summary>
		private CyMath.Collections.Poly2List GetInnerOpeningOverLaps()
		{
			CyMath.Collections.Poly2List retv = new CyMath.Collections.Poly2List();
			if(topViewEdgesIntersected==null)
				return retv;
			
			foreach(BaseOpening theOpening in Openings)
			{
				CyMath.Geo3D.Poly3 openingShape = theOpening.GetTopViewPoly();
				if(openingShape==null)
					continue;
				bool edgesAligned = false;
				CyMath.Geo2D.Poly2 shp0= new CyMath.Geo2D.Poly2(openingShape, AxisType.Z);
                shp0.Transform(theOpening.Transformation.Matrix);
                shp0.Winding = CyMath.Util.WindingRule.Positive;
				for(int i =0; i<shp0.PointCount; i++)
				{
					int k=i+1;
					if(k>=shp0.PointCount)
						k=0;
					if (shp0.Points[i].OnLineSegment(topViewEdgesIntersected[0], topViewEdgesIntersected[1], true) &&
						shp0.Points[k].OnLineSegment(topViewEdgesIntersected[0], topViewEdgesIntersected[1], true))
					{
						shp0.MoveEdgeParallel(i, DefaultOpeningExtrudeFaces);
						edgesAligned = true;
					}
					if (shp0.Points[i].OnLineSegment(topViewEdgesIntersected[2], topViewEdgesIntersected[3], true) &&
						shp0.Points[k].OnLineSegment(topViewEdgesIntersected[2], topViewEdgesIntersected[3], true))
					{
						shp0.MoveEdgeParallel(i, DefaultOpeningExtrudeFaces);
						edgesAligned = true;
					}
				}
				if(edgesAligned)
				{
					retv.Add(shp0);
				}
				else
				{
					//
					// find slices with openings
					//
					if(theOpening.OpeningSolid !=null)
					{
						foreach(CyMath.Geo3D.Poly3Ex pl3 in theOpening.OpeningSolid.FacesPolys())
						{
							foreach(CyMath.Geo3D.Poly3 pl in pl3.Contours)
							{
								if( pl.GetPolygonPlane().Normal.NearEqual(CyMath.Vector3.unitZ))
									retv.Add(new CyMath.Geo2D.Poly2(pl, AxisType.Z));
							}
						}
					}
				}
			}
			return retv;
		}

		/// <summary>
		/// Subtracts all opening overlaps from the slice; with no overlaps the result is a one-item
		/// list holding pl itself, not a copy.
		/// </summary>
		private CyMath.Collections.Poly2List GetFinalSlices(CyMath.Geo2D.Poly2 pl)
		{
			CyMath.Collections.Poly2List openingOverLaps = GetInnerOpeningOverLaps();
			CyMath.Collections.Poly2List plList;
			if(openingOverLaps.Count>0)
			{
				plList = CyMath.Geo2D.Poly2Clipper.Clip(
					Torvolio.CyMath.Geo2D.Poly2Clipper.OperationType.ctDifference,
					new CyMath.Geo2D.Poly2Ex(pl), openingOverLaps);
			}
			else
			{
				plList = new CyMath.Collections.Poly2List(1);
				plList.Add(pl);
			}
			return plList;
		}
	}
}
