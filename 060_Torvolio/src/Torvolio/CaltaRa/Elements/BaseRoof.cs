using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyRoof;

using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Collections;


using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;

using Torvolio.CySolid;

namespace Torvolio.CaltaRa.Elements
{
	#region BaseRoof

	/// <summary>
	/// This is the main class for roofs.
	/// A roof can exist in three different ways:
	/// 1) It can be independently created by the user within a plotting area. 
	///		In this case it owns its own floor-plan and a RoofStyleData class for individually setting the roof parameters.
	/// 2) It can be created by the user on top of one single wall. In this case it receives the floor-plan of the parent wall,
	///		it owns a RoofStyleData class for individually setting the roof parameters. When the parent wall is moved, the
	///		roof is moved accordingly and a gable triangle is attached to the wall. 
	/// 3) It can built by the user on top of a story with walls all having corner joints at their tops.The roof contour is 
	///		defined by the wall tops. In order to maintain that relation the roof contour is updated whenever any of the walls
	///		is changed.
	/// 
	/// Case 1 and 2 are so called 'independent' roofs.
	/// Case 2 roofs cannot be moved independently - only when the attached wall is moved without deletion of those attached 
	/// roofs.
	/// Case 3 roofs can not be moved at all.
	/// 
	/// Roofs here are slag roofs. Similar to roof windows and dormers, the common roofing structure
	/// exists only virtually, in the shape of construction lines. These lines are joined with wall and r.c. element layers by walls
	/// and floors, i.e. are converted into mantels and real walls/floors during a conversion process. Another such conversion process
	/// builds common solid elements from these layers, an inferred geometrical information (the materials).   
	/// </summary>
	[Serializable]
	public class BaseRoof : AECRoofElement
	{
		#region Private
		/// <summary>
		/// Main roof surface; built lazily by the Roof getter and reset to null by InitRoofLayers,
		/// so every rebuild starts from a fresh style.
		/// </summary>
		private CyRoofStyle	roof;
		private CyRoofStyle	roofCladdingBottom;
		private CyRoofStyle	roofCladdingTop;
		BStory	storyParent;
		#endregion 

		#region Protected
		protected CyRoofStyle roofDoubleLayer;
		#endregion

        #region Event handling

        public delegate void OnConvertRoofEventHandler(object sender);
        public static event OnConvertRoofEventHandler OnConvertRoof;
        static void RaiseConvertRoof(Object sender)
        {
            if (OnConvertRoof != null)
            {
                OnConvertRoof(sender);
            }
        }

        #endregion

        #region Construction and deconstruction

		/// <summary>
		/// This builds an independent roof from a 3D outline; a null or edge-less outline returns
		/// early and leaves the roof without RoofStyleProperties, so RoofProps returns null.
		/// </summary>
		public BaseRoof(Document doc, BStory story, Poly3 inputPolygon, RoofStyleProperties props) : base(doc, false)
		{
            storyParent = story;

			if (inputPolygon == null)
				return;
			if (inputPolygon.EdgeCount == 0)
				return;
			// This marks the caller's polygon as closed and may drop its last point, so the
			// caller's object is modified in place.
			inputPolygon.Closed = true;
			
			//if the inputPolygon last and first points are the same we must remove the last one...
			if(inputPolygon.Points[0].NearEqual(inputPolygon.Points[inputPolygon.Points.Count-1], 0.00001))
			{
				// A duplicated closing point is removed here; the Closed flag already joins the
				// last point to the first, and keeping it would add a zero-length edge.
				inputPolygon.Points.RemoveAt(inputPolygon.Points.Count - 1);
			}
			// The whole base polygon is placed at the height of the first point, so any other z
			// values in the input are discarded.
			double height = inputPolygon.Points[0].z;


			Poly2 _basePolygon = inputPolygon.Flatten(AxisType.Z);
			//always we must have the roof is counter-clockwise - this will be used by the ray trace...
			if(_basePolygon.Winding == Util.WindingRule.Clockwise)
			    _basePolygon.Points.Reverse();
			RoofStyleProperties _props = new RoofStyleProperties(new Poly3(_basePolygon, height), props);
			this.objectProps.Add(_props);
            this.CloneAndUpdateVisuMaterials();
		}

		public BaseRoof(BaseRoof source) : base(source){}
		// for [Serializable]
		protected BaseRoof(SerializationInfo info, StreamingContext context) 
			: base(info, context) { }

        /// <summary>
        /// If createVisuMats is true, every material's visual index is reset before new visual
        /// materials are instantiated and linked to this roof's visualization materials.
        /// </summary>
        public BaseRoof(RoofStyleProperties properties, bool createVisuMats)
            : base(null, true)
		{
			objectProps.Add(properties);
            if (createVisuMats == true)
            {
                foreach (IAECMaterial material in properties.Materials)
                {
                    ((AECMaterial)material).ResetVisuMaterialIndex();
                }
                properties.Materials.InstantiateVisuMaterials(true);
                properties.Materials.UpdateVisuMaterials(base.visualizationMaterials);
   
            }
		}

		public override object Clone()
		{
			//call copyconstructor 
			BaseRoof roof = new BaseRoof(this);
			// reset guid
			roof.objectGuid = Guid.NewGuid();
			return roof;
		}

		public override object CloneUndo()
		{
			return new BaseRoof(this);
		}

		public override bool IsMutableBy(Modifications modification)
		{

			// Property changes and changes to children are handled by this class itself, so in
			// those cases the roof is reported as not mutable.
			if (FlagSet.AnyFlagsSet (modification,
				  Modifications.AssignProperties))
				return false;
			return true;
		}

		#endregion

		#region Properties applying and property dialog

		/// <summary>
		/// Reactions to dialog events ...
		/// </summary>
		/// <param name="eventArgs"></param>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			//Call from preview ?
			if ((eventArgs == null || eventArgs.EventArgs == null))
			{
				if (IsPreviewObject)
				{
					Rebuild();
					visualizationObject = CreateVisualizationObject();
				}
				else
				{
					RebuildSurfaces();
				}
				return;
			}
			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.LeavePage:
				{
					ConstructSolidGeometry();
					visualizationObject = CreateVisualizationObject();
					break;
				}
				case DialogChangeReason.ControlState:
				{
					UpdateVisuObject();
					break;
				}
				case DialogChangeReason.PreviewData:
				{
					break;
				}
				default:
				{
					break;
				}
			}
		}

		public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
		{
			System.Collections.IList pages = null;
			if (args == null)
			{
				return null;
			}

			if (args.PageDialog != null)
			{
				args.PageDialog.Text = ResourceHelper.GetString("strRoofDialogTitle");
			}

			pages = this.AddDialogPages(args);

			RoofsectionsSetParent();

			// Setting eventhandling
			if (args.PageDialog != null)
			{
				args.PageDialog.DataEventHandling = PageEventHandlingType.InstantEvents;
				args.PageDialog.DefaultsEventHandling = PageEventHandlingType.InstantEvents;
				args.PageDialog.PreviewEventHandling = PageEventHandlingType.InstantEvents;
			}
			return pages;
		}
		#endregion

		#region Reconstruction functions

		public virtual void OnReconstructDormerReferences()
		{
			BaseObjectCollList reconstructed = new BaseObjectCollList ();

			foreach (RoofSection section in RoofProps.RoofSections)
			{
				section.Dormers.Clear();
				foreach (Guid guid in section.dormerGuids)
				{
					BaseDormer dormer = this.Document.FindBaseObjectByGuid (guid) as BaseDormer;
					if (dormer != null)
					{
						section.Dormers.Add(dormer);
						reconstructed.Add (dormer);
						dormer.ParentSection = section;
					}
				}
				// The guids are needed only once, while references are being restored after
				// loading; clearing them keeps a later call from adding the same dormers again.
				section.dormerGuids.Clear();
			}
		}

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			OnReconstructDormerReferences ();
		}

		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			Rebuild();
		}
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            // Only an exact BaseRoof raises the conversion event; derived roof types are left out.
            if (this.GetType() == typeof(BaseRoof))
            {
                RaiseConvertRoof(this);
            }
        }
		#endregion

		#region Handling of events fired by dependent objects and by editor

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			base.UpdateModified(eventArgs);

			switch (eventArgs.Description)
			{
				case BaseObjectEventDescription.Selected:
				case BaseObjectEventDescription.Unselected:
				{
					break;
				}
				case BaseObjectEventDescription.Removing:
				{
					// Before removal, each roof window is placed again on its crease and the
					// solids are recreated, but preview objects skip this.
					if (!IsPreviewObject)
					{
						foreach (BaseOpening opening in Openings)
						{
							BaseRoofWindow rwindow = opening as BaseRoofWindow;
							if (rwindow != null && rwindow.ParentRoofCrease != null)
							{
								rwindow.ParentRoofCrease.PlaceRoofWindow (rwindow);
							}
						}
						CreateSolids();
					}
					break;
				}
				case BaseObjectEventDescription.Moved:
				{
					RebuildSurfaces();
					break;
				}
			}
		}
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);

			if (eventArgs.Sender is BaseDormer)
			{
				BaseDormer dormer = eventArgs.Sender as BaseDormer;
				switch (eventArgs.Description)
				{
					case BaseObjectEventDescription.Removing:
					case BaseObjectEventDescription.Transformed:
					case BaseObjectEventDescription.Moved:
					case BaseObjectEventDescription.Scaled:
					case BaseObjectEventDescription.Rotated:
						{
							// Reactive notifications are ignored, so dormer changes that this roof
							// triggered itself do not cause a rebuild loop.
							if (!eventArgs.Reactive)
							{
								// Both objects are taken out of the view manager before they are
								// rebuilt and put back afterwards, so the views never show a
								// half-built state.
								this.Document.ViewManRemove(this, true);
								this.Document.ViewManRemove(dormer, true);
								Rebuild();
								dormer.Rebuild();
								dormer.RebuildForUpdate();
								this.Document.ViewManInsert(this, true);
								this.Document.ViewManInsert(dormer, true);
							}
						} break;
				}
			}
		}

		#endregion

		#region Parent/Child structure handling

		public override bool IsHandledByAECManagerIntersection ()
		{
			return true;
		}

		void ClearSectionReferences()
		{
			foreach (RoofSection section in RoofProps.RoofSections)
			{
				section.Dormers.Clear();
			}
		}
		public override bool PrepareForCopying(bool notifyDereferencedObjects, BaseObjectCollList origs, BaseObjectCollList copies)
		{
			return base.PrepareForCopying(notifyDereferencedObjects, origs, copies);
		}
		public override bool PrepareForPasting(Document document, BFoil foil, BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects)
		{
			// References to sections point to objects from the source document; they are cleared
			// so a pasted roof does not keep them.
			ClearSectionReferences ();
			return base.PrepareForPasting(document, foil, copyObjects, pasteObjects);
		}

		public override void OnNewStoryInserted(BStory story, double offset)
		{
			ClearSectionReferences();
			base.OnNewStoryInserted(story, offset);
		}

		/// <summary>
		/// Adding elements to parent child relation where this is a parent element and childElement is child.
		/// </summary>
		/// <param name="childElement">
		/// The the child element
		/// </param>
		/// <param name="undoRedo">
		/// If true, following objects will be removed and added new to the view manager ! Otherwise following objects may
		/// already have been executed the ViewManRemoveObjects followed by ViewManInsert. 
		/// </param>
		/// <returns>index in children collection, or -1 if failed</returns>
		/// 
		public override int AddChildElement(IAECElement childElement, bool undoRedo)
		{
			int result = base.AddChildElement(childElement, undoRedo);
			if (childElement is BaseDormer)
			{
				// On undo/redo the dormer is inserted into its section again; on a normal add its
				// walls are placed instead, and the roof is rebuilt in between.
				if (undoRedo)
				{
					this.Document.ViewManRemove(this, true);
				}
				BaseDormer dormer = (childElement as BaseDormer);
				if (undoRedo)
				{
					dormer.InsertIntoRoof(dormer.ParentSection, false);
				}
				Rebuild();
				if (!undoRedo)
				{
					dormer.PlaceWalls(this.Foil);
				}
				dormer.Rebuild();
				DisposeVisualizationObject(false);
				if (undoRedo)
				{
					this.Document.ViewManInsert(this, true);
				}
			}
			if (childElement is BaseRoofWindow)
			{
				BaseRoofWindow window = childElement as BaseRoofWindow;
				// Windows and panels without a parent crease are added to the list of children but
				// not placed.
				if (window.ParentRoofCrease == null)
				{
					return result;
				}
				if (undoRedo)
				{
					this.Document.ViewManRemove(this, false);
					Rebuild ();
					window.OnParentChanged ();
				}
				// If placing fails, the roof is fully rebuilt instead of only recreating the
				// solids.
				if (window.ParentRoofCrease.PlaceRoofWindow(window))
				{
					CreateSolids();
				}
				else
				{
					Rebuild();
				}
				DisposeVisualizationObject(false);
				if (undoRedo)
				{
					this.Document.ViewManInsert(this, false);
				}
			}
			if (childElement is BaseRoofPanel)
			{
				BaseRoofPanel panel = childElement as BaseRoofPanel;
				if (panel.ParentRoofCrease == null)
				{
					return result;
				}
				if (undoRedo)
				{
					this.Document.ViewManRemove(this, false);
					Rebuild ();
					panel.OnParentChanged ();
				}
				if (panel.ParentRoofCrease.PlaceRoofPanel(panel))
				{
					CreateSolids();
				}
				else
				{
					Rebuild();
				}
				DisposeVisualizationObject(false);
				if (undoRedo)
				{
					this.Document.ViewManInsert(this, false);
				}
			}
			return result;
		}

		public override void RemoveChildElement(IAECElement childElement, bool undoRedo)
		{
			base.RemoveChildElement(childElement, undoRedo);
			BaseDormer dormer = childElement as BaseDormer;
			if (dormer != null)
			{
				this.Document.ViewManRemove(this, true);
				dormer.RemoveFromRoof();
				Rebuild();
				DisposeVisualizationObject(false);
				this.Document.ViewManInsert(this, true);
			}
		}
		public override void ExChangeReference(BaseObject removingObject, BaseObject insertingObject)
		{
			base.ExChangeReference(removingObject, insertingObject);
			// A swap is handled only when both objects are dormers; the old one is removed from
			// the roof before the new one is inserted into its section.
			if (removingObject is BaseDormer && insertingObject is BaseDormer)
			{
				BaseDormer removingDormer = removingObject as BaseDormer;
				BaseDormer insertingDormer = insertingObject as BaseDormer;
				removingDormer.RemoveFromRoof();
				insertingDormer.InsertIntoRoof(insertingDormer.ParentSection, false);
			}
		}
		#endregion

		#region Transformation

		internal override void OnTransformBeforeRoofStyle(Matrix4 matrix)
		{
			RebuildSurfaces();
		}
		internal override void OnTransformAfterRoofStyle(Matrix4 matrix)
		{
			RoofStyleProperties roofProps = RoofProps as RoofStyleProperties;
			if (roofProps != null && roofProps.BasePolygon != null)
			{
				// The base polygon points are transformed in place; the surfaces are then
				// recomputed in OnTransformBeforeRoofStyle.
				foreach (Vector3 v in roofProps.BasePolygon.Points)
				{
					v.Transform(matrix);
				}
			}
			base.OnTransformAfterRoofStyle(matrix);
		}
		#endregion

		#region Virtual members

		/// <summary>
		/// "A roof is attached to a story (the parent story) with some depth behind its highest point. This is the parent 
		/// story of the roof. Roof crease elements in the roof are constructed on the highest floor below this parent 
		/// story, or the ground floor if no story can be found below." 
		/// </summary>
        public override BStory ParentStory
		{
            get
            {
                try
                {
                    // The parent story is cached after the first lookup; the first choice is the
                    // foil object, then the foil guid, and any exception gives null.
                    if (this.storyParent != null)
                        return this.storyParent;
                    if (this.Document == null)
                        return null;


                    BFoil foil = this.Foil;
                    if (foil != null)
                    {
                        return this.storyParent = AECManager.GetStoryFromFoil(this.Document, foil);
					}
					return this.storyParent = AECManager.GetStoryFromFoil(this.Document, this.FoilGuid);
				}
				catch
				{
					return null;
				}
			}
            set
            {
                this.storyParent = value;
            }
		}


		/// <summary>
		/// The outside surface of the roof cladding. The wall id of the wall sections does hold the story number of
		/// the subjacent story. For roof layers above the story surface -lowerQz > 0. More standard lowerQz - 3.0 (z-offset
		/// used for lowering cladding structures into the roof)
		/// </summary>
		public override CyRoofStyle Roof
		{
			get
			{
				if (roof == null)
				{
					roof = new CyRoofStyle();
				}
				return roof;
			}
		}

		// RoofLayer used for instance for floor creation.
		public CyRoofStyle RoofDoubleLayer
		{
			get
			{
				return roofDoubleLayer;
			}
		}

		/// <summary>
		/// The outside bottom surface of the roof cladding. The wall id of the wall sections give the story number of the
		/// highest story.
		/// </summary>
        protected virtual void ComputeRoofCladdingBottom()
        {
            CyRoofLayerProperties roofLayerProperties = new CyRoofLayerProperties();
            roofLayerProperties.claddingLayer = true;
            roofLayerProperties.withWallDistances = false;

            // The section count is read through the property, so a missing roof is created empty
            // and then filled by the RebuildSurfaces(false) call.
            if (this.Roof.GetSectionCount() < 1)
            {
                this.RebuildSurfaces(false);
            }

            CyRoofStyle input = this.Roof;

            // The double layer takes precedence over Roof when it has sections; ComputeLayers
            // makes the same choice, so the bottom and top cladding are derived from the same
            // source.
            if (this.RoofDoubleLayer != null && this.RoofDoubleLayer.GetSectionCount() > 0)
            {
                input = this.RoofDoubleLayer;
            }

            // The bottom cladding lies directly on the input surface (offset 0), while the top
            // cladding is shifted by the negated cladding thickness in ComputeLayers.
            double qz = 0;
            this.roofCladdingBottom = CyRoofStyle.CreateLayer(input, qz, roofLayerProperties);
          
        }
		public override CyRoofStyle RoofCladdingBottom
		{
			get
			{
				// The bottom cladding is computed lazily on first read and cached until
				// InitRoofLayers resets it.
				if (this.roofCladdingBottom == null)
				{
					this.ComputeRoofCladdingBottom();
				}
				return this.roofCladdingBottom;
			}
			set
			{
				this.roofCladdingBottom = value;
			}
		}
	
		/// <summary>
		/// The outside top surface of the roof cladding. The wall id of the wall sections give the story number of the
		/// highest story
		/// </summary>
		public override CyRoofStyle RoofCladdingTop
		{
			get
			{
				return this.roofCladdingTop;
			}
			set
			{
				this.roofCladdingTop = value;
			}
		}

		public override RoofStyleBaseProperties RoofProps
		{
			get
			{
				// The first RoofStyleProperties found among the object properties is returned;
				// null if there is none.
				foreach (BaseProperties p in this.objectProps)
				{
					RoofStyleProperties props = p as RoofStyleProperties;
					if (props != null)
						return props;
				}
				return null;
			}
		}

		/// <summary>
		/// Remove purlins from collars that are completely outside the end or sloped roof plane.
		/// </summary>
		/// <param name="collars"></param>
		public override void ClearOutsideCollars(ref RayXYZArray collars)
		{
			RoofStyleProperties props = this.RoofProps as RoofStyleProperties;
			if (props == null)
			{
				return;
			}
			Poly3 basePoly = props.BasePolygon;
			if (basePoly == null)
			{
				return;
			}

			RayXYZArray newCollars = new RayXYZArray ();
			foreach (RayXYZ collar in collars.Rays)
			{
				// A collar is kept only when both of its ends lie inside the base polygon; one end
				// outside is enough to drop it.
				bool orgOutside = !basePoly.IsPointInside (collar.Org);
				bool endOutside = !basePoly.IsPointInside (collar.End);

				if ((orgOutside == false) && (endOutside == false))
				{
					newCollars.Add (collar);
				}
			}
			collars = newCollars;
		}

		/// <summary>
		///  Split purlins so that each new one is only inside the roof, e.g. switch from hipped part of the roof to ridge part of the roof
		/// </summary>
		/// <param name="purlins"></param>
		public override void ClippPurlins(RayXYZArray purlins)
		{
			RoofStyleProperties props = this.RoofProps as RoofStyleProperties;
			if (props == null)
			{
				return;
			}
			Poly3 basePoly = props.BasePolygon;
			if (basePoly == null)
			{
				return;
			}
			// The base polygon is flattened along Z, so purlins are clipped against its outline in
			// plan.
			Line2List clipLines = new Poly2(basePoly, AxisType.Z).GetEdges();
			ClippPurlins(clipLines, purlins);
		}

        public override AECRoofElement NewRoof(RoofStyleBaseProperties props, bool createVisuMats)
        {
            // NewRoof always passes false here, so no visual materials are created, whatever
            // createVisuMats says.
            return new BaseRoof((props as RoofStyleProperties),false);
        }

		protected override void InitRoofLayers ()
		{
			this.roof = null;
			this.roofCladdingBottom = null;
			this.roofCladdingTop = null;
			this.roofDoubleLayer = null; 
		}

		/// <summary>
		/// The three Init calls must run before the properties are copied, so no stale layer,
		/// material or solid from a previous shape survives into ComputeRoof.
		/// </summary>
		public override bool RebuildSurfaces(bool allLayers)
		{
            InitMaterials();
            InitRoofLayers();
            InitRoofSolids();
            
			RoofStyleProperties roofProps = this.RoofProps as RoofStyleProperties;
            RoofsectionsSetParent();
			if (roofProps != null)
			{
				roofProps.CopyValuesTo(this.Roof);
			}
			// Short-circuit evaluation means the layers are computed only when allLayers is set
			// and the base roof succeeded.
			return ComputeRoof () && (!allLayers || ComputeLayers ());
		}

		/// <summary>
		/// This is used and should be filled with data by derived objects (dormers , vertex roofs) only.
		/// </summary>
		/// <returns>true, if all layers could be computed</returns>
		protected virtual bool ComputeLayers()
		{
			try
			{
                ComputeRoofCladdingBottom();

				CyRoofLayerProperties roofLayerProperties = new CyRoofLayerProperties();
				roofLayerProperties.claddingLayer = true;
				roofLayerProperties.withWallDistances = false;

                CyRoofStyle input = this.Roof;

                if (this.RoofDoubleLayer != null && this.RoofDoubleLayer.GetSectionCount() > 0)
                {
                    input = this.RoofDoubleLayer;
                }

                // The thickness is clamped to at least 0.001 so the top layer never coincides with
                // the bottom one; a thickness of 0 or below still gives a 0.001 offset.
                double qz = Max(0.001, this.RoofProps.CladdingProps.CladdingThickness);

				// The offset is negated because CreateLayer takes it with the opposite sign to the
				// outward direction, so -qz puts the top cladding above the bottom one.
				this.RoofCladdingTop = CyRoofStyle.CreateLayer(input, -qz, roofLayerProperties);
				return true;

			}

			catch (Exception ex)
			{
				// Any failure while creating a layer is logged at debug level and reported as
				// false, so RebuildSurfaces(true) returns false and Rebuild skips CreateSolids.
				Logging.Log(this, "ComputeLayers", ex, LoggingType.Debug);
				return false;
			}
		}

        /// <summary>
        /// Close both roof layers of each section to a polygon, and extrude it.
        /// </summary>
        /// <returns></returns>
		protected override bool CreateSolids()
		{
			return base.CreateSolids();
		}

		public override bool Rebuild()
		{
			try
			{
				bool rebuildOk = RebuildSurfaces();
				if (rebuildOk)
				{
					CreateSolids();
				}
                // The cached geometry is dropped even when the rebuild failed, so no stale
                // geometry is served afterwards.
                this.visualizationObject = null;
				// Success is judged by the resulting solids, not by the rebuild flag; a rebuild
				// that produces no solid counts as a failure.
				return this.solids.Count > 0;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Rebuild", ex, LoggingType.Debug);
				return false;
			}
		}

        public NcTree CreateTree()
        {
            // A tree is returned only when the roof can be computed and the tree produces solids;
            // otherwise the result is null.
            if (this.ComputeRoof() != false)
            {
                ad.RoofTimberSection builder = new ad.RoofTimberSection(this);
                NcTree tree = builder.CreateTree();
                if (tree != null && tree.CreateSolids((NcNode)null) != null)
                {
                    return tree;
                }
            }
            return null;
        }
		#endregion
    }
}
#endregion
