/*
 * Classifies a wall from the segments on its four sides, rebuilds its outline and solids, and
 * maintains its links to neighbouring walls and the inner materials of its faces. Most tests read
 * only sides 0 and 2, the two faces that BuildEdgesFromSegments maps to outline corners 0–1 and
 * 2–3. BuildPrimalGeometry builds the outline polygons and sides first, and ConstructSolidGeometry
 * then builds one solid per layout layer from them. Rebuilt openings are cut out of those solids,
 * and ClipAgainstCeiling and ClipAgainstRoofSolids can subtract further volumes afterwards.
 * Material drops and property-dialog changes update the shared material list and the
 * visualization, taking the wall out of the views and putting it back in.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinTree;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyNcStruct;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Editing;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.Quantities;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa;
using DocumentEventArgs = Torvolio.CyCore.DocumentEventArgs;
using ViewMan = Torvolio.CyCore.ViewMan;

namespace Torvolio.CaltaRa.Elements
{
	public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider,
	                        IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable
	{
		public List<double> GetInnerEdgeLocations()
		{
			// Outside sides are skipped; nothing is added to the list by the segment loop, so
			// callers get an empty list.
			List<double> locations = new List<double>();
			foreach (WallSide ws in WallSides)
			{
				if (ws.IsOutside())
				{
					continue;
				}
				foreach (WallSegment seg in ws.Segments)
				{
				}
			}
			return locations;
		}

		/// <summary>
		/// True as soon as any segment on any side references a BRoom.
		/// </summary>
		public bool IsRoomWall()
		{
			foreach (WallSide ws in wallSides)
			{
				foreach (WallSegment seg in ws.Segments)
				{
					if (seg.Reference is Torvolio.CaltaRa.Model.BRoom)
					{
						return true;
					}
				}
			}
			return false;
		}

		public bool IsOuterWall()
		{
			// Only sides 0 and 2 are checked; one segment that is not inside is enough to call the
			// wall outer.
			for (int i = 0; i < 4; i += 2)
			{
				foreach (WallSegment ws in wallSides[i].Segments)
				{
					if (!ws.IsInside)
					{
						return true;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// A wall with no segments at all counts as completely outside, because no inside segment
		/// is found.
		/// </summary>
		public bool IsCompletelyOutside()
		{
			foreach (WallSide ws in wallSides)
			{
				foreach (WallSegment seg in ws.Segments)
				{
					if (seg.IsInside)
					{
						return false;
					}
				}
			}
			return true;
		}

		public bool IsCompletelyInside()
		{
			// Unlike IsCompletelyOutside, a side without segments makes the result false, so an
			// unbuilt wall is never completely inside.
			foreach (WallSide ws in wallSides)
			{
				if (ws.Segments == null || ws.Segments.Count == 0)
				{
					return false;
				}
				foreach (WallSegment seg in ws.Segments)
				{
					if (!seg.IsInside)
					{
						return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// A segment counts only when it is inside and has a reference of any kind, not just a
		/// BRoom.
		/// </summary>
		public bool IsLimitingRoom()
		{
			foreach (WallSide ws in wallSides)
			{
				foreach (WallSegment seg in ws.Segments)
				{
					if (seg.IsInside && seg.Reference != null)
					{
						return true;
					}
				}
			}
			return false;
		}

		public bool IsInnerWall()
		{
			// The exact opposite of IsOuterWall; if sides 0 and 2 have no segments, the result is
			// true.
			for (int i = 0; i < 4; i += 2)
			{
				foreach (WallSegment ws in wallSides[i].Segments)
				{
					if (!ws.IsInside)
					{
						return false;
					}
				}
			}
			return true;
		}

		public bool IsInnerWall(bool beginning)
		{
			// Both faces need at least one segment, otherwise the end is not treated as inner.
			if (wallSides[0].Segments.Count > 0 && wallSides[2].Segments.Count > 0)
			{
				// Side 2 runs opposite to side 0 (layout uses corners 3→2 for it), so at the
				// beginning its last segment faces side 0's first one.
				if (beginning)
				{
					WallSegment seg0 = wallSides[0].Segments[0];
					var ws = wallSides[2].Segments[wallSides[2].Segments.Count - 1];
					return (seg0.IsInside && ws.IsInside);
				}
				WallSegment ws0 = wallSides[0].Segments[wallSides[0].Segments.Count - 1];
				var seg2 = wallSides[2].Segments[0];
				return (ws0.IsInside && seg2.IsInside);
			}
			return false;
		}

		/// <summary>
		/// Non-room walls pass directly. A room wall passes only if some side has a
		/// BRoom-referencing segment and a segment with no reference. Example: side 0 with segments
		/// [room, null] returns true; [room, room] on every side returns false.
		/// </summary>
		internal bool brj()
		{
			if (!IsRoomWall())
			{
				return true;
			}
			for (int i = 0; i < 4; i++)
			{
				// Sides with fewer than two segments cannot mix both kinds and are skipped.
				if (wallSides[i] != null && wallSides[i].Segments.Count >= 2)
				{
					bool insideIsRoom = false;
					bool insideIsWall = false;
					foreach (WallSegment ws in wallSides[i].Segments)
					{
						// Zero-length segments are ignored so leftovers from splitting do not
						// count.
						if (ws == null || Torvolio.CyMath.Util.NearZero(ws.Length))
						{
							continue;
						}
						if (ws.Reference is Torvolio.CaltaRa.Model.BRoom)
						{
							insideIsRoom = true;
						}
						if (ws.Reference == null)
						{
							insideIsWall = true;
						}
						if (insideIsRoom && insideIsWall)
						{
							return true;
						}
					}
				}
			}
			return false;
		}

		public WallSegmentList GetRoomSegments()
		{
			// Collects every segment on all four sides whose reference is a BRoom.
			WallSegmentList roomSeg = new WallSegmentList();
			for (int i = 0; i < 4; i++)
			{
				foreach (WallSegment ws in wallSides[i].Segments)
				{
					if (ws.Reference is Torvolio.CaltaRa.Model.BRoom)
					{
						roomSeg.Add(ws);
					}
				}
			}
			return roomSeg;
		}

		public Torvolio.CaltaRa.Collections.RoomList GetRoomReferences()
		{
			// Returns the BRoom references of all segments on the four sides, in side and segment
			// order.
			Torvolio.CaltaRa.Collections.RoomList rooms = new Torvolio.CaltaRa.Collections.RoomList();
			for (int i = 0; i < 4; i++)
			{
				foreach (WallSegment ws in wallSides[i].Segments)
				{
					Torvolio.CaltaRa.Model.BRoom room = ws.Reference as Torvolio.CaltaRa.Model.BRoom;
					if (room != null)
					{
						rooms.Add(room);
					}
				}
			}
			return rooms;
		}
		
		public WallSide GetInnerWallSide()
		{
			// Returns side 0 only when side 2 is outside and side 0 is not; in every other case
			// side 2 is returned.
			if (wallSides == null || wallSides.IsEmpty)
			{
				return null;
			}
			WallSide innerWallSide;
			if (wallSides[0].IsOutside())
			{
				if (wallSides[2].IsOutside())
				{
					innerWallSide = wallSides[2];
				}
				else
				{
					innerWallSide = wallSides[2];
				}
			}
			else if (wallSides[2].IsOutside())
			{
				innerWallSide = wallSides[0];
			}
			else
			{
				innerWallSide = wallSides[2];
			}
			return innerWallSide;
		}

		/// <summary>
		/// Order matters: the section line, anchors and measurement lines are derived from the
		/// edges and sides built just before them.
		/// </summary>
		public virtual void BuildPrimalGeometry(bool buildSolids)
		{
			BuildTopViewEdges();
			BuildTopViewEdgesIntersected();
			BuildWallSides();
			// The section through the wall crosses it at the middle of its centre line, from its
			// left face to its right face.
			wallSectionLine = new Line3(centerLine.CreateParallel(-0.5 * Thickness).CreateCollinearPointEx(0.5), centerLine.CreateParallel(0.5 * Thickness).CreateCollinearPointEx(0.5));
			ConstructAnchorPoints();
			CalculateMeasurementLines();
			if (buildSolids)
			{
				ConstructSolidGeometry();
			}
		}

		/// <summary>
		/// Rebuilds solids, anchors and measurement lines from the current outline without
		/// rebuilding the outline itself.
		/// </summary>
		public void Rebuild(bool fireChangedEvent, bool isDeserialized = false)
		{
			ConstructSolidGeometry();
			ConstructAnchorPoints();
			CalculateMeasurementLines();
			if (!isDeserialized)
			{
				// Additional properties are not recomputed while deserializing.
				foreach (IAdditionalWallProperty additionalWallProperty in Properties.OfType<IAdditionalWallProperty>()
				         )
				{
					additionalWallProperty.Compute(false);
				}
			}
			// The solids were just rebuilt, so the wall is marked as not clipped.
			isClipped = false;
			if (fireChangedEvent)
			{
				base.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Undeterminded, null);
			}
		}

		public override ISceneNode GetVisualizationObject()
		{
			// Checked before the base call, so UpdateVisualizationObject runs only when no object
			// existed before this call.
			bool flag = visualizationObject == null;
			ISceneNode child = base.GetVisualizationObject();
			if (flag)
			{
				UpdateVisualizationObject();
			}
			for (int i = 0; i < child.ChildCount; i++)
			{
				// Children without a layer tag are forced visible; layer children follow their
				// layer's visibility.
				ISceneNode childNode = child.GetChild(i);
				childNode.Visible = true;
				BaseLayer tag = childNode.Tag as BaseLayer;
				if (tag != null)
				{
					childNode.Visible = tag.Visible;
				}
			}
			return child;
		}

		public override void ConstructSolidGeometry()
		{
			// Zero length, non-positive height or a degenerate centre line leave the existing
			// solids untouched.
			if (Torvolio.CyMath.Util.NearZero(Length) || Props.Height <= 0.0)
			{
				return;
			}
			if (Torvolio.CyMath.Util.NearZero(centerLine.p1.GetDistanceTo(centerLine.p2)))
			{
				return;
			}

			if (visualizationObject != null)
			{
				DisposeVisualizationObject(false);
			}

			ClearSolidGeometry();
			// assign points on topViewEdgesIntersected
			topViewEdgesIntersected.Closed = true;
			// An invalid or self-intersecting intersected outline is replaced by the plain outline
			// so solid building can go on.
			if (!topViewEdgesIntersected.IsValid || topViewEdgesIntersected.IsSelfIntersecting)
			{
				// topViewEdgesIntersected has not valid state -> 
				// setting polygon to topViewEdges because otherwise it prevent the further processing!
				topViewEdgesIntersected.Points.Clear();
				topViewEdgesIntersected.CopyValuesFrom(topViewEdges);
			}

			innerPoly.RemoveUnnecessaryPoints();
			// Fewer than three points after removing redundant ones, or a self-intersection, makes
			// the inner polygon fall back to the intersected outline.
			if (innerPoly.PointCount < 3 || innerPoly.IsSelfIntersecting)
			{
				innerPoly.Points.Clear();
				innerPoly.CopyValuesFrom(topViewEdgesIntersected);
			}
			BaseLayoutProperties layoutProps = LayoutProps;
			if (layoutProps == null)
			{
				// Without layout properties the whole intersected outline becomes solid 0.
				BuildSolid(topViewEdgesIntersected, 0);
			}
			Vector2 start;
			Vector2 end;
			// Layers are offset from the face chosen by layoutLocation: corners 3→2 for Left,
			// otherwise 0→1, so layer index i becomes solid i.
			if (layoutLocation == WallFaceLocation.Left)
			{
				start = new Vector2(topViewEdges[3]);
				end = new Vector2(topViewEdges[2]);
			}
			else
			{
				start = new Vector2(topViewEdges[0]);
				end = new Vector2(topViewEdges[1]);
			}
			if (layoutProps != null)
			{
				for (int i = 0; i < layoutProps.Layers.Count; i++)
				{
					Poly2 layer = MakeOffsetFromLayerOutofCenterLine(i, start, end, layoutLocation);
					if (layer != null)
					{
						BuildSolid(layer, i);
					}
				}
			}
			var doc = objectDocument;
			// Without a document, openings are not rebuilt or cut and the visual solid is not
			// created.
			if (doc == null)
			{
				return;
			}
			else
			{
				foreach (BaseOpening baseOpening in Openings)
				{
					// Each opening is removed from the views, re-held and rebuilt before being
					// reinserted, so CutOutOpenings uses current opening solids.
					if (baseOpening.OpeningSolid != null && baseOpening.Foil != null)
					{
						Document.ViewManRemove(baseOpening, false);
						ManageOpeningHolding(baseOpening);
						baseOpening.ConstructSolidGeometry();
						Document.ViewManInsert(baseOpening, false);
					}
				}
			}
			CutOutOpenings();
			ConstructVisuSolid();
		}
		public void AddWallSideLine(WallSideNumInput wallside, bool withUpdate)
		{
			// Removing before and reinserting after the change makes the views pick up the new
			// wall side input.
			if (withUpdate)
			{
				objectDocument.ViewManRemove(this, true);
			}
			wallSideNumInput = wallside;
			if (withUpdate)
			{
				objectDocument.ViewManInsert(this, true);
			}
		}
		public void Reset()
		{
			BuildPrimalGeometry(false);
		}
		public void BuildEdgesFromSegments(bool updateSolidGeometry)
		{
			// Side 0 sets corners 0 and 1, side 2 sets corners 2 and 3, from the first segment's
			// start and last segment's end; empty sides are repaired first.
			for (int i = 0; i < 4; i += 2)
			{
				if (wallSides[i].Segments.Count == 0)
				{
					wallSides[i].Repair(this, i);
				}
				if (wallSides[i].Segments.Count > 0)
				{
					topViewEdgesIntersected[i].CopyValuesFrom(wallSides[i].Segments[0].p1);
					topViewEdgesIntersected[i + 1].CopyValuesFrom(wallSides[i].Segments[wallSides[i].Segments.Count - 1].p2);
				}
			}
			if (updateSolidGeometry)
			{
				ConstructSolidGeometry();
			}
		}
		public void ClipAgainstCeiling(SolidCollList ceilingSolids)
		{
			if (ceilingSolids == null)
			{
				throw new BaseArgumentNullException(nameof(ceilingSolids));
			}
			// Missing solids are rebuilt first so there is something to clip.
			if (Solids == null || Solids.Count == 0)
			{
				Rebuild(false);
			}
			if (ceilingSolids.Count == 0)
			{
				return;
			}
			
			DisposeVisualizationObject(false);
			FacesPolys.Clear();
			try
			{
				bool loadBearing = false;
				if (Props.UseLayoutBearing)
				{
					// Only when layout bearing is enabled can a load-bearing layer be found;
					// otherwise loadBearing stays false.
					for (int i = 0; i < LayoutProps.Layers.Count; i++)
					{
						if (LayoutProps.Layers[i].LoadBearing)
						{
							loadBearing = true;
						}
					}
				}
				// Inner walls and walls without a load-bearing layer are clipped as a whole.
				if (IsInnerWall() || !loadBearing)
				{
					solids.SubtractSolids(ceilingSolids);
					return;
				}
				for (int j = 0; j < LayoutProps.Layers.Count; j++)
				{
					// Solid j belongs to layer j; layers beyond the solid count are skipped.
					if (Solids.Count - 1 < j)
					{
						break;
					}
					if (LayoutProps.Layers[j].LoadBearing)
					{
						Solids[j].SubtractSolids(ceilingSolids);
					}
				}
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception);
			}
		}
		public void ClipAgainstRoofSolids(SolidCollList clipSolids)
		{
			if (clipSolids == null)
			{
				throw new BaseArgumentNullException(nameof(clipSolids));
			}
			DisposeVisualizationObject(false);
			FacesPolys.Clear();
			SubtractSolids(clipSolids);
			// The change event fires only when at least one clipping solid was given.
			if (clipSolids.Count > 0)
			{
				base.FireBaseObjectModifiedEvent(BaseObjectEventDescription.SurfacesModified, this, true);
			}
		}


		public void AddToIntersectedWalls(BaseWall wall, IntersectionLocation location)
		{
			// A wall already in the list is replaced at its old index, keeping the order. Example:
			// [A, B, C] with B re-added at another location stays [A, B', C]; a new wall is
			// appended.
			int index = -1;
			foreach (IntersectionWall intersectionWall in intersectedWalls)
			{
				if (intersectionWall.WallGuid == wall.ObjectGuid)
				{
					index = intersectedWalls.IndexOf(intersectionWall);
					intersectedWalls.Remove(intersectionWall);
					break;
				}
			}
			if (index == -1)
			{
				intersectedWalls.Add(new IntersectionWall(wall, location));
				return;
			}
			intersectedWalls.Insert(index, new IntersectionWall(wall, location));
		}

		public void RemoveFromIntersectedWalls(BaseWall wall)
		{
			IntersectionWall intersectionWallToRemove = null;
			foreach (IntersectionWall intersectionWall in intersectedWalls)
			{
				if (intersectionWall.WallGuid == wall.ObjectGuid)
				{
					intersectionWallToRemove = intersectionWall;
					break;
				}
			}
			if (intersectionWallToRemove != null)
			{
				intersectedWalls.Remove(intersectionWallToRemove);
			}
		}

		public void DisconnectFixedIntersection(BaseWall wall)
		{
			// Each field is cleared before the call on the other wall, so that wall's call back
			// into this one finds no match and the recursion stops.
			if (wall == null) return;

			if (this.beginningWall == wall)
			{
				this.beginningWall = null;
				wall.DisconnectFixedIntersection(this);
			}

			if (this.endingWall == wall)
			{
				this.endingWall = null;
				wall.DisconnectFixedIntersection(this);
			}
		}

		public void DisconnectFixedIntersection(IntersectionLocation loc) {
			switch (loc) {
				case IntersectionLocation.Beginning: {
					// Clears the other wall's fixed back-reference to this wall, whichever of its
					// ends held it, then forgets the neighbour.
					BaseWall wall = this.beginningWall;
					if (wall == null)
						break;
					if (this == wall.FixedIntersectedWallBeginning)
						wall.FixedIntersectedWallBeginning = null;
					if (this == wall.FixedIntersectedWallEnd)
						wall.FixedIntersectedWallEnd = null;
					this.beginningWall = null;
				}
					break;
				case IntersectionLocation.End: {
					BaseWall wall = this.endingWall;
					if (wall != null) {
						if (this == wall.FixedIntersectedWallBeginning)
							wall.FixedIntersectedWallBeginning = null;
						if (this == wall.FixedIntersectedWallEnd)
							wall.FixedIntersectedWallEnd = null;
						this.endingWall = null;
					}
				}
					break;
			}
		}

		public void ConnectFixedIntersection(
			IntersectionLocation loc1, BaseWall wall, IntersectionLocation loc2) {
			// Disconnecting first clears the previous neighbour's back-reference at loc1 before
			// the new link is set.
			this.DisconnectFixedIntersection(loc1);
			switch (loc1) {
				// Only this wall stores the neighbour at loc1; the other wall gets a
				// back-reference at loc2 but its own neighbour field is not set here.
				case IntersectionLocation.Beginning:
					this.beginningWall = wall;
					switch (loc2) {
						case IntersectionLocation.Beginning:
							wall.FixedIntersectedWallBeginning = this;
							break;
						case IntersectionLocation.End:
							wall.FixedIntersectedWallEnd = this;
							break;
					}
					break;
				case IntersectionLocation.End:
					this.endingWall = wall;
					switch (loc2) {
						case IntersectionLocation.Beginning:
							wall.FixedIntersectedWallBeginning = this;
							break;
						case IntersectionLocation.End:
							wall.FixedIntersectedWallEnd = this;
							break;
					}
					break;
			}
		}

		public bool HasFixedIntersection(BaseWall wall)
		{
			// True when the wall is the fixed neighbour at either end; null is never connected.
			if (wall == null) return false;
			if (this.beginningWall == wall || this.endingWall == wall) {
				return true;
			}
			return false;
		}

		public bool HasFixedIntersection(bool beginning) {
			return beginning ? this.beginningWall != null : this.endingWall != null;
		}

		public bool HasFixedIntersection() {
			return this.HasFixedIntersection(true) || this.HasFixedIntersection(false);
		}

		public BaseWall GetConnectedWall(IntersectionLocation loc) {
			switch (loc) {
				case IntersectionLocation.Beginning:
					return this.beginningWall;
				case IntersectionLocation.End:
					return this.endingWall;
				default:
					return null;
			}
		}

		/// <summary>
		/// Segments whose MatID is not above lateralMatID have no own inner material; each one gets
		/// a copy of a material found next to it.
		/// </summary>
		public void UpdateInnerSegmentData() {
			BaseWallProperties ownProperties = Props;
			if (ownProperties == null) {
				return;
			}
			UpdatePanelingThicknessList(ownProperties);
			UpdateWallFaceLineProps(ownProperties);
			this.segmentMatIDs.ReassignInnerMatIDs(this);
			foreach (WallSide ws in this.wallSides) {
				foreach (WallSegment ws2 in ws.Segments) {
					if (ws2.IsInside) {
						if (ws2.MatID <= this.lateralMatID) {
							int num = -1;
							BaseWall wall = null;
							var segmentList = new WallSegmentList();
							segmentList.Add(ws2);
							// Follows the Next chain of connected segments until it returns to the
							// start, repeats a segment or meets one lying on the start; the first
							// inside segment with an own material gives the material and its owner
							// wall.
							for (WallSegment wallSegment = ws2.Next; wallSegment != null && wallSegment != ws2; wallSegment = wallSegment.Next)
							{
								if ((wallSegment.p1.NearEqual(ws2.p1) && wallSegment.p2.NearEqual(ws2.p2)) ||
								    segmentList.Contains(wallSegment))
								{
									break;
								}
								if (wallSegment.IsInside && wallSegment.MatID > this.lateralMatID)
								{
									num = wallSegment.MatID;
									wall = wallSegment.WallSide.Owner;
									break;
								}
								segmentList.Add(wallSegment);
							}
							// Fallback: another inside segment with an own material on the same
							// side, and finally the lateral material. Example: lateralMatID 1, a
							// neighbour segment with MatID 4 found by the chain walk gives ws2 a
							// copy of that neighbour's material 4.
							if (num < 0) {
								foreach (WallSegment ws3 in ws.Segments) {
									if (ws3 != ws2 && ws3.IsInside && ws3.MatID > this.lateralMatID) {
										num = ws3.MatID;
										break;
									}
								}
							}
							if (num < 0) {
								num = this.lateralMatID;
							}
							try {
								AECMaterial material = null;
								// With no neighbour wall, the index refers to this wall's own
								// materials.
								if (wall == null) {
									material = ownProperties.Materials[num] as AECMaterial;
									ws2.MatID = CreateMaterialCopyWithNewMaterialIndex(ownProperties, material);
								}
								// A neighbour's material is copied only when the index is within
								// that wall's material list.
								if (wall != null && num < wall.Props.Materials.Count) {
									material = wall.Props.Materials[num] as AECMaterial;
									if (material != null) {
										ws2.MatID = CreateMaterialCopyWithNewMaterialIndex(ownProperties, material);
									}
								}
							}
							catch {
							}
						}
					}
				}
			}
			// Copies made by earlier runs that are no longer referenced are removed before the
			// material IDs are collected again.
			RemoveUnusedMaterials(ownProperties);
			CollectMaterialIDs();
		}

		public void ReconstructInnerMatIDs() {
			// Stored values are handed out in order to the inside segments of all sides, stopping
			// when the stored values run out.
			if (this.bpe != null) {
				int num = 0;
				foreach (WallSide wallSide in this.wallSides) {
					foreach (WallSegment wallSegment in wallSide.Segments) {
						if (wallSegment.IsInside && wallSegment.IsInside && num < this.bpe.Count) {
							this.segmentMatIDs.Add(wallSide.Location, (int)this.bpe[num]);
							num++;
						}
					}
				}
			}
			this.segmentMatIDs.ReassignInnerMatIDs(this);
		}

		public void CreateInnerMaterial(WallSegment wallSegment)
		{
			BaseWallProperties wallProps = Props;
			if (wallProps == null)
			{
				return;
			}
			// The new index is used only when it is above lateralMatID, which marks it as a
			// segment's own inner material.
			int num = CreateMaterialCopyWithNewMaterialIndex(wallProps, wallProps.Materials[this.lateralMatID] as AECMaterial);
			if (num > this.lateralMatID)
			{
				wallSegment.MatID = num;
			}
		}

		public override void Select(Torvolio.CyCore.ViewMan viewMan)
		{
			// In the top view the representation is removed and reinserted around the base call
			// while the wall belongs to its foil's group, so the selection state is redrawn.
			if (viewMan is ViewManTopView)
			{
				RemoveRepresentation(viewMan, true);
				base.Select(viewMan);
				if (objectFoil != null && (objectFoil as BGroup).BaseObjectList.Contains(this))
				{
					viewMan.InsertRepresentation(this);
					return;
				}
			}
			else
			{
				base.Select(viewMan);
			}
		}
		public override void Deselect(Torvolio.CyCore.ViewMan viewMan)
		{
			bpx = false;
			if (viewMan is ViewManTopView)
			{
				RemoveRepresentation(viewMan, true);
				base.Deselect(viewMan);
				if (objectFoil != null && (objectFoil as BGroup).BaseObjectList.Contains(this))
				{
					viewMan.InsertRepresentation(this);
					return;
				}
			}
			else
			{
				base.Deselect(viewMan);
			}
		}
		public override bool IsMutableBy(Modifications modification)
		{
			// Returns true only when none of the given Stretch flags are set in the modification.
			if (!Torvolio.PrilaZo.FlagSet.AnyFlagsSet(modification, (Modifications.Stretch | Modifications.Stretch | Modifications.Stretch)))
			{
				return true;
			}
			return false;
		}

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			base.UpdateModified(eventArgs);
			if (eventArgs.Description == BaseObjectEventDescription.DataModified || eventArgs.Description == BaseObjectEventDescription.MaterialModified)
			{
				if (IsDormerWall)
				{
					return;
				}
				// Holding Ctrl during a material drop leaves the wall unchanged.
				if ((Control.ModifierKeys & Keys.Control) != Keys.None)
				{
					return;
				}
				BaseObjectEventDroppedMaterial droppedMaterial =
					eventArgs.Data as BaseObjectEventDroppedMaterial;
				if (droppedMaterial == null)
				{
					return;
				}
				// The drop point picks the segment whose material is replaced.
				WallSegment segment = FindSegmentByCoords(new Vector2(droppedMaterial.dropPoint));
				if (segment == null)
				{
					return;
				}
				BaseWallProperties ownProperties = Props;
				if (ownProperties == null || segment.MatID >= ownProperties.Materials.Count)
				{
					return;
				}
				IMaterial oldMaterial;
				// The old material comes from the shared visualization list when it has an index,
				// otherwise from the material itself.
				int index = Props.Materials[segment.MatID].VisuMaterialIndex;
				if (index >= 0)
				{
					oldMaterial = visualizationMaterials[index];
				}
				else
				{
					oldMaterial = Props.Materials[segment.MatID].VisuMaterial;
				}
				if (oldMaterial == null)
				{
					return;
				}
				BStory story = AECManager.GetStoryFromFoil(objectDocument, objectFoil);
				// Next links are recomputed first so the chain walk below follows the current
				// connections on this story.
				WallIntersector.SetNextSegments(this, objectFoil, story);
				// View managers stay disabled during the update and are re-enabled in finally only
				// if they were active before.
				bool activeBefore = Document.DisableAllViewMans(ViewManUpdateFlags);
				try
				{
					var segmentList = new WallSegmentList();
					segmentList.Add(segment);
					WallSegment wallSegment;
					// Collects the connected segments around the corner chain, stopping on a loop
					// back to the start, a repeat or a segment lying on the start.
					for (wallSegment = segment.Next; (wallSegment != null && wallSegment != segment); wallSegment = wallSegment.Next)
					{
						if ((wallSegment.p1.NearEqual(segment.p1) && wallSegment.p2.NearEqual(segment.p2)) ||
						    segmentList.Contains(wallSegment))
						{
							break;
						}
						segmentList.Add(wallSegment);
					}
					BaseObjectCollList affectedObjects = new BaseObjectCollList(segmentList.Count);
					foreach (WallSegment ws in segmentList)
					{
						BaseWall wall = ws.WallSide.Owner;
						if (!affectedObjects.Contains(wall))
						{
							affectedObjects.Add(wall);
						}
						wall.CopyMaterialCopyValues(oldMaterial, droppedMaterial.materialDropped, ws.MatID,
							droppedMaterial.newTextureTransform);
						// Without a new texture transform, this wall's transform for that material
						// is copied onto the affected wall.
						if (droppedMaterial.newTextureTransform == null)
						{
							wall.CopySingleMaterialTransform(this, ws.MatID);
						}
					}
					// Each affected wall is removed from the views, given a new visualization and
					// reinserted once.
					foreach (BaseWall ba in affectedObjects)
					{
						BaseWall wall2 = ba;
						objectDocument.ViewManRemove(wall2, false);
						wall2.UpdateVisualizationObject();
						objectDocument.ViewManInsert(wall2, false);
					}
					return;
				}
				finally
				{
					if (activeBefore)
					{
						Document.EnableAllViewMans(true);
					}
				}
			}
		}
		protected override void OnApplyingData(ApplyingDataCancelEventArgs eventArgs)
		{
			base.OnApplyingData(eventArgs);
			// The current layout properties are copied before the data is applied.
			layoutProperties = new BaseLayoutProperties(LayoutProps);
			if (!HasPropertiesChanged(eventArgs.DataObjects))
			{
				// Applying unchanged properties is cancelled.
				eventArgs.Cancel = true;
				return;
			}
			if (eventArgs.DataObjects != null && eventArgs.DataObjects.Count != 0)
			{
				BaseWallProperties ourBeforeChangedProperties = eventArgs.DataObjects[0] as BaseWallProperties;
				if (ourBeforeChangedProperties != null)
				{
					// A centre line adjustment without a thickness change is reset on the
					// pre-change properties.
					if (!ourBeforeChangedProperties.CenterLineAdjustment.NearEqual(Vector3.zeroVector) &&
						Torvolio.CyMath.Util.NearEqual(Props.Thickness, ourBeforeChangedProperties.Thickness))
					{
						ourBeforeChangedProperties.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
					}
					if (ourBeforeChangedProperties.Thickness != Props.Thickness)
					{
						bpw = true;
					}
				}
			}
		}
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			BaseWallProperties ourProperties = Props;
			if (ourProperties == null)
			{
				return;
			}
			ourProperties.Materials.UpdateVisuMaterials(visualizationMaterials);
			
			// The top level follows from the bottom level and the height, e.g. lowerLevel 0 and
			// height 2.5 give 2.5.
			upperLevel = lowerLevel + ourProperties.Height;
			ourProperties.IntersectionMode = IntersectionMode.Always;
			// Moveable walls adjust only themselves at intersections; all other walls always
			// intersect.
			if (ourProperties.WallType == WallType.Moveable)
			{
				ourProperties.IntersectionMode = IntersectionMode.AdjustItselfOnly;
			}
			ShowPositionText = ourProperties.ShowAutoPositionText;
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				BaseLayoutProperties layoutProps = LayoutProps;
				BaseWallProperties currentProperties = Props;
				// Inside maps to side 2, Axis to side 1 and any other adjustment to side 0.
				switch (layoutProps.CenterLineAdjustment)
				{
					case CenterlineAdjustmentType.Inside:
						currentProperties.RelatedWallSide = 2;
						break;
					case CenterlineAdjustmentType.Axis:
						currentProperties.RelatedWallSide = 1;
						break;
					default:
						currentProperties.RelatedWallSide = 0;
						break;
				}
				if (!currentProperties.CenterLineAdjustment.NearEqual(Vector3.zeroVector))
				{
					// The centre line is moved by the pending adjustment, which is then reset so
					// it is not applied twice.
					CenterLine.Translate(currentProperties.CenterLineAdjustment);
					currentProperties.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
				}
				if (!ourProperties.CenterLineAdjustment.NearEqual(Vector3.zeroVector))
				{
					centerLine.Translate(ourProperties.CenterLineAdjustment);
				}
				// The wall's thickness is set to the layout thickness when the two differ.
				if (!Torvolio.CyMath.Util.NearEqual(LayoutProps.Thickness, ourProperties.Thickness))
				{
					ourProperties.Thickness = LayoutProps.Thickness;
				}
			}
			else
			{
				// NewProperty rebuilds the geometry; TranslateProperty only refreshes the
				// visualization.
				switch (eventArgs.EventArgs.Reason)
				{
						case DialogChangeReason.NewProperty:
							UpdateGeometry();
							break;
						case DialogChangeReason.TranslateProperty:
							UpdateVisualizationObject();
							break;
				}
			}
			BaseWallProperties eventDataObject = eventArgs != null ? eventArgs.Data as BaseWallProperties : null;
			if (Document != null)
			{
				new BaseObjectEventDataReshaped(centerLine, centerLine);
			}
			// The adjustment is reset on the properties only when they belong to this wall.
			if (eventDataObject != null && eventDataObject.Parent == this)
			{
				eventDataObject.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
			}
			if (ourProperties.Parent == this)
			{
				ourProperties.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
			}
		}
		public override bool PrepareForPasting(Document document, Torvolio.CyCore.BFoil foil, Torvolio.CyCore.Collections.BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects)
		{
			// Pasted walls start without intersecting other walls.
			Props.IntersectionMode = IntersectionMode.Never;
			return base.PrepareForPasting(document, foil, copyObjects, pasteObjects);
		}
	}
}
