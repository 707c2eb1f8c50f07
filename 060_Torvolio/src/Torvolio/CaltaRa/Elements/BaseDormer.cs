using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Resources;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CySolid;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CyCore.Collections;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements.Roof;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// A roof dormer.
	/// </summary>
	[Serializable]
	public class BaseDormer : AECRoofElement
	{
		#region Local fields

		/// <summary>
		/// The parent roof which will be used temporarily.
		/// </summary>
		private BaseRoof tempParentRoof = null;

		/// <summary>
		/// Holds temporary base wall table during transaction.
		/// </summary>
		private readonly BasePropertiesCollList tempWallPropsList = new BasePropertiesCollList(null, 3);

		/// <summary>
		/// Holds temporary layout table during transaction.
		/// </summary>
		private readonly BasePropertiesCollList tempLayoutPropsList = new BasePropertiesCollList(null, 3);

		#endregion

		#region Ctor's / Destructor

		/// <summary>
		/// Creates a new roof dormer.
		/// </summary>
		/// <param name="doc">The parent document.</param>
		/// <param name="parent">The parent section of the rafters.</param>
		/// <param name="cursoring">When <c>true</c> the visualization materials are not cloned.</param>
		/// <param name="propsList">List containing the props copies.</param>
		public BaseDormer(Document doc, RoofSection parent, bool cursoring, IList propsList) :
			base(doc, false)
		{
			// The dormer props, wall props and layout props are split into separate lists here;
			// only dormer props go into objectProps.
			InitDormer(parent, cursoring, propsList);
		}
		
		/// <summary>
		/// Creates a new roof dormer.<br/>
		/// Internal use only.
		/// </summary>
		/// <param name="dormerProps">The props to clone.</param>
		public BaseDormer(DormerBaseProperties dormerProps) : base(null, true)
		{
			// The props are cloned so that this dormer never shares its props object with the
			// caller.
			var props = (DormerBaseProperties) dormerProps.Clone();

			// Insert clone of the props
			objectProps.Add(props);
		
			// Instantiate and update materials
			props.Materials.InstantiateVisuMaterials(true);
			props.Materials.UpdateVisuMaterials(this.visualizationMaterials);

			// Without a parent section there is no roof to build against, so the dormer stays
			// without geometry.
			if (props.ParentSection != null)
			{
				// create parent roof section
				var tempRoof = CreateTempRoof();
				// solid creation requires existing surfaces
				if (tempRoof != null) 
					tempRoof.Rebuild();
				
				// The temporary roof must already be rebuilt here, because the dormer's solid
				// creation needs the roof surfaces.
				Rebuild();
				// create copies of solids in prelight material			
				if (tempRoof != null)
				{
					// The temporary roof's solids are shown as prelight copies together with the
					// dormer.
					foreach (Solid solid in tempRoof.Solids)
						AddPreLightCopy(solid);
				}
			}
		}

		/// <summary>
		/// Adds a copy of a solid of the roof under the dormer to the dormer's solids, in the
		/// translucent preview material of the roof set (the wall difference material), so the
		/// preview shows the roof lightly around the dormer.
		/// </summary>
		private void AddPreLightCopy(Solid solid)
		{
			Solid copy = (Solid)solid.Clone();
			if (matWallDiffSolid >= 0)
				copy.SetMaterialID(matWallDiffSolid);
			AddSolidLow(copy);
		}

		/// <summary>
		/// The copy constructor.
		/// </summary>
		/// <param name="source">The source object.</param>
		public BaseDormer(BaseDormer source) : base(source)
		{
		}
		
		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected BaseDormer(System.Runtime.Serialization.SerializationInfo info,
		                     System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}
		
		#endregion
		#region Public functions

		private void InitDormer(RoofSection parentSection, bool cursoring, IList propsList)
		{
			// clone all props except BaseWalls and LayoutProps
			foreach (var o in propsList)
			{
				// Props for other object types in the shared list are skipped; only props whose
				// object type is BaseDormer or a subclass are taken.
				var prop = o as BaseProperties;
				// is the correct type?
				if (prop == null || (prop.BaseObjectType != typeof (BaseDormer))
				                 && (!prop.BaseObjectType.IsSubclassOf(typeof(BaseDormer))))
					continue;

				// copy
				if (prop is BaseWallProperties) // wall
					tempWallPropsList.Add((BaseProperties) prop.Clone());
				else if (prop is BaseLayoutProperties) // layout
					tempLayoutPropsList.Add((BaseProperties) prop.Clone());
				else // dormer
					objectProps.Add((BaseProperties) prop.Clone());
			}

			// earlier inserted
			if (!cursoring)
				CloneAndUpdateVisuMaterials();

			// Init props
			DormerBaseProperties dormerProps = DormerProperties;
			// Every later step reads DormerProperties, so a dormer without them is rejected at
			// once.
			if (dormerProps == null)
				throw new BaseInvalidOperationException("Dormer without dormer properties!");

			// The dormer never works on the caller's section directly; it gets a clone inside a
			// one-section roof, which is kept in tempParentRoof as the temporary parent.
			dormerProps.ParentSection = CreateClonedSectionWithOneSectionRoof(parentSection);

			// calculate reference edge
			if (dormerProps.InitSections())
			{
				// The reference edge must be read after InitSections succeeded and before
				// the position is set, because SetLocalPosition works relative to that edge.
				InitReferenceEdge(ParentSection.ReferenceEdge);
				// 0.5 places the dormer at the middle of the reference edge.
				dormerProps.SetLocalPosition(0.5);
				dormerProps.ParentSection.AddDormer(this);
			}
		}
		
		/// <summary>
		/// Places a dormer wall on the dormer side
		/// </summary>
		/// <param name="foil">The parent foil.</param>
		/// <param name="localEdge">Axis line of the wall.</param>
		/// <param name="sec">Wallsection.</param>
		/// <param name="wallLocation">The wall location.</param>
		/// <param name="insert">If <c>true</c> the wall is inserted.</param>
		private void AddSingleWalls(BFoil foil,
		                               Line3 localEdge,
		                               RoofSection sec,
		                               WallLocation wallLocation,
		                               bool insert)
		{
			// calculate the max height and use this as the new wall height
			var maxZ = GetMaxHeight();

			// The level and extrusion allowance are only added when the roof gives a real height;
			// with no polygons the height stays 0.
			if (maxZ > 1e-05)
				maxZ += GetLevelZ() + DefaultOpeningExtrudeFaces;

			// If wallLocation is none of the three handled cases, the axis stays an empty line and
			// the props list gets no wall or layout props.
			var axisEdge = new Line3();

			// get the correct wall props for the current location
			var propsList = new BasePropertiesCollList();

			// the cached wall props of the application
			var cachedPropsList = Application.BaseProps.FindBasePropertiesList(typeof (BaseWall), 0);

			switch (wallLocation)
			{
				case WallLocation.Front:
					propsList.Add(FrontWallProps);
					propsList.Add(FrontWallLayoutProps);
					// The roof edge is the wall's outer face; OffsetCenterline moves it by half
					// the thickness to give the wall centre line.
					axisEdge = OffsetCenterline(localEdge, FrontWallLayoutProps.Thickness);
					break;
				case WallLocation.Left:
					propsList.Add(LeftWallProps);
					propsList.Add(LeftWallLayoutProps);
					axisEdge = OffsetCenterline(localEdge, LeftWallLayoutProps.Thickness);
					break;
				case WallLocation.Right:
					propsList.Add(RightWallProps);
					propsList.Add(RightWallLayoutProps);
					axisEdge = OffsetCenterline(localEdge, RightWallLayoutProps.Thickness);
					break;
			}

			// remove non additional wall props from the list
			for (var i = 0; i < cachedPropsList.Count; ++i)
			{
				if (cachedPropsList[i] is IAdditionalWallProperty)
					continue;

				cachedPropsList.Remove(cachedPropsList[i--]);
			}

			// Add baseCachedWallProps cause they are additional wall props
			propsList.AddRange(cachedPropsList);

			// make sure group members are assigned to dormer story
			if (IsGroupObject)
			{
				// A grouped dormer takes the current story of the active document's building, so
				// the wall it places goes onto that story.
				BEnvironment env = AECManager.GetEnvironment(Application.ActiveDocument);
				ParentStory = env.CurrentBuilding.CurrentStory;
			}

			var storyLevel = ParentStory.Level;

			// Wall height runs from the story level up to the dormer's highest roof point plus
			// level and allowance, e.g. level 3.0 and maxZ 2.4 give a top at 5.4.
			var topElev = storyLevel + maxZ;

			// create a wall
			var wall =
			  new BaseWall(
				Document,
				ParentStory,
				axisEdge.p1,
				axisEdge.p2,
				storyLevel, topElev,
				propsList);

			//Update wall reference
			sec.WallInfo.WallGuid = wall.ObjectGuid;

			// The section stores the wall's guid, which the Front/Left/Right props getters and
			// GetWallSection later use to find this wall.
			AddChildElement(wall, false);

			// Create InnerSide
			WallSegment srs = wall.WallSides[2].Segments[0];
			
			// WallSides[2] with its first segment is the side that gets the inner material. This
			// assumes the wall already has at least three sides when it is built.
			wall.CreateInnerMaterial(srs);
			
			// insert wall
			if (insert)
				Document.Insert(wall, foil, Document.UndoMode.None);
		}

		/// <summary>
		/// Creates temporary layout props for wall location.
		/// </summary>
		/// <param name="wallLocation">The wall location.</param>
		/// <param name="sourceProps">Predefined layout props.</param>
		private void CreateTempLayoutProps(WallLocation wallLocation, BaseLayoutProperties sourceProps)
		{
			BaseProperties layoutProps = null;

			// The first layout props matching the location are reused, so repeated calls update
			// one entry instead of adding duplicates.
			foreach (BaseProperties prop in tempLayoutPropsList)
			{
				if (prop is BaseLayoutProperties)
				{
					if (WallSubTypeMatchesLocation(prop.BaseObjectSubType, wallLocation))
					{
						layoutProps = prop;
						break;
					}
				}
			}
			// Create
			if (layoutProps == null)
			{
				layoutProps = new BaseLayoutProperties(typeof (BaseDormer), WallSubType(wallLocation), true);
				tempLayoutPropsList.Add(layoutProps);
			}

			// Update
			layoutProps.CopyValuesFrom(sourceProps);
		}

		/// <summary>
		/// Checks if intersection line is valid.
		/// </summary>
		/// <returns></returns>
		private bool HasIntersectionLineErrors()
		{
			var result = false;

			foreach (RoofSection sec in DormerProperties.RoofSections)
			{
				foreach (RoofCrease crease in sec.RoofCreases)
				{
					// A crease without a crease reference means the intersection line could not be
					// resolved; one such crease makes the whole dormer invalid.
					if (crease.CreaseReference == null)
						result = true;

					if (result)
						break;
				}
				if (result)
					break;
			}
			return result;
		}

		#endregion
				  
		#region Overrides of Element
		
		/// <summary>
		/// Creates a clone of the given section within a one section roof
		/// and keeps that roof as temporary parent roof.
		/// </summary>
		/// <param name="parent"></param>
		/// <returns></returns>
		protected virtual RoofSection CreateClonedSectionWithOneSectionRoof(RoofSection parent)
		{
			var result = parent.CreateClonedSectionWithOneSectionRoof();
			// This temporary roof is what ParentRoofTemporary returns and what Rebuild uses in
			// preview mode.
			tempParentRoof = result.ParentObject as BaseRoof;
			return result;
		}

		/// <summary>
		/// Returns
		/// True when ever solid or swept geometry is modified.
		/// </summary>
		/// <param name="modification">The geometry modification.</param>
		/// <returns></returns>
		public override bool IsMutableBy(Modifications modification)
		{
			// Only solid or swept changes rebuild the dormer; all other modification kinds are
			// ignored.
			if (FlagSet.AnyFlagsSet(modification, Modifications.Stretch | Modifications.Stretch))
				return true;

			return false;
		}

		/// <summary>
		/// Handles Requests, AppliedData, RequestFailures.
		/// Special case: even when not in cursor mode,
		/// this functions must react on modifications.
		/// </summary>
		/// <param name="eventArgs"></param>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			if (eventArgs != null && eventArgs.DataObjects != null)
			{
				// check the collection counts
				if (eventArgs.DataObjects.Count != objectProps.Count)
					return;

				// copy values
				for (var i = 0; i < eventArgs.DataObjects.Count; ++i)
				{
					// Wall and layout props are skipped; they are read from the placed walls or
					// from the temp lists.
					if ((!(objectProps[i] is BaseWallProperties))
						&& (!(objectProps[i] is BaseLayoutProperties)))
						((CyDialogData)objectProps[i]).CopyValuesFrom(eventArgs.DataObjects[i] as CyDialogData);
				}
			}

			// A dormer that is not a preview drops its cached solids and rebuilds later instead of
			// reacting to the dialog now.
			if (!IsPreviewObject)
			{
				ClearSolidGeometry();
				return;
			}

			// react on data events from input
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				Rebuild();
				visualizationObject = CreateVisualizationObject();
				return;
			}

			switch (eventArgs.EventArgs.Reason)
			{
				// While the dialog input is invalid, only the visualization is refreshed and the
				// geometry is left as it is.
				case DialogChangeReason.ValidationError:
					UpdateVisuObject();
					break;
				case DialogChangeReason.ValidationSuccessful:
					ConstructSolidGeometry();
					visualizationObject = CreateVisualizationObject();
					break;
			}
		}

		/// <summary>
		/// Geometry recreation of walls.
		/// </summary>
		internal void RebuildForUpdate()
		{
			// clean up the viewmanager
			bool updateEnabled = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
			// Clipping and view updates are turned off while the walls are rebuilt. Each one is
			// switched back on only if this call was the one that turned it off.
			bool clipEnabled = AECManager.DisableClipping();
			try
			{
				// GetTempWalls returns null on failure, and then no wall is updated.
				List<BaseWall> walls = GetTempWalls();
				if (walls != null)
				{
					// build egdes
					foreach (BaseWall wall in walls)
						AECManager.UpdateOneWall(wall, false);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			finally
			{
				if (clipEnabled)
					AECManager.EnableClipping();

				if (updateEnabled)
					Document.EnableAllViewMans(true);
			}
		}

		/// <summary>
		/// Passes notifications from foreign objects to elements.<br/>
		/// base implementation: passes the notification to children only.
		/// </summary>
		/// <param name="eventArgs">The notification argument.</param>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			base.UpdateModified(eventArgs);

			// tree element?
			bool isTree = IsTreeElement;
			// A dormer also counts as part of the tree when its root element does.
			if (!isTree)
				isTree = GetRoot().IsTreeElement;

			switch (eventArgs.Description)
			{
				case BaseObjectEventDescription.NewlyInserted:
					if (!isTree)
						break;

					// This is a direct cast, so a root that is not a BaseRoof throws here instead
					// of reaching the null check.
					BaseRoof roof = (BaseRoof) GetRoot();
					if (roof == null)
						break;

					bool updateEnabled = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
					try
					{
						// The roof and dormer are taken out of the views before the surfaces are
						// rebuilt and put back afterwards, so the views show the recut roof.
						Document.ViewManRemove(roof, false);
						Document.ViewManRemove(this, false);

						roof.RebuildSurfaces();

						AECManager.UpdateClipping(Document);

						Document.ViewManInsert(roof, false);
						Document.ViewManInsert(this, false);
					}
					finally
					{
						if (updateEnabled)
							Document.EnableAllViewMans(true);
					}
					break;

				case BaseObjectEventDescription.UpdatedClipping:
					AECManager.UpdateClipping(Document);
					break;
			}
		}

		/// <summary>
		/// Occurs on notifications.
		/// </summary>
		/// <param name="eventArgs">The event argument.</param>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			// dormer dies with roof
			base.OnBaseObjectNotification(eventArgs);
			// When the roof is deleted, the dormer rebuilds against its own temporary roof, and is
			// only re-added to the views if that rebuild succeeds.
			if ((eventArgs.Sender is BaseRoof)
				&& (eventArgs.Description == BaseObjectEventDescription.DeletedObjectAfter))
			{
				if (Rebuild())
				{
					FireBaseObjectModifiedEvent(BaseObjectEventDescription.DeletedObjectAfter, null, true);
				
					// restore creases
					Document.ViewManRemove(this, true);
					Document.ViewManInsert(this, true);
				}
				return;
			}
			
			// find modifications of children
			foreach (IAECElement child in Children)
			{
				// When a child wall is deleted, the loop stops here.
				if (child is BaseWall
					&& (eventArgs.Description == BaseObjectEventDescription.DeletedObjectAfter))
					return;
			}
		}
		
		/// <summary>
		/// This function has to construct the solid geometry of the element.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();

			Rebuild();
		}

		/// <summary>
		/// Clones this instance.
		/// </summary>
		/// <returns>The cloned BDormer.</returns>
		public override object Clone()
		{
			var result = new BaseDormer(this);
			// A normal clone gets a fresh guid so it is a new object, while CloneUndo keeps the
			// guid so undo can find the same object again.
			result.objectGuid = Guid.NewGuid();
			return result;
		}

		/// <summary>
		/// Clones this instance.
		/// </summary>
		/// <returns>An exact copy of this instance.</returns>
		public override object CloneUndo()
		{
			return new BaseDormer(this);
		}
		
		/// <summary>
		/// Returns a type name in the specified case.
		/// </summary>
		/// <param name="nameCase">The case of the returned string.</param>
		/// <returns>A string representing the type.</returns>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
					return ResourceHelper.GetString("strDormerSingular");
				case TypeNameCase.Plural:
					return ResourceHelper.GetString("strDormerPlural");
				case TypeNameCase.Genitive:
					return ResourceHelper.GetString("strDormerGenitive");
			}

			return base.GetTypeName(nameCase);
		}
		
		/// <summary>
		/// Adds all page dialogs to the TabbedPageDialog.
		/// </summary>
		/// <param name="args">The args describing the current page dialog.</param>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null)
				return null;

			args.PageDialog.Text = ResourceHelper.GetString("strRoofDialogTitle");
			
			// Add all dialog pages
			var result = AddDialogPages(args);
			
			// The sections' parent references are reset after the pages are added, so the dialog
			// data points back to this dormer's roof.
			RoofsectionsSetParent();

			// data don't need analysis
			args.PageDialog.DataEventHandling = PageEventHandlingType.None;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.None;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;
			
			return result;
		}
		
		/// <summary>
		/// Returns true: This object type is handled by the intersection
		/// algorithms of the AECManager.
		/// </summary>
		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		#endregion
		#region Roof stuff
		private void UpdateBaseProps()
		{
			try
			{
				// This only works when the dormer is already a child of a roof element. ParentRoof
				// must be non-null here too, or the exception handler clears ParentSection.
				AECRoofElement dormerSectionAEC = this.Parent as AECRoofElement;
				AECRoofElement dormerParentAEC = ParentRoof;

				if (dormerSectionAEC != null)
				{
					RoofStyleBaseProperties parentProps = dormerParentAEC.RoofProps;
					RoofStyleBaseProperties sourceProps = dormerSectionAEC.RoofProps;
					int idx = -1;

					//Search correct section in dormer parent roof and get index
					RoofSectionList parentSections = parentProps.RoofSections;
					// The section's index in the old parent roof is used to pick the matching
					// section in the new roof, so both roofs must list their sections in the same
					// order.
					for (int i = 0; i < parentSections.Count && idx < 0; i++)
					{
						// If no section matches, idx stays -1; the indexer then throws and the
						// catch clears ParentSection.
						if (ParentSection.Equals(parentSections[i]))
							idx = i;
					}

					//Set new parent section
					ParentSection = sourceProps.RoofSections[idx];
					ParentSection.ParentObject = dormerSectionAEC;
					//the temporary parent roof should be deleted
					this.tempParentRoof = null;

					//Register dormer as child for later roof dormer update
					ParentSection.Dormers.Add(this);
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
				//No valid parent section can be found
				ParentSection = null;
			}
		}
		
		/// <summary>
		/// Updates the parent section and passes the new story to the base implementation.
		/// </summary>
		/// <param name="story">The new parent story.</param>
		/// <param name="offset">The story offset.</param>
		public override void OnNewStoryInserted(BStory story, double offset)
		{
			// The parent section is moved to the real roof before the base class handles the story
			// change.
			UpdateBaseProps();
			base.OnNewStoryInserted(story, offset);
		}
		
		#region Overrides of AECRoofElement

		/// <summary>
		/// Gets a value indicating whether [custom draw is allowed]
		/// </summary>
		/// <value>
		/// 	<c>true</c> if [custom draw is allowed]; otherwise, <c>false</c>.
		/// </value>
		public override bool AllowDrawCustom
		{
			get
			{
				return false;
			}
		}

		#endregion

		/// <summary>
		/// Initializes the values.
		/// </summary>
		internal void InitReferenceEdge()
		{
			InitReferenceEdge(ParentSection.ReferenceEdge);
		}

		/// <summary>
		/// Initializes the values.
		/// </summary>
		/// <param name="referenceEdge">The reference edge.</param>
		private void InitReferenceEdge(Line3 referenceEdge)
		{
			DormerProperties.UpdateReferenceEdges(referenceEdge);
		}

		/// <summary>
		/// Returns a new dormer built from the given props.
		/// </summary>
		public override AECRoofElement NewRoof(RoofStyleBaseProperties props, bool createVisuMats)
		{
			return new BaseDormer(props as DormerBaseProperties);
		}

		/// <summary>
		/// Creates a clone of this element for
		/// the intersection algorithms in the AECManager.
		/// </summary>
		public virtual BaseRoof CreateTempRoof()
		{
			// Each call replaces ParentSection with a new clone, and the dormer is set as the only
			// dormer on that clone.
			ParentSection = CreateClonedSectionWithOneSectionRoof(DormerProperties.ParentSection);
			// clear all temp dormers
			ParentSection.Dormers.Clear();

			InitReferenceEdge(ParentSection.ReferenceEdge);
			
			ParentSection.AddDormer(this);
			// retrieve parent roof from section
			return ParentSection.ParentObject as BaseRoof;		
		}

		/// <summary>
		/// Rebuilds the element.
		/// </summary>
		/// <returns><c>true</c> if the build was successful.</returns>
		public override bool Rebuild()
		{
			try
			{
				// reset all cached solids
				ClearSolidGeometry();

				// Solids and materials are reset before any geometry is built, so a failed build
				// leaves no old solids behind.
				InitRoofSolids();

				InitMaterials();

				// In preview mode the first section of the temporary roof is reused. The dormer
				// must then be the only dormer on both the section list in its props and the
				// section of the roof object, before that roof is rebuilt.
				if (IsPreviewObject)
				{
					var dormerProps = DormerProperties;
					
					// use the first section of the temporary parent roof
					dormerProps.ParentSection = ParentRoofTemporary.RoofProps.RoofSections[0];
					
					// clear dormer sections
					dormerProps.ParentSection.Dormers.Clear();

					// add instance to the section
					dormerProps.ParentSection.AddDormer(this);

					// rebuild the dormer parent roof
					BaseRoof parentRoof = dormerProps.ParentSection.ParentObject as BaseRoof;
					if (parentRoof != null)
					{
						var sourceSection = parentRoof.RoofProps.RoofSections[0];
						sourceSection.Dormers.Clear();
						sourceSection.AddDormer(this);

						parentRoof.Rebuild();

						// Creases are only valid after the parent roof has been rebuilt, so this
						// check must run after parentRoof.Rebuild.
						if (HasIntersectionLineErrors())
							return false;

						CreateSolids();

						foreach (Solid solid in parentRoof.Solids)
							AddPreLightCopy(solid);
					}
				}
				else
				{	
					if (HasIntersectionLineErrors())
						return false;

					InitReferenceEdge(ParentSection.ReferenceEdge);
					CreateSolids();
				}
				// A build counts as successful only when at least one solid was created.
				return solids.Count > 0;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Inserts all dormer elements regarding the roof and so on.
		/// </summary>
		/// <param name="doc">The doc.</param>
		/// <param name="foil">The foil.</param>
		public virtual void DocumentInsert(Document doc, BFoil foil)
		{
			doc.Insert(this, foil);

			// remove roof, add roof
			doc.ViewManRemove(ParentRoof, true);
			doc.ViewManInsert(ParentRoof, true);
		}
		
		/// <summary>
		/// Dormer section has been created, it will now be used as template
		/// </summary>
		public bool CreateTemplateSections()
		{
			try
			{
				DormerBaseProperties dormerProps = DormerProperties;
				// dormer reference section computed
				if (dormerProps == null)
					throw new BaseInvalidOperationException("Dormer without dormer properties!");

				// Any old sections are cleared before new ones are created, so sections never pile
				// up.
				dormerProps.Clear();

				if (!dormerProps.InitSections())
					return false;

				// calculate reference edge
				InitReferenceEdge(ParentSection.ReferenceEdge);

				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Offsets the centerline.
		/// </summary>
		/// <param name="src">The source.</param>
		/// <param name="offset">The offset.</param>
		/// <returns></returns>
		private Line3 OffsetCenterline(Line3 src, double offset)
		{
			if (src ==  null)
				return null;

			// copy edge
			var result = new Line3(src);

			// calculate translation offset: half wall thickness in the plane of the roof
			var dir = Vector3.Normalize(result.p2 - result.p1);
			var translation = new Vector3(-dir.y, dir.x, 0);

			result.Translate(translation * (offset * 0.5));

			return result;
		}
		
		/// <summary>
		/// Returns the maximum height of this object.
		/// </summary>
		/// <returns></returns>
		public double GetMaxHeight()
		{
			try
			{
				// -1e+99 means no point was seen yet; if it stays below -1e+98 there were no
				// points and the height is 0.
				var maxZ = -1e+99;
				foreach (Poly3 poly in GetRoofPolygons(Roof))
				{
					foreach (Vector3 p3 in poly.Points)
						maxZ = Util.Max(maxZ, p3.z);
				}

				if (maxZ < -1e+98)
					return 0;
				return maxZ;
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
				return 0;
			}
		}
		
		/// <summary>
		/// Returns a plane with the reference edge and a normal accross the object
		/// using the farest roof polygon point.
		/// Can be used to create side walls because the thickness is easy to obtain.
		/// </summary>
		/// <returns></returns>
		protected PlanePN GetBackPlane()
		{
			try
			{
				// the base polygons provides the position across the average roof normal
				Poly3List basePolys = GetBasePolygon(Roof, 0);
				// The hole outlines from GetBasePolygon are preferred; the plain roof polygons are
				// used only when there are none.
				if (basePolys == null)
				{
					// try getting the standard polygons from the roof
					basePolys = GetRoofPolygons(Roof);

					if ((basePolys == null) || (basePolys.Count < 1))
						return null;
				}

				// get the reference edge as 2 point Line for easier calculations
				var refLine = ParentSection.ReferenceEdge;

				// calculate the transform to the plane
				Matrix34.FromTwoPoints(refLine.p1, refLine.p2);

				var maxDist = -1e+99;
				Vector3 outSidePoint = null;

				// get point with maximum distance
				foreach (Poly3 poly in basePolys)
				{
					foreach (Vector3 p3 in poly.Points)
					{
						var dist = refLine.GetDistanceTo(p3);
						// The point farthest from the reference edge sets the back plane. If no
						// point lies on the positive side of the edge, null is returned.
						if (dist <= maxDist)
							continue;

						// save new max value and point
						maxDist = dist;
						outSidePoint = p3;
					}
				}

				// output position point and plane normal
				if (maxDist > 0)
				{
					var refVec = refLine.p2 - refLine.p1;
					// The plane normal is horizontal and at right angles to the reference edge,
					// turned 90 degrees to the left.
					var normal = Vector3.Normalize(new Vector3(-refVec.y, refVec.x, 0));

					return new PlanePN(new Vector3(outSidePoint), normal);
				}

				return null;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}
		
		/// <summary>
		/// Obtains the temporary walls.
		/// </summary>
		/// <returns></returns>
		private List<BaseWall> GetTempWalls()
		{
			try
			{
				var result = new List<BaseWall>();
				var backPlane = GetBackPlane();

				// create current wall axis
				foreach (BaseWall wall in FindChildren(typeof (BaseWall), false))
				{
					// Walls without a matching section axis are left out of the result, and their
					// centre line is not changed.
					var center = GetWallAxis(wall, backPlane);

					if (center != null)
					{
						wall.CenterLine.CopyValuesFrom(center);
						result.Add(wall);
					}
				}
				return result;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Places the wall at the given location of the dormer.
		/// </summary>
		/// <param name="foil">The parent foil.</param>
		/// <param name="backPlane">The back plane.</param>
		/// <param name="wallLocation">The wall location.</param>
		/// <param name="insert">If <c>true</c> the wall is inserted.</param>
		public void PlaceSingleWall(BFoil foil, PlanePN backPlane, WallLocation wallLocation, bool insert)
		{
			Line3 wallEdge;
			switch (wallLocation)
			{
				case WallLocation.Front:
					wallEdge = DormerProperties.DormerShape.CreateWallEdgeFront(backPlane);
					if (wallEdge != null)
						AddSingleWalls(foil, wallEdge, DormerProperties.SecFront, wallLocation, insert);
					break;
				case WallLocation.Left:
					wallEdge = DormerProperties.DormerShape.CreateWallEdgeLeft(backPlane);
					if (wallEdge != null)
						AddSingleWalls(foil, wallEdge, DormerProperties.SecLeft, wallLocation, insert);
					break;
				case WallLocation.Right:
					wallEdge = DormerProperties.DormerShape.CreateWallEdgeRight(backPlane);
					if (wallEdge != null)
						AddSingleWalls(foil, wallEdge, DormerProperties.SecRight, wallLocation, insert);
					break;
			}
		}
		
		/// <summary>
		/// Create the walls which are needed by the Roof Section
		/// </summary>
		/// <param name="foil">The parent foil.</param>
		/// <param name="insert">If <c>true</c> the walls are inserted.</param>
		public void PlaceWalls(BFoil foil, bool insert)
		{
			try
			{
				var backPlane = GetBackPlane();

				// Walls are placed in the order left, right, then front. A failure is logged and
				// stops the walls that have not been placed yet.
				if (DormerProperties.SecLeft.WallInfo.Create)
					PlaceSingleWall(foil, backPlane, WallLocation.Left, insert);

				if (DormerProperties.SecRight.WallInfo.Create)
					PlaceSingleWall(foil, backPlane, WallLocation.Right, insert);

				if (DormerProperties.SecFront.WallInfo.Create)
					PlaceSingleWall(foil, backPlane, WallLocation.Front, insert);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		public void PlaceWalls(BFoil foil)
		{

			PlaceWalls(foil, true);
		}

		/// <summary>
		/// Returns the dormer section which is associated with the given wall.
		/// </summary>
		/// <param name="wall">The wall.</param>
		/// <returns>The section or <c>null</c>.</returns>
		private RoofSection GetWallSection(BaseWall wall)
		{
			foreach (RoofSection sec in RoofProps.RoofSections)
			{
				if (sec.WallInfo != null && sec.WallInfo.WallGuid == wall.ObjectGuid)
					return sec;
			}
			return null;
		}

		/// <summary>
		/// Checks whether a wall should clip or not depending on a dormer section to
		/// its associated wall
		/// </summary>
		/// <param name="wall">The wall.</param>
		/// <returns><c>true</c> if the suporting points are equal.</returns>
		public bool TestWallClipBottom(BaseWall wall)
		{
			bool isChild = false;

			//Check if it's really a child
			foreach (AECElement child  in Children)
			{
				if (child is BaseWall && child.Equals(wall))
				{
					isChild = true;
					break;
				}
			}

			if (isChild)
			{
				var roofSec = GetWallSection(wall);
				if (roofSec != null)
				{
					// Only a wall whose section stands on the rafters clips at the bottom.
					if (roofSec.WallInfo.SupportingPointType == eSupportingPoint.OnRafters)
						return true;
				}
			}
			return false;
		}
		
		#region Overloading
		public virtual AECElement GetSectionElement(RoofSection parentSection)
		{
			return null;
		}

		public virtual bool InsertIntoRoof(AECElement roofSection)
		{
			return false;
		}

		public virtual bool InsertIntoRoof(RoofSection parentSection, bool addChild)
		{
			try
			{
				// insert objects into the section list
				var parentRoof = parentSection.ParentObject as BaseRoof;

				if (parentRoof == null)
					return false;

				var sourceRoofProps = parentRoof.RoofProps as RoofStyleProperties;

				if (sourceRoofProps == null)
					return false;

				ParentSection = parentSection;

				// insert dormers, check roof dormers
				if (ParentSection.Dormers.Contains(this))
				{
					sourceRoofProps.CopyValuesTo(parentRoof.Roof);
					return parentRoof.Roof.ComputeRoof();
				}

				ParentSection.Dormers.Add(this);

				sourceRoofProps.CopyValuesTo(parentRoof.Roof);
				// set all references to parents
				ParentRoof.RoofsectionsSetParent();

				if (addChild)
					ParentRoof.AddChildElement(this, false);
				
				return true;
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
				return false;
			}
		}

		/// <summary>
		/// Brings this dormer outside the roof
		/// </summary>
		/// <returns></returns>
		public bool RemoveFromRoof()
		{
			try
			{
				ParentSection.Dormers.Remove(this);
				return true;
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
				return false;
			}
		}

		/// <summary>
		/// Returns the wall axes with offset.
		/// </summary>
		/// <param name="wall">The wall.</param>
		/// <param name="backPlane">The back plane.</param>
		/// <returns></returns>
		protected Line3 GetWallAxis(BaseWall wall, PlanePN backPlane)
		{
			try
			{
				// find correct reference object
				foreach (RoofSection sec in DormerProperties.RoofSections)
				{
					// A section matches only if its wall is set to be created and its wall guid is
					// this wall's guid.
					if (sec.WallInfo == null || !sec.WallInfo.Create
					    || sec.WallInfo.WallGuid != wall.ObjectGuid)
						continue;

					Line3 reference;
					// The three wall sections use edges built from the back plane; any other
					// section uses its own reference edge.
					if (DormerProperties.SecLeft.Equals(sec))
						reference = DormerProperties.DormerShape.CreateWallEdgeLeft(backPlane);
					else if (DormerProperties.SecRight.Equals(sec))
						reference = DormerProperties.DormerShape.CreateWallEdgeRight(backPlane);
					else if (DormerProperties.SecFront.Equals(sec))
						reference = DormerProperties.DormerShape.CreateWallEdgeFront(backPlane);
					else
						reference = sec.ReferenceEdge;

					// create center line
					return OffsetCenterline(reference, wall.Thickness);
				}

				return null;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}
		

		#region Overrides of AECRoofElement

		/// <summary>
		/// Clears the outside collars.
		/// </summary>
		/// <param name="collars">The collars.</param>
		public override void ClearOutsideCollars(ref RayXYZArray collars)
		{
			if (!(this.RoofProps is DormerBaseProperties))
				return;
			RoofSection sec = this.RoofProps.RoofSections[0];
			if (sec == null)
				return;
			Line2 line = new Line2(sec.ReferenceEdge);
			double wallThickness = 0;

			if (FrontWallLayoutProps != null)
			{
				wallThickness = FrontWallLayoutProps.Thickness;
			}

			RayXYZArray clippedCollars = new RayXYZArray();
			foreach (RayXYZ collar in collars.Rays)
			{
				// A collar is kept only if both of its end points lie at least one front wall
				// thickness away from the front reference edge. With no front layout props the
				// distance is 0 and every collar is kept.
				if (!(line.GetDistanceTo(new Vector2(collar.Org)) < wallThickness)
					&& !(line.GetDistanceTo(new Vector2(collar.End)) < wallThickness))
				{
					clippedCollars.Add(collar);
				}
			}
			collars = clippedCollars;
		}

		/// <summary>
		/// Clippps the purlins.
		/// </summary>
		/// <param name="purlins">The purlins.</param>
		public override void ClippPurlins(RayXYZArray purlins)
		{
			var props = this.RoofProps as DormerBaseProperties;
			if (props == null)
				return;

			if (DormerProperties.SecFront == null)
				return;

			Line2List lineList = new Line2List();
			lineList.Add(new Line2(DormerProperties.SecFront.ReferenceEdge));

			// create wall lines
			PlanePN backPlane = GetBackPlane();
			// Without a back plane the side walls fall back to their sections' reference edges.
			if (backPlane != null)
			{
				Line3 left = props.DormerShape.CreateWallEdgeLeft(backPlane);
				if (left != null)
					lineList.Add(new Line2(left));
				Line3 right = props.DormerShape.CreateWallEdgeRight(backPlane);
				if (right != null)
					lineList.Add(new Line2(right));
			}
			else
			{
				// try simple logical recreation of wall axis
				if (props.SecLeft != null)
					lineList.Add(new Line2(props.SecLeft.ReferenceEdge));
				if (props.SecRight != null)
					lineList.Add(new Line2(props.SecRight.ReferenceEdge));
			}

			// clip
			ClippPurlins(lineList, purlins);
		}

		#endregion

		/// <summary>
		/// Creates the inverse dormer solid.
		/// </summary>
		/// <param name="groundPolys">The ground polys.</param>
		/// <param name="roofLayer">The roof layer.</param>
		/// <param name="matID">The material id.</param>
		/// <returns></returns>
		public Solid CreateInverseDormerSolid(Poly3List groundPolys,
		                               CyRoofStyle roofLayer,
		                               int matID)
		{
			try
			{
				if (groundPolys == null)
					return null;
				
				// cut all voids of dormers and openings
				Solid roofSolid = CreateInverseRoofSolid(true,
				                                         roofLayer,
				                                         eRoofSolidDormerType.onlyDormers,
				                                         matID,
				                                         matID, 0);
				
				if (roofSolid == null)
					return null;

				// sweeping vector
				Vector3 dist = new Vector3(0, 0, roofLayer.Max.z - roofLayer.Min.z + 1);
				
				Solid result = new Solid();
				foreach (Poly3 gp in groundPolys)
				{
					Solid current = new Solid();
					current.Sweep(gp, dist);
					result.Union(current);
				}
				
				// The solid is the union of the swept ground polygons minus the roof solid with
				// only the dormer voids cut out.
				result.Difference(roofSolid);
				return result;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}
		
		internal Poly3ExList RetrieveClippedRoofSurfaces()
		{
			try
			{
				return null;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}
		
		/// <summary>
		/// Retrieves the dormer sections.
		/// </summary>
		/// <returns>The dormer sections.</returns>
		internal RoofSectionList RetrieveDormerSections()
		{
			try
			{
				var objectProps = this.DormerProperties;
				var sections = new RoofSectionList();
				// The three sections are set to point back to this dormer before they are
				// returned.
				objectProps.SecFront.ParentObject = this;
				objectProps.SecLeft.ParentObject = this;
				objectProps.SecRight.ParentObject = this;

				sections.Add(objectProps.SecFront);
				sections.Add(objectProps.SecLeft);
				sections.Add(objectProps.SecRight);
				return sections;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}
		
		public virtual void CopyValuesToCyRoof(CyRoofSection parentSection, 
		                                       CyRoofStyle destination, int dormerIndex)
		{
			try
			{
				DormerBaseProperties props = DormerProperties;
				props.DormerShape.CopyValuesToCyRoof(parentSection, destination, dormerIndex);

				// last for correct dormer separation
				if (props.EavesBreak)
				{
					// necessary for the overhang and break
					Line2 tLine = new Line2(props.SecFront.ReferenceEdge);

					if (tLine.Length > 0.001)
					{
						Vector2 outDir = (tLine.p2 - tLine.p1) * (1 / tLine.Length);
						Vector2 depth = new Vector2(-outDir.y, outDir.x) * (-10);

						double len = tLine.Length - (2 * props.SideOverhang);
						// If the overhangs take up the whole edge, no opening is added. For
						// example, an edge of 3.0 with an overhang of 0.4 gives an opening 2.2
						// long.
						if (len > 0.001)
						{
							Vector2 vOrg = (tLine.p1 + tLine.p2) * 0.5;
							Vector2 distVec = outDir * (0.5 * len);
							tLine.p1 = vOrg - distVec;
							tLine.p2 = vOrg + distVec;

							Poly2 openingPoly = new Poly2();
							openingPoly.AddPoint(tLine.p2);
							openingPoly.AddPoint(tLine.p1);

							openingPoly.AddPoint(tLine.p1 + depth);
							openingPoly.AddPoint(tLine.p2 + depth);

							parentSection.AddOpening(openingPoly);
						}
					}
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
			}
		}
		
		public Poly3List GetBasePolygon(CyRoofStyle roofLayer, double defaultZ)
		{
			try
			{
				Poly3List polylist = new Poly3List();
				if (ParentSection != null)
				{
					Poly3List totalTestedPolygonouts = new Poly3List();
					foreach (CyRoofSurface surface in (Poly3List)GetRoofPolygons(roofLayer))
					{
						Poly3 surfaceOut = null;

						foreach (Vector3 point in surface.Points)
						{
							CyRoofEdgeInfo info = ((CyRoofEdge)point).Info;
							if (info != null && 
							    info.NeighbourSurface != null &&
							    info.NeighbourSurface.IsHole)
							{
								CyRoofSurface holeSurface = info.NeighbourSurface;
								// Each hole surface is handled only once, even when several roof
								// surfaces border it.
								if (totalTestedPolygonouts.IndexOf(holeSurface) < 0)
								{
									// the area of the surface is computed to determine whether the polygons
									// are clock or counterclock wise oriented
									totalTestedPolygonouts.Add(holeSurface);
									Poly2 holePoly = new Poly2();
									foreach (Vector3 holePoint in holeSurface.Points)
										holePoly.Points.Add(new Vector2(holePoint.x, holePoint.y));

									holePoly.RemoveDuplicates();
									holePoly.RemoveUnnecessaryPoints();
									double area = holePoly.Area;

									// Nearly empty holes are skipped. Holes with negative signed
									// area are reversed so that all outputs have the same
									// orientation.
									if (Util.Abs(area) > 0.001)
									{
										surfaceOut = new Poly3(holePoly, defaultZ);

										if (area < -0.0001)
											surfaceOut.Revert();

										break;
									}
								}
							}
						}

						if (surfaceOut != null)
							polylist.Add(surfaceOut);
					}

					// If we have correct roof edges take the outer borders
					if (polylist.Count > 0)
						return polylist;
				}
				return null;
			}
			catch (Exception e1)
			{
				Logging.Log(this, e1);
				return null;
			}
		}

		#endregion
		#endregion
		#region Local properties

		/// <summary>
		/// Gets/Sets the parent roof section.
		/// </summary>
		public RoofSection ParentSection
		{
			get
			{
				return DormerProperties.ParentSection;
			}
			set
			{
				DormerProperties.ParentSection = value;
			}
		}

		public override BStory ParentStory
		{
			get
			{
				try
				{
					// The story comes from the parent roof first, then from the foil, then from
					// the stored foil guid.
					var parentRoof = ParentSection.ParentObject as BaseRoof;
					
					if (parentRoof != null && parentRoof.ParentStory != null)
						return parentRoof.ParentStory;

					if (Document == null)
						return null;

					var foil = Foil;
					if (foil != null)
						return AECManager.GetStoryFromFoil(Document, foil);

					return AECManager.GetStoryFromFoil(Document, FoilGuid);
				}
				catch (Exception e2)
				{
					Logging.Log(this, "ParentStory", e2, LoggingType.Status);
					return null;
				}
			}
			set
			{
				try
				{
					var parentRoof = ParentSection.ParentObject as BaseRoof;
					
					if (parentRoof != null)
						parentRoof.ParentStory = value;
				}
				catch (Exception e2)
				{
					Logging.Log(this, "ParentStory", e2, LoggingType.Status);
				}
			}
		}
		
		/// <summary>
		/// Gets the roof style.
		/// </summary>
		public override CyRoof.CyRoofStyle Roof
		{
			get
			{
				var parentRoof = ParentSection.ParentObject as BaseRoof;
				
				if (parentRoof != null)
					return parentRoof.Roof;

				return null;
			}
		}
		
		/// <summary>
		/// Gets/Sets the roof top cladding.
		/// </summary>
		public override CyRoof.CyRoofStyle RoofCladdingTop
		{
			get
			{
				var parentRoof = ParentSection.ParentObject as BaseRoof;
				
				if (parentRoof != null)
					return parentRoof.RoofCladdingTop;

				return null;
			}
			set
			{
				var parentRoof = ParentSection.ParentObject as BaseRoof;
				
				if (parentRoof != null)
					parentRoof.RoofCladdingTop = value;
			}
		}

		/// <summary>
		/// Gets/Sets the roof bottom cladding.
		/// </summary>
		public override CyRoof.CyRoofStyle RoofCladdingBottom
		{
			get
			{
				var parentRoof = ParentSection.ParentObject as BaseRoof;
				
				if (parentRoof != null)
					return parentRoof.RoofCladdingBottom;

				return null;
			}
			set
			{
				var parentRoof = ParentSection.ParentObject as BaseRoof;
				
				if (parentRoof != null)
					parentRoof.RoofCladdingBottom = value;
			}
		}

		/// <summary>
		/// Gets the front wall props.
		/// </summary>
		public virtual BaseWallProperties FrontWallProps
		{
			get
			{
				// A placed wall's props win; the temp props are only used before the wall exists.
				var instWall = Document.FindBaseObjectByGuid(DormerProperties.SecFront.WallInfo.WallGuid) as BaseWall;
				if (instWall != null)
					return instWall.Props;
				foreach (BaseProperties prop in tempWallPropsList)
				{
					if ((prop is BaseWallProperties) && 
					   WallSubTypeMatchesLocation(prop.BaseObjectSubType, WallLocation.Front))
						return (BaseWallProperties)prop;
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the left wall props.
		/// </summary>
		public virtual BaseWallProperties LeftWallProps
		{
			get
			{
				var instWall = Document.FindBaseObjectByGuid(DormerProperties.SecLeft.WallInfo.WallGuid) as BaseWall;
				if (instWall != null)
					return instWall.Props;
				foreach (BaseProperties prop in tempWallPropsList)
				{
					if ((prop is BaseWallProperties) && 
					   WallSubTypeMatchesLocation(prop.BaseObjectSubType, WallLocation.Left))
						return (BaseWallProperties)prop;
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the right wall props.
		/// </summary>
		public virtual BaseWallProperties RightWallProps
		{
			get
			{
				var instWall = Document.FindBaseObjectByGuid(DormerProperties.SecRight.WallInfo.WallGuid) as BaseWall;
				if (instWall != null)
					return instWall.Props;
				foreach (BaseProperties prop in tempWallPropsList)
				{
					if ((prop is BaseWallProperties) && 
					   WallSubTypeMatchesLocation(prop.BaseObjectSubType, WallLocation.Right))
						return (BaseWallProperties)prop;
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the front wall layout props.
		/// </summary>
		public virtual BaseLayoutProperties FrontWallLayoutProps
		{
			get
			{
				try
				{
					// Unlike the left and right getters, this one returns null when there is no
					// document; any exception returns null without logging.
					if (Document == null)
						return null;
					
					BaseWall instWall = Document.FindBaseObjectByGuid(DormerProperties.SecFront.WallInfo.WallGuid) as BaseWall;
					if (instWall != null)
						return instWall.LayoutProps;
					
					foreach (BaseProperties prop in tempLayoutPropsList)
					{
						var layoutProps = prop as BaseLayoutProperties;
						if (layoutProps != null &&
						   WallSubTypeMatchesLocation(layoutProps.BaseObjectSubType, WallLocation.Front))
							return layoutProps;
					}
					return null;
				}
				catch
				{
					return null;
				}
			}
			set
			{
				CreateTempLayoutProps(WallLocation.Front, value);
			}
		}

		/// <summary>
		/// Gets the left wall layout props.
		/// </summary>
		public virtual BaseLayoutProperties LeftWallLayoutProps
		{
			get
			{
				try
				{
					BaseWall instWall = Document.FindBaseObjectByGuid(DormerProperties.SecLeft.WallInfo.WallGuid) as BaseWall;
					if (instWall != null)
						return instWall.LayoutProps;

					foreach (BaseProperties prop in tempLayoutPropsList)
					{
						if ((prop is BaseLayoutProperties) &&
						   WallSubTypeMatchesLocation(prop.BaseObjectSubType, WallLocation.Left))
							return (BaseLayoutProperties)prop;
					}
					return null;
				}
				catch(Exception e2)
				{
					Logging.Log(this, e2);
					return null;
				}
			}
			set
			{
				CreateTempLayoutProps(WallLocation.Left, value);
			}
		}

		/// <summary>
		/// Gets the right wall layout props.
		/// </summary>
		public virtual BaseLayoutProperties RightWallLayoutProps
		{
			get
			{
				try
				{
					var instWall = Document.FindBaseObjectByGuid(DormerProperties.SecRight.WallInfo.WallGuid) as BaseWall;
					if (instWall != null)
						return instWall.LayoutProps;
					
					foreach (BaseProperties prop in tempLayoutPropsList)
					{
						var layoutProps = prop as BaseLayoutProperties;
						
						if (layoutProps != null &&
						    WallSubTypeMatchesLocation(layoutProps.BaseObjectSubType, WallLocation.Right))
							return layoutProps;
					}
					return null;
				}
				catch
				{
					return null;
				}
			}
			set
			{
				CreateTempLayoutProps(WallLocation.Right, value);
			}
		}

		/// <summary>
		/// Gets the parent roof.
		/// </summary>
		public override AECRoofElement ParentRoof
		{
			get
			{
				try
				{
					return ParentSection.ParentObject as AECRoofElement;
				}
				catch
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Gets the temporary parent roof.
		/// </summary>
		public BaseRoof ParentRoofTemporary
		{
			get
			{
				return tempParentRoof;
			}
		}

		/// <summary>
		/// Gets the dormer properties.
		/// </summary>
		public virtual DormerBaseProperties DormerProperties
		{
			get
			{
				foreach (BaseProperties props in objectProps)
				{
					if (props is DormerBaseProperties)
						return props as DormerBaseProperties;
				}
				return null;			  
			}
		}

		/// <summary>
		/// Gets the roof properties.
		/// </summary>
		public override RoofStyleBaseProperties RoofProps
		{
			get
			{
				// Reads the same props as DormerProperties, through a typed lookup.
				return objectProps.GetTypedObject(typeof(DormerBaseProperties)) as RoofStyleBaseProperties;
			}
		}
		
		/// <summary>
		/// Sets/Gets the local position relative to roofs reference edge.
		/// </summary>
		public Vector2 LocalPosition
		{
			get
			{
				return DormerProperties.LocalPosition;
			}
			set
			{
				DormerProperties.LocalPosition = value;
			}
		}
		#endregion
		#region Public static functions

		/// <summary>
		/// Converts a WallLocation type into a subtype.
		/// </summary>
		/// <param name="wallLocation">The location type of the wall.</param>
		public static int WallSubType(WallLocation wallLocation)
		{
			// Wall subtypes are the location value offset by 100, so location 1 maps to subtype
			// 101; WallSubTypeMatchesLocation accepts both the raw location and this offset form.
			return 100 + (int) wallLocation;
		}
		
		/// <summary>
		/// Checks if a subtype represents a specific wall location.
		/// </summary>
		/// <param name="subType">The sub type to be checked.</param>
		/// <param name="wallLocation">The wall location type.</param>
		/// <returns><c>true</c> if the subtype matches the type of wall location.</returns>
		public static bool WallSubTypeMatchesLocation(int subType, WallLocation wallLocation)
		{
			// Accepts either encoding, so props created with the plain location value and props
			// created through WallSubType both match the same wall location.
			return subType == (int) wallLocation || subType == WallSubType(wallLocation);
		}

		#endregion
	}
}
