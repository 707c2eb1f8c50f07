/*
 * Keeps a wall's solid geometry, per-segment inner material IDs, paneling thickness and face line
 * lists, and its fixed links to neighbouring walls consistent with one another. Solids are rebuilt
 * from the top-view edges, one per layout layer, and openings are reconstructed and cut out
 * afterwards. Segments on sides 0 and 2 carry material IDs: IDs above lateralMatID mark per-room
 * inner layouts. The ID routines collect, renumber and compact these IDs against Props.Materials,
 * and innerMatIDs caches the distinct inner IDs in use. Fixed intersections are kept two-way, so
 * every connect or disconnect also updates the partner wall.
 */
using System;
using System.Collections;
using CyCore = Brivelin.CyCore;
using CyMath = Brivelin.CyMath;
using CyUtil = Brivelin.PrilaZo;
using CyGUI = Brivelin.CyGUI;
using CySolid = Brivelin.CySolid;
using CyVisu = Brivelin.CyVisu;
using Brivelin.CyCatalog;
using Brivelin.CyAEC.Materials;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Collections;

namespace Brivelin.CyAEC.Elements {
	public partial class BaseWall: AECElement, CyCore.IAnchorPointsProvider, CyCore.IMeasureIntersectionLinesProvider, CyCore.IToggleOffsetProvider, CyCore.Quantities.IVolumeProvider, CyCore.Quantities.IAreaProvider, CyCore.Editing.AssignProperties.IChooseTargetOptionsProvider, CyCore.ICustomTaskProvider, CyCore.IResizableObject {
		
		public override CyVisu.Public.ISceneNode GetVisualizationObject() {
			// Checked before the base call, which may create the object, so
			// UpdateVisualizationObject runs only on the call that first builds it.
			bool wasNull = visualizationObject == null;
			CyVisu.Public.ISceneNode node = base.GetVisualizationObject();
			if (wasNull) {
				UpdateVisualizationObject();
			}

			// Each child is first made visible, and a child tagged with a layer then takes that
			// layer's visibility, so untagged children always end up shown.
			for (int i = 0; i < node.ChildCount; ++i) {
				CyVisu.Public.ISceneNode child = node.GetChild(i);
				child.Visible = true;
				BaseLayer layer = child.Tag as BaseLayer;
				if (layer != null) {
					child.Visible = layer.Visible;
				}
			}
			
			return node;
		}
		
		public override void ConstructSolidGeometry() {
			// With no length, no positive height or coincident center line points there is nothing
			// to extrude, and the existing solids and visualization are left untouched.
			if (CyMath.Util.NearZero(Length) || Props.Height <= 0) {
				return;
			}

			if (CyMath.Util.NearZero(centerLine.p1.GetDistanceTo(centerLine.p2))) {
				return;
			}
			
			// The visualization is discarded before the solids are cleared so it is not left
			// showing geometry that no longer exists.
			if (visualizationObject != null) {
				DisposeVisualizationObject(false);
			}
			
			ClearSolidGeometry();
			
			innerPoly.RemoveUnnecessaryPoints();
			// A polygon left with fewer than four points after cleanup cannot describe a wall
			// face, so it is replaced by a copy of the intersected top-view edges.
			if (innerPoly.PointCount < 4) {
				innerPoly.Points.Clear();
				innerPoly.CopyValuesFrom(TopViewEdgesIntersected);
			}
			
			// Without layout properties the wall becomes a single solid from the intersected
			// edges, stored as layer 0.
			if (LayoutProps == null) {
				BuildSolid(topViewEdgesIntersected, 0);
			}

			topViewEdgesIntersected.Closed = true;
			
			// The layer reference line runs along edges 0→1 by default. For a left-side layout it
			// uses edges 3→2, which puts the opposite face in the same direction.
			CyMath.Vector2 p1 = new CyMath.Vector2(topViewEdges[0]);
			CyMath.Vector2 p2 = new CyMath.Vector2(topViewEdges[1]);
			if (layoutLocation == WallFaceLocation.Left) {
				p1 = new CyMath.Vector2(topViewEdges[3]);
				p2 = new CyMath.Vector2(topViewEdges[2]);
			}

      // One solid is built per layout layer, and layers for which ZL yields no polygon are
      // skipped. A null LayoutProps ends the loop at once.
      for (int i = 0; LayoutProps != null && i < LayoutProps.Layers.Count; ++i) {
        CyMath.Geo2D.Poly2 poly = ZL(i, p1, p2, layoutLocation);
        if(poly != null) {
          new CyMath.Geo3D.Poly3(poly);
          BuildSolid(poly, i);
        }
      }
			
      // Openings and cut-outs need the document's view managers, so a wall not in a document keeps
      // its uncut solids.
      if (Document == null) {
        return;
      }
      
			// Each opening that has a solid is taken out of the view managers, rebuilt against the
			// new wall and put back. Opening cut-outs happen only after this loop, once every
			// opening is current.
			foreach (BaseOpening opening in Openings) {
        if (opening.OpeningSolid != null) {
          Document.ViewManRemove(opening, false);
          ZL(opening);
          opening.ConstructSolidGeometry();
          Document.ViewManInsert(opening, false);
        }
			}

		  CutOutOpenings();
		  ZL();
		}
		
		/// <summary>
		/// Throws on a null solid, transformation or Solids list. Otherwise the solid is
		/// transformed in place and then added.
		/// </summary>
		public void InsertSolid(CySolid.Solid solid, CyMath.Matrix4 transformation, int layerIndex) {
			if (solid == null) {
				throw new CyUtil.BaseArgumentNullException("solid");
			}
			if (transformation == null) {
				throw new CyUtil.BaseArgumentNullException("transformation");
			}
			if (Solids == null) {
				throw new CyUtil.BaseNullReferenceException("Solids");
			}
			solid.Transform(transformation);
			Solids.Add(solid);
		}
		
		/// <summary>
		/// Hands out the cached innerMatIDs in order to the inside segments of side 0 and then side
		/// 2 (i takes only 0 and 2). Once the list runs out, the remaining inside segments keep
		/// their current IDs.
		/// </summary>
		public void ReconstructInnerMatIDs() {
			int pointer = 0;
			for (int i = 0; i < 4; i += 2) {
				foreach (Wall.WallSegment segment in WallSides[i].Segments) {
					if (segment.IsInside) {
						if (pointer < innerMatIDs.Count) {
							segment.MatID = (int)innerMatIDs[pointer];
							++pointer;
						}
					}
				}
			}
		}
		
		/// <summary>
		/// Set wall segments' inner material layouts according to its reference rooms.
		/// </summary>
		/// <param name="rooms"></param>
		public void ReconstructInnerMatIDs(RoomList rooms) {
			// New per-room material IDs start at 3. A segment lying wholly inside a room takes
			// that room as its reference.
			int pointer = 3;
			/* main side */
			for (int i = 0; i < WallSides[0].Segments.Count; ++i) {
				Wall.WallSegment segment = WallSides[0].Segments[i];
				Wall.WallSegment lastSegment = null;
				if (i > 0) {
					lastSegment = WallSides[0].Segments[i-1];
				}
				foreach (BRoom room in rooms) {
					if (room.Contour.IsPointInside(segment.p1, true, true) && 
					    room.Contour.IsPointInside(segment.p2, true, true)) {
						segment.Reference = room;
						
						// A segment that already has an inner ID keeps it and only gets the new
						// reference.
						if (segment.MatID > lateralMatID) {
							break;
						}

						// Consecutive segments in the same room share one material ID rather than
						// consuming a new one.
						if (lastSegment != null) {
							if (lastSegment.Reference == room) {
								segment.MatID = lastSegment.MatID;
								break;
							}
						}
						// A fresh ID is used while one exists in Props.Materials. Otherwise the
						// segment gets the lateral material through SetInnerMat, and pointer still
						// advances.
						if (pointer < Props.Materials.Count) {
							segment.MatID = pointer;
							++pointer;
						} else {
							segment.SetInnerMat(Props.Materials[lateralMatID]);
							++pointer;
						}
						break;
					}
					// Each room tested before a match resets the segment to the lateral ID and
					// clears its reference, so a segment in no room ends up lateral and
					// unreferenced.
					segment.MatID = lateralMatID;
					segment.Reference = null;
				}
			}
			
			/* opposite side */
			for (int i = 0; i < WallSides[2].Segments.Count; ++i) {
				Wall.WallSegment segment = WallSides[2].Segments[i];
				Wall.WallSegment lastSegment = null;
				if (i > 0) {
					lastSegment = WallSides[2].Segments[i-1];
				}
				foreach (BRoom room in rooms) {
					if (room.Contour.IsPointInside(segment.p1, true, true) && 
					    room.Contour.IsPointInside(segment.p2, true, true)) {
						segment.Reference = room;

						if (segment.MatID > lateralMatID) {
							break;
						}

						if (lastSegment != null) {
							if (lastSegment.Reference == room) {
								segment.MatID = lastSegment.MatID;
								break;
							}
						}
						if (pointer < Props.Materials.Count) {
							segment.MatID = pointer;
							++pointer;
						} else {
							segment.SetInnerMat(Props.Materials[lateralMatID]);
							++pointer;
						}
						break;
					}
					segment.MatID = lateralMatID;
					segment.Reference = null;
				}
			}
		}
		
		/// <summary>
		/// Removes from this wall inner material layouts according to a room list (deleted rooms from document).
		/// </summary>
		/// <param name="deletedRooms">Rooms that will be deleted from document.</param>
		public void AdjustMatIDs(RoomList deletedRooms) {
			// Nothing to do for a null or empty list.
			if (deletedRooms == null || deletedRooms.Count == 0) {
				return;
			}

			// Refreshed first so the innerMatIDs removals below work on the IDs actually in use.
			SetInnerMatIDs();

			//collect the materials that will be removed from this wall objects' materials list
			AECMaterialList deletedMaterials = new AECMaterialList();

			/* parse inner materials */
			foreach (Wall.WallSegment segment in wallSides[0].Segments) {
				if (segment.IsInside) {
					// Only inner IDs that are still in range and whose room is being deleted are
					// released, and those segments fall back to lateral.
					if (segment.MatID > lateralMatID && deletedRooms.Contains(segment.Reference as BRoom)) {
						if (segment.MatID < Props.Materials.Count) {
							deletedMaterials.Add(Props.Materials[segment.MatID]);
							innerMatIDs.Remove(segment.MatID);
							segment.MatID = lateralMatID;
							segment.Reference = null;
						}
					}
				}
			}
			foreach (Wall.WallSegment segment in wallSides[2].Segments) {
				if (segment.IsInside) {
					if (segment.MatID > lateralMatID && deletedRooms.Contains(segment.Reference as BRoom)) {
						if (segment.MatID < Props.Materials.Count) {
							deletedMaterials.Add(Props.Materials[segment.MatID]);
							innerMatIDs.Remove(segment.MatID);
							segment.MatID = lateralMatID;
							segment.Reference = null;
						}
					}
				}
			}
			
			foreach (AECMaterial mat in deletedMaterials) {
				// Removal stops once only three materials remain, so indices 0–2 are never removed
				// here.
				if (Props.Materials.Count > 3) {
					int index = Props.Materials.IndexOf(mat);
					if (index >= 0) {
						RemoveMaterial(index);
					
						/* shift down all matIDs above the removed index */
						for (int i = 0; i < 4; i += 2) {
							foreach (Wall.WallSegment segment in wallSides[i].Segments) {
								if (segment.MatID > index) {
									segment.MatID -= 1;
								}
							}
						}
					}
				}
			}
			
			// Compacts what is left and drops materials no segment uses.
			SetInnerSegmentMatIDs();
		}
		
		/* builds a list of material layout index of material layouts that are used in the inner segments of this wall */
		public void SetInnerMatIDs() {
			
			// Rebuilt from scratch as the distinct inner IDs in first-seen order, side 0 before
			// side 2.
			innerMatIDs.Clear();
			foreach (Wall.WallSegment segment in wallSides[0].Segments) {
				if (segment.MatID > lateralMatID) {
					if (!innerMatIDs.Contains(segment.MatID)) {
						innerMatIDs.Add(segment.MatID);
					}
				}
			}
			foreach (Wall.WallSegment segment in wallSides[2].Segments) {
				if (segment.MatID > lateralMatID) {
					if (!innerMatIDs.Contains(segment.MatID)) {
						innerMatIDs.Add(segment.MatID);
					}
				}
			}
		}
		
		/// <summary>
		/// Outside segments all use entry 0 of PanelingThickness.
		/// </summary>
		public void SetPanelingThickness() {
			
			foreach (Wall.WallSegment segment in wallSides[0].Segments) {
				if (!segment.IsInside) {
					segment.PanelingThickness = (double)Props.PanelingThickness[0];
				}
			}
			foreach (Wall.WallSegment segment in wallSides[2].Segments) {
				if (!segment.IsInside) {
					segment.PanelingThickness = (double)Props.PanelingThickness[0];
				}
			}
			
			// Inside segments take entries 1, 2, … in order across both sides. A missing entry is
			// added as a copy of the previous one, and surplus entries are trimmed. E.g. with list
			// [a,b] and three inside segments the list becomes [a,b,b,b], and the segments get b,
			// b, b.
			int pointer = 1;
			for (int i = 0; i < 4; i += 2) {
				foreach (Wall.WallSegment segment in wallSides[i].Segments) {
					if (segment.IsInside) {
						if (Props.PanelingThickness.Count == pointer) {
							Props.PanelingThickness.Add(Props.PanelingThickness[pointer - 1]);
						}
						segment.PanelingThickness = (double)Props.PanelingThickness[pointer];
						++pointer;
					}
				}
			}
			while (Props.PanelingThickness.Count > pointer) {
				Props.PanelingThickness.RemoveAt(Props.PanelingThickness.Count -1);
			}
		}
		
		/// <summary>
		/// Sizes WallFaceLineProps to one entry plus one per inside segment. New entries are built
		/// from the previous entry's properties, and surplus ones are removed from the end.
		/// </summary>
		public void SetWallFaceLineProps() {
			int pointer = 1;
			for (int i = 0; i < 4; i += 2) {
				foreach (Wall.WallSegment segment in wallSides[i].Segments) {
					if (segment.IsInside) {
						if (Props.WallFaceLineProps.Count == pointer) {
							Props.WallFaceLineProps.Add(new CyGUI.Drawing.LineProperties(Props.WallFaceLineProps[pointer - 1]));
						}
						++pointer;
					}
				}
			}
			while (Props.WallFaceLineProps.Count > pointer) {
				Props.WallFaceLineProps.RemoveAt(Props.WallFaceLineProps.Count -1);
			}
		}
		
		/// <summary>
		/// Within one side, a segment whose inner ID already appeared earlier on that side is
		/// handed the last material in Props.Materials. The ID it then holds is recorded.
		/// </summary>
		public void CorrectSegMatIDs() {
			ArrayList ids = new ArrayList();
			foreach (Wall.WallSegment seg in WallSides[0].Segments) {
				if (seg.MatID > lateralMatID) {
					if (ids.Contains(seg.MatID)) {
						AECMaterial m = Props.Materials[Props.Materials.Count-1];
						seg.SetInnerMat(m);
					}
					if (!ids.Contains(seg.MatID)) {
						ids.Add(seg.MatID);
					}
				}
			}
			// Duplicates are tracked per side, so the same ID on both sides is left alone.
			ids.Clear();
			foreach (Wall.WallSegment seg in WallSides[2].Segments) {
				if (seg.MatID > lateralMatID) {
					if (ids.Contains(seg.MatID)) {
						AECMaterial m = Props.Materials[Props.Materials.Count-1];
						seg.SetInnerMat(m);
					}
					if (!ids.Contains(seg.MatID)) {
						ids.Add(seg.MatID);
					}
				}
			}
		}
		
		/// <summary>
		/// Compacts inner material IDs: unused materials from index 3 up are removed, and the used
		/// IDs are renumbered to sit next to each other.
		/// </summary>
		public void SetInnerSegmentMatIDs() {
			ArrayList ids = new ArrayList();
			
			//main side
			foreach (Wall.WallSegment s in WallSides[0].Segments) {
				if (s.MatID > lateralMatID) {
					ids.Add(s.MatID);
				}
			}
			//opposite side
			foreach (Wall.WallSegment s in WallSides[2].Segments) {
				if (s.MatID > lateralMatID) {
					ids.Add(s.MatID);
				}
			}

			// Sorted ascending, so renumbering walks the IDs from low to high.
			ids.Sort();

			ArrayList remove = new ArrayList();
			// Indices 0–2 are never candidates for removal.
			for (int i = 3; i < Props.Materials.Count; i++) {
			  if (!ids.Contains(i)) {
			    remove.Add(i);
			  }
			}

			// The materials are collected before any removal, because removing shifts the later
			// indices.
			AECMaterialList mats = new AECMaterialList();
			for (int m = 0; m < remove.Count; m++) {
			  mats.Add(Props.Materials[(int)remove[m]]);
			}
			
			foreach (AECMaterial mat in mats) {
				RemoveMaterial(mat);
			}
			
			int lastId = -1;
			int lastMatch = 3;
			for (int i = 0; i < ids.Count; ++i) {
			  Wall.WallSegment segment = ZL((int)ids[i]);
			  if (segment != null) {
				  // An ID above the next free slot is moved down to it: segment.MatID -
				  // (segment.MatID - lastMatch) is just lastMatch. E.g. ID 7 with lastMatch 4
				  // becomes 4, and lastMatch becomes 5.
				  if (segment.MatID > lastMatch) {
					  /* move to right pos */
					  lastId = segment.MatID;
					  segment.MatID = segment.MatID - (segment.MatID - lastMatch);
					  lastMatch = segment.MatID + 1;
				  } else {
					  // A repeat of the ID just moved follows it to the same new slot (lastMatch -
					  // 1). Otherwise the ID is already in place and the next slot moves up.
					  if (segment.MatID == lastId) {
						  /* move to new pos */
						  lastId = segment.MatID;
						  segment.MatID = lastMatch -1;
					  } else {
						  ++lastMatch;
					  }
				  }
			  }
			}
			for (int i = 0; i < 4; i += 2) {
				foreach (Wall.WallSegment segment in WallSides[i].Segments) {
					// && binds tighter than ||. A segment is given the last material when it is an
					// inside segment still on a lateral ID, or when its ID is past the end of
					// Props.Materials.
					if (segment.IsInside && segment.MatID <= lateralMatID || segment.MatID >= Props.Materials.Count) {
						AECMaterial m = Props.Materials[Props.Materials.Count-1];
						segment.SetInnerMat(m);
					}
				}
			}
			
			// Re-syncs the innerMatIDs cache with the renumbered segments.
			SetInnerMatIDs();
		}
		
		public void AddWallSideLine(WallSideNumInput wallside, bool withUpdate) {
			// When updating, the wall leaves the view managers before the change and re-enters
			// after it, so they pick up the new side-line input.
			if (withUpdate) {
				objectDocument.ViewManRemove(this, true);
			}
			wallSideNumInput = wallside;
			if (withUpdate) {
				objectDocument.ViewManInsert(this, true);
			}
		}
		
		/// <summary>
		/// Geometry is rebuilt first so the segments exist before their IDs are collected and,
		/// optionally, reset.
		/// </summary>
		public void Reset(bool buildPrimalGeometry, bool resetMatIDs) {
			if (buildPrimalGeometry) {
				BuildPrimalGeometry(false);
			}
			SetInnerMatIDs();
			if (resetMatIDs) {
				ResetMatIDs();
			}
		}
		
		public void Reset() {
			Reset(true, true);
		}
		
		/// <summary>
		/// Every segment on sides 0 and 2 with an in-range inner ID goes back to lateral. Those
		/// materials are then removed by reference, and the rest are compacted.
		/// </summary>
		public void ResetMatIDs() {
			AECMaterialList indices = new AECMaterialList();
			foreach (Wall.WallSegment segment in wallSides[0].Segments) {
				if (segment.MatID > lateralMatID) {
					if (segment.MatID < Props.Materials.Count) {
						indices.Add(Props.Materials[segment.MatID]);
						innerMatIDs.Remove(segment.MatID);
						segment.MatID = lateralMatID;
						segment.Reference = null;
					}
				}
			}
			foreach (Wall.WallSegment segment in wallSides[2].Segments) {
				if (segment.MatID < Props.Materials.Count) {
					if (segment.MatID > lateralMatID) {
						indices.Add(Props.Materials[segment.MatID]);
						innerMatIDs.Remove(segment.MatID);
						segment.MatID = lateralMatID;
						segment.Reference = null;
					}
				}
			}
			
			foreach (AECMaterial mat in indices) {
				RemoveMaterial(mat);
			}
			
			SetInnerSegmentMatIDs();
		}
		
		/// <summary>
		/// Sides 0 and 2 drive edges i and i+1: the first segment's start and the last segment's
		/// end. A side with no segments leaves its edges unchanged.
		/// </summary>
		public void BuildEdgesFromSegments(bool updateSolidGeometry) {
			for (int i = 0; i < 4; i += 2) {
				if(wallSides[i].Segments.Count > 0) {
					topViewEdgesIntersected[i].CopyValuesFrom(wallSides[i].Segments[0].p1);
					topViewEdgesIntersected[i+1].CopyValuesFrom(wallSides[i].Segments[wallSides[i].Segments.Count - 1].p2);
				}
			}
			if (updateSolidGeometry) {
				ConstructSolidGeometry();
			}
		}
		
		/// <summary>
		/// Walls are matched by GUID. An existing entry is replaced at its old position, so list
		/// order is kept; a new wall is appended.
		/// </summary>
		public void AddToIntersectedWalls(BaseWall wall, Wall.IntersectionLocation location) {
			int pos = -1;
			foreach (Wall.IntersectionWall interWall in intersectedWalls) {
				if (interWall.WallGuid == wall.ObjectGuid) {
					pos = intersectedWalls.IndexOf(interWall);
					intersectedWalls.Remove(interWall);
					break;
				}
			}
			
			if (pos == -1) {
				intersectedWalls.Add(new Wall.IntersectionWall(wall, location));
			} else {
				intersectedWalls.Insert(pos, new Wall.IntersectionWall(wall, location));
			}
		}
		
		public void RemoveFromIntersectedWalls(BaseWall wall) {
			Wall.IntersectionWall removeWall = null;
			foreach (Wall.IntersectionWall interWall in intersectedWalls) {
				if (interWall.WallGuid == wall.ObjectGuid) {
					removeWall = interWall;
					break;
				}
			}
			
			if (removeWall != null) {
				intersectedWalls.Remove(removeWall);
			}
		}
		
		/// <summary>
		/// Both ends are checked, since the same wall may be fixed at either. Each field is cleared
		/// before the call back to the partner, so the mutual calls end once no link remains.
		/// </summary>
		public void DisconnectFixedIntersection(BaseWall wall) {
			if (wall == null) {
				return;
			}
			
			if (fixedIntersectedWallBeginning == wall) {
				fixedIntersectedWallBeginning = null;
				wall.DisconnectFixedIntersection(this);
			}
			
			if (fixedIntersectedWallEnd == wall) {
				fixedIntersectedWallEnd = null;
				wall.DisconnectFixedIntersection(this);
			}
		}
		
		/// <summary>
		/// Besides clearing this end, the partner's back-link is cleared, whichever of its ends
		/// pointed here.
		/// </summary>
		public void DisconnectFixedIntersection(Wall.IntersectionLocation loc) {
			switch (loc) {
				case Wall.IntersectionLocation.Beginning: {
					if (fixedIntersectedWallBeginning != null) {
						if (this == fixedIntersectedWallBeginning.FixedIntersectedWallBeginning) {
							fixedIntersectedWallBeginning.FixedIntersectedWallBeginning = null;
						}
						if (this == fixedIntersectedWallBeginning.FixedIntersectedWallEnd) {
							fixedIntersectedWallBeginning.FixedIntersectedWallEnd = null;
						}
						fixedIntersectedWallBeginning = null;
					}
					break;
				}
				case Wall.IntersectionLocation.End: {
					if (fixedIntersectedWallEnd != null) {
						if (this == fixedIntersectedWallEnd.FixedIntersectedWallBeginning) {
							fixedIntersectedWallEnd.FixedIntersectedWallBeginning = null;
						}
						if (this == fixedIntersectedWallEnd.FixedIntersectedWallEnd) {
							fixedIntersectedWallEnd.FixedIntersectedWallEnd = null;
						}
						fixedIntersectedWallEnd = null;
					}
					break;
				}
			}
		}
		
		/// <summary>
		/// The old link at loc1 is dropped first so the previous partner keeps no back-link. Then
		/// both sides are set: this wall's loc1 end and the given wall's loc2 end.
		/// </summary>
		public void ConnectFixedIntersection(Wall.IntersectionLocation loc1, BaseWall wall, Wall.IntersectionLocation loc2) {
			DisconnectFixedIntersection(loc1);
			switch (loc1) {
				case Wall.IntersectionLocation.Beginning: {
					fixedIntersectedWallBeginning = wall;
					switch (loc2) {
						case Wall.IntersectionLocation.Beginning: {
							wall.FixedIntersectedWallBeginning = this;
							break;
						}
						case Wall.IntersectionLocation.End: {
							wall.FixedIntersectedWallEnd = this;
							break;
						}
					}
					break;
				}
				case Wall.IntersectionLocation.End: {
					fixedIntersectedWallEnd = wall;
					switch (loc2) {
						case Wall.IntersectionLocation.Beginning: {
							wall.FixedIntersectedWallBeginning = this;
							break;
						}
						case Wall.IntersectionLocation.End: {
							wall.FixedIntersectedWallEnd = this;
							break;
						}
					}
					break;
				}
			}
		}
		
		/// <summary>
		/// Compared by reference, at either end.
		/// </summary>
		public bool HasFixedIntersection(BaseWall wall) {
			if (wall == null) {
				return false;
			}
			if (fixedIntersectedWallBeginning == wall || fixedIntersectedWallEnd == wall) {
				return true;
			}
			return false;
		}
		
		public bool HasFixedIntersection(bool beginning) {
			if (beginning) {
				return fixedIntersectedWallBeginning != null;
			}
			return fixedIntersectedWallEnd != null;
		}
		
		public bool HasFixedIntersection() {
			return (HasFixedIntersection(true) || HasFixedIntersection(false));
		}
		
		/** refreshs this AEC element in all viewman as if it would not exist in it */
		public void ViewManRefresch() {
			// Starts true so that if disabling throws, the view managers are still re-enabled in
			// finally. Otherwise they are re-enabled only when DisableAllViewMans reports it
			// changed them.
			bool toggle = true;
			try {
				toggle = Document.DisableAllViewMans(CyCore.ViewManEnableToggleFlags.VISUALIZATION_AND_SOLID);
				// Removing and reinserting with the view managers disabled makes them rebuild this
				// element as if newly added. Exceptions are logged with their stack trace rather
				// than rethrown.
				Document.ViewManRemove(this, false);

				Document.ViewManInsert(this, false);
			} catch (Exception e) {
				CyUtil.Logging.Log(this, e.StackTrace, CyUtil.LoggingType.ERROR);
			} finally {
				if (toggle) {
					Document.EnableAllViewMans(true);
				}
			}
		}
	}
}
