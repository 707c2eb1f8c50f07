/*
 * Models one storey of a building. It holds the storey's properties (level, height, ceiling
 * preset), its layers (foils) and its rooms, and it reacts to document, undo and property-dialog
 * events. A change of level or height runs in two steps: OnApplyingData works out the offsets and
 * may cancel, then OnAppliedData moves the layers' contents and refits the automatic ceiling.
 * Removing the storey takes its layers out of the document, and a restore or undo insert sets a
 * flag so FinalizeInsert inserts them again. Serialized data keeps layers and rooms only as GUID
 * lists, which are resolved into objects after loading.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.CaltaRa.Model
{
	[Serializable]
	public partial class BStory : AECModelNode, IVolumeProvider, IAreaProvider, ILengthProvider
	{
		/// <summary>
		/// Layers of this storey, set to unique so a layer is held once. After copying or loading,
		/// the first one becomes the current layer.
		/// </summary>
		private BGroup foils;

		/// <summary>
		/// Layer GUIDs as read from or written to the serialized form; they are rebuilt from the
		/// layer group on each save.
		/// </summary>
		private GuidCollList foilGuids;

		/// <summary>
		/// GUIDs of layers that could not be found when references were rebuilt. They are written
		/// back on save so they do not drop out of the file.
		/// </summary>
		private GuidCollList missingFoilGuids;

		private BFoil currentFoil;

		/// <summary>
		/// Set only by the deserializing constructor and used to pick the current layer once the
		/// layers are resolved; Guid.Empty means take the first layer.
		/// </summary>
		private readonly Guid currentFoilGuid;

		private RoomList rooms;

		/// <summary>
		/// Room GUIDs as read from or written to the serialized form; the room list itself is
		/// rebuilt from them after loading.
		/// </summary>
		private GuidCollList roomGuids;

		private BRoom currentRoom;

		/// <summary>
		/// Set only by the deserializing constructor; the room with this GUID becomes current after
		/// loading, and if it is not found no room is made current.
		/// </summary>
		private readonly Guid currentRoomGuid;

		/// <summary>
		/// Room numbers in use on this storey, as boxed ints. NextRoomNumber hands out the smallest
		/// number not in it, and RemoveRoom frees a room's number again.
		/// </summary>
		private readonly ArrayList roomNumbers;

		/// <summary>
		/// Rooms removed while rooms are rebuilt from walls; new rooms take over their data in
		/// TransferDeletedRoomData, matched by contour.
		/// </summary>
		private readonly RoomList deletedRooms = new RoomList();

		/// <summary>
		/// Texts of the rooms in deletedRooms, kept in the same order; CreateOneRoom re-parents the
		/// first one onto the next new room rather than creating a new text.
		/// </summary>
		private readonly ArrayList deletedRoomTexts = new ArrayList();

		private Poly2 outerContour;

		/// <summary>
		/// Scratch result of BuildCeilingContour, read straight after by RebuildCeiling and
		/// CreateCeiling.
		/// </summary>
		private Poly2 ceilingContour;

		/// <summary>
		/// Rooms created during the current rebuild pass; AddRoom fills it, and AddNewWall and
		/// BuildRoomsFromWallSides clear it at their start and end.
		/// </summary>
		private readonly RoomList newRooms = new RoomList();

		/// <summary>
		/// Level and height differences worked out by ApplyStoryProperties while data is applied,
		/// and used afterwards to move the layers' contents; OnApplyingData resets both to zero
		/// first.
		/// </summary>
		private double levelOffset;

		private double heightOffset;

		private int reInsertIndex = -1;

		/// <summary>
		/// Set when the storey is restored or re-inserted by undo; FinalizeInsert then puts its
		/// layers back into the document and clears it.
		/// </summary>
		private bool reinsertFoils;

		public int ReInsertIndex
		{
			get
			{
				return this.reInsertIndex;
			}
			set
			{
				this.reInsertIndex = value;
			}
		}

		public override double Level
		{
			get
			{
				return this.Props.Level;
			}
		}

		public override string DialogTitle
		{
			get
			{
				return this.Props.ObjectName;
			}
		}

		public BGroup Foils
		{
			get
			{
				return this.foils;
			}
		}

		/// <summary>
		/// Looks the StoryProperties up among the object's properties on each access; the result is
		/// null if none is registered.
		/// </summary>
		public StoryProperties Props
		{
			get
			{
				return this.objectProps.GetTypedObject(typeof(StoryProperties)) as StoryProperties;
			}
		}

		/// <summary>
		/// Null when there is no parent or the parent is not a BBuilding.
		/// </summary>
		public BBuilding Building
		{
			get
			{
				return this.parent as BBuilding;
			}
		}

		public RoomList Rooms
		{
			get
			{
				return this.rooms;
			}
		}

		public BRoom CurrentRoom
		{
			get
			{
				return this.currentRoom;
			}
			set
			{
				this.currentRoom = value;
			}
		}

		public BFoil CurrentFoil
		{
			get
			{
				return this.currentFoil;
			}
			set
			{
				this.currentFoil = value;
			}
		}

		public double Height
		{
			get
			{
				return (double)this.Props.Height;
			}
			set
			{
				this.Props.Height = value;
			}
		}

		public Poly2 OuterContour
		{
			get
			{
				return this.outerContour;
			}
		}

		public RoomList DeletedRooms
		{
			get
			{
				return this.deletedRooms;
			}
		}

		/// <summary>
		/// Copies the given properties into a new StoryProperties that is added to this storey,
		/// then overrides its level. With createDefaultFoil a plan-view layer is created and made
		/// current.
		/// </summary>
		public BStory(Document doc, IAECModelNode parentNode, StoryProperties properties, double level, bool createDefaultFoil) : base(doc, parentNode)
		{
			StoryProperties storyProperties = new StoryProperties();
			if (properties != null)
			{
				storyProperties.CopyValuesFrom(properties);
			}
			storyProperties.Level = level;
			this.objectProps.Add(storyProperties);
			this.rooms = new RoomList();
			this.foils = new BGroup(doc);
			this.foils.BaseObjectList.IsUnique = true;
			if (createDefaultFoil)
			{
				this.CreateDefaultFoil();
			}
			this.currentRoom = null;
			this.roomNumbers = new ArrayList();
			// Each constructor hooks InsertedObjects, so the terrain is rebuilt when undo brings
			// this storey or one of its layers back.
			Document.InsertedObjects += this.OnDocumentInsertedObjects;
		}

		/// <summary>
		/// Builds an empty storey with a given GUID and level: no default layer is created and no
		/// properties are copied.
		/// </summary>
		internal BStory(Document doc, IAECModelNode parentNode, double level, Guid guid) : base(doc, parentNode)
		{
			this.objectGuid = guid;
			StoryProperties storyProperty = new StoryProperties();
			storyProperty.Level = level;
			this.objectProps.Add(storyProperty);
			this.rooms = new RoomList();
			this.foils = new BGroup(doc);
			this.foils.BaseObjectList.IsUnique = true;
			this.currentRoom = null;
			this.roomNumbers = new ArrayList();
			Document.InsertedObjects += this.OnDocumentInsertedObjects;
		}

		/// <summary>
		/// Copy used by Clone and CloneUndo. The room list is cloned and the source's layer objects
		/// are added to the cloned layer group; the first room and the first layer become current.
		/// </summary>
		public BStory(BStory source) : base(source)
		{
			this.rooms = source.Rooms.Clone() as RoomList;
			if (this.rooms.Count > 0)
			{
				this.currentRoom = this.rooms[0];
			}
			this.foils = source.Foils.Clone() as BGroup;
			this.foils.BaseObjectList.AddRange(source.Foils.BaseObjectList);
			if (this.foils.BaseObjectList.Count > 0)
			{
				this.currentFoil = this.foils.BaseObjectList[0] as BFoil;
			}
			Document.InsertedObjects += this.OnDocumentInsertedObjects;
		}

		/// <summary>
		/// Reads only GUIDs for layers, rooms and the current ones, so the object lists stay null
		/// until OnReconstructReferences resolves them. Read errors are swallowed, but the finally
		/// block still subscribes the undo-insert handler.
		/// </summary>
		protected BStory(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			try
			{
				this.foils = null;
				this.foilGuids = (GuidCollList)info.GetValue("FoilGuids", typeof(GuidCollList));
				this.currentFoil = null;
				this.currentFoilGuid = (Guid)info.GetValue("CurrentFoil", typeof(Guid));
				this.rooms = null;
				this.roomGuids = (GuidCollList)info.GetValue("RoomGuids", typeof(GuidCollList));
				this.currentRoom = null;
				this.currentRoomGuid = (Guid)info.GetValue("CurrentRoom", typeof(Guid));
				this.roomNumbers = (ArrayList)info.GetValue("RoomNumbers", typeof(ArrayList));
				// A missing room-number list becomes an empty one so NextRoomNumber and RemoveRoom
				// can use it.
				if (this.roomNumbers == null)
				{
					this.roomNumbers = new ArrayList();
				}
			}
			catch
			{
			}
			finally
			{
				Document.InsertedObjects += this.OnDocumentInsertedObjects;
			}
		}

		/// <summary>
		/// Adds the layer if it is not yet present and makes it current in either case.
		/// </summary>
		public void AddFoil(BFoil foil)
		{
			if (!this.foils.BaseObjectList.Contains(foil))
			{
				this.foils.BaseObjectList.Add(foil);
			}
			this.currentFoil = foil;
		}

		/// <summary>
		/// Collects the walls on layers whose absolute level, storey level plus layer level, equals
		/// the room's layer level: e.g. a storey at 3.0 with a layer at 0.0 matches a room layer at
		/// 3.0. Layers that are not AEC layers have no level and are skipped. Returns null, not an
		/// empty list, when the environment or the room is missing or no wall matches.
		/// </summary>
		public BaseObjectCollList CollectIntersectableWalls(BRoom room)
		{
			if (AECManager.GetEnvironment(this.Document) == null || room == null)
			{
				return null;
			}
			double foilLevel = room.GetFoilLevel();
			BaseObjectCollList baseObjectCollList = null;
			foreach (BFoil foil in this.Foils.BaseObjectList)
			{
				BFoilAEC bFoilAEC = foil as BFoilAEC;
				FoilAECProperties foilAECProperties = (bFoilAEC != null ? bFoilAEC.Props : null);
				if (foilAECProperties == null || !Util.NearEqual(this.Level + foilAECProperties.Level, foilLevel))
				{
					continue;
				}
				foreach (BaseObject item in foil.BaseObjectList)
				{
					if (!(item is BaseWall))
					{
						continue;
					}
					if (baseObjectCollList == null)
					{
						baseObjectCollList = new BaseObjectCollList();
					}
					baseObjectCollList.Add(item);
				}
			}
			return baseObjectCollList;
		}

		/// <summary>
		/// Traces one closed outline around the outer walls on the application's active layer, not
		/// on this storey's layers, and returns it with the walls it passed. Strip foundations,
		/// bearers and room-dividing walls are left out. The trace starts at the first
		/// outside-facing segment of a suitable outer wall and follows the segments' Next links
		/// until it returns to the start; fewer than three corners gives null.
		/// </summary>
		internal MultiMeasurement.BMeasureMulti GetBuildingContour()
		{
			// A storey without rooms yields no outline.
			if (this.rooms.Count == 0)
			{
				return null;
			}

			MultiMeasurement.BMeasureMulti outline = new MultiMeasurement.BMeasureMulti();
			outline.Contour = new Poly2();

			BaseObjectCollList walls = new BaseObjectCollList();
			foreach (BaseObject obj in Application.ActiveFoil.BaseObjectList)
			{
				BaseWall wall = obj as BaseWall;
				if (wall != null && !(obj is BaseStripFoundation) && !(obj is BaseBearer) && wall.Props.WallType != WallType.DivideRoom)
				{
					walls.Add(obj);
				}
			}

			BaseObjectCollList affectedWalls = new BaseObjectCollList();
			BaseWall wallToStart = null;
			foreach (BaseObject obj in walls)
			{
				BaseWall wall = (BaseWall)obj;
				// A start wall needs built wall sides, must not lie completely outside and must be
				// an outer wall.
				if (wall.WallSides == null || wall.IsCompletelyOutside() || !wall.IsOuterWall() || affectedWalls.Contains(wall))
				{
					continue;
				}

				wallToStart = wall;
				break;
			}

			if (wallToStart == null)
			{
				return null;
			}

			WallSegment wallSegment = null;
			// Indices 0 and 2 are the right and left faces (see the side mapping below); the first
			// segment on them not marked inside starts the outline.
			for (int side = 0; side < 4; side += 2)
			{
				foreach (WallSegment segment in wallToStart.WallSides[side].Segments)
				{
					if (!segment.IsInside)
					{
						wallSegment = segment;
						break;
					}
				}

				if (wallSegment != null)
				{
					break;
				}
			}

			if (wallSegment == null)
			{
				return null;
			}

			outline.Contour.Points.Add(wallSegment.p1);
			outline.AffectedWalls.Add(wallSegment.WallSide.Owner);
			WallSegment wallSide2 = wallSegment.Next;
			BaseList<WallSegment> baseList = new BaseList<WallSegment>();
			baseList.Add(wallSegment);
			if (affectedWalls.Contains(wallSegment.WallSide.Owner) == false)
			{
				affectedWalls.Add(wallSegment.WallSide.Owner);
			}

			// When the next segment belongs to a DivideRoomWall, the walk jumps to the segment
			// that starts where the start segment ends, so the outline does not run along the
			// dividing wall.
			if (wallSide2 != null)
			{
				WallSegment otherWallSeg = null;
				if (wallSide2.WallSide.Owner is DivideRoomWall)
				{
					otherWallSeg = BStory.FindFollowingSegment(walls, wallSegment);
				}
				if (otherWallSeg != null)
				{
					wallSide2 = otherWallSeg;
				}
			}

			// The loop ends when the chain breaks, returns to the start segment, or reaches a
			// segment already visited, which keeps an open ring from looping forever.
			while (wallSide2 != null && wallSide2 != wallSegment && (baseList.ContainsReference(wallSide2) == false))
			{
				BaseWall wall2 = wallSide2.WallSide.Owner;
				wall2.BuildEdgesFromSegments(false);
				int side = 0;
				// Maps the face location to its WallSides index: right 0, rear 1, left 2, front 3.
				switch (wallSide2.WallSide.Location)
				{
					case WallFaceLocation.Right:
					{
						side = 0;
						break;
					}
					case WallFaceLocation.Rear:
					{
						side = 1;
						break;
					}
					case WallFaceLocation.Left:
					{
						side = 2;
						break;
					}
					case WallFaceLocation.Front:
					{
						side = 3;
						break;
					}
				}

				// Matches the linked segment by end points against the segments of its face. One
				// that shares exactly one end point, or both when the linked one has no Next,
				// takes its place, so the walk goes on from the face's own segment and its Next.
				if (wall2.WallSides[side].Segments != null)
				{
					foreach (WallSegment segment in wall2.WallSides[side].Segments)
					{
						if ((segment.p1.NearEqual(wallSide2.p1) && !segment.p2.NearEqual(wallSide2.p2))
							|| (!segment.p1.NearEqual(wallSide2.p1) && segment.p2.NearEqual(wallSide2.p2))
							|| (segment.p1.NearEqual(wallSide2.p1) && segment.p2.NearEqual(wallSide2.p2) && wallSide2.Next == null))
						{
							baseList.Add(wallSide2);
							wallSide2 = segment;
							break;
						}
					}
				}

				baseList.Add(wallSide2);
				if (!affectedWalls.Contains(wallSide2.WallSide.Owner))
				{
					affectedWalls.Add(wallSide2.WallSide.Owner);
				}

				// Back at the start segment's geometry: the ring is closed.
				if (wallSide2.p1.NearEqual(wallSegment.p1) && wallSide2.p2.NearEqual(wallSegment.p2))
				{
					break;
				}
				else if (wall2.IntersectionMode != IntersectionMode.AdjustItselfOnly)
				{
					if (!Util.NearZero(wallSide2.Length))
					{
						outline.Contour.Points.Add(wallSide2.p1);
						outline.AffectedWalls.Add(wallSide2.WallSide.Owner);
					}
					wallSide2 = wallSide2.Next;
				}
				else
				{
					wallSide2 = wallSide2.Next;
				}
			}

			// The outline is closed only with at least three corners; a line or a point is no
			// outline.
			if (outline.Contour.PointCount >= 3)
			{
				outline.Contour.Closed = true;
				return outline;
			}

			return null;
		}

		/// <summary>
		/// Traces the room ring that starts at startSeg by following Next links, filling segments
		/// with the ring's segments and roomContour with their start points. It fails when a wall
		/// has left its document, when a segment or help point is met twice, or when the chain
		/// breaks. Room-dividing walls are then cut out, and the result must have at least three
		/// corners and lie on the right of each edge. On failure both outputs are cleared.
		/// </summary>
		public bool RoomContourFormed(WallSegment startSeg, WallSegmentList segments, Poly2 roomContour)
		{
			if (startSeg == null)
			{
				throw new BaseArgumentNullException("startSeg");
			}
			if (segments == null)
			{
				throw new BaseArgumentNullException("segments");
			}
			if (roomContour == null)
			{
				throw new BaseArgumentNullException("roomContour");
			}
			bool isValid = true;
			// Both outputs belong to the caller and are reset here, so the caller can reuse them
			// across calls.
			segments.Clear();
			segments.Add(startSeg);
			roomContour.Points.Clear();
			// A zero-length start segment is a help point, which adds no corner, as in the walk below.
			if (!Util.NearZero(startSeg.Length, 0.001))
			{
				roomContour.Points.Add(startSeg.p1);
			}
			BaseList<WallSegment> handledSegments = new BaseList<WallSegment>()
			{
				startSeg
			};
			BaseList<WallSegment> zeroLengthSegments = null;
			WallSegment current = startSeg.Next;
			while (current != null && !object.ReferenceEquals(current, startSeg))
			{
				BaseWall owner = current.WallSide.Owner;
				// A wall that has left its document can no longer bound a room.
				if (owner.Document == null)
				{
					return false;
				}
				int side = 0;
				// Right keeps the default index 0; rear, left and front map to 1, 2 and 3.
				switch (current.WallSide.Location)
				{
					case WallFaceLocation.Rear:
					{
						side = 1;
						break;
					}
					case WallFaceLocation.Left:
					{
						side = 2;
						break;
					}
					case WallFaceLocation.Front:
					{
						side = 3;
						break;
					}
				}
				// Replaces the linked segment with the first segment of the same face that shares
				// either end point, so the ring continues from the face's own segment.
				if (owner.WallSides[side].Segments != null)
				{
					foreach (WallSegment segment in owner.WallSides[side].Segments)
					{
						if (segment.p1.NearEqual(current.p1) && segment.p2.NearEqual(current.p2))
						{
							current = segment;
							break;
						}
						else if (segment.p1.NearEqual(current.p1) && !segment.p2.NearEqual(current.p2))
						{
							current = segment;
							break;
						}
						else if (!segment.p1.NearEqual(current.p1) && segment.p2.NearEqual(current.p2))
						{
							current = segment;
							break;
						}
					}
				}
				// Reaching the start segment's geometry closes the ring.
				if (current.p1.NearEqual(startSeg.p1) && current.p2.NearEqual(startSeg.p2))
				{
					break;
				}
				// Zero-length segments are help points: they add no corner, but meeting the same
				// one twice means the chain loops without closing.
				if (zeroLengthSegments != null && zeroLengthSegments.ContainsReference(current))
				{
					return false;
				}
				else if (Util.NearZero(current.Length, 0.001))
				{
					if (zeroLengthSegments == null)
					{
						zeroLengthSegments = new BaseList<WallSegment>();
					}
					zeroLengthSegments.Add(current);
					current = current.Next;
				}
				else
				{
					// A real segment seen twice is also a loop that never reaches the start.
					if (handledSegments.ContainsReference(current))
					{
						return false;
					}
					else
					{
						handledSegments.Add(current);
					}
					segments.Add(current);
					roomContour.Points.Add(current.p1);
					// The ring closes as soon as a segment ends at the start point.
					if (current.p2.NearEqual(startSeg.p1))
					{
						break;
					}
					current = current.Next;
					if (current == null)
					{
						return false;
					}
				}
			}
			// Fewer than three corners cannot enclose a room; the check is repeated after dividing
			// walls are cut out, because that can drop corners.
			if (roomContour.PointCount <= 2)
			{
				return false;
			}
			BStory.RemoveDivideRoomWallSegments(roomContour, segments);
			if (roomContour.PointCount <= 2)
			{
				return false;
			}
			roomContour.Closed = true;
			// For each edge longer than 0.0001, a point 0.001 to the right of its midpoint must
			// lie inside the contour, so the room is on the same side of every edge. One edge
			// facing the other way makes the whole ring invalid.
			for (int j = 0; j < roomContour.PointCount; j++)
			{
				int nextIndex = j + 1;
				if (nextIndex >= roomContour.PointCount)
				{
					nextIndex = 0;
				}
				if (!Util.NearZero(roomContour.Points[j].GetDistanceTo(roomContour.Points[nextIndex]), 0.0001))
				{
					Vector2 direction = roomContour.Points[nextIndex].SubtractNormalized(roomContour.Points[j]).PerpendicularedRight();
					Vector2 testPoint = Vector2.MidPoint(roomContour.Points[j], roomContour.Points[nextIndex]).AddedToPoint(0.001, direction);
					if (!roomContour.IsPointInside(testPoint))
					{
						isValid = false;
						break;
					}
				}
			}
			if (!isValid)
			{
				segments.Clear();
				roomContour.Points.Clear();
			}
			return isValid;
		}

		/// <summary>
		/// Reacts to the storey's own update events. A move shifts the automatic ceiling with it.
		/// Applying data from undo's copy re-runs the level and height changes, refits the ceiling
		/// and clipping, and puts this instance back into the building's story list.
		/// </summary>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			// Undo's copy of a changed storey hands its undo insert on to the document, where the copy
			// hears it and puts the storey's layers back.
			if (eventArgs.Description == BaseObjectEventDescription.ObjectUndoInserted)
			{
				base.UpdateModified(eventArgs);
			}
			if (eventArgs.Description == BaseObjectEventDescription.Moved)
			{
				BaseCeiling ceiling = this.GetCeiling();
				if (ceiling != null)
				{
					ceiling.UpdateModified(new BaseObjectEventArgs(this, BaseObjectEventDescription.Moved, null));
				}
			}
			if (eventArgs.Description == BaseObjectEventDescription.PropertiesApplyingData)
			{
				// View managers are paused while geometry changes and re-enabled in finally only
				// if the disable call returned true.
				bool flag = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
				try
				{
					BStory data = eventArgs.Data as BStory;
					if (data != null)
					{
						// The true flag is passed on to Building.RelocateAdjacentStories; the
						// offsets this computes are applied just below.
						this.ApplyStoryProperties(data.Props, true);
					}
					if (!Util.NearZero(this.levelOffset))
					{
						this.AdjustLevel(this.levelOffset);
					}
					if (!Util.NearZero(this.heightOffset))
					{
						this.AdjustHeight(this.heightOffset);
					}
					BaseCeiling ceiling1 = this.GetCeiling();
					if (ceiling1 != null && data != null)
					{
						ceiling1.Thickness = data.Props.CeilingHeightPreset;
						// Ceiling sits so its top meets the storey top, its level taken from the storey's
						// level: e.g. height 2.8 and ceiling preset 0.2 gives 2.6.
						ceiling1.CeilingProps.Level = data.Height - data.Props.CeilingHeightPreset;
					}
					this.UpdateCeiling();
					AECManager.UpdateClipping(base.Document);
					// Replaces the building's entry with the same GUID by this instance, so the
					// building's list holds this object rather than another one with that GUID.
					for (int i = 0; i < this.Building.Stories.Count; i++)
					{
						if (!this.Building.Stories[i].ObjectGuid.Equals(base.ObjectGuid))
						{
							continue;
						}
						this.Building.Stories[i] = this;
						break;
					}
				}
				finally
				{
					if (flag)
					{
						Document.EnableAllViewMans(true);
					}
				}
			}
		}

		/// <summary>
		/// Returns false whatever modification is asked about.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			return false;
		}

		/// <summary>
		/// The singular, plural and genitive names come from resources; other cases fall back to
		/// the base class.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
				{
					return ResourceHelper.GetString("strStorySingular");
				}
				case TypeNameCase.Plural:
				{
					return ResourceHelper.GetString("strStoryPlural");
				}
				case TypeNameCase.Genitive:
				{
					return ResourceHelper.GetString("strStoryGenitive");
				}
			}
			return base.GetTypeName(nameCase);
		}

		/// <summary>
		/// First step of applying dialog data. The offsets are reset, then the level and height
		/// differences are computed from the new StoryProperties, taken from DataObjects[0] when
		/// there are data objects and from Data otherwise. If relocating the neighbouring storeys
		/// fails, the apply is cancelled.
		/// </summary>
		protected override void OnApplyingData(ApplyingDataCancelEventArgs eventArgs)
		{
			this.levelOffset = 0;
			this.heightOffset = 0;
			base.OnApplyingData(eventArgs);
			if (eventArgs.DataObjects == null || eventArgs.DataObjects.Count == 0)
			{
				StoryProperties properties = eventArgs.Data as StoryProperties;
				if (properties != null && !this.ApplyStoryProperties(properties, false))
				{
					eventArgs.Cancel = true;
				}
			}
			else
			{
				StoryProperties properties = eventArgs.DataObjects[0] as StoryProperties;
				if (properties != null && !this.ApplyStoryProperties(properties, false))
				{
					eventArgs.Cancel = true;
				}
			}
		}

		/// <summary>
		/// Second step of applying data: moves the layers' contents by the offsets from
		/// OnApplyingData, fits the automatic ceiling to the preset thickness and rebuilds it. View
		/// managers and clipping are off meanwhile, and clipping is switched back on if still off
		/// and updated even when an exception escapes.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			bool flag = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
			AECManager.DisableClipping();
			try
			{
				if (!Util.NearZero(this.levelOffset))
				{
					this.AdjustLevel(this.levelOffset);
				}
				if (!Util.NearZero(this.heightOffset))
				{
					this.AdjustHeight(this.heightOffset);
				}
				StoryProperties properties = eventArgs.Data as StoryProperties;
				if (eventArgs.DataObjects != null && eventArgs.DataObjects.Count > 0)
				{
					properties = eventArgs.DataObjects[0] as StoryProperties;
				}
				if (properties != null)
				{
					BaseCeiling ceiling = this.GetCeiling();
					if (ceiling != null)
					{
						ceiling.Thickness = properties.CeilingHeightPreset;
						// The level follows from the thickness just set, e.g. height 3.0 and
						// thickness 0.25 give 2.75.
						ceiling.CeilingProps.Level = this.Height - ceiling.Thickness;
					}
				}
				this.UpdateCeiling();
			}
			finally
			{
				if (!AECManager.ClippingEnabled())
				{
					AECManager.EnableClipping();
				}
				AECManager.UpdateClipping(Document);
				if (flag)
				{
					Document.EnableAllViewMans(true);
				}
			}
		}

		public override void FinalizeUpdate(bool initializeResult)
		{
			base.FinalizeUpdate(initializeResult);
		}

		/// <summary>
		/// Moves the storey vertically only: its level and each layer's working plane take
		/// translation.z, and x and y are ignored. Top-level AEC elements are told about the level
		/// change, AEC elements with a parent are skipped, and other objects get the full
		/// translation. Objects are updated over a copy of the layer's list and put back into the
		/// views even if the update threw.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			this.Props.Level += translation.z;
			foreach (BaseObject obj in this.Foils.BaseObjectList)
			{
				BFoil foil = obj as BFoil;
				if (foil != null)
				{
					foil.WorkingPlane.PlanePoint.z += translation.z;
					foreach (BaseObject baseObject in new BaseObjectCollList(foil.BaseObjectList))
					{
						Document.ViewManRemove(baseObject, false);
						try
						{
							AECElement aecModel = baseObject as AECElement;
							if (aecModel != null)
							{
								if (aecModel.Parent == null)
								{
									aecModel.OnStoryLevelChanged(this, translation.z);
								}
							}
							else
							{
								baseObject.Move(translation, false);
							}
						}
						catch (Exception ex)
						{
							Logging.Log(this, "Move", ex, LoggingType.Error);
						}
						Document.ViewManInsert(baseObject, false);
					}
				}
			}
		}

		/// <summary>
		/// A storey ignores rotation, mirroring and general transforms: these overrides leave it
		/// unchanged.
		/// </summary>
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
		/// Rebuilds the terrain after an undo insert that brings back this storey or one of its AEC
		/// layers; other inserts are ignored.
		/// </summary>
		private void OnDocumentInsertedObjects(object sender, InsertObjectsEventArgs e)
		{
			if (!e.IsUndo)
			{
				return;
			}
			bool storyInserted = false;
			foreach (BaseObject obj in e.Objects)
			{
				BFoilAEC foil = obj as BFoilAEC;
				BStory story = obj as BStory;
				if ((story != null && story == this) || (foil != null && foil.Story == this))
				{
					storyInserted = true;
					break;
				}
			}
			if (storyInserted)
			{
				BEnvironment environment = AECManager.GetEnvironment(Document);
				if (environment != null && environment.Terrain.TerrainObject != null)
				{
					environment.Terrain.TerrainObject.Rebuild(false);
				}
			}
		}

		/// <summary>
		/// Handles document events about this storey only. Removal takes its layers out of the
		/// document without undo entries but keeps them in the layer list; a restore or undo insert
		/// marks them for FinalizeInsert to put back.
		/// </summary>
		protected override void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs)
		{
			base.OnDocumentBaseObjectModified(sender, eventArgs);
			if (eventArgs == null || eventArgs.Sender != this)
			{
				return;
			}
			switch (eventArgs.Description)
			{
				case BaseObjectEventDescription.Removed:
				case BaseObjectEventDescription.Cut:
				case BaseObjectEventDescription.ObjectDocRemoved: // the document's removal of the storey
				case BaseObjectEventDescription.ObjectUndoRemoved: // and its undo removal
				{
					this.RemoveAllFoils(Document.UndoMode.IgnoreUndo);
					break;
				}
				case BaseObjectEventDescription.Restored:
				case BaseObjectEventDescription.ObjectUndoInserted: // the document's undo insert of the storey
				{
					this.reinsertFoils = true;
					break;
				}
				case BaseObjectEventDescription.ObjectUndoChanged: // Undo puts its copy in its place: the copy's properties are applied again
				{
					this.UpdateModified(new BaseObjectEventArgs(this, BaseObjectEventDescription.PropertiesApplyingData, eventArgs.Data));
					break;
				}
			}
		}

		/// <summary>
		/// The undo copy keeps the GUID so it can stand in for this storey; Clone gives its copy a
		/// new GUID.
		/// </summary>
		public override object CloneUndo()
		{
			return new BStory(this);
		}

		public override object Clone()
		{
			return new BStory(this) { objectGuid = Guid.NewGuid() };
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return null;
			}
			IList pages = this.AddDialogPages(args);
			args.PageDialog.DataEventHandling = PageEventHandlingType.Custom;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.Custom;
			return pages;
		}

		/// <summary>
		/// After the base insert, layers removed with the storey are re-inserted if flagged, then
		/// the automatic ceiling is rebuilt and the storey is registered with AECManager.
		/// </summary>
		public override void FinalizeInsert(bool sendEvents)
		{
			base.FinalizeInsert(sendEvents);
			if (this.reinsertFoils)
			{
				this.InsertAllFoils();
			}
			this.reinsertFoils = false;
			this.UpdateCeiling();
			AECManager.AddStory(this);
		}
	}
}
