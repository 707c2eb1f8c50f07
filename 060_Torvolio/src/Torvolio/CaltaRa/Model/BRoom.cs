using System;
using System.Runtime.Serialization;
using System.Text;
using System.Collections;
using System.Collections.Generic;

using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using static Torvolio.CyMath.Util;

using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

using Torvolio.CyVisu.Public;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.InternalCladding;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Describes a room.
	/// </summary>
	[Serializable]
	[ClassVersion(2)]
	public class BRoom : AECModelNode, IVolumeProvider, IAreaProvider, ILengthProvider, IChildTextProvider
	{
		/// <summary>
		/// Type of polygon layer.
		/// </summary>
		public enum AreaPolyType
		{
			/// <summary>
			/// Floor.
			/// </summary>
			Floor,

			/// <summary>
			/// Lower area for <see cref="AreaType.Din277NetAreaLower"/>.
			/// </summary>
			Din277NetAreaLower,

			/// <summary>
			/// Upper area for <see cref="AreaType.Din277NetAreaUpper"/>
			/// </summary>
			Din277NetAreaUpper,

			/// <summary>
			/// Area above 50 cm for <see cref="AreaType.WoFlVArea"/>.
			/// </summary>
			WoFlVArea50,

			/// <summary>
			/// Area above 100 cm for <see cref="AreaType.WoFlVArea"/>.
			/// </summary>
			WoFlVArea100
		};

		/// <summary>
		/// Type of area to calculate.
		/// </summary>
		public enum AreaType
		{
			/// <summary>
			/// Room area.
			/// </summary>
			FloorArea,

			/// <summary>
			/// DIN277 net area below inside of ceiling cladding.
			/// </summary>
			Din277NetAreaLower,

			/// <summary>
			/// DIN277 net area above inside ceiling cladding.
			/// </summary>
			Din277NetAreaUpper,

			/// <summary>
			/// DIN277 net area total.
			/// </summary>
			Din277NetAreaSum,

			/// <summary>
			/// WoFlV area (ZI).
			/// </summary>
			WoFlVArea,

			/// <summary>
			/// Polygons from room's volume solid representing wall contour.
			/// </summary>
			VolumeSolidWallArea,

			/// <summary>
			/// Polygons from room's volume solid representing ceiling contour.
			/// </summary>
			VolumeSolidCeilingArea,

			/// <summary>
			/// Polygons from room's volume solid representing roof contour.
			/// </summary>
			VolumeSolidRoofArea,

			/// <summary>
			/// Polygons from room's volume solid representing jamb wall contour.
			/// </summary>
			VolumeSolidJambWallArea,
			// The callers name these; each has its own value.
			Floor, Total, Ceiling, Walls, UsedSpace, BetweenFloors, WoRoofs, Net,
			// named by the room book (021 RoomInfo, RoomBookDIN277Report)
			Usable, Din277, WoFlV,
		};

		/// <summary>
		/// Type of element for calculating room volumes.
		/// </summary>
		public enum VolumeType
		{
			/// <summary>
			/// Volume of room contour.
			/// </summary>
			ContourVolume,

			/// <summary>
			/// DIN277 net volume below inside of ceiling cladding.
			/// </summary>
			Din277NetVolume,
			// The callers name these; each has its own value.
			Total, UsedSpace,
			// named by the room book (021 RoomInfo)
			Contour, Din277,
		};

		private readonly Poly2 contourPoly; //the contour of the room
		private BaseFloor floorSlab; //room is referenced by this floor slab
		private BaseInternalCladding ceilingCladding; //room has this ceiling cladding
		private Solid volumeSolid; //the volume of the room
		private readonly int roomNumber; //the number of the room

		/// <summary>
		/// Minimum number of stair steps for a stair to be subtracted when using WoFlV measuring method.
		/// </summary>
		private const int MinStairSteps = 3;

		private readonly Guid floorGuid;
		private bool isDisposed;

		private const double DefaultRoomHeight = 10;
		private const double MinNicheOpeningHeight = 1;

		private const double MinNicheDepth = 0.13;
		private const double DefaultSplitHeight = 1.5;

		private const double MinObstacleArea = 0.1;
		private const double MinObstacleHeight = 1.5;
		private const double WoFlVLowerHeight = 1;
		private const double WoFlVUpperHeight = 2;

		/// <summary>
		/// The Din277 split height.
		/// </summary>
		public static double SplitHeightDIN277 = ReadSplitHeight ();

		internal static TextProperties DefaultTextProperties = CreateTextProperties ();

		/// <summary>
		/// Creates an instance of <see cref="BRoom"/>.
		/// </summary>
		/// <param name="doc">Document in which to add the room.</param>
		/// <param name="parentNode">The parent node.</param>
		/// <param name="poly">Contour of the room.</param>
		/// <param name="segments">Wall segments of the room if known.</param>
		/// <exception cref="BaseArgumentNullException">Thrown if the paramater 'doc' or parameter 'poly' is null.</exception>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public BRoom (Document doc, IAECModelNode parentNode, Poly2 poly, WallSegmentList segments)
			: base (doc, parentNode)
		{
			ObjectVersion = 2;

			BStory story = parentNode as BStory;
			if (story == null)
			{
				throw new BaseArgumentException ("Parameter 'parentNode' is not of type 'BStory'.");
			}

			RoomProperties props = (RoomProperties) Application.BaseProps.FindBaseProperties (typeof (BRoom), 0,
				typeof (RoomProperties));
			if (props == null)
			{
				props = new RoomProperties ();
				props.ReadDefaults (new CyDialogDefaultsEventArgs (props, false));
			}
			// Each room gets clones of the stored properties, so changing one room does not change
			// the shared defaults.
			objectProps.Add (props.Clone () as RoomProperties);

			RoomLabelProperties labelProps = (RoomLabelProperties) Application.BaseProps.FindBaseProperties (
				typeof (BRoom), 0, typeof (RoomLabelProperties));
			if (labelProps == null)
			{
				labelProps = new RoomLabelProperties ();
				labelProps.ReadDefaults (new CyDialogDefaultsEventArgs (labelProps, false));
			}
			objectProps.Add (labelProps.Clone () as RoomLabelProperties);

			RoomAreaProperties areaProps = (RoomAreaProperties) Application.BaseProps.FindBaseProperties (
				typeof (BRoom), 0, typeof (RoomAreaProperties));
			if (areaProps == null)
			{
				areaProps = new RoomAreaProperties ();
				areaProps.ReadDefaults (new CyDialogDefaultsEventArgs (areaProps, false));
			}
			objectProps.Add (areaProps.Clone () as RoomAreaProperties);

			if (segments != null)
			{
				AssignWallSegments (segments);
			}

			// This sets the winding on the caller's polygon before it is copied.
			poly.Winding = WindingRule.Clockwise;
			contourPoly = new Poly2 (poly);
			// Each new room takes the next number from its story, and the default name is built
			// from that number.
			roomNumber = story.NextRoomNumber ();

			Props.ObjectName = CreateDefaultName ();

			CreateVolumeSolid ();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">The source object.</param>
		public BRoom (BRoom source)
			: base (source)
		{
			floorSlab = source.floorSlab;
			ceilingCladding = source.ceilingCladding;
			contourPoly = (Poly2) source.contourPoly.Clone ();
			volumeSolid = (Solid) source.volumeSolid.Clone ();
			roomNumber = source.roomNumber;
		}

		/// <summary>
		/// Initializes a instance of the class <see cref="BRoom"/> using deserialization.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		protected BRoom (SerializationInfo info, StreamingContext context)
			: base (info, context)
		{
			floorGuid = (Guid) info.GetValue ("Floor", typeof (Guid));
			contourPoly = (Poly2) info.GetValue ("Contour", typeof (Poly2));
			ceilingCladding = null;

			// Version 0 data has no room number, so such rooms get 0.
			if (ObjectVersion >= 1)
			{
				roomNumber = (int) info.GetValue ("Number", typeof (int));
			}
			else
			{
				roomNumber = 0;
			}
		}

		/// <summary>
		/// Disposes all internal managed or unmanaged resources.
		/// </summary>
		/// <param name="disposing">Flag to signal whether if disposing of managed, or finalizing unmanaged, resources.</param>
		protected override void Dispose (bool disposing)
		{
			try
			{
				if (!isDisposed)
				{
					if (disposing)
					{
						if (volumeSolid != null)
						{
							volumeSolid.Dispose ();
						}
					}
					isDisposed = true;
				}
			}
			finally
			{
				base.Dispose (disposing);
			}
		}

		/// <summary>
		/// Moves the element by a certain vector.
		/// </summary>
		/// <param name="translation">The translation vector.</param>
		/// <param name="createUndoEntry">Whether if to create undo entry.</param>
		/// <exception cref="BaseArgumentNullException">Thrown if parameter 'translation' is null.</exception>
		/// <exception cref="BaseException">Thrown if any base exception occurs.</exception>
		public override void Move (Vector3 translation, bool createUndoEntry)
		{
			base.Move (translation, createUndoEntry);

			contourPoly.Translate (translation.x, translation.y);
		}

		/// <summary>
		/// Gets whether if the instance can be modified in a certain way.
		/// </summary>
		/// <param name="modification">The type of modification.</param>
		/// <returns>True if the instance can be modified in said way.</returns>
		public override bool IsMutableBy (Modifications modification)
		{
			if (FlagSet.AnyFlagsSet (modification, Modifications.ObjCenterLine))
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Gets a type that can select the instance in editors.
		/// </summary>
		/// <returns>A type.</returns>
		public override Type GetSelectableType ()
		{
			return typeof (BaseFloor);
		}

		/// <summary>
		/// Inserts the 2D representation into 2D views.
		/// </summary>
		/// <param name="viewMan">The view manager to insert the instance into.</param>
		public override void Insert2DRep (ViewMan2D viewMan)
		{
		}

		/// <summary>
		/// Inserts the 3D representation into 3D views.
		/// </summary>
		/// <param name="viewMan">The view manager to insert the instance into.</param>
		public override void Insert3DRep (ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// Gets the polygon of the instance which should be used for display (in console etc.).
		/// </summary>
		/// <param name="viewMan">View manager to consider.</param>
		/// <returns>Polygon.</returns>
		public override Poly2 GetPoly2D (ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return contourPoly;
			}

			if (viewMan is ViewManTopView)
			{
				return contourPoly;
			}

			return base.GetPoly2D (viewMan);
		}

		/// <summary>
		/// Creates a copy of this instance.
		/// </summary>
		/// <returns>A copy of this instance.</returns>
		/// <exception cref="BaseArgumentException">Thrown if class could not be cloned, cause it does implement it's copy constructor.</exception>
		/// <remarks>When calling this method it is also recommended to set values to <see cref="BaseObject.BaseObjectList"/> and <see cref="BaseObject.FellowObjects"/>.</remarks>
		public override object Clone ()
		{
			BRoom result = new BRoom (this);
			// A clone gets a new identity, while CloneUndo keeps the guid so that undo can match
			// the copy to this object.
			result.objectGuid = Guid.NewGuid ();
			return result;
		}

		/// <summary>
		/// Creates a copy of this instance.
		/// </summary>
		/// <returns>A copy of this instance.</returns>
		/// <exception cref="BaseArgumentException">Thrown if class could not be cloned, cause it does implement it's copy constructor.</exception>
		public override object CloneUndo ()
		{
			BRoom result = new BRoom (this);
			return result;
		}

		/// <summary>
		/// The method is called from the document after the object graph has been deserialized.
		/// It is the main mechanism to restore references between objects.
		/// </summary>
		public override void OnReconstructReferences ()
		{
			base.OnReconstructReferences ();

			if (floorGuid == Guid.Empty)
			{
				floorSlab = null;
			}
			else
			{
				floorSlab = objectDocument.FindBaseObjectByGuid (floorGuid) as BaseFloor;
			}

			// The floor slab is added as a fellow only when the list exists and is empty, so
			// fellows loaded from the file are kept.
			if (fellowObjects != null && fellowObjects.Count == 0)
			{
				if (floorSlab != null)
				{
					fellowObjects.Add (floorSlab);
				}
			}

			// The volume solid is not serialized. It is rebuilt after references are restored,
			// because Level needs the floor slab.
			CreateVolumeSolid ();
		}

		/// <summary>
		/// The method is called from the document after the object graph has been deserialized.
		/// It is the main mechanism to restore references between object. When all reference have been restored.
		/// </summary>
		public override void OnDeserializationFinished ()
		{
			base.OnDeserializationFinished ();

			// Older files have no room text. Once the whole document is loaded, one is created and
			// the handler unsubscribes itself.
			if (ObjectVersion < 2)
			{
				Application.DocManager.DocumentDeserialized += OnDocumentDeserialized;
			}
		}

		/// <summary>
		/// Gets a localized typename.
		/// </summary>
		/// <param name="nameCase">The case the name must be in.</param>
		/// <returns>Localized string.</returns>
		public override string GetTypeName (TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
					return ResourceHelper.GetString ("strRoomSingular");
				case TypeNameCase.Plural:
					return ResourceHelper.GetString ("strRoomPlural");
				case TypeNameCase.Genitive:
					return ResourceHelper.GetString ("strRoomGenitive");
			}
			return base.GetTypeName (nameCase);
		}

		/// <summary>
		/// Invoked when a new dialog manager for the instance is built.
		/// </summary>
		/// <param name="args">Arguments.</param>
		/// <returns>A list of dialog pages to insert.</returns>
		public override IList PreparePageDialog (CyDialogPageArgs args)
		{
			if (args == null)
			{
				return null;
			}

			args.PageDialog.Text = Props.ObjectName;
			IList result = AddDialogPages (args);

			args.PageDialog.DataEventHandling = PageEventHandlingType.Validate;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.Validate;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.Validate;

			return result;
		}

		/// <summary>
		/// Gets a title for the dialog.
		/// </summary>
		/// <remarks>Instead of returning the typename alone, <see cref="DialogTitle"/> should normally be
		/// defined as name of your instance followed by an extension like 'Settings' or 'Properties'.</remarks>
		public override string DialogTitle
		{
			get
			{
				return Props.ObjectName;
			}
		}

		/// <summary>
		/// Invoked when some aspects of a document have been undone or redone.
		/// </summary>
		/// <param name="sender">Event sender.</param>
		/// <param name="undoRedoData">Argument corresponding to the PIChangeKind of undo/redo.</param>
		protected override void OnDocumentUndoRedo (Document sender, UndoRedoData undoRedoData)
		{
			base.OnDocumentUndoRedo (sender, undoRedoData);

			if (undoRedoData == null || undoRedoData.UndoRedoEntry == null
				|| undoRedoData.UndoRedoEntry.TheType != UndoManager.UndoType.Changed)
			{
				return;
			}

			// When this room was itself part of the undone edit, its own restored state is used.
			// Otherwise a reference to a floor slab that the undo replaced is redirected to its
			// clone, matched by the position of each pair in the two stacks.
			if (undoRedoData.UndoRedoEntry.ObjStack.Contains (this))
			{
				return;
			}

			IEnumerator original = undoRedoData.UndoRedoEntry.ObjStack.GetEnumerator ();
			IEnumerator cloned = undoRedoData.UndoRedoEntry.ClonedObjStack.GetEnumerator ();
			while (original.MoveNext () && cloned.MoveNext ())
			{
				BaseFloor oFloor = original.Current as BaseFloor;
				BaseFloor cFloor = cloned.Current as BaseFloor;
				if (oFloor != null && cFloor != null)
				{
					if (floorSlab == oFloor)
					{
						floorSlab = cFloor;
					}
				}
			}
		}

		/// <summary>
		/// Undo and redo of a room change put the room's copy in its place: before this room leaves the
		/// document, the story's room list and the objects referring to it (its text, its floor slab) are
		/// handed to the copy.
		/// </summary>
		protected override void OnDocumentBaseObjectModified (Document sender, BaseObjectEventArgs eventArgs)
		{
			base.OnDocumentBaseObjectModified (sender, eventArgs);
			BRoom copy = eventArgs.Data as BRoom;
			if (eventArgs.Sender != this || eventArgs.Description != BaseObjectEventDescription.ObjectUndoChanged || copy == null)
			{
				return;
			}
			int index = Story.Rooms.IndexOf (this);
			if (index >= 0)
			{
				Story.Rooms[index] = copy;
			}
			foreach (BaseObject referencing in new BaseObjectCollList (ReferencingObjects))
			{
				referencing.ExChangeReference (this, copy);
			}
		}

		/// <summary>
		/// Gets the absolute level of the room.
		/// </summary>
		public override double Level
		{
			get
			{
				BStory story = parent as BStory;
				if (story == null)
				{
					Logging.Log (this, "Level", "A room has no parent story!", LoggingType.Fatal);
					return 0;
				}

				double fLevel = 0;
				var foil = objectFoil as BFoilAEC;
				FoilAECProperties fProps = (foil != null) ?  foil.Props : null;
				if (fProps != null)
				{
					fLevel = fProps.Level;
				}

				// The slab is searched for lazily when it is not yet known, so Level may set
				// floorSlab and the fellow list as a side effect.
				if (floorSlab == null)
				{
					FindFloor ();
				}

				if (floorSlab != null)
				{
					// The room level sits on top of the slab: story level, plus foil level, plus
					// slab thickness.
					return story.Level + fLevel + floorSlab.FloorProps.Thickness;
				}
				return story.Level + fLevel;
			}
		}

		/// <summary>
		/// Fires a changed event.
		/// </summary>
		/// <param name="reactive">true if the event is a reaction to a change in another instance.</param>
		public void FireChangedEvent (bool reactive)
		{
			FireBaseObjectModifiedEvent (BaseObjectEventDescription.None, null, reactive);
		}

		/// <summary>
		/// Returns a list of connected walls.
		/// </summary>
		/// <returns>List of connected walls.</returns>
		public BaseObjectCollList GetWalls ()
		{
			WallSegmentList segments = GetWallSegments ();
			if (segments == null)
			{
				return null;
			}

			BaseObjectCollList result = new BaseObjectCollList ();
			foreach (WallSegment segment in segments)
			{
				if (result.IndexOf (segment.WallSide.Owner) < 0)
				{
					result.Add (segment.WallSide.Owner);
				}
			}
			return result;
		}

		/// <summary>
		/// Returns all wall segments of the room.
		/// </summary>
		public WallSegmentList GetWallSegments ()
		{
			return GetWallSegments (null);
		}

		/// <summary>
		/// Returns all wall segments of the room.
		/// </summary>
		/// <param name="foil">The desired foil or null.</param>
		public WallSegmentList GetWallSegments (BFoil foil)
		{
			WallSegmentList result = new WallSegmentList ();
			if (foil == null)
			{
				BStory story = Story;
				if (story == null)
				{
					return null;
				}

				foreach (BaseObject obj in story.Foils.BaseObjectList)
				{
					BFoil fo = (BFoil) obj;
					CollectWallSegments (fo, result);
				}
			}
			else
			{
				CollectWallSegments (foil, result);
			}
			return result;
		}

		/// <summary>
		/// Gets the absolute level of the room's foil.
		/// </summary>
		public double GetFoilLevel ()
		{
			BStory story = parent as BStory;
			if (story == null)
			{
				Logging.Log (this, "Level", "A room has no parent story!", LoggingType.Fatal);
				return 0;
			}

			double fLevel = 0;
			var foil = objectFoil as BFoilAEC;
			FoilAECProperties fProps = (foil != null) ?  foil.Props : null;
			if (fProps != null)
			{
				fLevel = fProps.Level;
			}
			return story.Level + fLevel;
		}

		/// <summary>
		/// Gets a segment for this room.
		/// </summary>
		/// <returns>A wall segment or null.</returns>
		public WallSegment GetOneSegment ()
		{
			// get intersectable walls
			var bObjects = Story.CollectIntersectableWalls (this);
			if (bObjects != null)
			{
				// go through walls
				foreach (BaseObject obj in bObjects)
				{
					BaseWall wall = (BaseWall) obj;
					// Walls with no length, no height or zero-length center lines give no usable
					// normal, so they are skipped.
					if (wall.Length.NearZero () || wall.Props.Height <= 0 || wall.CenterLine.p1.GetDistanceTo (wall.CenterLine.p2).NearZero ())
					{
						continue;
					}
					// Walls on other foils are used only when neither foil ignores other foils.
					if ((Foil == null) || (Foil == wall.Foil) || (!Foil.IgnoreOtherFoils && !wall.Foil.IgnoreOtherFoils))
					{
						// go through both wall sides
						for (int sideIndex = 0; sideIndex < 4; sideIndex += 2)
						{
							foreach (WallSegment seg in wall.WallSides[sideIndex].Segments)
							{
								Vector2 normal = seg.p2.SubtractNormalized (seg.p1).PerpendicularedRight ();
								// A point 0.01 to the right of the segment's midpoint tells which
								// side of the segment faces the room.
								Vector2 p = seg.p1.MidPoint (seg.p2).AddedToPoint (0.01, normal);

								if (contourPoly.IsPointInside (p, false, false))
								{
									return seg;
								}
							}
						}
					}
				}
			}

			// no segment found
			return null;
		}

		/// <summary>
		/// Creates a contour for the room.
		/// </summary>
		/// <returns>The polygon or null.</returns>
		public Poly2 CreateContour (bool shrinkByWallPaneling, bool addOpeningNiches, WallSegmentList segments)
		{
			if ((contourPoly == null) || (contourPoly.PointCount < 3))
			{
				return null;
			}

			WallSegmentList newSegments = GetWallSegments ();
			if (newSegments == null || newSegments.Count < 1)
			{
				// expensive construction from segments
				newSegments = segments;
			}

			// The segments are trusted only when there is one per contour point. Otherwise the
			// room is rebuilt from one wall segment found inside it, and both the segments and the
			// stored contour are overwritten.
			if ((newSegments == null) || (newSegments.Count < 1) || (newSegments.Count != contourPoly.PointCount))
			{
				WallSegment oneSegment = GetOneSegment ();
				if (oneSegment != null)
				{
					WallSegmentList newSegmentList = new WallSegmentList ();
					Poly2 roomPoly = new Poly2 ();
					if (Story.RoomContourFormed (oneSegment, newSegmentList, roomPoly))
					{
						// overwrite segments
						AssignWallSegments (newSegmentList);
						newSegments = newSegmentList;

						// overwrite contour of this room
						contourPoly.CopyValuesFrom (roomPoly);
					}
				}
			}

			//if still not given build expensive from contour
			if ((newSegments == null) || (newSegments.Count < 1))
			{
				return (Poly2) contourPoly.Clone ();
			}

			Poly2 result = new Poly2 (contourPoly);
			result.Winding = WindingRule.Clockwise;

			// insert segments into contour
			Line2 line = new Line2 ();
			for (int n = 0; n < result.EdgeCount; n++)
			{
				result.GetEdge (n, line);
				foreach (WallSegment segment in newSegments)
				{
					// Each contour point gets the segment that matches its edge as a tag.
					// Shrinking and niche building read these tags, and edges without a tag are
					// left where they are.
					if (segment.NearEqual (line, true))
					{
						result.Points[n].Tag = segment;
						break;
					}
				}
			}

			// shrink internal by wall paneling thickness which is unknown
			if (shrinkByWallPaneling)
			{
				double[] dists = new double[result.EdgeCount];
				for (int n = 0; n < result.EdgeCount; n++)
				{
					WallSegment segment = result.Points[n].Tag as WallSegment;
					if (segment != null)
					{
						// A negative distance moves the edge inward by the paneling thickness, so
						// the area is taken inside the paneling.
						dists[n] = -segment.PanelingThickness;
					}
					else
					{
						dists[n] = 0;
					}
				}

				// Moving edges may rebuild the points, so the tags are saved and put back
				// afterwards.
				object[] tags = result.Points.BackupTags ();
				result.MoveEdgesParallelEx (dists);
				result.Points.RestoreTags (tags);
			}

			if (addOpeningNiches)
			{
				// prepare a polygon list including all openings for clipping
				Poly2List openingPolys = new Poly2List ();
				Poly2List openingPolys2 = new Poly2List ();
				for (int n = 0; n < result.EdgeCount; n++)
				{
					WallSegment wallSegment = result.Points[n].Tag as WallSegment;
					if (wallSegment == null)
					{
						continue;
					}

					BaseWall wall = wallSegment.WallSide.Owner;
					if (wall == null)
					{
						continue;
					}

					openingPolys2.Clear ();

					// iterate over openings of that wall
					foreach (BaseOpening openingObj in wall.Openings)
					{
						// Only openings at level zero reach the floor, so only these add to the
						// contour.
						if (!openingObj.Level.NearZero ())
						{
							continue;
						}
						if (!openingObj.IsInsideWallSegment (wallSegment))
						{
							continue;
						}

						Vector3 normal = wallSegment.WallSide.GetNormal ();
						if (normal == null)
						{
							continue;
						}

						bool direction = openingObj.RefNormal.NearEqual (normal);
						// Cut-outs count only from the side their reference normal faces.
						if ((openingObj is BaseCutOut) && !direction)
						{
							continue;
						}

						Poly3 nichePoly = openingObj.GetNichePolygon (direction, true, wallSegment.PanelingThickness);
						if (nichePoly == null || !nichePoly.IsValid)
						{
							continue;
						}
						nichePoly.Transform (openingObj.Transformation.Matrix);
						openingPolys2.Add (new Poly2 (nichePoly, AxisType.Z));
					}

					// someone might have more than one opening at a wall
					if (openingPolys2.Count > 0)
					{
						if (openingPolys2.Count > 1)
						{
							// Several openings on one wall may overlap, so they are merged before
							// they are added.
							openingPolys2 = Poly2Clipper.UnifyPolygons (openingPolys2);
						}
						openingPolys.AddRange (openingPolys2);
					}
				}

				if (openingPolys.Count > 0)
				{
					Poly2List newContour = Poly2Clipper.Clip (Poly2Clipper.OperationType.Union,
						new Poly2Ex (result), openingPolys);
					if (newContour != null)
					{
						newContour.RemoveInvalidPolygons ();
						// Only the first polygon of the union is kept. Other pieces are dropped.
						if (newContour.Count >= 1)
						{
							result.CopyValuesFrom (newContour[0]);
						}
					}
				}
			}

			result.RemoveDuplicates ();
			if (result.IsValid)
			{
				result.Winding = WindingRule.Clockwise;
			}
			return result;
		}

		/// <summary>
		/// Associates the given foil with the room.
		/// </summary>
		/// <param name="foil">The foil to associate.</param>
		/// <param name="adjustContourToOpenings">if true the contour of the slab is adjusted to cutouts.</param>
		/// <param name="segments">The segments or null.</param>
		internal void CreateFloor (BFoil foil, bool adjustContourToOpenings, WallSegmentList segments)
		{
			var baseProps = Application.BaseProps.FindBasePropertiesList (typeof (BaseFloor), 0);
			floorSlab = new BaseFloor (Document, foil, this, Contour, baseProps);

			if (adjustContourToOpenings)
			{
				floorSlab.AdjustContourToOpenings (false, segments);
			}

			UpdateFloorFellow ();
		}

		internal void CreateVolumeSolid ()
		{
			if (volumeSolid != null)
			{
				volumeSolid.Dispose ();
			}
			volumeSolid = new Solid ();

			double z = Level;
			double roomHeight = DefaultRoomHeight;
			if ((Story != null) && (Story.Height > 0))
			{
				roomHeight = Story.Height;
			}
			// The room is extruded from Level up by the story height, or by 10 when there is no
			// story or its height is not positive.
			volumeSolid.PolyBox (new Poly3 (contourPoly, z), new Poly3 (contourPoly, z + roomHeight), Solid.PolyBoxAutoFaceOrientation.CenterAndBottomPolyWinding, 0, 0, 0);
		}

		/// <summary>
		/// Tests whether if the room is clipped by a roof.
		/// </summary>
		/// <returns>True if so.</returns>
		public bool IsClippedByRoof ()
		{
			if (volumeSolid == null || !volumeSolid.IsComputable)
			{
				return false;
			}

			foreach (Poly3Ex face in volumeSolid.FacesPolys ())
			{
				Plane p = face.GetPolygonPlane ();
				// if you find a face with any normal but horizontal and vertical this is what we want
				if ((!p.Normal.z.NearZero ()) && !Math.Abs (p.Normal.z).NearEqual (1.0))
				{
					return true;
				}
			}

			// no clip found
			return false;
		}

		/// <summary>
		/// Tests whether if the room is within the roof footprint.
		/// </summary>
		/// <returns>True if so.</returns>
		public bool IsInsideRoof ()
		{
			Poly3List roofPolys = new Poly3List ();
			Line2List edges = new Line2List ();

			// loop through all roof polygons but not through dormers
			foreach (AECRoofElement roofElem in Document.FindBaseObjectsByType<AECRoofElement> (true, null, true))
			{
				if (roofElem is BaseDormer)
				{
					continue;
				}

				Poly3List p = roofElem.GetSurfaces (RoofStyleBaseProperties.RoofSurfaceFlags.All);
				// When any roof gives no surfaces, the room is treated as not inside the roof.
				if (p == null)
				{
					return false;
				}

				foreach (Poly3 poly in p)
				{
					roofPolys.Add (new Poly3 (poly));
					Poly2 p2 = new Poly2 (poly, AxisType.Z);
					edges.AddRange (p2.GetEdges ());
				}
			}

			Poly2 hull;
			try
			{
				// The hull spans the top-view outlines of all non-dormer roof surfaces. If
				// building the hull throws, the result is false.
				hull = Poly2.ConvexHull (edges);
			}
			catch
			{
				return false;
			}

			if (Floor == null)
			{
				return false;
			}

			return Floor.Contour.IsInside (hull, true, true);
		}

		/// <summary>
		/// Finds the type set text belonging to the room.
		/// </summary>
		/// <returns>The type set text or null.</returns>
		public BRoomText FindChildText ()
		{
			BFoil foil = objectFoil;
			if (foil == null)
			{
				return null;
			}

			for (int cnt = 0; cnt < foil.BaseObjectList.Count; cnt++)
			{
				BRoomText txt = foil.BaseObjectList[cnt] as BRoomText;
				if (txt != null)
				{
					if (txt.Parent == this)
					{
						return txt;
					}
				}
			}

			return null;
		}

		internal void CreateCladding ()
		{
			if (volumeSolid == null)
			{
				CreateVolumeSolid ();
			}

			// add cladding
			BaseInternalCladdingProperties celProps = (BaseInternalCladdingProperties) Application.BaseProps.FindBaseProperties (typeof (BaseInternalCladding), 0,
				typeof (BaseInternalCladdingProperties));
			if (celProps == null)
			{
				celProps = new BaseInternalCladdingProperties (true);
				if (!celProps.ReadDefaults (new CyDialogDefaultsEventArgs (celProps, false)))
				{
					StoryProperties storyProps = (Story != null) ? Story.Props : null;
					if (storyProps != null)
					{
						celProps.Thickness = storyProps.CladdingThicknessPreset;
					}
				}
			}
			if (celProps.Materials.Count == 0)
			{
				celProps.CreateDefaultMaterials ();
			}
			celProps.Materials.InstantiateVisuMaterials (true);

			// layer
			BaseLayoutProperties layoutProps = (BaseLayoutProperties) Application.BaseProps.FindBaseProperties (typeof (BaseInternalCladding), 0, typeof (BaseLayoutProperties));
			if (layoutProps == null)
			{
				layoutProps = new BaseLayoutProperties (typeof (BaseInternalCladding), 0, true);
				layoutProps.ReadDefaults (new CyDialogDefaultsEventArgs (layoutProps, false));
			}
			layoutProps.Materials.InstantiateVisuMaterials (true);
			// The layer layout is made to fit the cladding thickness, so both property sets agree.
			if (!layoutProps.Thickness.NearEqual (celProps.Thickness))
			{
				layoutProps.AdjustLayout (celProps.Thickness);
			}

			BasePropertiesCollList props = new BasePropertiesCollList ();
			props.Add (celProps);
			props.Add (layoutProps);

			// Cladding is built from the room's volume solid, so the solid is created first if it
			// is missing.
			ceilingCladding = new BaseInternalCladding (Document, Foil, this, props);
			Document.Insert (ceilingCladding, Foil);
		}

		internal void SetCladding (BaseInternalCladding cl)
		{
			ceilingCladding = cl;
		}

		internal void RemoveCladding ()
		{
			Document.Remove (ceilingCladding);
			ceilingCladding = null;
		}

		internal void TakeOverFrom (BRoom source)
		{
			if (source == null)
			{
				return;
			}

			// remove the text from the foil, copy the guid and insert the text in the (new) foil to give it a chance to access to the guid
			BRoomText txt = FindChildText ();
			if (txt != null)
			{
				txt.Parent = null;
			}

			// The source's guid is moved to this room and cleared on the source, so two rooms
			// never share one guid. The text is detached first and attached again afterwards, so
			// it sees the new guid.
			if (source.objectGuid != Guid.Empty)
			{
				objectGuid = source.objectGuid;
				source.objectGuid = Guid.Empty;
			}

			if (txt != null)
			{
				txt.Parent = this;
			}

			// copy properties
			Props.CopyValuesFrom (source.Props);
			LabelProps.CopyValuesFrom (source.LabelProps);
			AreaProps.CopyValuesFrom (source.AreaProps);

			FireChangedEvent (false);
		}

		/// <summary>
		/// Associates a list of wall-segments with this room.
		/// </summary>
		/// <param name="segments">The segment list to associate.</param>
		internal void AssignWallSegments (WallSegmentList segments)
		{
			if (segments == null)
			{
				throw new BaseArgumentNullException ("segmentList");
			}

			foreach (WallSegment segment in segments)
			{
				segment.Reference = this;
			}
		}

		/// <summary>
		/// Calculates the volume of a certain type.
		/// </summary>
		/// <param name="options">If no options are given then the geometrical volume, cutted by wall contours is returned.</param>
		/// <returns>The volume in [cu m].</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public double GetVolume (params object[] options)
		{
			VolumeType type = VolumeType.ContourVolume;
			if (options != null)
			{
				if (options.Length != 0)
				{
					if (options[0] != null)
					{
						if (options[0] is VolumeType)
						{
							type = (VolumeType) options[0];
						}
					}
				}
			}

			// The volume is always that of the extruded contour solid. The VolumeType read above
			// does not change the result.
			if (volumeSolid != null)
			{
				return volumeSolid.Volume ();
			}
			return 0;
		}

		/// <summary>
		/// Gets the detailed volume result.
		/// </summary>
		/// <param name="options">Parameter description is on <see cref="GetVolume (object[])"/>.</param>
		/// <returns>Volume result.</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public VolumeResult GetVolumeResult (params object[] options)
		{
			VolumeType type = VolumeType.ContourVolume;
			if (options != null)
			{
				if (options.Length != 0)
				{
					if (options[0] != null)
					{
						if (options[0] is VolumeType)
						{
							type = (VolumeType) options[0];
						}
					}
				}
			}

			if (volumeSolid != null)
			{
				return FormulaCreator.CreateVolumeResult (volumeSolid);
			}

			return null;
		}

		/// <summary>
		/// Calculates the area of a certain type based on postion, dimensions of openings, stairs etc.
		/// </summary>
		/// <param name="options">If no override options are given then a default option is used which is defined within room properties.</param>
		/// <returns>The area in [sqm].</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public double GetArea (params object[] options)
		{
			AreaType type = AreaType.FloorArea;
			if (options != null)
			{
				if (options.Length != 0)
				{
					if (options[0] != null)
					{
						if (options[0] is AreaType)
						{
							type = (AreaType) options[0];
						}
					}
				}
			}

			// create triangles
			Poly3ExList triangles = GetAreaPolygons (type);
			if ((triangles == null) || (triangles.Count == 0))
			{
				return 0;
			}

			AreaResult ar;
			// Only WoFlV applies the room's contribution factor, on top of the 0.5 and 1.0 factors
			// tagged on the faces.
			if (type == AreaType.WoFlVArea || type == AreaType.WoFlV || type == AreaType.UsedSpace)
			{
				ar = new AreaResult (triangles, false, AreaProps.ContributionFactor);
			}
			else
			{
				ar = new AreaResult (triangles, false);
			}
			return ar.Area;
		}

		/// <summary>
		/// Gets the detailed area result.
		/// </summary>
		/// <param name="options">Parameter description is on <see cref="GetArea (object[])"/>.</param>
		/// <returns>Area result.</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public AreaResult GetAreaResult (params object[] options)
		{
			AreaType type = AreaType.FloorArea;
			if (options != null)
			{
				if (options.Length != 0)
				{
					if (options[0] != null)
					{
						if (options[0] is AreaType)
						{
							type = (AreaType) options[0];
						}
					}
				}
			}

			// create triangles
			Poly3ExList triangles = GetAreaPolygons (type);
			if ((triangles == null) || (triangles.Count == 0))
			{
				return null;
			}

			return FormulaCreator.CreateAreaResult (triangles);
		}

		/// <summary>
		/// Gets the length of unit length (base length unless instance is subject to other unit lengths).
		/// </summary>
		/// <param name="options">If no options are given then the geometrical length of rooms outline is returned.</param>
		/// <returns>The length.</returns>
		/// <exception cref="BaseException">Thrown if any base exception occurs.</exception>
		public double GetLength (params object[] options)
		{
			return contourPoly.Length;
		}

		/// <summary>
		/// Gets the detailed length result.
		/// </summary>
		/// <param name="options">If no options are given then the geometrical length of rooms outline is returned.</param>
		/// <returns>LengthResult.</returns>
		/// <exception cref="BaseException">Throws if a base exception occurs.</exception>
		public LengthResult GetLengthResult (params object[] options)
		{
			return FormulaCreator.CreateLengthResult (new Poly3 (contourPoly, base.Transformation.Matrix.Origin.z));
		}

		/// <summary>
		/// Retrieves the position of the indexed text.
		/// </summary>
		/// <param name="childTextIndex">The index of the child text.</param>
		/// <returns>Position.</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public Vector3 GetAutoPosition (int childTextIndex)
		{
			return new Vector3 (contourPoly.GetCentroid ());
		}

		/// <summary>
		/// Retrieves the string of the indexed text.
		/// </summary>
		/// <param name="childTextIndex">The index of the child text.</param>
		/// <returns>String.</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public string GetAutoText (int childTextIndex)
		{
			return CreateLabelText ();
		}

		/// <summary>
		/// Retrieves the angle of the indexed text.
		/// </summary>
		/// <param name="childTextIndex">The index of the child text.</param>
		/// <returns>Angle.</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public double GetAutoAngle (int childTextIndex)
		{
			return 0;
		}

		/// <summary>
		/// Retrieves the horizontal automatic align of the indexed text.
		/// </summary>
		/// <param name="childTextIndex">The index of the child text.</param>
		/// <returns>Alignment.</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public HAlignment GetAutoHAlign (int childTextIndex)
		{
			return HAlignment.Center;
		}

		/// <summary>
		/// Retrieves the vertical automatic align of the indexed text.
		/// </summary>
		/// <param name="childTextIndex">The index of the child text.</param>
		/// <returns>Alignment.</returns>
		/// <exception cref="BaseException">Thrown if a base exception occurs.</exception>
		public VAlignment GetAutoVAlign (int childTextIndex)
		{
			return VAlignment.Center;
		}

		/// <summary>
		/// Gets the contour of the the room in world coordinates at foil level 0.
		/// </summary>
		public Poly2 Contour
		{
			get
			{
				return contourPoly;
			}
		}

		/// <summary>
		/// Gets the story the room belongs to.
		/// </summary>
		public BStory Story
		{
			get
			{
				return parent as BStory;
			}
		}

		/// <summary>
		/// Gets the topmost containing object of type Building.
		/// </summary>
		public BBuilding Building
		{
			get
			{
				BStory story = Story;
				if (story != null)
				{
					return story.Building;
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the properties.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strCommonProps", AssignablePropertyType.CommonProps)]
		public RoomProperties Props
		{
			get
			{
				return objectProps.GetTypedObject (typeof (RoomProperties)) as RoomProperties;
			}
		}

		/// <summary>
		/// Gets the label properties.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strLabelProps", AssignablePropertyType.OtherProp)]
		public RoomLabelProperties LabelProps
		{
			get
			{
				return objectProps.GetTypedObject (typeof (RoomLabelProperties)) as RoomLabelProperties;
			}
		}

		/// <summary>
		/// Gets the area properties.
		/// </summary>
		[AssignableProperty (typeof (ResourceHelper), "strAreaProps", AssignablePropertyType.OtherProp)]
		public RoomAreaProperties AreaProps
		{
			get
			{
				return objectProps.GetTypedObject (typeof (RoomAreaProperties)) as RoomAreaProperties;
			}
		}

		/// <summary>
		/// Gets the base floor representing the room or null.
		/// </summary>
		public BaseFloor Floor
		{
			get
			{
				return floorSlab;
			}
		}

		/// <summary>
		/// Gets the solid representing the volume of the room.
		/// </summary>
		public Solid VolumeSolid
		{
			get
			{
				return volumeSolid;
			}
		}

		/// <summary>
		/// Gets the ceiling cladding of this room or null.
		/// </summary>
		public BaseInternalCladding Cladding
		{
			get
			{
				return ceilingCladding;
			}
		}

		/// <summary>
		/// Gets the number of the room.
		/// </summary>
		public int Number
		{
			get
			{
				return roomNumber;
			}
		}

		/// <summary>
		/// Populates a <see cref="SerializationInfo"/> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		public override void GetObjectData (SerializationInfo info, StreamingContext context)
		{
			// The version is set before the base call, so the stored data is always written as
			// version 2.
			ObjectVersion = 2;
			base.GetObjectData (info, context);
			// The floor slab is stored by guid and resolved again in OnReconstructReferences.
			// Guid.Empty stands for no slab.
			info.AddValue ("Floor", (floorSlab != null) ? floorSlab.ObjectGuid : Guid.Empty);
			info.AddValue ("Contour", contourPoly);
			info.AddValue ("Number", roomNumber);
		}

		private void OnDocumentDeserialized (DocumentEventArgs e)
		{
			if (ObjectVersion < 2 && FindChildText () == null)
			{
				new BRoomText (objectDocument, this, Application.ActiveView, DefaultTextProperties);
			}
			Application.DocManager.DocumentDeserialized -= OnDocumentDeserialized;
		}

		private string CreateDefaultName ()
		{
			string result = $"{ResourceHelper.GetString ("strRoomSingular")} {roomNumber}";
			return result;
		}

		private void FindFloor ()
		{
			BStory story = parent as BStory;
			if (story == null)
			{
				return;
			}

			foreach (BaseObject b in story.Foils.BaseObjectList)
			{
				BFoil f = (BFoil) b;
				foreach (BaseObject bg in f.BaseObjectList)
				{
					BaseFloor floor = bg as BaseFloor;
					if (floor != null)
					{
						if (floor.Room == this)
						{
							floorSlab = floor;
							UpdateFloorFellow ();
							return;
						}
					}
				}
			}
		}

		private void UpdateFloorFellow ()
		{
			if (floorSlab == null)
			{
				return;
			}

			if (fellowObjects == null)
			{
				fellowObjects = new CyDialogFellowObjectList (this, 2);
			}
			else
			{
				// Only one floor slab fellow is kept. The old one is removed before the current
				// slab is added.
				fellowObjects.RemoveByType (typeof (BaseFloor));
			}
			fellowObjects.Add (floorSlab);
		}

		internal void SetTextFellow (BRoomText txt)
		{
			if (fellowObjects == null)
			{
				fellowObjects = new CyDialogFellowObjectList (this, 2);
			}
			else
			{
				// Only one text fellow is kept. A null text only removes the old one.
				fellowObjects.RemoveByType (typeof (BRoomText));
			}

			if (txt != null)
			{
				fellowObjects.Add (txt);
			}
		}

		internal void RemoveTextFellow (BRoomText txt)
		{
			if (fellowObjects != null && txt != null)
			{
				fellowObjects.Remove (txt);
			}
		}

		private void CollectWallSegments (BFoil fo, WallSegmentList segments)
		{
			if (fo == null || segments == null)
			{
				return;
			}

			foreach (BaseObject obj in fo.BaseObjectList)
			{
				BaseObject ao = (BaseObject) obj;
				if (ao is BaseWall)
				{
					BaseWall wall = ao as BaseWall;
					for (int wallSideId = 0; wallSideId < 4; wallSideId++)
					{
						foreach (WallSegment segment in wall.WallSides[wallSideId].Segments)
						{
							// Segments are matched by guid rather than by reference, so segments
							// tagged by the room that TakeOverFrom replaced still match.
							if ((segment.Reference != null) && (segment.Reference.ObjectGuid == ObjectGuid))
							{
								segments.Add (segment);
							}
						}
					}
				}
			}
		}

		private string CreateLabelText ()
		{
			RoomProperties roomProps = Props;
			RoomLabelProperties roomLabelProps = LabelProps;
			if ((roomProps == null) || (roomLabelProps == null))
			{
				return "<internal error>";
			}

			StringBuilder result = new StringBuilder ();

			// The enum order sets the line order of the label. Index n is also the index used for
			// the prefix, so the order of the flags and the prefixes must stay the same.
			var values = Enum.GetValues (typeof (RoomLabelProperties.RoomLabelFlags));
			for (int n = 0; n < values.Length; n++)
			{
				RoomLabelProperties.RoomLabelFlags block =
					(RoomLabelProperties.RoomLabelFlags) values.GetValue (n);
				// AllFlagsSet is used so that a flag value made of several bits is shown only when
				// all of its bits are selected.
				if (FlagSet.AllFlagsSet (roomLabelProps.RoomLabels, block))
				{
					if (result.Length > 0)
					{
						result.Append (Environment.NewLine);
					}
					result.Append (roomLabelProps.GetLabelPrefix (n));
					switch (block)
					{
						case RoomLabelProperties.RoomLabelFlags.Name:
							string name = roomProps.ObjectName;
							if (string.IsNullOrEmpty (name))
							{
								// An empty name is replaced by the default name and saved into the
								// properties, so building the label can change the room.
								name = CreateDefaultName ();
								roomProps.ObjectName = name;
							}
							result.Append (name);
							break;

						case RoomLabelProperties.RoomLabelFlags.Apartment:
							if (Props.Apartment == null)
							{
								result.Append (ResourceHelper.GetString ("strApartmentNotAssigned"));
							}
							else
							{
								result.Append (string.Format ("{0}", Props.Apartment.Props.ObjectName));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.FloorArea:
							// Index 10 of the unit table is used for areas, 1 for lengths and 11
							// for volumes. A null unit leaves that line with only its prefix.
							Unit areaFloorUnit = Application.Settings.Unit.Units[10];
							if (areaFloorUnit != null)
							{
								result.Append (areaFloorUnit.FormatValue (GetArea (AreaType.FloorArea), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.FloorOutline:
							Unit lengthUnit = Application.Settings.Unit.Units[1];
							if (lengthUnit != null)
							{
								result.Append (lengthUnit.FormatValue (GetLength (), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.ContourVolume:
							Unit volUnit = Application.Settings.Unit.Units[11];
							if (volUnit != null)
							{
								result.Append (volUnit.FormatValue (GetVolume (VolumeType.ContourVolume), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.Din277AreaUsage:
							CyConfigCategory usageEntry =
								AECManager.AecTables.FindCategory (AreaProps.AreaTypeEntry);
							if (usageEntry != null)
							{
								CyConfigOption usageEntryDesc =
									usageEntry.Options["LocalizedName"];
								if (usageEntryDesc != null)
								{
									if (usageEntryDesc.Value != null)
									{
										result.Append (string.Format ("{0} {1}",
											usageEntry.ItemName, usageEntryDesc.Value as string));
									}
								}
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.Din277NetAreaLower:
							Unit din277AreaUnit = Application.Settings.Unit.Units[10];
							if (din277AreaUnit != null)
							{
								result.Append (din277AreaUnit.FormatValue (GetArea (AreaType.Din277NetAreaLower), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.Din277NetAreaUpper:
							Unit din277AreaUnit2 = Application.Settings.Unit.Units[10];
							if (din277AreaUnit2 != null)
							{
								result.Append (din277AreaUnit2.FormatValue (GetArea (AreaType.Din277NetAreaUpper), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.Din277NetAreaSum:
							Unit din277AreaUnit3 = Application.Settings.Unit.Units[10];
							if (din277AreaUnit3 != null)
							{
								result.Append (din277AreaUnit3.FormatValue (GetArea (AreaType.Din277NetAreaSum), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.Din277NetVolume:
							Unit din277VolUnit = Application.Settings.Unit.Units[11];
							if (din277VolUnit != null)
							{
								result.Append (din277VolUnit.FormatValue (GetVolume (VolumeType.Din277NetVolume), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.WoFlVAreaType:
							// Exact comparisons are used. Any factor other than 0, 0.25 or 0.5 is
							// shown as 100 %.
							if (AreaProps.ContributionFactor == 0.0)
							{
								result.Append (ResourceHelper.GetString ("strRoomAreaContribution000"));
							}
							else if (AreaProps.ContributionFactor == 0.25)
							{
								result.Append (ResourceHelper.GetString ("strRoomAreaContribution025"));
							}
							else if (AreaProps.ContributionFactor == 0.5)
							{
								result.Append (ResourceHelper.GetString ("strRoomAreaContribution050"));
							}
							else
							{
								result.Append (ResourceHelper.GetString ("strRoomAreaContribution100"));
							}
							break;

						case RoomLabelProperties.RoomLabelFlags.WoFlVArea:
							Unit wofAreaUnit = Application.Settings.Unit.Units[10];
							if (wofAreaUnit != null)
							{
								result.Append (wofAreaUnit.FormatValue (GetArea (AreaType.WoFlVArea), true));
							}

							break;

						case RoomLabelProperties.RoomLabelFlags.Notice:
							result.Append (roomProps.Notice);
							break;
					}
				}
			}

			return result.ToString ();
		}

		private static bool HasOppositeEdge (Poly3Ex a, Poly3Ex b, double thresholdAngle)
		{
			// get external contour of both polygons
			Poly3 p1 = a.Contours[0];
			Poly3 p2 = b.Contours[0];

			const double tol = 1e-5;

			// check against each edge
			for (int n = 0; n < p1.Points.Count; n++)
			{
				int m = n + 1;
				if (m >= p1.Points.Count)
				{
					m = 0;
				}

				// create vector describing an edge of one poly
				Vector3 pv0 = p1.Points[n];
				Vector3 pv1 = p1.Points[m];
				Vector3 pdiff = pv1 - pv0;

				// until we find some match with any edge of the other polygon
				if (pdiff.Length.Abs () < tol)
				{
					continue;
				}

				// get the angle included by the XY-plane and the edge
				double zLength = Math.Sqrt (pdiff.x * pdiff.x + pdiff.y * pdiff.y);
				double angle = Math.Atan2 (pdiff.z, zLength);
				if (Math.Abs (angle) > thresholdAngle)
				{
					continue;
				}

				// now compare it against every edge of the other poly
				for (int m2 = 0; m2 < p2.Points.Count; m2++)
				{
					int n2 = m2 + 1;
					if (n2 >= p2.Points.Count)
					{
						n2 = 0;
					}

					// create vector describing an edge of other poly
					Vector3 pv2 = p2.Points[m2];
					Vector3 pv3 = p2.Points[n2];

					// get difference
					Vector3 pdiff2 = pv3 - pv2;

					// compare
					if (pdiff2.Length.Abs () < tol)
					{
						continue;
					}

					// now compare both edges
					if ((pv0.GetDistanceTo (pv3) < tol) && (pv1.GetDistanceTo (pv2) < tol))
					{
						return true;
					}
				}
			}

			return false;
		}

		private static Poly3Ex FindOppositePoly (Poly3Ex poly, Poly3ExList targetPolys, double thresholdAngle)
		{
			// find the first opposite poly from within available polys
			for (int n = 0; n < targetPolys.Count; n++)
			{
				Poly3Ex targetPoly = targetPolys[n];
				if (HasOppositeEdge (poly, targetPoly, thresholdAngle))
				{
					return targetPoly;
				}
			}

			// no opposite poly found
			return null;
		}

		private Poly3ExList GetVolumeSolidPolygons (AreaType areaType)
		{
			// When classifying faces fails, the error is logged and an empty list is returned, so
			// the area becomes 0.
			try
			{
				Poly3ExList triangles = new Poly3ExList ();
				Poly3ExList wallTriangles = new Poly3ExList ();
				Poly3ExList jambWallTriangles = new Poly3ExList ();
				Poly3ExList ceilingTriangles = new Poly3ExList ();
				Poly3ExList roofTriangles = new Poly3ExList ();
				Poly3ExList floorTriangles = new Poly3ExList ();

				const double tol = 1e-5;

				// iterate over the faces of the room's volume solid
				foreach (Poly3Ex poly in VolumeSolid.FacesPolys ())
				{
					// figure out normal of the face
					Vector3 normal = poly.GetPolygonPlane ().Normal;

					// identify wall polygons
					if (Math.Abs (normal.z) < tol)
					{
						// we got a wall
						wallTriangles.Add (poly);
						continue;
					}

					// identify ceiling polygons
					if (Math.Abs (normal.z - 1) < tol)
					{
						ceilingTriangles.Add (poly);
						continue;
					}

					// identify floor polygons
					if (Math.Abs (normal.z + 1) < tol)
					{
						floorTriangles.Add (poly);
						continue;
					}

					// Faces with a downward slope are not put in any list, so they take part in
					// none of the volume-solid area types.
					if (normal.z > tol)
					{
						// we got a roof
						roofTriangles.Add (poly);
					}
				}

				// check for angle for each wall polygon
				const double angleThreshold = Math.PI / 180;
				Poly3ExList jambWallTrianglesDelete = new Poly3ExList ();
				foreach (Poly3Ex wallPoly in wallTriangles)
				{
					bool deleteJamb = false;
					// A vertical face that shares a near-horizontal edge (within 1 degree) with a
					// sloped roof face, and shares no edge at all with a ceiling face, is a jamb
					// wall. The threshold 1e99 accepts edges at any angle.
					if (FindOppositePoly (wallPoly, roofTriangles, angleThreshold) != null)
					{
						// adjacent to a roof but not to a ceiling - so it's a jamb wall
						if (FindOppositePoly (wallPoly, ceilingTriangles, 1e99) == null)
						{
							jambWallTriangles.Add (wallPoly);
							deleteJamb = true;
						}
					}

					if (!deleteJamb)
					{
						jambWallTrianglesDelete.Add (wallPoly);
					}
				}

				// keep the remaining walls
				wallTriangles = jambWallTrianglesDelete;

				switch (areaType)
				{
					case AreaType.VolumeSolidCeilingArea:
						triangles = ceilingTriangles;
						break;
					case AreaType.VolumeSolidJambWallArea:
						triangles = jambWallTriangles;
						break;
					case AreaType.VolumeSolidRoofArea:
						triangles = roofTriangles;
						break;
					case AreaType.VolumeSolidWallArea:
						triangles = wallTriangles;
						break;
				}

				return triangles;
			}
			catch (Exception exc)
			{
				Logging.Log (this, "GetAreaPolygonsFromRoomVolume", exc.Message, LoggingType.Error);
			}
			return new Poly3ExList ();
		}

		private Poly3ExList GetAreaPolygons (AreaType areaType)
		{
			// the room book's floor, DIN 277 net and WoFlV areas (021 RoomInfo's areaFloor, areaDin277, areaWoFlV); the
			// quantity survey's net area is the floor area (072 RoomQuantityNode: "ceiling area = floor area"); the quantities
			// panel's ceiling and walls are the ceiling and wall faces of the room's volume solid, its total, used space, area
			// without roofs and area between floors the DIN 277 net sum, the WoFlV area and the DIN 277 lower and upper areas
			areaType = areaType == AreaType.Floor || areaType == AreaType.Net ? AreaType.FloorArea : areaType == AreaType.Din277 || areaType == AreaType.Total ? AreaType.Din277NetAreaSum
				: areaType == AreaType.WoFlV || areaType == AreaType.UsedSpace ? AreaType.WoFlVArea : areaType == AreaType.WoRoofs ? AreaType.Din277NetAreaLower : areaType == AreaType.BetweenFloors ? AreaType.Din277NetAreaUpper
				: areaType == AreaType.Ceiling ? AreaType.VolumeSolidCeilingArea : areaType == AreaType.Walls ? AreaType.VolumeSolidWallArea : areaType;
			// get environment
			BEnvironment environ = AECManager.GetEnvironment (objectDocument);
			if (environ == null)
			{
				return null;
			}

			// get top view
			ViewMan2D viewMan = objectDocument.GetViewManTopView ();

			// get floor contour
			Poly2 contour;
			switch (areaType)
			{
				case AreaType.Din277NetAreaLower:
				case AreaType.Din277NetAreaUpper:
				case AreaType.Din277NetAreaSum:
				case AreaType.WoFlVArea:
					// Net and WoFlV areas start from the contour shrunk by wall paneling. Niches
					// are left out here and are added later as solids.
					contour = CreateContour (true, false, null);
					break;
				case AreaType.VolumeSolidWallArea:
				case AreaType.VolumeSolidCeilingArea:
				case AreaType.VolumeSolidRoofArea:
				case AreaType.VolumeSolidJambWallArea:
					return GetVolumeSolidPolygons (areaType);
				default:
					if (floorSlab != null && floorSlab.Contour != null)
					{
						contour = new Poly2 (floorSlab.Contour);
					}
					else
					{
						contour = new Poly2 (contourPoly);
					}

					// The floor slab or stored contour is replaced by a contour built from the
					// walls when it is invalid or empty.
					if (!contour.IsValid || contour.PointCount == 0)
					{
						contour = CreateContour (true, true, null);
					}

					break;
			}

			if (contour == null || !contour.IsValid)
			{
				return null;
			}

			// fetch potential obstacles within the room
			BaseObjectCollList obstacles = environ.GetObjects (ObjectSearchScope.GivenObject,
				this, (Type)null);
			BStory story = Story;
			if (story != null)
			{
				BaseObjectCollList chimneys = environ.GetObjects (ObjectSearchScope.GivenObject,
					story.Building, new ObjectTypeFilter (typeof (BaseChimney)));
				foreach (BaseObject obj in chimneys)
				{
					if (!obstacles.Contains (obj))
					{
						BaseChimney chimney = obj as BaseChimney;
						if (chimney != null)
						{
							Poly2 chimneyBounds = chimney.GetPoly2D (viewMan);
							if (contourPoly.IsAnyPointInside (chimneyBounds))
							{
								obstacles.Add (chimney);
							}
						}
					}
				}
			}

			// get polygons of openings in question for the given area type
			Poly2List opPolys = CollectObstaclePolygons (areaType, obstacles, viewMan);

			// clip the calculated contour of the room by those opening polygons
			Poly2List ls = null;
			if (opPolys.Count > 0)
			{
				ls = Poly2Clipper.Clip (Poly2Clipper.OperationType.Difference,
					new Poly2Ex (contour), opPolys);
				if (ls != null)
				{
					ls.RemoveUnnecessaryPoints ();
					ls.RemoveInvalidPolygons ();
					// A single leftover polygon with about zero area means the obstacles cover the
					// room.
					if (ls.Count == 1)
					{
						if (ls[0].Area.NearZero ())
						{
							return null;
						}
					}
				}
				else
				{
					// The clipper returned null. When the only obstacle covers the whole contour,
					// there is no area left.
					if (opPolys.Count == 1)
					{
						if (contourPoly.AllPointsEqual (opPolys[0], true) || contour.AllPointsEqual (opPolys[0], true))
						{
							return null;
						}
					}
				}
			}

			// create polylist or overwrite if we couldn't clip
			if (ls == null)
			{
				ls = new Poly2List (1);
			}

			// for zero clipped areas, wrong intersections and so on
			if (ls.Count == 0)
			{
				contour.Winding = WindingRule.CounterClockwise;
				ls.Add (contour);
			}

			// create the roomvolume _solid based upon these
			double z = Level;
			double roomHeight = DefaultRoomHeight;
			if (Story != null)
			{
				roomHeight = Story.Height;
			}

			// The volume starts at Level, which already includes the slab thickness, so the height
			// is reduced by the slab to keep the top at the story top. For example, a 2.75 story
			// with a 0.25 slab gives 2.50.
			if (floorSlab != null)
			{
				roomHeight -= floorSlab.FloorProps.Thickness;
			}

			// A story height of zero or a slab as thick as the story leaves no volume, so an empty
			// list is returned, which GetArea reports as 0.
			if (roomHeight < 1e-5)
			{
				return new Poly3ExList ();
			}

			Solid roomVolumeSolid = new Solid ();
			roomVolumeSolid.PolyBoxWithHoles (ls, z, roomHeight);

			// add niches
			if (areaType == AreaType.WoFlVArea)
			{
				AddNiches (roomVolumeSolid, contour);
			}

			// remove unnecessary stuff for area calculation
			BStory baseStory = Story;
			BaseObjectCollList roofOps = null;
			if (baseStory != null)
			{
				roofOps = environ.GetObjects (ObjectSearchScope.GivenObject,
					baseStory.Building, new ObjectTypeFilter (typeof (BaseRoof)));
			}

			SubtractObstacles (areaType, roomVolumeSolid, obstacles, roofOps);

			// return result
			Poly3ExList areaFaces = CreateAreaFaces (areaType, roomVolumeSolid, z);
			roomVolumeSolid.Dispose ();
			return areaFaces;
		}

		private Poly2List CollectObstaclePolygons (AreaType areaType, BaseObjectCollList obstacles, ViewMan2D viewMan)
		{
			Poly2List opPolys = new Poly2List ();

			// openings are directly added
			if (floorSlab != null)
			{
				if (floorSlab.Openings.Count > 0)
				{
					foreach (BaseOpening op in floorSlab.Openings)
					{
						Poly2 opPoly2D = op.GetPoly2D (viewMan);
						if (opPoly2D != null)
						{
							opPolys.Add (opPoly2D);
						}
					}
				}
			}

			// prepare obstacles for usage with clipping above
			if (areaType == AreaType.FloorArea)
			{
				// For floor area every wall, support and chimney in the room is subtracted,
				// whatever its height or size.
				foreach (BaseObject obj in obstacles)
				{
					BaseObject ao = (BaseObject) obj;

					// add the wall, but no dormer wall
					BaseWall wall = ao as BaseWall;
					if (wall != null && !wall.IsDormerWall)
					{
						Torvolio.CyCore.Quantities.AreaResult ar = wall.GetAreaResult (WallAreaType.ContactArea);
						if ((ar != null) && (ar.Polygons != null) && (ar.Polygons.Count > 0))
						{
							opPolys.Add (new Poly2 (ar.Polygons[0].Contours[0], AxisType.Z));
						}
					}

					// for bearings too
					BaseSupport bs = ao as BaseSupport;
					if (bs != null)
					{
						Torvolio.CyCore.Quantities.AreaResult ar = bs.GetAreaResult (BaseSupport.SupportAreaType.ContactArea);
						if ((ar != null) && (ar.Polygons != null) && (ar.Polygons.Count > 0))
						{
							opPolys.Add (new Poly2 (ar.Polygons[0].Contours[0], AxisType.Z));
						}
					}

					// chimneys, too
					BaseChimney bc = ao as BaseChimney;
					if (bc != null)
					{
						Torvolio.CyCore.Quantities.AreaResult ar = bc.GetAreaResult (BaseChimney.AreaType.ContactArea);
						if ((ar != null) && (ar.Polygons != null) && (ar.Polygons.Count > 0))
						{
							opPolys.Add (new Poly2 (ar.Polygons[0].Contours[0], AxisType.Z));
						}
					}
				}
			}
			else
			{
				// check if we collect walls just to calculate a derived kind of area for the wofv_ method
				bool calculateWoFlV = (areaType == AreaType.WoFlVArea);
				foreach (BaseObject obj in obstacles)
				{
					BaseObject ao = (BaseObject) obj;

					// add the wall
					if (ao is BaseWall)
					{
						BaseWall wall = ao as BaseWall;

						// take non-dormer walls for normal areas, or walls higher than the threshold
						if ((!wall.IsDormerWall && !calculateWoFlV) || wall.Height > MinObstacleHeight)
						{
							AreaResult ar = wall.GetAreaResult (WallAreaType.ContactArea);
							if ((ar != null) && (ar.Polygons != null) && (ar.Polygons.Count > 0))
							{
								// take all walls for normal calculations, but only walls with an area greater
								// than 0.1 sqm for WoFlV calculation
								if (!calculateWoFlV || (ar.Polygons[0].Area > MinObstacleArea))
								{
									opPolys.Add (new Poly2 (ar.Polygons[0].Contours[0], AxisType.Z));
								}
							}
						}
					}

					// for bearings too
					BaseSupport bs = ao as BaseSupport;
					if (bs != null)
					{
						// only take the bearing if we calculate normal areas or if it is higher than the threshold
						if (!calculateWoFlV || bs.Height > MinObstacleHeight)
						{
							AreaResult ar = bs.GetAreaResult (BaseSupport.SupportAreaType.ContactArea);
							if ((ar != null) && (ar.Polygons != null) && (ar.Polygons.Count > 0))
							{
								// take all bearings for normal calculations, but only bearings with an area greater
								// than 0.1 sqm
								// for WoFlV calculation
								if (!calculateWoFlV || (ar.Polygons[0].Area > MinObstacleArea))
								{
									opPolys.Add (new Poly2 (ar.Polygons[0].Contours[0], AxisType.Z));
								}
							}
						}
					}

					// chimneys, too
					BaseChimney bc = ao as BaseChimney;
					if (bc != null)
					{
						if (!calculateWoFlV || bc.GetHeightInStory (Story) > MinObstacleHeight)
						{
							AreaResult ar = bc.GetAreaResult (BaseChimney.AreaType.ContactArea);
							if ((ar != null) && (ar.Polygons != null) && (ar.Polygons.Count > 0))
							{
								if (!calculateWoFlV || (ar.Polygons[0].Area > MinObstacleArea))
								{
									opPolys.Add (new Poly2 (ar.Polygons[0].Contours[0], AxisType.Z));
								}
							}
						}
					}
				}
			}

			// return polys
			return opPolys;
		}


		private static double ReadSplitHeight ()
		{
			double result = DefaultSplitHeight;

			CyConfigCategory defCat = AECManager.AecTables.Categories["Defaults"];
			if (defCat != null)
			{
				CyConfigCategory din277Cat = defCat.Categories["DIN277"];
				if (din277Cat != null)
				{
					CyConfigOption sH = din277Cat.Options["SplitHeight"];
					if ((sH != null) && (sH.Value != null))
					{
						// A configured split height replaces the default of 1.5. This runs once,
						// in the static initializer.
						result = (double)sH.Value;
					}
				}
			}

			return result;
		}

		private static TextProperties CreateTextProperties ()
		{
			TextProperties ret = new TextProperties (typeof (BRoom), 0);
			ret.ReadDefaults (new CyDialogDefaultsEventArgs (ret, false));

			return ret;
		}

		private static void AddNiches (Solid roomSolid, Poly2 roomContour)
		{
			SolidCollList socl = new SolidCollList ();

			for (int n = 0; n < roomContour.EdgeCount; n++)
			{
				WallSegment wallSegment = roomContour.Points[n].Tag as WallSegment;
				if (wallSegment == null)
				{
					continue;
				}

				BaseWall wall = wallSegment.WallSide.Owner;
				if (wall == null)
				{
					continue;
				}

				foreach (BaseOpening openingObj in wall.Openings)
				{
					// Doors and holes never add niche area. An opening needs to sit at level zero,
					// be at least 1 m high and be more than 0.13 deep.
					if ((openingObj is BaseDoor) || (openingObj is BaseHole))
					{
						continue;
					}
					if (!openingObj.Level.NearZero () || (openingObj.Height < MinNicheOpeningHeight))
					{
						continue;
					}
					if (!openingObj.IsInsideWallSegment (wallSegment))
					{
						continue;
					}

					Vector3 normal = wallSegment.WallSide.GetNormal ();
					bool direction = openingObj.RefNormal.NearEqual (normal);
					if ((openingObj is BaseCutOut) && !direction)
					{
						continue;
					}
					if (openingObj.GetNicheDepth (direction) <= MinNicheDepth)
					{
						continue;
					}

					Solid nicheSolid = openingObj.GetNicheSolid (direction, true, wallSegment.PanelingThickness);
					if ((nicheSolid != null) && !nicheSolid.IsEmpty)
					{
						nicheSolid.Transform (openingObj.Transformation.Matrix);
						socl.Add (nicheSolid);
					}
				}
			}

			if (socl.Count > 0)
			{
				foreach (Solid niche in socl)
				{
					// Each niche is joined to the room solid, so the living area reaches into deep
					// floor-level openings.
					roomSolid.Union (niche);
					niche.Dispose ();
				}
			}
		}

		private static void SubtractObstacles (AreaType areaType, Solid solid, BaseObjectCollList obstacles, BaseObjectCollList roofOps)
		{
			if (!solid.IsComputable)
			{
				return;
			}

			IBounds bounds = solid.GetBounds ();

			// remove sloped roof volume stuff
			if (roofOps != null && roofOps.Count > 0)
			{
				foreach (BaseObject obj in roofOps)
				{
					BaseRoof roof = obj as BaseRoof;
					if (roof != null)
					{
						Solid aboveCladding = roof.GetRoofSolid (eRoofSolidTyp.AboveInternalCladding, 0, true);
						if (aboveCladding != null)
						{
							// obviously sometimes throws an error when a view is manipulated
							if (aboveCladding.IsComputable && aboveCladding.IntegrityTest)
							{
								// The difference may throw. BaseException is ignored and any other
								// exception is logged, and the solid stays as it was.
								try
								{
									IBounds cladBounds = aboveCladding.GetBounds ();
									if (bounds.IntersectsBounds (cladBounds))
									{
										solid.Difference (aboveCladding);
									}
								}
								catch (BaseException)
								{
								}
								catch (Exception exc)
								{
									Logging.Log (null, exc);
								}
							}

							// The roof solid is disposed here whether or not it was subtracted.
							aboveCladding.Dispose ();
						}
					}
				}
			}

			// remove stair stuff
			if (areaType != AreaType.FloorArea)
			{
				foreach (BaseObject obj in obstacles)
				{
					BaseStair stair = obj as BaseStair;
					if (stair != null)
					{
						Solid replacementSolid;
						try
						{
							BaseStairProperties baseProps = stair.Props;
							if (baseProps != null)
							{
								// include steel construction for landings and stairwells
								if (baseProps.StairType == eStairType.SolidLanding
									|| baseProps.StairType == eStairType.SolidStaircase)
								{
									replacementSolid = stair.GetReplacementSolid (
										baseProps.FlightpanelThickness, 11, true);
								}
								else
								{
									replacementSolid = stair.GetReplacementSolid (0, 11, true);
								}
							}
							else
							{
								replacementSolid = stair.GetReplacementSolid (0, 11, true);
							}
						}
						catch (SystemException exc)
						{
							Logging.Log (null, exc);
							replacementSolid = null;
						}

						if ((replacementSolid != null) && replacementSolid.IsComputable)
						{
							IBounds sBounds = replacementSolid.GetBounds ();
							switch (areaType)
							{
								case AreaType.Din277NetAreaLower:
								case AreaType.Din277NetAreaUpper:
								case AreaType.Din277NetAreaSum:
									if (bounds.IntersectsBounds (sBounds))
									{
										solid.Difference (replacementSolid);
									}

									break;
								case AreaType.WoFlVArea:
									// For WoFlV a stair is subtracted only when it has more than 3
									// steps. A stair with exactly MinStairSteps steps stays in the
									// area.
									if ((stair.Props.StairSteps > MinStairSteps) && bounds.IntersectsBounds (sBounds))
									{
										solid.Difference (replacementSolid);
									}

									break;
							}

							replacementSolid.Dispose ();
						}
						else if (replacementSolid != null)
						{
							replacementSolid.Dispose ();
						}
					}
				}
			}

			// modify volume solid according to dormer niches
			if (areaType != AreaType.FloorArea)
			{
				foreach (BaseObject obj in obstacles)
				{
					BaseRoofWindow dormer = obj as BaseRoofWindow;
					if (dormer != null)
					{
						Solid nicheSolid = dormer.GetNicheSolid (true, true, 0);
						if ((nicheSolid != null) && !nicheSolid.IsEmpty)
						{
							dormer.TransformOpeningSolid (nicheSolid);
							solid.Union (nicheSolid);
							nicheSolid.Dispose ();
						}
					}
				}
			}
		}

		private static Poly3ExList CreateAreaFaces (AreaType areaType, Solid solid, double z)
		{
			if ((solid == null) || solid.IsEmpty)
			{
				return null;
			}

			Poly3ExList result = new Poly3ExList ();

			// return faces
			switch (areaType)
			{
				case AreaType.FloorArea:
					// The floor plane faces downward at height z, so the faces found there face
					// down. Reverting them makes them face up for the area result.
					Poly3ExList faces = solid.GetFacesPolysPlaneSpecific (new Plane (new Vector3 (0, 0, -1), -z));
					foreach (Poly3Ex face in faces)
					{
						// This makes the floor face point up, the same way as the faces found on
						// the split planes.
						face.Revert ();
						face.Tag = new RoomAreaPolyInfo (1.0, AreaPolyType.Floor);
					}
					result.AddRange (faces);
					break;
				case AreaType.Din277NetAreaLower:
				case AreaType.Din277NetAreaUpper:
				case AreaType.Din277NetAreaSum:
					Poly3ExList floorFaces = solid.GetFacesPolysPlaneSpecific (new Plane (new Vector3 (0, 0, -1), -z));
					foreach (Poly3Ex face in floorFaces)
					{
						face.Revert ();
						face.Tag = new RoomAreaPolyInfo (1.0, AreaPolyType.Din277NetAreaLower);
					}
					Solid sideH1 = new Solid ();
					Solid sideH2 = new Solid ();
					Plane din277Plane = new Plane (new Vector3 (0, 0, 1), z + SplitHeightDIN277);
					solid.Split (din277Plane, sideH1, sideH2, -1);
					Poly3ExList roofFaces = sideH2.GetFacesPolysPlaneSpecific (din277Plane);
					foreach (Poly3Ex face in roofFaces)
					{
						face.Tag = new RoomAreaPolyInfo (1.0, AreaPolyType.Din277NetAreaUpper);
					}
					// Where the room reaches above the split height, that part counts as upper
					// area, so it is removed from the lower floor faces to avoid counting it
					// twice.
					SubtractOverlaps (floorFaces, roofFaces);
					sideH1.Dispose ();
					sideH2.Dispose ();

					if ((areaType == AreaType.Din277NetAreaLower) || (areaType == AreaType.Din277NetAreaSum))
					{
						// add A.1 (1)
						result.AddRange (floorFaces);
					}

					if ((areaType == AreaType.Din277NetAreaUpper) || (areaType == AreaType.Din277NetAreaSum))
					{
						// add A.1 (2)
						result.AddRange (roofFaces);
					}

					break;
				case AreaType.WoFlVArea:
					Solid side1 = new Solid ();
					Solid side2 = new Solid ();
					Plane zplane = new Plane (new Vector3 (0, 0, 1), z + WoFlVLowerHeight);
					solid.Split (zplane, side1, side2, -1);
					Poly3ExList polys = side2.GetFacesPolysPlaneSpecific (zplane);
					foreach (Poly3Ex poly in polys)
					{
						poly.Tag = new RoomAreaPolyInfo (0.5, AreaPolyType.WoFlVArea50);
					}
					Solid side3 = new Solid ();
					Solid side4 = new Solid ();
					Plane zpl = new Plane (new Vector3 (0, 0, 1), z + WoFlVUpperHeight);
					// The second split is made on side1, the part of the solid already above the 1
					// m plane, so the 2 m faces are a subset of the 1 m faces.
					side1.Split (zpl, side3, side4, -1);
					Poly3ExList polylist = side4.GetFacesPolysPlaneSpecific (zpl);
					foreach (Poly3Ex poly in polylist)
					{
						poly.Tag = new RoomAreaPolyInfo (1.0, AreaPolyType.WoFlVArea100);
					}
					// Faces above 2 m (factor 1.0) are removed from the faces above 1 m (factor
					// 0.5), so each part of the floor gets only one factor. For example, 10 sqm
					// above 1 m of which 6 sqm is above 2 m gives 4 sqm at 0.5 and 6 sqm at 1.0,
					// which is 8 sqm.
					SubtractOverlaps (polys, polylist);
					side1.Dispose ();
					side2.Dispose ();
					side3.Dispose ();
					side4.Dispose ();
					result.AddRange (polys);
					result.AddRange (polylist);
					break;
			}

			return result;
		}


		private static void SubtractOverlaps (Poly3ExList plgs1, Poly3ExList plgs2)
		{
			if (plgs1.Count == 0 || plgs2.Count == 0)
			{
				return;
			}

			// check equalness
			if (plgs1.Count == plgs2.Count)
			{
				bool equal = true;
				for (int n = 0; n < plgs1.Count; n++)
				{
					if (!AreEqualIgnoringElevation (plgs1[n], plgs2[n]))
					{
						equal = false;
						break;
					}
				}

				if (equal)
				{
					plgs1.Clear ();
					return;
				}
			}

			// project the second list to 2D
			Poly2List p3 = new Poly2List (plgs2.Count);
			foreach (Poly3Ex poly in plgs2)
			{
				p3.Add (new Poly2 (poly.Contours[0], AxisType.Z));
			}

			Poly2List p4 = new Poly2List ();
			foreach (Poly3Ex poly in plgs1)
			{
				Poly2Ex ex = new Poly2Ex (poly);
				Poly2List p5 = Poly2Clipper.Clip (Poly2Clipper.OperationType.Difference, ex, p3);
				if (p5 != null)
				{
					p5.RemoveInvalidPolygons ();
					p5.RemoveEmptyPolygons (true);
					if (p5.Count > 0)
					{
						p4.AddRange (p5);
					}
				}
			}

			// All faces in plgs1 come from one plane split or floor plane, so the first point's z
			// and the first tag stand for the whole list when rebuilding it.
			double zz = plgs1[0].Contours[0].Points[0].z;
			object tag = plgs1[0].Tag;
			plgs1.Clear ();

			foreach (Poly2 poly in p4)
			{
				// Clockwise results become outer polygons; counter-clockwise ones are attached as
				// holes in the second pass, so outers must be added before any hole.
				if (poly.IsValid && !(poly.Winding == WindingRule.CounterClockwise))
				{
					Poly3Ex addEx = new Poly3Ex (new Poly3 (poly, zz));
					addEx.Tag = tag;
					plgs1.Add (addEx);
				}
			}

			foreach (Poly2 poly in p4)
			{
				if (poly.IsValid && !(poly.Winding == WindingRule.Clockwise))
				{
					Poly3 holes = new Poly3 (poly, zz);
					plgs1.AddHole (holes);
				}
			}
		}

		private static bool AreEqualIgnoringElevation (Poly3Ex poly1, Poly3Ex poly2)
		{
			if ((poly1 == null) || (poly2 == null))
			{
				return false;
			}
			// check contour count
			if (poly1.ContourCount != poly2.ContourCount)
			{
				return false;
			}

			// check each contour
			for (int n = 0; n < poly1.ContourCount; n++)
			{
				// check point count
				if (poly1[n].PointCount != poly2[n].PointCount)
				{
					return false;
				}

				// check whether of in any case needed
				if (poly1[n].Closed != poly2[n].Closed)
				{
					return false;
				}

				// check points, ignore elevation
				for (int n2 = 0; n2 < poly1[n].PointCount; n2++)
				{
					if (!poly1[n].Points[n2].x.NearEqual (poly2[n].Points[n2].x) ||
						!poly1[n].Points[n2].y.NearEqual (poly2[n].Points[n2].y))
					{
						return false;
					}
				}
			}
			return true;
		}
	}
}
