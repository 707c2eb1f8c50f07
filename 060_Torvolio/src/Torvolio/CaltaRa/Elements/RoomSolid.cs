using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Implementation of a AEC element which represents the Volume of a BRoom.
	/// </summary>
	/// <remarks>Is mainly used to help the user visualize a BRoom's volume while editing the room.</remarks>
	[Serializable]
	public class RoomSolid : AECElement
	{
		#region Constructor
		/// <summary>
		/// Initializes a new <c>RoomSolid</c> object.
		/// </summary>
		/// <param name="doc">The <c>Document</c> object of the room.</param>
		/// <param name="room">Parent <c>BRoom</c>.</param>
		public RoomSolid(Document doc, BRoom room)
			: base(doc)
		{
			// The room is kept both as a field and as a reference so that OnBaseObjectNotification
			// receives the room's delete event.
			parentRoom = room;
			base.AddReferenceTo(room);
			// Each RoomSolid registers its own base material; the returned id is passed to
			// Solid.Construct so every face uses it.
			matID = visualizationMaterials.Add(SceneManager.CreateBaseMaterial());
			IMaterial m = visualizationMaterials[matID];
			m.BaseTexture = null;
			m.BaseColor = new Color4(0, 1, 0);
			// Green at 0.4 transparency lets the room's contents stay visible through the helper
			// solid.
			m.Transparency = 0.4;

			// ConstructSolid reads parentRoom, so parentRoom must be set before this call.
			ConstructSolid();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source">Source object.</param>

		public RoomSolid(RoomSolid source)
			: base(source)
		{
			// The material id and parent room are copied here; internalSolid is left unset in
			// the copy, and InternalSolid rebuilds the solid on first access.
			matID = source.matID;
			parentRoom = source.parentRoom;
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info">Information object containing serialized data.</param>
		/// <param name="context">Streaming context for the serialization process.</param>
		protected RoomSolid(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The key names "MatID" and "ParentRoom" must match those written in GetObjectData.
			matID = (int)info.GetValue("MatID", typeof(int));

			// Guid of the parent room; the reference is reconstructed in OnReconstructReferences.
			parentRoomGuid = (Guid)info.GetValue("ParentRoom", typeof(Guid));
		}
		#endregion
	
		#region Public Methods

		/// <summary>
		/// Implementation of the AECElement interface.
		/// </summary>
		/// <param name="modification">Specifies the mutation operation.</param>
		/// <returns><c>False</c> all the time.</returns>
		public override bool IsMutableBy(Modifications modification)
		{
			// RoomSolid objects are not modifiable.
			return false;
		}

		/// <summary>
		/// Implementation of the AECElement interface.
		/// </summary>
		/// <param name="viewMan">The 3D view manager.</param>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
			// Nothing to do here.
		}

		/// <summary>
		/// Implementation of the UndoRedo.ICloneableForUndo interface.
		/// </summary>
		/// <returns>A deep copy clone.</returns>
		public override object CloneUndo()
		{
			return new RoomSolid(this);
		}

		/// <summary>
		/// Constructs the solid geometry for the RoomSolid.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			// Nothing else to do because the solid must be constructed new.
			// Remove visu object so it is created a new             
			if (visualizationObject != null)
				DisposeVisualizationObject(false);

			// Old solids are cleared first so that the list holds exactly one solid after the
			// rebuild.
			base.ClearSolidGeometry();
			ConstructSolid();
			// A clone is added so that later changes to solids, such as subtraction in
			// ClipAgainstSolids, do not alter internalSolid.
			solids.Add((Solid)internalSolid.Clone());
		}

		/// <summary>
		/// Implementation of the BuildingObject interface.
		/// </summary>
		/// <returns><c>False</c> all the time.</returns>
		public override bool TransferToNewStory()
		{
			// These objects should not be transfered to new stories.
			return false;
		}

		/// <summary>
		/// Implementation of the AECElement interface.
		/// </summary>
		/// <param name="story">The story.</param>
		/// <param name="offset">The offset.</param>
		public override void OnNewStoryInserted(BStory story, double offset)
		{
			// Nothing to do here.
			base.OnNewStoryInserted(story, offset);
		}

		/// <summary>
		/// Implementation of the BStory interface.
		/// </summary>
		/// <param name="story">The story.</param>
		/// <param name="offset">The offset.</param>
		public override void OnFoilLevelChanged(BStory story, double offset)
		{
			base.OnFoilLevelChanged(story, offset);
			// The helper solid's base level comes from the room level, so any change to the foil
			// or story level, or to the story height, rebuilds it.
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Implementation of the BStory interface.
		/// </summary>
		/// <param name="story">The story.</param>
		/// <param name="offset">The offset.</param>
		public override void OnStoryLevelChanged(BStory story, double offset)
		{
			base.OnStoryLevelChanged(story, offset);
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Implementation of the BStory interface.
		/// </summary>
		/// <param name="story">The story.</param>
		/// <param name="offset">The offset.</param>
		public override void OnStoryHeightChanged(BStory story, double offset)
		{
			base.OnStoryHeightChanged(story, offset);
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Method called after deserializing the object to reconstruct references.
		/// </summary>
		/// <remarks>Reconstructs the reference to the parent room from its stored guid.</remarks>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			// An empty guid leaves the solid without a parent; a guid that no longer resolves to a
			// BRoom also yields null through the 'as' cast.
			if (parentRoomGuid == Guid.Empty)
				parentRoom = null;
			else
				parentRoom = objectDocument.FindBaseObjectByGuid(parentRoomGuid) as BRoom;
		
		}
		
		/// <summary>
		/// Method override that can be used to process information after deserializing the object. 
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			// Nothing to do here. Solid has been deserialized.
		}

		/// <summary>
		/// Checks if the room is clipped by roof.
		/// </summary>
		/// <returns><c>true</c> if the room is clipped by roof.</returns>
		public bool IsClippedByRoof()
		{
			// With no solid built yet there are no faces to test, so the room counts as unclipped.
			if ((null == solids) || (0 == solids.Count))
				return false;

			// Check for slanted plane
			foreach (Poly3Ex poly3 in Solids[0].FacesPolys())
			{
				Plane planesfl = poly3.GetPolygonPlane();
				// A normal z strictly between 0 and 1 marks an upward-facing slanted face. A flat
				// ceiling has z equal to 1, and walls have z equal to 0, so neither counts.
				if (planesfl.Normal.z > 0 && planesfl.Normal.z < 1)
					return true;

			}

			return false;
		}

		/// <summary>
		/// Method override to void the room, i.e. removes this solid from the list of clip solids.
		/// </summary>
		/// <param name="clipSolids">List of clip solids.</param>
		/// <exception cref="BaseArgumentNullException">Thrown when clip solid's is <c>null</c>.</exception>
		public override void ClipAgainstSolids(SolidCollList clipSolids)
		{
			if (null == clipSolids)
				throw new BaseArgumentNullException("clipSolids");

			// An empty list is accepted and leaves the solid unchanged, whereas null is rejected.
			if (0 == clipSolids.Count)
				return;		// Nothing to do here!

			// Void the room from the clip solids
			SubtractSolids(clipSolids);
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Constructs the internal solid with default properties.
		/// </summary>
		private void ConstructSolid()
		{
			// Release the solid
			if (internalSolid != null)
				internalSolid.Dispose();

			// Construct the Poly3List
			Poly3List poly3s = new Poly3List();
			Poly2 poly2 = new Poly2();
			// The prism runs from the room level to a fixed 10 units above it. For example, a
			// level of 3 gives z1 = 3 and z2 = 13.
			double z1 = parentRoom.Level;
			double z2 = z1 + 10;

			// Construct floor and ceiling
			poly2.CopyValuesFrom(parentRoom.Contour);
			// The top face takes the contour's own winding. The bottom face is made clockwise so
			// that it faces the other way.
			poly3s.Add(new Poly3(poly2, z2));
			poly2.Winding = CyMath.Util.WindingRule.Clockwise;
			poly3s.Add(new Poly3(poly2, z1));

			// Construct the walls
			for (int i = 0; i < parentRoom.Contour.PointCount; i++)
			{
				int j = i + 1;
				// The index wraps to 0 so that the last wall closes the contour. With 4 points the
				// walls are 0-1, 1-2, 2-3 and 3-0.
				if (j >= parentRoom.Contour.PointCount)
					j = 0;
				Poly3 wall = new Poly3();
				// Each wall quad goes bottom i, bottom j, top j, top i, so all walls have the same
				// orientation along the contour.
				wall.Points.Add(new Vector3(parentRoom.Contour.Points[i], z1));
				wall.Points.Add(new Vector3(parentRoom.Contour.Points[j], z1));
				wall.Points.Add(new Vector3(parentRoom.Contour.Points[j], z2));
				wall.Points.Add(new Vector3(parentRoom.Contour.Points[i], z2));
				poly3s.Add(wall);
			}
			internalSolid = new Solid();
			internalSolid.Construct(poly3s, matID);

			// Set the default two-point texture.
			Vector3 origin = new Vector3(parentRoom.Contour.Points[0], z1);
			// The texture axis runs from the first contour point to the last. This needs at least
			// one point, and with a single point origin and direction coincide.
			Vector3 direct = new Vector3(parentRoom.Contour.Points[parentRoom.Contour.PointCount - 1], z1);
			internalSolid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(origin, direct);
		}

		/// <summary>
		/// Event handler for BaseObjects that is fired when something happens to the BaseObject.
		/// </summary>
		/// <param name="eventArgs">Information about the event.</param>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);

			// Notifications that arrive while this object is updating are ignored, so the solid
			// does not remove itself during its own update.
			if (updatingObject)
				return;

			// Check for deleted parent
			if (eventArgs.Sender is BRoom)
			{
				if (eventArgs.Description == BaseObjectEventDescription.OnDelete)
				{
					// The parent room was deleted, so this solid is removed too.
					Document.Remove(this, Document.UndoMode.UndoImpossible);
				}
			}
		}
		#endregion

		#region ICloneable Interface
				/// <summary>
		/// Implementation of the <c>ICloneable</c> interface.
		/// </summary>
		/// <returns>Reference to the clone.</returns>
		/// <remarks>The clone of a <c>RoomSolid</c> has a different object guid.</remarks>
		public override object Clone()
		{
			RoomSolid result = new RoomSolid(this);
			// A fresh guid keeps the clone distinct, whereas CloneUndo keeps the guid so that undo
			// can match the object.
			result.objectGuid = Guid.NewGuid();
			return result;
		}

		#endregion

		#region ISerializable Interface
		/// <summary>
		/// Serializes this object.
		/// </summary>
		/// <param name="info">Serialization information object.</param>
		/// <param name="context">Serialization context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("MatID", matID);

			// To save the parent reference when serializing use the objectGuid of the parent room.
			info.AddValue("ParentRoom", parentRoom != null ? parentRoom.ObjectGuid : Guid.Empty);


		}
		
		/// <summary>
		/// Method called when deserialization is done.
		/// </summary>
		/// <param name="sender">The sender.</param>
		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);

			// See more extensively at the methods OnReconstructReferences and OnReconstructSolidGeometry.
		}

		#endregion		
		
		#region Properties
		/// <summary>
		/// Gets the volume of the internal solid.
		/// </summary>
		public double Volume
		{
			get
			{
				double vol = 0;
				// The volume is summed over Solids, not internalSolid, so it shows any voiding
				// done by ClipAgainstSolids.
				foreach (Solid solid in Solids)
					vol += solid.Volume();
				return vol;
			}
		}

		/// <summary>
		/// Gets or sets the parent <c>BRoom</c>.
		/// </summary>
		/// <remarks>A <c>null</c> value is ignored.</remarks>
		public BRoom ParentRoom
		{
			get
			{
				return parentRoom;
			}
			set
			{
				// The parent cannot be cleared through this setter. Setting a new room does not
				// rebuild the solid or move the reference added in the constructor.
				if (value != null)
					parentRoom = value;
			}
		}

		/// <summary>
		/// Internal solid. Wil construct a new solid if its null.
		/// </summary>
		public Solid InternalSolid
		{
			get
			{
				// Building the solid lazily requires parentRoom to be set.
				if (internalSolid == null)
					ConstructSolid();
				return internalSolid;
			}
		}
		#endregion

		#region Private Data-Members
		/// <summary>The parent <c>BRoom</c>.</summary>
		protected BRoom parentRoom;

		/// <summary>The internal <c>Solid</c>.</summary>
		protected Solid internalSolid;
		
		/// <summary>The material id.</summary>
		protected int matID;
		
		/// <summary>Temporary variables for serialization & deserialization</summary>
		private Guid parentRoomGuid;
		#endregion
	}
}
