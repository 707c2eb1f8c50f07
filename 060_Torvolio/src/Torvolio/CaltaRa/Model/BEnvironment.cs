using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// This class represents the environment in the model tree.
	/// </summary>
	[Serializable()]
	public class BEnvironment : AECModelNode
	{
		#region Members
		/// <summary>
		/// Member for property CurrentBuilding
		/// </summary>
		private BBuilding currentBuilding = null;

		/// <summary>
		/// Member for property CurrentBuildingGuid
		/// </summary>
		private readonly Guid currentBuildingGuid;

		/// <summary>
		/// Member for the buildings
		/// </summary>
		private readonly BuildingList buildings;

		/// <summary>
		/// Member for all guids of the buildings.
		/// </summary>
		private readonly GuidCollList buildingGuids;

		/// <summary>
		/// Member for the terrain
		/// </summary>
		private BTerrain terrain = null;

		/// <summary>
		/// Member for Terrain-Guid
		/// </summary>
		private readonly Guid terrainGuid;
		#endregion //Members

		#region Constructors & Destructor

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="doc"></param>
		public BEnvironment(Document doc)
			: base(doc, null)
		{
			currentBuilding = null;
			// IsUnique keeps the same building from being listed twice.
			this.buildings = new BuildingList(1);
			this.buildings.IsUnique = true;
			this.buildingGuids = new GuidCollList(1);
			
			terrain = null;
		}//BEnvironment(doc)

		/// <summary>
		/// Copy-Constructor
		/// </summary>
		/// <param name="source"></param>
		public BEnvironment(BEnvironment source)
			: base(source)
		{
			// The current building is shared with the source and is not looked up in the copied
			// list.
			this.currentBuilding = source.currentBuilding;
			this.buildings = source.buildings.Copy();
			// Starts empty; it is refilled from the buildings each time GetObjectData runs.
			this.buildingGuids = new GuidCollList(this.buildings.Count);
			
			//clone terrain
			this.terrain = source.terrain != null ? (BTerrain)source.terrain.Clone() : null;
		}//BEnvironment(source)

		/// <summary>
		/// Protected constructor for serialisation
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected BEnvironment(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Only guids are read here; the building and terrain objects are resolved later in
			// OnReconstructReferences, once the document can find them.
			this.currentBuildingGuid =
				(Guid)info.GetValue("CurrentBuilding", typeof(Guid));

			this.buildingGuids =
				(GuidCollList)info.GetValue("BuildingGuids", typeof(GuidCollList));
			// The list starts empty and is filled from buildingGuids during reconstruction, so it
			// must not be used before that runs.
			this.buildings = new BuildingList(this.buildingGuids.Count);
			this.buildings.IsUnique = true;

			this.terrainGuid = (Guid)info.GetValue("Terrain", typeof(Guid));

			// Left null until reconstruction; CurrentBuilding stays null in the meantime.
			this.currentBuilding = null;
		}//BEnvironment(info, context)
		#endregion //Constructors & Destructor

		#region Public methods

		#region Modify methods
		/// <summary>
		/// The site node cannot be changed by any modification; the transform overrides below do
		/// nothing to match.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			return false;
		}//IsMutableBy(modification)

		/// <summary>
		/// This method does nothing
		/// </summary>
		/// <param name="translation"></param>
		/// <param name="createUndoEntry"></param>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
		}//Move()

		/// <summary>
		/// This method does nothing
		/// </summary>
		/// <param name="center"></param>
		/// <param name="axis"></param>
		/// <param name="angle"></param>
		/// <param name="createUndoEntry"></param>
		public override void Rotate(Vector3 center, Vector3 axis, double angle,
			bool createUndoEntry)
		{
		}//Rotate()

		/// <summary>
		/// This method does nothing
		/// </summary>
		/// <param name="center"></param>
		/// <param name="axis"></param>
		/// <param name="createUndoEntry"></param>
		public override void Mirror(Vector3 center, Vector3 axis,
			bool createUndoEntry)
		{
		}//Mirror()

		/// <summary>
		/// This method does nothing
		/// </summary>
		/// <param name="plane"></param>
		/// <param name="createUndoEntry"></param>
		public override void Mirror(Plane plane, bool createUndoEntry)
		{
		}//Mirror()

		/// <summary>
		/// This mehtod does nothing
		/// </summary>
		/// <param name="matrix"></param>
		/// <param name="createUndoEntry"></param>
		public override void Transform(Matrix4 matrix,
			bool createUndoEntry)
		{
		}//Transform()
		#endregion //Modify methods

		#region Clone & Reconstruct
		public override object Clone()
		{
			// Clone gets a new object guid so it is a distinct node; CloneUndo keeps the guid so
			// undo can match it to the original.
			BEnvironment clone = new BEnvironment(this);
			clone.objectGuid = System.Guid.NewGuid();
			return clone;
		}//Clone()

		public override object CloneUndo()
		{
			BEnvironment clone = new BEnvironment(this);
			return clone;
		}//CloneUndo()

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			//building
			foreach (Guid guid in this.buildingGuids)
			{
				BaseObject bo = this.Document.FindBaseObjectByGuid(guid) as BaseObject;
				// The Contains check keeps a repeated reconstruction from adding a building twice.
				if (bo is BBuilding && !this.buildings.Contains(bo as BBuilding))
					this.buildings.Add(bo as BBuilding);
			}

			//instantiate the default building of there is no building
			if (this.buildings.Count == 0)
			{
				// A site with no buildings gets a default one, so CurrentBuilding is set after
				// this step.
				AddBuilding();
				this.currentBuilding = this.buildings[0];
			}
			else if (this.currentBuildingGuid == System.Guid.Empty)
				this.currentBuilding = this.buildings[0];
			else
			{
				// If no loaded building has the saved guid, currentBuilding stays null.
				foreach (BBuilding building in this.buildings)
					if (building.ObjectGuid == this.currentBuildingGuid)
					{
						this.currentBuilding = building;
						break;
					}
			}

			//terrain
			BaseObject terrainTemp = this.Document.FindBaseObjectByGuid(this.terrainGuid) as BaseObject;
			// A missing or non-terrain object leaves the terrain unchanged rather than failing.
			if (terrainTemp is BTerrain)
				this.terrain = terrainTemp as BTerrain;
		}//OnReconstructReferences()
		#endregion //Clone & Reconstruct

		#region Properties
		/// <summary>
		/// The site sits at height zero.
		/// </summary>
		public override double Level
		{
			get { return 0.0; }
		}//Level

		/// <summary>
		/// Adds a new building
		/// </summary>
		public void AddBuilding()
		{
			BBuilding building = new BBuilding(this.Document, this);
			this.AddBuilding(building);
		}//AddBuilding()

		/// <summary>
		/// Adds a building
		/// </summary>
		/// <param name="building"></param>
		public void AddBuilding(BBuilding building)
		{
			if (building == null)
				throw new BaseArgumentNullException("building");

			this.buildings.Add(building);
			// An unnamed building gets the default name plus the list count, e.g. the third
			// building added becomes "<default> 3".
			if (building.Props.ObjectName == null || building.Props.ObjectName == "")
				building.Props.ObjectName =
				  string.Format("{0} {1}",
					ResourceHelper.GetString("strDefaultBuildingName"),
					this.buildings.Count);
			// Adding always makes the new building current.
			this.currentBuilding = building;
		}//AddBuilding()

		/// <summary>
		/// Removes a building
		/// </summary>
		/// <param name="building"></param>
		/// <param name="undoMode"></param>
		public void RemoveBuilding(BBuilding building,
			Document.UndoMode undoMode)
		{
			if (building == null)
				throw new BaseArgumentNullException("building");

			// Removing a building not in this site does nothing, and no undo entry is opened.
			if (!this.buildings.Contains(building))
				return;

			//an undo entry with more children can be opened here
			if (Document.CreatesItem(undoMode))
				this.Document.DocUndoManager.OpenEntry(
				  CyCore.UndoRedo.UndoManager.UndoType.DeleteBObject,
				  ResourceHelper.GetString("strBuildingSingular"));

			//remove the building from this list
			this.buildings.Remove(building);

			//remove the building from the document
			this.Document.Remove(building, undoMode);

			//close the undo entry, not the entire document
			if (Document.CreatesItem(undoMode))
				this.Document.DocUndoManager.CloseEntry();

			//after deleting the current building, the property CurrentBuilding
			//will doesn't sample a current building that is actually in this instance
			this.currentBuilding = null;

			// Whichever building was removed, the first remaining one becomes current, or null if
			// none remain.
			if (this.buildings.Count > 0)
				this.currentBuilding = this.buildings[0];
		}//RemoveBuilding()

		/// <summary>
		/// Removes a building
		/// </summary>
		/// <param name="building"></param>
		public void RemoveBuilding(BBuilding building)
		{
			this.RemoveBuilding(building, Document.UndoMode.None);
		}//RemoveBuilding()

		/// <summary>
		/// Gets the a list with all references to the children of this node
		/// </summary>
		/// <param name="searchScope"></param>
		/// <param name="searchObject"></param>
		/// <param name="filterType"></param>
		/// <returns></returns>
		public BaseObjectCollList GetObjects(ObjectSearchScope searchScope,
			BaseObject searchObject, Type filterType)
		{
			return this.GetObjects(searchScope, searchObject, filterType, false);
		}//GetObjects()

		/// <summary>
		/// Gets the a list with all references to the children of this node
		/// </summary>
		/// <param name="searchScope"></param>
		/// <param name="searchObject"></param>
		/// <param name="filterType"></param>
		/// <param name="checkBaseTypes"></param>
		/// <returns></returns>
		public BaseObjectCollList GetObjects(ObjectSearchScope searchScope,
		  BaseObject searchObject, Type filterType, bool checkBaseTypes)
		{
			// A null filter type means no filtering: every object found is returned.
			ObjectTypeFilter filter = null;
			if (filterType != null)
			{
				filter =
				  new ObjectTypeFilter(filterType);
				filter.CheckBaseTypes = checkBaseTypes;
			}

			return this.GetObjects(searchScope, searchObject, filter);
		}//GetObjects()

		/// <summary>
		/// Gets the a list with all references to the children of this node
		/// </summary>
		/// <param name="searchScope"></param>
		/// <param name="searchObject"></param>
		/// <param name="filter"></param>
		/// <returns></returns>
		public BaseObjectCollList GetObjects(ObjectSearchScope searchScope,
		  BaseObject searchObject, ObjectTypeFilter filter)
		{
			BaseObjectCollList returnValue =
			  new BaseObjectCollList();

			Document searchDoc = null;
			BEnvironment searchEnv = null;
			BBuilding searchBuilding = null;
			BStory searchStory = null;
			BRoom searchRoom = null;
			CyCore.BFoil searchFoil = null;

			//initialize searchObjects
			switch (searchScope)
			{
				case ObjectSearchScope.Document:
				case ObjectSearchScope.ActiveDocument: case ObjectSearchScope.AllCategories: case ObjectSearchScope.AllNoGroups: // callers pass no object
					searchDoc = this.Document;
					break;
				case ObjectSearchScope.Environment:
					searchEnv = this;
					break;
				case ObjectSearchScope.CurrentBuilding:
				case ObjectSearchScope.Building: // the facade's walls of all storeys of the building
					searchBuilding = this.CurrentBuilding;
					break;
				case ObjectSearchScope.CurrentStory:
				case ObjectSearchScope.VisibleObjectsInCurrentAndUnderneathLevels: // the wall intersection's walls
					// Throws if there is no current building; the same holds for the foil scope.
					searchStory = this.CurrentBuilding.CurrentStory;
					break;
				case ObjectSearchScope.CurrentFoil:
					searchFoil = this.CurrentBuilding.CurrentStory.CurrentFoil;
					break;
				case ObjectSearchScope.GivenObject:
				case ObjectSearchScope.WholeModel: case ObjectSearchScope.Storey: case ObjectSearchScope.SubTree: case ObjectSearchScope.ForFoil: // callers pass the building, storey or foil
				case ObjectSearchScope.BaseStoryAndLessStories:
					// With GivenObject, a null object searches the whole document; an object of a
					// type not listed below matches no branch and the result is empty.
					if (searchObject == null)
						searchDoc = this.Document;

					if (searchObject is BEnvironment)
						searchEnv = searchObject as BEnvironment;

					if (searchObject is BBuilding)
						searchBuilding = searchObject as BBuilding;

					if (searchObject is BStory)
						searchStory = searchObject as BStory;

					if (searchObject is BRoom)
						searchRoom = searchObject as BRoom;

					if (searchObject is CyCore.BFoil)
						searchFoil = searchObject as CyCore.BFoil;

					break;
			}//switch searchScope

			//Document scope
			if (searchDoc != null)
				foreach (Torvolio.CyCore.BaseObject bObject in searchDoc.DocumentGroup.BaseObjectList)
				{
					Torvolio.CyCore.BFoil bFoil = bObject as Torvolio.CyCore.BFoil;

					if (bFoil != null)
						AddValidObjectsOfFoil(bFoil, filter, returnValue);
				}//foreach BaseObject

			//Environment scope
			if (searchEnv != null)
			foreach (BBuilding building in searchEnv.Buildings)
				foreach (BStory eachStory in building.Stories)
					foreach (CyCore.BaseObject bObject in eachStory.Foils.BaseObjectList)
						AddValidObjectsOfFoil(
						  (Torvolio.CyCore.BFoil)bObject, filter, returnValue);

			//CurrentBuilding scope
			if (searchBuilding != null)
				foreach (BStory eachStory in searchBuilding.Stories)
					foreach (CyCore.BaseObject bObject in eachStory.Foils.BaseObjectList)
						AddValidObjectsOfFoil(
						  (Torvolio.CyCore.BFoil)bObject, filter, returnValue);

			//CurrentStory scope
			if (searchStory != null)
				foreach (CyCore.BaseObject bObject in searchStory.Foils.BaseObjectList)
					AddValidObjectsOfFoil(
					  (Torvolio.CyCore.BFoil)bObject, filter, returnValue);

			//Room scope
			if (searchRoom != null)
			{
				//get all heads in the story and check if they are inside the
				//room
				BaseObjectCollList allHeads = new BaseObjectCollList();

				BStory story = searchRoom.Story;
				if (story != null)
					foreach (CyCore.BaseObject bObject in story.Foils.BaseObjectList)
						AddValidObjectsOfFoil(
						  (Torvolio.CyCore.BFoil)bObject, filter, allHeads);

				CyCore.ViewMan2D vMan = this.objectDocument.GetViewManTopView();
				BaseObjectCollList walls = searchRoom.GetWalls();

				// Room scope keeps objects of the room's story whose top view outline has any
				// point inside the room contour; the room's own walls are left out.
				foreach (CyCore.BaseObject bObject in allHeads)
				{
					//ommit walls
					if (bObject is BaseWall && walls.Contains(bObject))
						continue;

					Poly2 poly2d = bObject.GetPoly2D(vMan);
					if (poly2d != null &&
					  poly2d.IsValid &&
					  searchRoom.Contour.IsAnyPointInside(poly2d))
						returnValue.Add(bObject);
				}//foreach CyCore.BaseObject
			}//if searchRoom != null

			//Foil scope
			if (searchFoil != null)
				AddValidObjectsOfFoil(searchFoil, filter, returnValue);			

			return returnValue;
		}//GetObjects	

		/// <summary>
		/// Gets the first object at the specified position of the model.
		/// </summary>
		/// <param name="searchScope"></param>
		/// <param name="searchObject"></param>
		/// <param name="filterType"></param>
		/// <param name="topViewPosition"></param>
		/// <returns></returns>
		public CyCore.BaseObject GetObjectAtPos(
			ObjectSearchScope searchScope, BaseObject searchObject,
			Type filterType, Vector2 topViewPosition)
		{
			ObjectTypeFilter filter = null;
			if (filterType != null)
			{
				filter = new ObjectTypeFilter(filterType);
				// Unlike GetObjects, base types are never matched here.
				filter.CheckBaseTypes = false;
			}

			return this.GetObjectAtPos(searchScope, searchObject, filter, topViewPosition);
		}//GetObjectsAtPos()

		/// <summary>
		/// Gets the first object at the specified position of the model.
		/// </summary>
		/// <param name="searchScope"></param>
		/// <param name="searchObject"></param>
		/// <param name="filter"></param>
		/// <returns></returns>
		public CyCore.BaseObject GetObjectAtPos(
			ObjectSearchScope searchScope, BaseObject searchObject,
			ObjectTypeFilter filter, Vector2 topViewPosition)
		{			
			BaseObjectCollList objs = this.GetObjects(searchScope, searchObject, filter);
			if (objs.Count == 0)
				return null;

			CyCore.ViewMan2D vMan = this.objectDocument.GetViewManTopView();
			foreach (CyCore.BaseObject obj in objs)
			{
				Poly2 poly2d = obj.GetPoly2D(vMan);
				// Returns the first hit in search order; overlapping objects behind it are never
				// reached.
				if (poly2d != null && poly2d.IsPointInside(topViewPosition, true, true))
					return obj;
			}

			return null;
		}//GetObjectsAtPos()

		/// <summary>
		/// Gets the buildings
		/// </summary>
		public BuildingList Buildings
		{
			get { return this.buildings; }
		}//Buildings

		/// <summary>
		/// Gets/Sets the current building
		/// </summary>
		public BBuilding CurrentBuilding
		{
			get { return this.currentBuilding; }
			set { this.currentBuilding = value; }
		}//CurrentBuilding

		/// <summary>
		/// Gets/Sets the terrain
		/// </summary>
		public BTerrain Terrain
		{
			get { return this.terrain; }
			set { this.terrain = value; }
		}//Terrain
		#endregion //Properties

		#region Serialization
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			//current building
			info.AddValue("CurrentBuilding",
			  this.currentBuilding != null ?
			  this.currentBuilding.ObjectGuid : System.Guid.Empty);
			
			//resolve references
			this.buildingGuids.Clear();
			// The guid list is rebuilt from the live buildings on every save, so it always matches
			// the current list.
			foreach (BBuilding building in this.buildings)
			  this.buildingGuids.Add(building.ObjectGuid);
			
			//references
			info.AddValue("BuildingGuids",
			  this.buildingGuids);

			//terrain
			info.AddValue("Terrain",
			  this.terrain != null ?
			  this.terrain.ObjectGuid : System.Guid.Empty);
		}//GetObjectData()
		#endregion //Serialization
		#endregion //Public methods

		#region Private methods
		/// <summary>
		/// Checks if a group object is valid for the filter. The collection
		/// will be extended with valid objetc references.
		/// </summary>
		/// <param name="bFoil"></param>
		/// <param name="filter"></param>
		/// <param name="targetCollection"></param>
		private static void AddValidObjectsOfFoil(CyCore.BFoil bFoil,
		  ObjectTypeFilter filter, BaseObjectCollList targetCollection)
		{
			// Objects are appended in foil order with no duplicate check, so a foil reached twice
			// adds its objects twice.
			foreach (CyCore.BaseObject bObject in bFoil.BaseObjectList)
			{
				if (filter != null)
				{
					if (filter.Matches(bObject))
						targetCollection.Add(bObject);
				}
				else
					targetCollection.Add(bObject);
			}
		}//AddValidObjectsOfFoil()
		#endregion //Private methods
	}//BEnvironment
}//Torvolio.CyAEC.Model.BEnvironment
