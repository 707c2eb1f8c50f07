/*
 * Builds a window element whose geometry comes from a window construction in its property sets,
 * with optional sill, shutter and fold solids. The constructor, data changes and copies lead to
 * UpdateWindowConstruction, which aligns the height to the foil, can reload the construction file
 * and calls ConstructSolidGeometry. That method computes the construction, collects solids into a
 * new group node and clears the outer node, so GetVisualizationObject rebuilds it lazily around
 * the group. UpdateVisuMaterials rebuilds the shared visualizationMaterials list and records the
 * indices that SetupMaterialVisuals compares per node to choose texture transforms. A separate
 * sill text object is found, added or removed through its parent link within the same foil.
 */
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyCore;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CySolid;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyNcStruct;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// a new type of opening: The window construction. It can build more complex
	/// types of windows.
	/// </summary>
	[Serializable]
	public class BaseWindowConstruction : BaseOpeningConstruction
	{
		/// <summary>
		/// Holds the solid, shutter, fold and fitting nodes built by ConstructSolidGeometry; it is
		/// replaced on every rebuild, and GetVisualizationObject wraps it in the outer
		/// visualization node.
		/// </summary>
		private ISceneNode visuGroup; // group containing all window elements
		/// <summary>
		/// Position of the sill inside material in visualizationMaterials, or -1 until sill
		/// properties are present; SetupMaterialVisuals compares node material indices against it
		/// to pick the sill inside texture transform.
		/// </summary>
		private int sillInsideMatId = -1; // index of sill inside material in visu objects
		/// <summary>
		/// Same as the inside index but for the outside material; it changes whenever
		/// UpdateVisuMaterials rebuilds the list.
		/// </summary>
		private int sillOutsideMatId = -1; // index of sill outside material in visu objects

		#region Contructor
		/// <summary>
		/// Only property sets whose base type is exactly this class with subtype 0 are taken from
		/// propsList; preview objects share the passed instances while real objects get clones, so
		/// edits to a real window leave the source list untouched.
		/// </summary>
		public BaseWindowConstruction(Document doc, AECElement insertionParent, 
			Transform3D transformation, Vector3 referenceNormal, IList propsList, bool previewObject)
			: base(doc, (BaseOpeningElementContour)null, transformation, referenceNormal)
		{
			Type myType = typeof(BaseWindowConstruction);

			// assign the object properties
			foreach (object propObj in propsList)
			{
				BaseProperties props = propObj as BaseProperties;
				if (props != null && props.BaseObjectType == myType && props.BaseObjectSubType == 0)
					objectProps.Add(previewObject ? props : (BaseProperties) props.Clone());
			}
			// Each property group instantiates its visual materials (fresh for previews, cloned or
			// instantiated otherwise) and appends them to visualizationMaterials; the sill,
			// shutter and fold indices are read only afterwards because they are valid only once
			// the materials are in the list.
			if (WindowProps != null)
			{
				if (previewObject)
					WindowProps.Materials.InstantiateVisuMaterials(true);
				else
					WindowProps.Materials.CloneOrInstantiateVisuMaterials();
				WindowProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			}
			if (SillProps != null)
			{
				if (previewObject)
					SillProps.Materials.InstantiateVisuMaterials(true);
				else
					SillProps.Materials.CloneOrInstantiateVisuMaterials();
				SillProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				sillInsideMatId = SillProps.InsideMaterial.VisuMaterialIndex;
				sillOutsideMatId = SillProps.OutsideMaterial.VisuMaterialIndex;
			}
			AdditionalElementsProperties aeProps = AdditionalElementsProps;
			if (aeProps != null)
			{
				if (previewObject)
					aeProps.Materials.InstantiateVisuMaterials(true);
				else
					aeProps.Materials.CloneOrInstantiateVisuMaterials();
				aeProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				shutterMatID = aeProps.ShutterMaterial.VisuMaterialIndex;
				foldMatID = aeProps.FoldProps.Material.VisuMaterialIndex;
			}

			// update the solid shape
			SetInsertionParent(insertionParent);
			// The parent set just above stays attached only while the parent-dependent state and
			// geometry are built, and is detached again afterwards, so actual insertion is left to
			// the caller.
			OnParentChanged();
			UpdateWindowConstruction(false, true);
			SetInsertionParent(null);
		}

		/// <summary>
		/// Copy constructor. This method only creates a shallow copy.
		/// The copied object has no visualization object (only the base object props + the document are copied)! 
		/// </summary>
		public BaseWindowConstruction(BaseWindowConstruction source)
			: base(source) // this copies the construciton properties
		{
			// The group node is cloned, not shared, so the copy can be rebuilt or disposed on its
			// own; it takes the copy's GUID, and its LockDispose flag stays set until
			// ConstructSolidGeometry clears it before disposing.
			if (source.visuGroup != null)
			{
				visuGroup = source.visuGroup.Clone(true, false);
				visuGroup.GUID = ObjectGuid;
				visuGroup.Selectable = true;
				visuGroup.LockDispose = true;
			}
			else visuGroup = null;
			// Rebuilds visualizationMaterials from the copied property sets so the stored material
			// indices refer to this instance's list.
			UpdateVisuMaterials();
		}
		#endregion
		#region Base Overrides
		/// <summary>
		/// Restores only base state; no geometry, group node or materials are built here.
		/// </summary>
		protected BaseWindowConstruction(
			SerializationInfo info,
			StreamingContext context)
			: base(info, context)
		{        
		}
		#endregion
		
		#region Wrapped Properties
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Data)]
		public WindowConstructionProperties WindowProps
		{
			// Looks up the property set by exact type in objectProps and yields null when the
			// window has no such set, which is why most callers guard for null.
			get { return objectProps.GetTypedObject(typeof(WindowConstructionProperties)) as WindowConstructionProperties; }
		}

		/// <summary>
		/// Exposes the window representation set through the opening base type so shared opening
		/// code can read it.
		/// </summary>
		public override OpeningRepresentationProperties RepresentationProps
		{
			get { return objectProps.GetTypedObject(typeof(WindowRepresentationProperties)) as OpeningRepresentationProperties; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.Data)]
		public WindowRepresentationProperties WindowRepresentationProps
		{
			get { return objectProps.GetTypedObject(typeof(WindowRepresentationProperties)) as WindowRepresentationProperties; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strSillProps", AssignablePropertyType.Data)]
		public Openings.SillProperties SillProps
		{
			get { return objectProps.GetTypedObject(typeof(SillProperties)) as SillProperties; }
		}
		#endregion
		#region DataType change

		/// <summary>
		/// Materials are rebuilt before and after the update: the first call makes indices valid
		/// for any geometry build, the second restores the list after the base handler or a rebuild
		/// has changed it.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			UpdateVisuMaterials(); // performed here, because it is also called within the base implementation
			// Without dialog event details the change counts as a full data change: geometry is
			// rebuilt, and when the representation set changed or the data is unspecified, the
			// sill text and measure text are brought in line.
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				UpdateWindowConstruction(false, true);
				if (eventArgs != null && ((eventArgs.Data is WindowRepresentationProperties) || (eventArgs.Data == null)))
				{
					// windowrepresentation props changed => update sill text
					ManageSillText();
					ValidateMeasureText(false);
				}
			}
			else
			{
				switch (eventArgs.EventArgs.Reason)
				{
					// Update levels act as thresholds: from 300 an edit also rebuilds solids, from
					// 500 a copy also reloads the construction file. For example, level 400
					// rebuilds geometry on EditLast but does not reload the file on CopyLast.
					case DialogChangeReason.EditLast:
						// indifferent change => update material if desired
						UpdateWindowConstruction(false, eventArgs.EventArgs.UpdateLevel >= 300);
						break;
					case DialogChangeReason.CopyLast:
						UpdateWindowConstruction(eventArgs.EventArgs.UpdateLevel >= 500, true);
						break;
					// Reference changes and cursor moves only affect texture transforms, so the
					// existing nodes are refreshed without rebuilding any solids.
					case DialogChangeReason.ReferenceChange:
						// texture transformation changed => update texture transformations
						SetupMaterialVisuals();
						break;
					case DialogChangeReason.CursorMove:
						// account for changed texture transforms
						SetupMaterialVisuals();
						break;
				}
			}
			UpdateVisuMaterials();
		}
		#endregion
		#region Transactions

		/// <summary>
		/// Moves and other changes are allowed, but vertex moves, rotation, scaling and mirroring
		/// are refused, because the window's shape is driven by its properties.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.MoveVertex | Modifications.Rotate | Modifications.Scale | Modifications.MirrowY))
				return false;
			return true;
		}

		/// <summary>
		/// Inside a wall, tool edits are limited by a wall element constraint bound to that wall;
		/// any other parent, or none, falls back to the base constraint.
		/// </summary>
		public override Torvolio.CyCore.Tools.ToolConstraint GetMutationConstraint(Torvolio.CyCore.Tools.Tool tool, Modifications modification)
		{
			if (Parent != null && (Parent as BaseWall) != null)
			{
				return new Elements.Wall.WallElementToolConstraint(tool, this, Parent as BaseWall);
			}
			return base.GetMutationConstraint(tool, modification);
		}
		#endregion
		#region Cloning

		/// <summary>
		/// A clone is a separate element, so it gets a fresh GUID, and the cloned group node is
		/// given the same GUID so the node stays matched to the new object.
		/// </summary>
		public override object Clone()
		{
			BaseWindowConstruction instance = new BaseWindowConstruction(this);
			instance.objectGuid = Guid.NewGuid();
			if (instance.visuGroup != null)
				instance.visuGroup.GUID = instance.objectGuid;
			return instance;
		}

		/// <summary>
		/// Undo copies keep the original GUID, so the undo entry still identifies the same element.
		/// </summary>
		public override object CloneUndo()
		{
			// must copy all visualization object also for undo (since changes in the props are not registered as undo
			return new BaseWindowConstruction(this);
		}

		/// <summary>
		/// Adds the sill text to the copy set when the window is copied without it: the original
		/// window sits at the same index in origs as this copy in copies, its sill text is cloned
		/// if it may be moved, and both are appended as a parallel pair.
		/// </summary>
		public override bool PrepareForCopying(bool notifyDereferencedObjects,
			BaseObjectCollList origs, BaseObjectCollList copies)
		{
			bool ok = base.PrepareForCopying(notifyDereferencedObjects, origs, copies);
			if (!ok)
				return false;
			// copy composite sub objects
			int myIndex = copies.IndexOf(this);
			BaseWindowConstruction orig = (myIndex >= 0 ? origs[myIndex] : null) as BaseWindowConstruction;
			if (orig == null)
				return false;
			// copy of sill
			BSillText origSill = orig.FindSillText();
			if (origSill == null)
				return ok;
			// A sill text that is already among the originals is copied by the normal path, so it
			// is not added a second time here.
			if (origs.Contains(origSill))
				return ok;
			BSillText copiedSill = null;
			if (origSill.IsMutableBy(Modifications.Move))
				copiedSill = origSill.Clone() as BSillText;
			if (copiedSill != null)
			{
				copiedSill.Tag = origSill;
				origs.Add(origSill);
				copies.Add(copiedSill);
				// If the copied text cannot prepare itself, the pair is removed again so origs and
				// copies stay index-aligned; on success a copying event is fired with the whole
				// copy list.
				if (copiedSill.PrepareForCopying(false, origs, copies))
				{
					CopyObjectsEventArgs copyEvent = new CopyObjectsEventArgs(copies);
					orig.Document.FireObjectsCopyingEvent(copyEvent);
				}
				else
				{
					origs.Remove(origSill);
					copies.Remove(copiedSill);
				}
			}
			
			return ok;
		}
		#endregion
		#region Type name

		/// <summary>
		/// Singular, plural and genitive names come from resources; any other case falls back to
		/// the base name.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular: return ResourceHelper.GetString("strWindowConstructionSingular");
				case TypeNameCase.Plural: return ResourceHelper.GetString("strWindowConstructionPlural");
				case TypeNameCase.Genitive: return ResourceHelper.GetString("strWindowConstructionGenitive");
				default: return base.GetTypeName(nameCase);
			}
		}
		#endregion

		#region Page Dialog
		/// <summary>
		/// Returns null when there are no arguments; the pages come from AddDialogPages, and
		/// preview events on the page dialog are set to be ignored.
		/// </summary>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null)
				return null;
			IList pages = this.AddDialogPages(args);
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.Ignore;		
			return pages;
		}
		#endregion
		#region Visualisation
		/// <summary>
		/// Forces a full geometry rebuild, which clears the outer node, so the node returned is
		/// wrapped fresh around the new group.
		/// </summary>
		public override Torvolio.CyVisu.Public.ISceneNode CreateVisualizationObject()
		{
			UpdateWindowConstruction(false, true);
			return GetVisualizationObject();			
		}

		public override Torvolio.CyVisu.Public.ISceneNode GetVisualizationObject()
		{
			// The outer node is made lazily and only when a group exists; otherwise null is
			// returned and nothing is drawn yet. Material setup and the transform are applied
			// once, when the wrapper is created.
			if (visualizationObject == null)
			{
				if (visuGroup == null)
					return visualizationObject;
				visualizationObject = SceneManager.CreateGroupNode();
				visualizationObject.GUID = ObjectGuid;
				if (visuGroup != null)
					visualizationObject.AddChild(visuGroup);
				visualizationObject.Selectable = true;
				visualizationObject.LockDispose = true;
				SetupMaterialVisuals();
				TransformVisuObject();
			}
			return visualizationObject;
		}
		#endregion
		#region Solid geometry

		/// <summary>
		/// The bar and frame layout of the construction is recomputed only when it has been
		/// invalidated; UpdateWindowConstruction invalidates it before calling here, so edits made
		/// through it always recompute.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			mirrorOpeningSolid = false;
			WindowConstructionProperties windowConstructionProps = WindowProps;
			AdditionalElementsProperties additionalElementsProps = AdditionalElementsProps;
            double expand = 0;
			if (windowConstructionProps != null)
			{
				// calculate the internal bars and frame elements only if nessessary!
				if (!windowConstructionProps.Construction.IsComputed)
				{
					// expand lowers the construction height by its value and shifts the parapet
					// down by half of it; at 0 the construction gets the full window height and a
					// parapet offset of 0.
					windowConstructionProps.Construction.Width = windowConstructionProps.Width;
					windowConstructionProps.Construction.Height = windowConstructionProps.Height - expand;
					windowConstructionProps.Construction.ParapetHeight = -expand / 2;
					windowConstructionProps.Construction.ComputeGeometry();
				}				
				if (elementContour == null)
					elementContour = new BaseOpeningElementContour();
				// The element contour is refreshed from the construction before the base build, so
				// the base geometry uses the current outline.
				windowConstructionProps.Construction.UpdateElementContour(elementContour);
			}				
			base.ConstructSolidGeometry();

			#region build the solid (visualization objects)
			// detach and prepare visu objects for all fitting elements in the window constructions
			// since they may be (selectively) cut      
			if (visuGroup != null)
				visuGroup.LockDispose = false;           
            // The group was unlocked just above so that disposing the old visualization can
            // release it; the previous solids are then cleared before new ones are generated.
            DisposeVisualizationObject(false);
			ClearSolidGeometry();
			double sillDepth = 0;
			BaseOpeningProperties generalOpeningProps = OpeningProps;
			// The window plane lies half the parent depth minus the frame thickness from the wall
			// center, reduced by the rabbet; any rabbet type except Outside, None included,
			// subtracts the full rabbet depth. Example: depth 0.36, thickness 0.08, inside rabbet
			// 0.05 gives 0.18 - 0.08 - 0.05 = 0.05; an outside rabbet of 0.12 gives 0.18 - 0.08 -
			// (0.12 - 0.08) = 0.06.
			if (generalOpeningProps != null && elementContour != null)
			{
				// calculate depth of window position in parent construction
				sillDepth = 0.5 * parentDepth - elementContour.ElementThickness;
				switch (generalOpeningProps.RabbetType)
				{
					default: case RabbetType.Inside:
						sillDepth -= generalOpeningProps.RabbetDepth;
						break;
					case RabbetType.Outside:
						sillDepth -= (generalOpeningProps.RabbetDepth - elementContour.ElementThickness);
						break;
				}

			}
			double parapetHeight = 0;
			// The construction solids go into the shared solids list first; CreateVisuSolid then
			// appends the sill solids when opening and sill properties and a contour exist.
			windowConstructionProps?.Construction.CreateSolids(solids, sillDepth, parapetHeight);
			CreateVisuSolid();
			// the group of the window's own solids (the base's node would start this construction again)
			visuGroup = SceneManager.CreateGroupNode();
			foreach (Solid solid in solids)
				visuGroup.AddChild(solid.VisualizationObject(visualizationMaterials));
			// finaly add shutter (any type) if requested
			if (additionalElementsProps != null && additionalElementsProps.ShutterType == ShutterType.Lintel)
			{
				// A lintel shutter is built as a solid with the shutter material index and kept in
				// loadedShutter, then attached to the group.
				Solid shutter = additionalElementsProps.CreateShutterSolid(this, shutterMatID, false);
				if (shutter != null)
				{
					loadedShutter = shutter.VisualizationObject(visualizationMaterials);
					visuGroup.AddChild(loadedShutter);
				}
			}
			if (additionalElementsProps != null && additionalElementsProps.FoldProps.Create)
			{
				// The fold is built at half the element depth using the fold material index
				// resolved in UpdateVisuMaterials.
				foldSolid = additionalElementsProps.FoldProps.BuildFold(Depth/2, foldMatID, false);
				visuGroup.AddChild(foldSolid);
			}
			// After UpdateShutter runs, a loaded shutter of any type other than None is attached
			// to the group.
			UpdateShutter(false);
			if (AdditionalElementsProps != null && AdditionalElementsProps.ShutterType != ShutterType.None && loadedShutter != null)
				visuGroup.AddChild(loadedShutter);
			// Fittings are updated for the construction, then every fitting of each casement loads
			// its node into the group.
			if (windowConstructionProps != null)
			{
				// add hardwares to main geometry
				UpdateFittings(false, windowConstructionProps.Construction);

				// load assigned visu materials to sub objects				
				foreach (Casement cas in windowConstructionProps.Construction.Casements)
				{
					foreach (FittingBase fitting in cas.Fittings)
						fitting.LoadVisuObject(visuGroup);
				}				
			}			
			// make sure to refresh visu object of this composite object and it's sub objects!
			visualizationObject = null;
			// visualizationObject was cleared so the next GetVisualizationObject wraps the new
			// group and reapplies materials; the group transform is set right away.
			TransformVisuObject();
			#endregion
		}
		#endregion
		#region Base Properties

		/// <summary>
		/// Width and height pass straight through to the window construction set, so that set must
		/// exist when they are used.
		/// </summary>
		public override double Width
		{
			get
			{
				return WindowProps.Width;
			}
			set
			{
				WindowProps.Width = value;
			}
		}
		public override double Height
		{
			get
			{
				return WindowProps.Height;
			}
			set
			{
				WindowProps.Height = value;
			}
		}
		[AssignableProperty(typeof(ResourceHelper), "strOpeningProps", AssignablePropertyType.Data)]
		public override BaseOpeningProperties OpeningProps
		{
			get
			{
				return base.OpeningProps;
			}
		}
		/// <summary>
		/// Opening object properties are stored as the window-specific property set type.
		/// </summary>
		public override OpeningObjectProperties OpeningObjectProps
		{
			get { return objectProps.GetTypedObject(typeof(BaseWindowProperties)) as OpeningObjectProperties; }
		}
		#endregion
		#region Reconstruct (after deserialization or IO)
		/// <summary>
		/// Runs only while reconstructedSolidGeometry is false; the parent is hooked up before the
		/// base rebuild.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			if (reconstructedSolidGeometry)
				return;		
			OnParentChanged(); // normally called after Insert and CreateVisualizationObjects, but still missing at this point		
			base.OnReconstructSolidGeometry();
			if (loadedShutter != null)
			{
				// we must copy the shutter materials to a local storage, because but can not be store otherwise until we have a rollback
				// in the visualization materials (the vis material list is cleared by the UpdateVisMaterials)
				if (loadedShutterMaterials == null)
					loadedShutterMaterials = new MaterialList();
				// The loaded shutter materials are collected again from visualizationMaterials
				// using the ids saved in the additional element properties; ids beyond the current
				// list length are skipped.
				int minimalLoadSize = loadedShutterMaterials.Count;
				loadedShutterMaterials.Clear();
				minimalLoadSize = visualizationMaterials.Count - minimalLoadSize;
				if (minimalLoadSize > -1)
				{
					for (int i = 0; i < AdditionalElementsProps.LoadedShutterMaterialIds.Count; i++)
					{
						int curMatId = AdditionalElementsProps.LoadedShutterMaterialIds[i];
						if (visualizationMaterials.Count > curMatId)
							loadedShutterMaterials.Add(visualizationMaterials[curMatId]);										
					}
				}
			}
			// The rebuild appends the collected shutter materials again and saves their new
			// indices.
			UpdateVisuMaterials();
		}
		#endregion
		#region New Story

		public override void OnNewStoryInserted(BStory story, double offset)
		{
			visualizationObject = GetVisualizationObject(); // is needed for solid wall, else the objects to be moved would be missing
			base.OnNewStoryInserted(story, offset);	   // has already done what we need...
		}
		#endregion
		#region OpeningConstruction Properties specific to Opening

		/// <summary>
		/// Level is the parapet height, which UpdateWindowConstruction uses to align the transform
		/// above the foil's working plane.
		/// </summary>
		public override double Level
		{
			get
			{
				return WindowProps.ParapetHeight;
			}
			set
			{
				WindowProps.ParapetHeight = value;
			}
		}
		#endregion
		#region Specific Methods

		/// <summary>
		/// Returns early when there is no window construction set, so nothing is aligned or
		/// rebuilt.
		/// </summary>
		public void UpdateWindowConstruction(bool loadConstructionFile, bool constructSolidGeometry)
		{
			WindowConstructionProperties windowConstructionProps = WindowProps;
			if (windowConstructionProps == null)
				return;
			// set the correct z translation if a foil is available
			if (Foil != null)
			{
				// Level: relative height of sill
				double expGroundLevel = transformation.ExtractTranslate().z - 0.5 * Height - Foil.WorkingPlane.PlanePoint.z;
				if (!Util.NearEqual(expGroundLevel, Level))
					transformation.Move(0, 0, (Level - expGroundLevel));
			}

			if (loadConstructionFile)
				windowConstructionProps.LoadConstructionFile(false); // everything must be reconstructed
			
			if (constructSolidGeometry)										
			{
				// Invalidating first makes ConstructSolidGeometry recompute the construction
				// instead of reusing the earlier result.
				windowConstructionProps.Construction.Invalidate();
				ConstructSolidGeometry();
			}
		}

		/// <summary>
		/// Builds the plan-view lines for the window: one line, or two parallel lines LineDistance
		/// apart, optionally clipped to the top view polygon, plus jamb lines in the jamb style. An
		/// empty list is returned when there are no representation properties or the style is None.
		/// </summary>
		public override V2DObjectList CreateDefaultTopViewRepresentation(Poly3 topViewPoly)
		{
			V2DObjectList objList = new V2DObjectList();
			BaseOpeningProperties openingProp = OpeningProps;
			WindowRepresentationProperties doorRepProp = WindowRepresentationProps;
			if (doorRepProp == null || doorRepProp.DefaultRepresentationType == WindowRepresentationProperties.WindowRepresentationType.None)
				return objList;
			// With rabbet placement, yPos is half the parent depth minus the rabbet depth, minus
			// half the line distance for double lines, minus 0.001. Example: depth 0.36, rabbet
			// 0.06, distance 0.04 gives 0.099; after the later 0.001 shift the two lines sit at
			// 0.08 and 0.12.
			double yPos = 0;
			if (doorRepProp.UseRabbetDepth && openingProp != null)
			{
				yPos = 0.5 * parentDepth - openingProp.RabbetDepth;
				if (doorRepProp.DefaultRepresentationType != WindowRepresentationProperties.WindowRepresentationType.SingleLine)
					yPos -= 0.5 * doorRepProp.LineDistance;
				yPos -= 0.001;
			}

			// prepare top view poly for clipping lines
			Poly2 poly2 = null;
			// A clipping polygon is built only for mitred or rabbeted openings; otherwise the
			// lines span the full width unclipped.
			if (openingProp != null)
			{
				if (openingProp.MitreInfoLeft != null || openingProp.MitreInfoRight != null
					|| openingProp.RabbetType != RabbetType.None)
				{
					poly2 = new Poly2(topViewPoly, Util.AxisType.Z);
				}
			}
			LineProperties lineProps = new LineProperties(doorRepProp.TopViewLineProps);
			if (DrawCustom)
			{
				lineProps.LineColor = CustomDrawColor;
				lineProps.LineColor = CustomDrawColor;
			}
			if (doorRepProp.DefaultRepresentationType == WindowRepresentationProperties.WindowRepresentationType.SingleLine)
			{				
				Line2 line = new Line2(-0.5 * Width, yPos, 0.5 * Width, yPos);
				if (poly2 != null)
				{
					line.Extend(1, 1); // extends the lines on both ends. This ensures lines cutting corners are at least cut once more
					// Only the first clipped segment replaces the line; if clipping yields no
					// segment, the extended line is kept as it is.
					Line2List clippedLines = poly2.CreateClippedLines(line, true);
					if (clippedLines.Count > 0)
						line.CopyValuesFrom(clippedLines[0]);
				}
				// move line towards the wall inside surface
				if (doorRepProp.UseRabbetDepth && openingProp != null)
				{					
					// This 0.001 shift reverses the 0.001 subtracted when yPos was computed.
					line.Translate(0, 0.001);
				}
				V2DLine v2dLine = V2DLine.CreateFromLine(line, lineProps, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.CanBeSelected);
				objList.Add(v2dLine);
			}
			else
			{
				Line2 line1 = new Line2(-0.5 * Width, -0.5 * doorRepProp.LineDistance, 0.5 * Width, -0.5 * doorRepProp.LineDistance);
				Line2 line2 = new Line2(-0.5 * Width, 0.5* doorRepProp.LineDistance, 0.5 * Width, 0.5 * doorRepProp.LineDistance);
				line1.Translate(0, yPos);
				line2.Translate(0, yPos);
				if (poly2 != null)
				{
					line1.Extend(1, 1); // extends the lines on both ends. This ensures lines cutting corners are at least cut once more
					Line2List clippedLines = poly2.CreateClippedLines(line1, true);
					if (clippedLines.Count > 0)
						line1.CopyValuesFrom(clippedLines[0]);

					line2.Extend(1, 1); // extends the lines on both ends. This ensures lines cutting corners are at least cut once more
					clippedLines = poly2.CreateClippedLines(line2, true);
					if (clippedLines.Count > 0)
						line2.CopyValuesFrom(clippedLines[0]);
				}
				// move lines towards the wall inside surface
				if (doorRepProp.UseRabbetDepth && openingProp != null)
				{
					line1.Translate(0, 0.001);
					line2.Translate(0, 0.001);
				}
				V2DLine lineObj = V2DLine.CreateFromLine(line2, lineProps, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.CanBeSelected);
				V2DLine lineObj2 = V2DLine.CreateFromLine(line1, lineProps, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.CanBeSelected);
				objList.Add(lineObj);
				objList.Add(lineObj2);
			}

			// create jamb lines
			if (doorRepProp.DefaultRepresentationType == WindowRepresentationProperties.WindowRepresentationType.DoubleLineWithJambs)
			{
				{
					// left hand side jamb
					Line2 jambLine1 = new Line2(-0.5 * Width + doorRepProp.JambWidth, -0.5 * doorRepProp.LineDistance, -0.5 * Width + doorRepProp.JambWidth, 0.5 * doorRepProp.LineDistance);
					// Jamb lines sit JambWidth in from each end, span the line distance at the
					// same yPos, and are not clipped.
					jambLine1.Translate(0, yPos);
					V2DLine lineObj3 = V2DLine.CreateFromLine(jambLine1, lineProps, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.CanBeSelected);
					objList.Add(lineObj3);
				}
				{
					// right hand side jamb
					Line2 jambLine2 = new Line2(0.5 * Width - doorRepProp.JambWidth, -0.5 * doorRepProp.LineDistance, 0.5 * Width - doorRepProp.JambWidth, 0.5 * doorRepProp.LineDistance);
					jambLine2.Translate(0, yPos);
					V2DLine lineObj4 = V2DLine.CreateFromLine(jambLine2, lineProps, V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.CanBeSelected);
					objList.Add(lineObj4);
				}
			}

			return objList;			
		}

		/// <summary>
		/// method for positiontext inside the dialog
		/// </summary>
		/// <returns></returns>
		public override Vector3 GetTextPosition()
		{
			return base.GetTextPosition();
		}

		/// <summary>
		/// Finds a sill text associated to ths window construction (via parent link)
		/// Must be within the same foil.
		/// </summary>
		/// <returns>The found BSillText or null.</returns>
		public BSillText FindSillText()
		{
			// Without a foil nothing can be searched; the first object in the foil whose parent is
			// this window is returned, so only one sill text per window is used.
			if (objectFoil == null)
				return null;
			foreach (IBaseObject obj in objectFoil.BaseObjectList)
			{
				BSillText text = obj as BSillText;
				if (text != null && text.Parent == this)
					return text;
			}
			return null;
		}

		/// <summary>
		/// Checks visu object and transforms it if existing.
		/// </summary>
		private void TransformVisuObject()
		{
			// Only the group carries this element's transformation; the outer node is left
			// untransformed here.
			if (visuGroup != null)
				visuGroup.TransformControl.SetTransform(transformation);
		}
		/// <summary>
		/// Updates the visual materials
		/// </summary>
		private void UpdateVisuMaterials()
		{
			// The list is cleared and rebuilt in a fixed order (window, sill, additional elements,
			// loaded shutter materials), and indices are reset before each group appends its
			// materials, so all stored ids refer to this rebuild.
			WindowConstructionProperties windowConstructionProps = WindowProps;
			SillProperties sillProps = SillProps;
			visualizationMaterials.Clear();
			if (windowConstructionProps != null)
			{
				windowConstructionProps.Materials.ResetVisuMaterialIndices();
				windowConstructionProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			}
			// Sill indices are updated only when both sill materials exist; otherwise the earlier
			// values remain.
			if ((sillProps != null) && sillProps.InsideMaterial != null && sillProps.OutsideMaterial != null)
			{
				sillProps.InsideMaterial.ResetVisuMaterialIndex();
				sillProps.OutsideMaterial.ResetVisuMaterialIndex();
				sillProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				sillInsideMatId = sillProps.InsideMaterial.VisuMaterialIndex;
				sillOutsideMatId = sillProps.OutsideMaterial.VisuMaterialIndex;
			}
			AdditionalElementsProperties aeProps = AdditionalElementsProps;
			if (aeProps != null)
			{
				aeProps.ShutterMaterial.ResetVisuMaterialIndex();
				// An empty additional-element material set gets default materials first so the
				// shutter and fold indices can be resolved.
				if (aeProps.Materials.Count == 0)
				{
					aeProps.CreateDefaultMaterials();
					aeProps.Materials.InstantiateVisuMaterials(true);
				}
				aeProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				shutterMatID = aeProps.ShutterMaterial.VisuMaterialIndex;
				foldMatID = aeProps.FoldProps.Material.VisuMaterialIndex;
				// Loaded shutter materials are appended last and their new positions saved so
				// OnReconstructSolidGeometry can find them again. Example: with 7 materials
				// already in the list, two shutter materials get ids 7 and 8.
				aeProps.LoadedShutterMaterialIds.Clear();
				if (loadedShutterMaterials != null)
				{
					foreach (Torvolio.CyVisu.Public.IMaterial mat in loadedShutterMaterials)
					{
						visualizationMaterials.Add(mat);
						aeProps.LoadedShutterMaterialIds.Add(visualizationMaterials.Count - 1);
					}
				}
			}

		}

		/// <summary>
		///  Creates the actual solid elements for the window construction
		/// </summary>
		private void CreateVisuSolid()
		{
			BaseOpeningProperties windowOpeningProps = OpeningProps;
			SillProperties sillProps = SillProps;
			// Sill solids need opening and sill properties and the element contour; if any is
			// missing, no sill is built.
			if (windowOpeningProps == null || sillProps == null || elementContour == null)
				return;
			sillProps.CreateSolids(solids, this, windowOpeningProps, elementContour, sillInsideMatId, sillOutsideMatId);

		}

		/// <summary>
		/// Visualisation node of the assigned material and adapt the texture transformations assigned to it
		/// </summary>
		private void SetupMaterialVisuals()
		{			
			if (visualizationObject == null)
				return;
			SetupMaterialVisuals(visualizationObject);
		}

		private void SetupMaterialVisuals(ISceneNode visu)
		{
			if (visu == null)
				return;
			SillProperties sillProps = SillProps;
			WindowConstructionProperties windowProps = WindowProps;
			// Each node gets a copy of the material at its index, then a texture transform chosen
			// by matching the index against the sill, shutter and fold ids; other ids use the
			// window's texture list at the same index. Nodes with an index outside the list keep
			// their material, but their children are still processed.
			int id = visu.SolidMaterialIndex;
			if (id >= 0 && id < visualizationMaterials.Count)
			{
				visu.Material.CopyFrom(visualizationMaterials[id], false);
				if (id == sillInsideMatId) // sill
				{
					if (sillProps != null)
					visu.TextureTransform.CopyValuesFrom(SillProps.Inside.TextureTransform);
				}
				else if (id == sillOutsideMatId)
				{
					if (sillProps != null)
						visu.TextureTransform.CopyValuesFrom(SillProps.Outside.TextureTransform);
				}
				else if (id == shutterMatID)
				{
					if (AdditionalElementsProps != null)
						visu.TextureTransform.CopyValuesFrom(AdditionalElementsProps.LintelTextureTransform);
				}
				else if (id == foldMatID)
				{
					if (AdditionalElementsProps != null)
						visu.TextureTransform.CopyValuesFrom(AdditionalElementsProps.FoldProps.TextureTransform);
				}
				else
				{	// from property file:					
					if (windowProps != null && (id < windowProps.TexTransformations.Count))					
						visu.TextureTransform.CopyValuesFrom(windowProps.TexTransformations[id]);
				}
			}
			// Recursion reaches every node below the one passed in.
			for (int pos = 0; pos < visu.ChildCount; pos++)
			{
				SetupMaterialVisuals(visu.GetChild(pos));
			}			
		}

		/// <summary>
		/// Add a sill BSillText object if requested.
		/// </summary>
		private void ManageSillText()
		{
			// Keeps the sill text in step with ShowSillText: one is created when it is wanted and
			// absent, and removed when it is not wanted and present.
			WindowRepresentationProperties windProp = WindowRepresentationProps;
			if (windProp == null)
				return;
			BSillText text = FindSillText();
			if (windProp.ShowSillText && text == null)
			{
				// add new sill text
				TextProperties textprops = new TextProperties(typeof(BSillText), 0);
				// A new text reads the dialog defaults for the sill text type and is created in
				// the active view with this window as its parent.
				textprops.ReadDefaults(new CyDialogDefaultsEventArgs(textprops, false));
				text = new BSillText(objectDocument, this, Torvolio.CyCore.Application.ActiveView, textprops);
			}
			else if (!windProp.ShowSillText && text != null)
			{
				// delete sill text
				objectDocument.Remove(text);
				// After removal, if the clone on top of the current undo entry's stack is a window
				// construction with this GUID, the removed text's parent is set to that clone.
				if (Document.DocUndoManager.CurrentEntry != null)
				{
					object undoConst = Document.DocUndoManager.CurrentEntry.ClonedObjStack.Peek();
					if (undoConst != null)
					{
						BaseWindowConstruction winConst = undoConst as BaseWindowConstruction;
						if (winConst != null && winConst.objectGuid == objectGuid)
							text.Parent = winConst;
					}
				}
			}
		}

		/// <summary>
		/// Once a group is dissolved, the sill text is synced again with the representation
		/// setting.
		/// </summary>
		public override void FinalizeGroupDissolving(bool move)
		{
			base.FinalizeGroupDissolving(move);
			ManageSillText();
		}

		#region position text properties
		/// <summary>
		/// Position text is supported only when the window is hosted in a wall; its angle follows
		/// the wall center line and is 0 otherwise.
		/// </summary>
		public override bool SupportPosText
		{
			get { return (Parent is BaseWall); }
		}

		public override double PositionTextAngle
		{
			get
			{
				BaseWall curWall = Parent as BaseWall;
				if (curWall != null)
				{
					Line2 wallLine = new Line2(curWall.CenterLine);
					return wallLine.Angle;					
				}
				return 0;
			}
		}

		public override bool PositionTextVisible
		{
			get
			{
				// Visible unless the active view excludes the position-text subtype with its flag
				// at index 2 set.
				VisibilitySubType sub = Application.ActiveView.ViewMap.ViewMan.ViewVisibilities.ExcludedSubTypes.Find(x => x.BaseObjectType == typeof(BChildTextPosition));
				if (sub == null)
					return true;
				return !sub.Flags[2]; // visibility property of window positionmark
			}
		}

		#endregion
		#endregion
	}
}
