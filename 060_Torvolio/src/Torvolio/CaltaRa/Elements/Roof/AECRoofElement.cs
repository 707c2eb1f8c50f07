using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.V2D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyRoof;

using Torvolio.CyCore.Quantities;

using Torvolio.CaltaRa.Model;
using ad;

namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Abstract roof element whose concrete subclasses supply Roof, the cladding layers, surface
    /// rebuilding and cloning. This base holds the shared solid construction, caching, visibility
    /// filtering and measurement logic, and it works on the RoofStyleBaseProperties object found in
    /// objectProps.
    /// </summary>
    [Serializable]
    public abstract class AECRoofElement : AECElement, IAreaProvider, ILengthProvider
    {
        /// <summary>
        /// True when the element is a preview. This makes AECRoofElementCreateSolids add the wall
        /// diff solids and honour the preview display options in RoofProps, and it makes inverse
        /// solids use matWallDiffSolid as surface material. Set by the constructors and
        /// SetAsPreview.
        /// </summary>
        bool isPreviewObject = false;
        /// <summary>
        /// Cached inverse solids, one per eRoofSolidTyp variant, so repeated GetRoofSolid calls for
        /// the same request can reuse a built solid. rafterHelpElement is also set temporarily by
        /// CreateDiffHelpSolids and CreateInverseRoofSolid(bool), and is reset to null by
        /// AECRoofElementCreateSolids for non-previews. OnTransformAfterRoofStyle transforms all of
        /// them and InitRoofSolids drops them.
        /// </summary>
        internal RoofSolidHelpElement rafterHelpElement;
        internal RoofSolidHelpElement roofStructureBottomHelpElement;
        internal RoofSolidHelpElement aboveRaftersCaddingHelpElement;
        internal RoofSolidHelpElement aboveConstructionLayerHelpElement;
        internal RoofSolidHelpElement aboveConstructionLayerWithoutDormersHelpElement;
        internal RoofSolidHelpElement aboveInternalCaddingHelpElement;
        internal RoofSolidHelpElement belowInternalCaddingHelpElement;

        /// <summary>
        /// A fresh empty list is assigned at the start of every AECRoofElementCreateSolids run; it
        /// is null until the first run, and TempChimneyClippSolidList passes that null on.
        /// </summary>
        internal List<Solid> tempChimneyClippSolidList = null;
        /// <summary>
        /// Margin placed above the roof maximum, or below its minimum, to set the far face of
        /// inverse roof solids in CreateRoofsurfaceInvertSolid. For example, a roof maximum z of 8
        /// gives a top level of 28.
        /// </summary>
        public const double ROOFSOLID_HEIGHT = 20;

        public abstract override object Clone();
        public abstract override object CloneUndo();
        public abstract AECRoofElement NewRoof(RoofStyleBaseProperties props, bool createVisuMats);
        public abstract BStory ParentStory { get; set; }

        /// <summary>
        /// Sub-type visibilities from the last Insert3DRep call that had a view manager;
        /// CreateVisualizationObjects passes them to AllowInsert. All start true, so a group built
        /// before any 3D view shows every solid.
        /// </summary>
        private bool showCladdingTypePrincipalSurface = true;
        private bool showCladdingTypeTrough = true;
        private bool showCladdingTypeVally = true;

        /// <summary>
        /// Visualization material indices per roof material, filled by InitMaterials from
        /// RoofProps.Materials; -1 means unset or out of range. AllowInsert compares solid material
        /// IDs against them, and some generators use them as IDs for new solids.
        /// </summary>
        internal int matRafter = -1;
        internal int matCladding = -1;
        internal int matInternalCladding = -1;
        internal int matBoarding = -1;
        internal int matRidgeTile = -1;
        internal int matVergeTile = -1;
        internal int matPrincipalCornice = -1;
        internal int matRainGutter = -1;
        internal int matValleyBoard = -1;
        internal int matRidgePurlin = -1;
        internal int matCentrePurlin = -1;
        internal int matInfPurlin = -1;
        internal int matWallDiffSolid = -1;
        internal int matCladdingSheetTrapezoidal = -1;
        internal int matCladdingSheetCorrugated = -1;
        internal int matCladdingSheetStandingSeam = -1;
        internal IntegerCollection eavesPanelMatIndices = new IntegerCollection();
        internal IntegerCollection verrgePanelMatIndices = new IntegerCollection();
        /// <summary>
        /// Switches read by AECRoofElementCreateSolids: withRoofStructure gates the timber solids,
        /// and withCladdingDetails gates the metal sheet parts.
        /// </summary>
        internal bool withRoofStructure = true;
        internal bool withCladdingDetails = true;

        internal int currentRoofSectionIndex = -1;


        /// <summary>
        /// Only stores the preview flag; this constructor builds no geometry itself.
        /// </summary>
        public AECRoofElement(Document doc, bool isPreviewObject)
            : base(doc)
        {
            this.isPreviewObject = isPreviewObject;
        }

        /// <summary>
        /// This function is necessary when a RoofProps object is recreated or was copied from one object to another.
        /// </summary>
        protected void CloneAndUpdateVisuMaterials()
        {
            RoofStyleBaseProperties props = RoofProps;
            if (props != null)
            {
                props.Materials.CloneOrInstantiateVisuMaterials();
                props.Materials.UpdateVisuMaterials(VisualizationMaterials);
            }
        }

        /// <summary>
        /// Copy constructor: only the preview flag is copied here, and everything else is left to
        /// the base constructor.
        /// </summary>
        public AECRoofElement(AECRoofElement source)
            : base(source)
        {
            this.isPreviewObject = source.isPreviewObject;
        }

        /// <summary>
        /// Deserialization constructor. It reads nothing from info itself, so isPreviewObject keeps
        /// its initializer value false and the material indices keep -1.
        /// </summary>
        protected AECRoofElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Hook for derived classes. OnTransformAfterRoofStyle calls it with the same matrix after
        /// the roof sections are transformed and before the cached help solids are; it is empty
        /// here.
        /// </summary>
        internal virtual void OnTransformBeforeRoofStyle(Matrix4 m)
        {
        }

        /// <summary>
        /// Applies a transformation to the data this class keeps beside the base geometry. Section
        /// reference edges and crease matrices are transformed first, then the derived-class hook
        /// runs, then every cached help solid that exists is transformed, so the cached inverse
        /// solids stay aligned with the moved roof.
        /// </summary>
        internal virtual void OnTransformAfterRoofStyle(Matrix4 m)
        {
            TransformRoofSections(m);
            OnTransformBeforeRoofStyle(m);
            if (rafterHelpElement != null)
            {
                rafterHelpElement.theSolid.Transform(m);
            }
            if (roofStructureBottomHelpElement != null)
            {
                roofStructureBottomHelpElement.theSolid.Transform(m);
            }
            if (aboveRaftersCaddingHelpElement != null)
            {
                aboveRaftersCaddingHelpElement.theSolid.Transform(m);
            }
            if (aboveConstructionLayerHelpElement != null)
            {
                aboveConstructionLayerHelpElement.theSolid.Transform(m);
            }
            if (aboveConstructionLayerWithoutDormersHelpElement != null)
            {
                aboveConstructionLayerWithoutDormersHelpElement.theSolid.Transform(m);
            }
            if (aboveInternalCaddingHelpElement != null)
            {
                aboveInternalCaddingHelpElement.theSolid.Transform(m);
            }
            if (belowInternalCaddingHelpElement != null)
            {
                belowInternalCaddingHelpElement.theSolid.Transform(m);
            }
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);
        }

        /// <summary>
        /// After the base rotation, the same rotation is rebuilt as a Matrix4 from center, axis and
        /// angle and handed to OnTransformAfterRoofStyle, so the roof sections and cached help
        /// solids turn with the element.
        /// </summary>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            Matrix4 m = Matrix4.Rotation(center, axis, angle);

            OnTransformAfterRoofStyle(m);
        }

        /// <summary>
        /// This function may be called for RoofStyle objects with multiple references.
        /// </summary>
        public override bool TransferToNewStory()
        {
            return false;
        }

        /// <summary>
        /// This function is used to update story reference.
        /// </summary>
        public override void OnNewStoryInserted(BStory story, double offset)
        {
            // The parent story is set before the base handler runs, so any code in it that reads
            // ParentStory or GetLevelZ already sees the new story.
            this.ParentStory = story;
            base.OnNewStoryInserted(story, offset);
        }

        /// <summary>
        /// This function should be called automatically by CyBC when the user changes the properties in Properties window.
        /// When this function is called, the method RefreshSettings should not be called.
        /// Both have the same meaning.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            // The base handler runs first; afterwards the roof materials are written into
            // VisualizationMaterials so the changed material settings reach the 3D view.
            base.OnAppliedData(eventArgs);

            // update the visual materials
            RoofProps.Materials.UpdateVisuMaterials(VisualizationMaterials);
        }

        /// <summary>
        /// Inserts this roof into a 2D view. Section views receive each visible solid with its own
        /// fill; other views receive the face polygons of the visible solids with the given line
        /// and fill properties. AllowInsert decides visibility per solid, using the view's three
        /// roof sub-types. Any exception is logged, and the view keeps whatever was inserted before
        /// it occurred.
        /// </summary>
        public override void InsertSolid2DRep(ViewMan2D viewMan, LineProperties lineProperties, HatchFillProperties fillProperties)
        {
            try
            {
                ViewManSection viewManSection = viewMan as ViewManSection;
                bool showCladdingTypeVisible = false;
                // Excluded sub-type entries whose base object type name contains BaseRoofShape
                // decide sub-type 0, and the first flag of the last matching entry wins. When
                // nothing matches, or the flag is false, the view's own sub-type 0 visibility
                // decides below.
                foreach (Torvolio.CyCore.Collections.VisibilitySubType subType in viewMan.ViewVisibilities.ExcludedSubTypes)
                {
                    if (subType.BaseObjectType.ToString().Contains("BaseRoofShape"))
                    {
                        showCladdingTypeVisible = subType.Flags[0];
                    }
                }
                if (!showCladdingTypeVisible)
                {
                    showCladdingTypeVisible = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 0);
                }
                // Sub-types 1 and 2 come straight from the view. In AllowInsert they gate the
                // rafter and purlin materials, and the gutter, valley board, boarding and cornice
                // materials.
                bool showCladdingTypeTroughVisible = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 1);
                bool showCladdingTypeValleyVisible = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 2);
                // Insert the 2D representation.
                if (viewManSection != null)
                {
                    // add the solids to the section view
                    foreach (Solid solid in solids)
                    {
                        // Each solid is filtered by its material ID. Fill properties are fetched
                        // per solid, so the section hatch can differ between materials.
                        if (AllowInsert(solid.GetMaterialID(), showCladdingTypeVisible, showCladdingTypeTroughVisible, showCladdingTypeValleyVisible))
                        {
                            HatchFillProperties fillProps;
                            GetSolidFillProperties(solid, out fillProps);
                            viewManSection.InsertSolid(this, solid, lineProperties, fillProps, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snappable | V2DObjectBehaviorFlags.Visible);
                        }
                    }
                }
                else
                {
                    // only the outer lines are inserted for the roof
                    solidFacePolys.Clear();
                    // solidFacePolys, cleared just above, first collects the face polygons of all
                    // visible solids; they are then inserted one by one as selectable, snappable
                    // polylines.
                    foreach (Solid solid in solids)
                    {
                        if (AllowInsert(solid.GetMaterialID(), showCladdingTypeVisible, showCladdingTypeTroughVisible, showCladdingTypeValleyVisible))
                        {
                            solidFacePolys.AddRange(solid.FacesPolys());
                        }
                    }
                    foreach (Poly3Ex poly in solidFacePolys)
                    {
                        viewMan.InsertPoly3Ex(this, poly, lineProperties, fillProperties, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snappable | V2DObjectBehaviorFlags.Visible);
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and not rethrown, so a failure in one roof does not
                // propagate out of the 2D insertion.
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Stores this view's three sub-type visibilities before the base insertion.
        /// CreateVisualizationObjects reads them only while it builds a new group, so an existing
        /// visualization object keeps the filtering it was built with.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            if (viewMan != null)
            {
                showCladdingTypePrincipalSurface = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 0);
                showCladdingTypeTrough = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 1);
                showCladdingTypeVally = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 2);
            }
            base.Insert3DRep(viewMan);
        }

        /// <summary>
        /// Restores back references after the base reconstruction. Materials are pushed to
        /// VisualizationMaterials, every section gets this element as parent, and every crease gets
        /// its section as parent before its own OnReconstructReferences runs, so crease code can
        /// rely on ParentSection.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            RoofProps.Materials.UpdateVisuMaterials(VisualizationMaterials);

            // set the parent section
            foreach (RoofSection section in RoofProps.RoofSections)
            {
                section.ParentObject = this;

                // go through the crease list and update the missing references
                foreach (RoofCrease crease in section.RoofCreases)
                {
                    crease.ParentSection = section;
                    crease.OnReconstructReferences();
                }
            }
        }

        /// <summary>
        /// The type name is included in the information that is shown in the Properties window.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Singular, plural and genitive names come from the string resources; any other case
            // falls back to the base name.
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    return ResourceHelper.GetString("strRoofSingular");
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strRoofPlural");
                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strRoofGenitive");
            }

            return base.GetTypeName(nameCase);
        }

        /// <summary>
        /// Builds the scene group on first use. UpdateVisuObject runs only when no object existed
        /// before, so materials and texture transforms are applied once to the new children rather
        /// than on every call. Exceptions are logged and yield null.
        /// </summary>
        public override ISceneNode GetVisualizationObject()
        {
            try
            {
                bool wasNull = visualizationObject == null;

                ISceneNode res = CreateVisualizationObjects();

                if (wasNull)
                {
                    UpdateVisuObject();
                }

                return res;
            }
            catch (Exception ex)
            {
                Logging.Log((object)null, ex);
                return null;
            }
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        public Poly3List GetSurfaces()
        {
            return GetSurfaces(RoofStyleBaseProperties.RoofSurfaceFlags.All);
        }

        /// <summary>
        /// Returns null in this class; the result of GetSurfaces depends on a derived override.
        /// </summary>
        public virtual Poly3List GetSurfaces(RoofStyleBaseProperties.RoofSurfaceFlags surfaceFlags)
        {
            return null;
        }

        public virtual RoofCrease GetRoofCreaseAtPos(Vector3 pos)
        {
            return null;
        }

        /// <summary>
        /// Z offset of the parent story, used to move solids, areas and lengths from roof
        /// coordinates to story height; 0 when there is no parent story.
        /// </summary>
        public double GetLevelZ()
        {
            if (ParentStory != null)
            {
                return ParentStory.Level;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Walks the scene tree recursively. A node whose Tag is a SolidObj tagged with a
        /// RoofSection becomes transparent when that section equals the given one; with a null
        /// section, every such node becomes opaque. When a section is given, nodes of other
        /// sections keep their state. Returns false for a null node or on an exception, otherwise
        /// true; child results are not checked.
        /// </summary>
        bool SetSectionTransparent(RoofSection section, ISceneNode sceneNode)
        {
            try
            {
                if (sceneNode == null)
                {
                    return false;
                }
                SolidObj solidObj = sceneNode.Tag as SolidObj;
                if (solidObj != null)
                {
                    RoofSection refSection = solidObj.Tag as RoofSection;
                    if (refSection != null)
                    {
                        if (section != null)
                        {
                            if (section.Equals(refSection))
                            {
                                sceneNode.Transparent = true;
                            }
                        }
                        else
                        {
                            sceneNode.Transparent = false;
                        }
                    }
                }
                int iChildCount = sceneNode.ChildCount;
                for (int i = 0; i < iChildCount; i++)
                {
                    SetSectionTransparent(section, sceneNode.GetChild(i));
                }

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log((object)null, ex);
                return false;
            }
        }

        /// <summary>
        /// Starts the walk at the element's visualization object. If none has been built yet,
        /// SetSectionTransparent receives null and the result is false.
        /// </summary>
        public virtual bool SetTransparent(RoofSection section)
        {
            try
            {
                return SetSectionTransparent(section, visualizationObject);
            }
            catch (Exception ex)
            {
                Logging.Log((object)null, ex);
                return false;
            }
        }

        /// <summary>
        /// This function rebuilds only the surfaces of the roof and sets the opposite sections.
        /// It does not recreate the geometry.
        /// </summary>
        public virtual bool RebuildSurfaces() { return RebuildSurfaces(true); }
        /// <summary>
        /// This version rebuilds nothing and returns false. GetRoofSolid and CreateLayer call it to
        /// make layers available, so their success depends on a derived override.
        /// </summary>
        public virtual bool RebuildSurfaces(bool allLayers) { return false; }

        public virtual bool Rebuild() { return false; }

        /// <summary>
        /// Replaces the crease list of section with the Clone() results of newData's creases;
        /// nothing else of the section is changed. If an exception occurs part-way, section may be
        /// left with a partial list, and false is returned.
        /// </summary>
        public virtual bool ChangeRoofSection(RoofSection section, RoofSection newData)
        {
            try
            {

                // change the creases

                // remove all creases
                section.RoofCreases.Clear();

                // insert the new creases
                foreach (RoofCrease crease in newData.RoofCreases)
                {
                    section.RoofCreases.Add(crease.Clone() as RoofCrease);
                }

                return true; // success
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// List synthesis with NC-CODE
        /// </summary>
        public virtual void ShowTimberPartsList()
        {
            try
            {
                // The order matters: section and dormer parents are set before the values are
                // copied into Roof and the roof is computed, because GetRoofPolygons keeps only
                // surfaces whose crease, section and ParentObject lead back to this element.
                RoofsectionsSetParent();
                // copy the values...
                RoofProps.CopyValuesTo(this.Roof);

                // The timber tree is built only when the roof computation succeeds. The dialog
                // opens modally only when both the tree and its solids could be created, and the
                // form is disposed after it closes.
                if (ComputeRoof())
                {
                    RoofTimberSection fill = new RoofTimberSection(this);

                    NcTree ncTree = fill.CreateTree();

                    if ((ncTree != null) && (ncTree.CreateSolids() != null))
                    {
                        using (FormTimberPartsListExample form = new FormTimberPartsListExample(ncTree))
                        {
                            form.ShowDialog();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        public virtual NcTree CreateRoofStructureTree()
        {
            try
            {
                // Same preparation as ShowTimberPartsList, but the timber tree is returned instead
                // of shown. The result is null when the roof cannot be computed, when no tree
                // results, or when an exception is logged.
                RoofsectionsSetParent();
                // copy the values...
                RoofProps.CopyValuesTo(this.Roof);
                if (ComputeRoof())
                {
                    RoofTimberSection fill = new RoofTimberSection(this);
                    NcTree ncTree = fill.CreateTree();
                    if (ncTree != null)
                    {
                        return ncTree;
                    }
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
        /// This function builds the outer hull by the point coordinates of the roof lines (eaves).
        /// </summary>
        public Poly3List GetRoofPolygons(RoofLayerType layerType, bool includeSubElements)
        {
            // With includeSubElements, the polygons are limited to surfaces whose crease belongs
            // to a section owned by this element; without it, every polygon of the layer is
            // returned. Unlisted layer types fall back to the construction layer.
            if (includeSubElements)
            {
                switch (layerType)
                {
                    case RoofLayerType.RoofConstruction:
                    default:
                        return GetRoofPolygons(this.Roof);
                    case RoofLayerType.RoofCladdingTop:
                        return GetRoofPolygons(RoofCladdingTop);
                    case RoofLayerType.RoofConstructionBottom:
                        {
                            // The construction bottom is a new layer derived from Roof at the
                            // default rafter height; it is created on every call and not cached.
                            CyRoofStyle cyRoofBottom = CyRoofStyle.CreateLayer(Roof, RoofProps.DefaultCrease.Rafter.Height);
                            return GetRoofPolygons(cyRoofBottom);
                        }
                }
            }
            else
            {
                switch (layerType)
                {
                    case RoofLayerType.RoofConstruction:
                    default:
                        return this.Roof.GetRoofPolygons();
                    case RoofLayerType.RoofCladdingTop:
                        return RoofCladdingTop.GetRoofPolygons();
                    case RoofLayerType.RoofConstructionBottom:
                        {
                            CyRoofStyle cyRoofBottom = CyRoofStyle.CreateLayer(Roof, RoofProps.DefaultCrease.Rafter.Height);
                            return cyRoofBottom.GetRoofPolygons();
                        }
                }
            }
        }

        /// <summary>
        /// Looked up in objectProps on every access, and null when no RoofStyleBaseProperties
        /// object is attached. Callers such as OnAppliedData and GetRoofMaterialIndex use it
        /// without a null check.
        /// </summary>
        public virtual RoofStyleBaseProperties RoofProps
        {
            get
            {
                return objectProps.GetTypedObject(typeof(RoofStyleBaseProperties)) as RoofStyleBaseProperties;
            }
        }

        /// <summary>
        /// Base roofs have no chimneys: both lists are null and false is returned.
        /// </summary>
        public virtual bool GetAssignedChimneys(bool newAssign, out List<BaseChimney> chimList, out List<Solid> solidsToClipp)
        {
            chimList = null;
            solidsToClipp = null;
            return false;
        }

        public virtual void SetReferenceToChimney(BaseChimney ch, bool remove)
        {
        }

        public virtual void ClearOutsideCollars(ref RayXYZArray collars)
        {
        }

        public virtual void ClippPurlins(RayXYZArray purlins)
        {
        }

        /// <summary>
        /// Keeps only the layer polygons whose CyRoofSurface refers to a RoofCrease whose section
        /// has this element as ParentObject. Surfaces of other owners, or surfaces without crease
        /// data, are dropped. Every polygon must be a CyRoofSurface, otherwise the cast throws.
        /// </summary>
        public Poly3List GetRoofPolygons(CyRoofStyle roofLayer)
        {
            Poly3List list = new Poly3List();
            foreach (Poly3 poly in roofLayer.GetRoofPolygons())
            {
                CyRoofSurface crs = (CyRoofSurface)poly;
                RoofCrease roofCrease = crs.Crease.CreaseDataReference as RoofCrease;
                {
                    if (roofCrease != null && roofCrease.ParentSection != null && this.Equals(roofCrease.ParentSection.ParentObject))
                    {
                        list.Add(crs);
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Applies the same ownership filter to the surfaces of a single crease;
        /// ToInverseRoofSolidPart uses it to collect the surfaces of one crease at a time.
        /// </summary>
        public Poly3List GetRoofPolygons(CyRoofCreaseBase crease)
        {
            Poly3List list = new Poly3List();

            int surfCount = crease.GetSurfaceCount();
            for (int j = 0; j < surfCount; j++)
            {
                CyRoofSurface crs = (CyRoofSurface)crease.GetSurface(j);
                RoofCrease roofCrease = crs.Crease.CreaseDataReference as RoofCrease;
                {
                    // Both the section check and the owner check use the surface's crease data.
                    if (roofCrease != null && roofCrease.ParentSection != null && this.Equals(roofCrease.ParentSection.ParentObject))
                    {
                        list.Add(crs);
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Builds one polygon from the start point of every section's reference edge, with every
        /// point placed at height z, and returns it as a one-element list.
        /// </summary>
        internal virtual Poly3List GetTempRoofWindowSurfaces(double z)
        {
            Poly3 poly = new Poly3();

            foreach (RoofSection rs in RoofProps.RoofSections)
            {
                Vector3 pt = new Vector3(rs.ReferenceEdge.p1.x, rs.ReferenceEdge.p1.y, z);
                poly.Points.Add(pt);
            }

            Poly3List pl = new Poly3List();
            pl.Add(poly);

            return pl;
        }

        /// <summary>
        /// Sets every section's parent to this element, lets each section set its children's
        /// parents, then gives each dormer its ParentSection and recurses into it. Every entry in a
        /// section's dormers list is cast to BaseDormer; an entry of another type throws, the
        /// exception is logged, and the remaining sections are left unprocessed.
        /// </summary>
        public virtual void RoofsectionsSetParent()
        {
            try
            {
                // set the parent section
                foreach (RoofSection section in RoofProps.RoofSections)
                {
                    section.ParentObject = this;
                    // go through the crease list and update the missing references
                    section.SetParents();
                    if (section.dormers != null)
                    {
                        foreach (IBaseObject ibo in section.dormers)
                        {
                            BaseDormer baseDormer = (BaseDormer)ibo;
                            baseDormer.ParentSection = section;
                            baseDormer.RoofsectionsSetParent();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Builds a plane from two intersecting rays. dir3 is the unit normal of the plane spanned
        /// by both directions. Each ray is shifted by one unit inside that plane (dir4, dir5), and
        /// the intersection of the shifted rays, org2, gives the direction dir6 from org. The plane
        /// passes through org and contains dir3 and dir6. Example: r1 along +X and r2 along +Y from
        /// the origin give dir3 +Z, dir4 -Y and dir5 +X; if the shifted rays meet at (1,-1,0), dir6
        /// is (1,-1,0)/√2 and the normal is (1,1,0)/√2.
        /// </summary>
        internal PlanePN TwoEdges2PN(RayXYZ r1, RayXYZ r2)
        {
            try
            {
                if ((r1 == null) || (r2 == null))
                {
                    return null;
                }
                double z = 0.0;
                Vector3 org = RayXYZ.InterSectionTwoRays(r1, r2, ref z);
                if (org == null)
                {
                    return null;
                }
                Vector3 dir1 = Vector3.Normalize(r1.Dir);
                Vector3 dir2 = Vector3.Normalize(r2.Dir);
                Vector3 dir3 = Vector3.Normalize(Vector3.CrossProduct(dir1, dir2));
                // A dir3 of near-zero length means the two directions are parallel and span no
                // plane, so null is returned.
                if (dir3.Length < 1e-8)
                {
                    return null;
                }
                Vector3 dir4 = Vector3.Normalize(Vector3.CrossProduct(dir1, dir3));
                Vector3 dir5 = Vector3.Normalize(Vector3.CrossProduct(dir2, dir3));
                RayXYZ r3 = new RayXYZ(false, r1.Org + dir4, dir1);
                RayXYZ r4 = new RayXYZ(false, r2.Org + dir5, dir2);
                Vector3 org2 = RayXYZ.InterSectionTwoRays(r3, r4, ref z);
                if (org2 == null)
                {
                    return null;
                }
                Vector3 dir6 = Vector3.Normalize(org2 - org);
                Vector3 norm = Vector3.Normalize(Vector3.CrossProduct(dir3, dir6));
                if (norm.Length < 1e-8)
                {
                    return null;
                }
                return new PlanePN(org, norm);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        protected bool IsPreviewObject
        {
            get { return isPreviewObject; }
        }

        /// <summary>
        /// This function has to be overwritten for special roof objects.
        /// </summary>
        protected virtual void InitRoofLayers() { }

        /// <summary>
        /// Returns the parent roof or null. 
        /// For general roofs it returns always null. This function has to be overwritten for dormers!
        /// </summary>
        public virtual AECRoofElement ParentRoof
        {
            get { return null; }
        }

        /// <summary>
        /// Selecting this property indicates that the underlying roof structure elements should be included.
        /// </summary>
        public bool WithRoofStructure
        {
            get { return withRoofStructure; }
            set { withRoofStructure = value; }
        }

        /// <summary>
        /// Selecting this property indicates that underlying ccladding details are to be displayed.
        /// </summary>
        public bool WithCladdingDetails
        {
            get { return withCladdingDetails; }
            set { withCladdingDetails = value; }
        }

        /// <summary>
        /// The list is replaced on each AECRoofElementCreateSolids run, so a reference taken from
        /// an earlier run still points at the previous list.
        /// </summary>
        public List<Solid> TempChimneyClippSolidList
        {
            get { return tempChimneyClippSolidList; }
        }

        /// <summary>
        /// This is an abstract roof. The user has to overwrite this property.
        /// <see cref="GeneralRoof.Roof"/>
        /// <see cref="RoofAndFlat.Roof"/>
        /// </summary>
        public virtual CyRoofStyle Roof
        {
            get { return null; }
        }

        /// <summary>
        /// Read-only access to material indices filled by InitMaterials; each is -1 until then.
        /// </summary>
        public int MatRafter { get { return matRafter; } }
        public int MatValleyBoard { get { return matValleyBoard; } }
        public int MatInfPurlin { get { return matInfPurlin; } }
        public int MatCentrePurlin { get { return matCentrePurlin; } }
        public int MatRidgePurlin { get { return matRidgePurlin; } }
        public bool IsMetalCladding { get; set; }

        /// <summary>
        /// The base versions return null and ignore assignments; derived roofs that keep cladding
        /// layers override them. GetRoofSolid, GetAreaResult, GetLengthResult and
        /// CreateInverseRoofSolid(bool, bool) read these layers.
        /// </summary>
        public virtual CyRoofStyle RoofCladdingTop
        {
            get
            {
                return null;
            }
            set
            {
                // do nothing
            }
        }

        public virtual CyRoofStyle RoofCladdingBottom
        {
            get
            {
                return null;
            }
            set
            {
                // do nothing
            }
        }

        internal virtual CyRoofStyle RoofProperties
        {
            get
            {
                return null;
            }
            set
            {
                // do nothing
            }
        }

        /// <summary>
        /// Changes only the flag. Solids that are already built stay as they are until CreateSolids
        /// runs again.
        /// </summary>
        public void SetAsPreview(bool isPreview)
        {
            this.isPreviewObject = isPreview;
        }

        /// <summary>
        /// Please call this function and create the roof at the beginning of a special create function.
        /// It's also important to call ("CreateSolids") after all data has been changed.
        /// </summary>
        /// <param name="destination">The roof style that receives the values.</param>
        public virtual void CopyValuesTo(CyRoofStyle destination)
        {
            try
            {
                // destination is cleared before the copy. An exception, for example when no roof
                // properties are attached, is logged and may leave destination cleared or partly
                // filled.
                destination.Clear();
                RoofProps.CopyValuesTo(destination);
            }
            catch (Exception ex)
            {
                Logging.Log((object)null, ex);
            }
        }


        /// <summary>
        /// Drops every cached inverse solid, so the next GetRoofSolid request passes null as the
        /// cached element to RoofSolidHelpElement.TestCreate. The solids themselves are not
        /// disposed here.
        /// </summary>
        protected void InitRoofSolids()
        {
            rafterHelpElement = null;
            roofStructureBottomHelpElement = null;
            aboveRaftersCaddingHelpElement = null;
            aboveConstructionLayerHelpElement = null;
            aboveConstructionLayerWithoutDormersHelpElement = null;
            aboveInternalCaddingHelpElement = null;
            belowInternalCaddingHelpElement = null;
        }

        /// <summary>
        /// It should not be necessary to override this function in derived classes because the relevant material chanings for each roof are put into the roof properties.
        /// </summary>
        protected void UpdateVisuObject()
        {
            // Nothing happens before the scene group exists. Only the children are processed here;
            // ApplyPropertiesToSceneNode then descends through their subtrees.
            if (visualizationObject == null)
                return;

            // each child has a linked material
            for (int i = 0; i < visualizationObject.ChildCount; i++)
            {
                ISceneNode child = visualizationObject.GetChild(i);
                ApplyPropertiesToSceneNode(child);
            }
        }

        /// <summary>
        /// Apply pproperties for this roof object to the scene node.
        /// </summary>
        protected void ApplyPropertiesToSceneNode(ISceneNode sceneNode)
        {
            // Copies the visualization material selected by the node's SolidMaterialIndex and the
            // texture transform at the same index from RoofProps, then recurses into all children.
            // A node whose index is negative, or beyond the end of a list, is left unchanged for
            // that list.
            if (sceneNode == null)
                return;

            RoofStyleBaseProperties roofProps = RoofProps;

            if (roofProps == null)
                return;

            if (sceneNode.SolidMaterialIndex >= 0 && sceneNode.SolidMaterialIndex < VisualizationMaterials.Count)
            {
                sceneNode.Material.CopyFrom(VisualizationMaterials[sceneNode.SolidMaterialIndex], false);
            }

            if (sceneNode.SolidMaterialIndex >= 0)
            {
                // Texture transforms are created lazily: an empty list is filled once through
                // InitAllTransforms, the first time a node with a non-negative material index is
                // processed.
                if (roofProps.TextureTransformList.Count < 1)
                {
                    roofProps.InitAllTransforms();
                }

                if (sceneNode.SolidMaterialIndex < roofProps.TextureTransformList.Count)
                {
                    sceneNode.TextureTransform.CopyValuesFrom(roofProps.TextureTransformList[sceneNode.SolidMaterialIndex]);
                }
            }

            // start this function in recursion for all childs
            for (int i = 0; i < sceneNode.ChildCount; i++)
            {
                ApplyPropertiesToSceneNode(sceneNode.GetChild(i));
            }
        }

        /// <summary>
        /// Uses a RoofMaterial enum value as an index into RoofProps.Materials and returns the
        /// visualization material index stored there. Returns -1 when the value is outside the
        /// list, and for any exception, such as missing roof properties.
        /// </summary>
        int GetRoofMaterialIndex(RoofMaterial material)
        {
            try
            {
                if ((int)material < 0 || (int)material >= RoofProps.Materials.Count)
                {
                    return -1;
                }
                return RoofProps.Materials[(int)material].VisuMaterialIndex;
            }
            catch
            {
                return -1;
            }
        }

        /// <summary>
        /// Save as the 'RoofProperties' and 'RoofCladding' pointers, update the material IDs, ...
        /// </summary>
        protected void InitMaterials()
        {
            // the visual materials have to be up to date
            if (VisualizationMaterials == null)
            {
                // Without visualization materials, the index fields keep whatever values they had
                // before.
                return;
            }

            // Each field gets -1 when its enum value has no entry in RoofProps.Materials;
            // AllowInsert then compares solid IDs against -1 for that material.
            matRafter = GetRoofMaterialIndex(RoofMaterial.Rafter);
            matCladding = GetRoofMaterialIndex(RoofMaterial.Cladding);
            matInternalCladding = GetRoofMaterialIndex(RoofMaterial.InternalCladding);
            matBoarding = GetRoofMaterialIndex(RoofMaterial.Boarding);
            matPrincipalCornice = GetRoofMaterialIndex(RoofMaterial.PrincipalCornice);
            matRainGutter = GetRoofMaterialIndex(RoofMaterial.RainGutter);
            matValleyBoard = GetRoofMaterialIndex(RoofMaterial.ValleyBoard);
            matRidgeTile = GetRoofMaterialIndex(RoofMaterial.RidgeTile);
            matVergeTile = GetRoofMaterialIndex(RoofMaterial.VergeTile);
            matRidgePurlin = GetRoofMaterialIndex(RoofMaterial.RidgePurlin);
            matCentrePurlin = GetRoofMaterialIndex(RoofMaterial.CentrePurlin);
            matInfPurlin = GetRoofMaterialIndex(RoofMaterial.InfPurlin);
            matWallDiffSolid = GetRoofMaterialIndex(RoofMaterial.WallDiffSolid);
            matCladdingSheetTrapezoidal = GetRoofMaterialIndex(RoofMaterial.CladdingSheetTrapezoidal);
            matCladdingSheetCorrugated = GetRoofMaterialIndex(RoofMaterial.CladdingSheetCorrugated);
            matCladdingSheetStandingSeam = GetRoofMaterialIndex(RoofMaterial.CladdingSheetStandingSeam);

            // special for wall colors
            if (this.matWallDiffSolid >= 0 && this.VisualizationMaterials.Count > 12)
            {
                // The entry at position 12 of VisualizationMaterials is recoloured: texture
                // removed, base color (0, 1, 0), transparency 0.4. This only runs when a wall diff
                // material index exists and the list has more than 12 entries.
                IMaterial wallProps = this.VisualizationMaterials[12];

                wallProps.BaseTexture = null;
                wallProps.BaseColor = new Torvolio.CyVisu.Color4(0, 1, 0);
                wallProps.Transparency = 0.4;
            }
        }

        /// <summary>
        /// For every section returned by GetSections(true), each crease updates its roof window
        /// list and then runs AddRoofWindowHoles. ComputeRoof calls this last, after the layer is
        /// computed and the gaps are closed.
        /// </summary>
        private void PairRoofsections()
        {
            foreach (RoofSection section in RoofProps.GetSections(true))
            {
                foreach (RoofCrease crease in section.RoofCreases)
                {
                    crease.UpdateRoofWindowList();
                    crease.AddRoofWindowHoles();
                }
            }
        }

        /// <summary>
        /// A section's opposite is the section owning the neighbour across its ridge edge.
        /// If several creases match, the last one wins.
        /// </summary>
        protected virtual void SetOppositeSections()
        {
            // Every section is first reset to no opposite, so a section without a ridge neighbour
            // ends with null rather than a value from an earlier run.
            RoofSectionList list = RoofProps.GetSections(true);
            // clear all sections
            foreach (RoofSection section in list)
            {
                section.OppositeSection = null;
            }

            // go through all surfaces and try to find the relation
            foreach (RoofSection section in list)
            {
                foreach (RoofCrease crease in section.RoofCreases)
                {
                    foreach (Poly3 poly in crease.GetSurfaces())
                    {
                        if (poly is CyRoofSurface)
                        {
                            CyRoofSurface surface = poly as CyRoofSurface;
                            {
                                // Only the ridge edge is inspected; the section owning the surface
                                // across it becomes the opposite section.
                                CyRoofEdge edge = surface.FindEdge(CyRoofEdgeInfo.EDGE_Ridge);
                                if ((Vector3)edge != null && edge.Info.NeighbourSurface != null)
                                {
                                    CyRoofCreaseBase creasePoly = edge.Info.NeighbourSurface.Crease;
                                    if (creasePoly != null)
                                    {
                                        RoofCrease refCrease = creasePoly.CreaseDataReference as RoofCrease;
                                        if (refCrease != null)
                                        {
                                            section.OppositeSection = refCrease.ParentSection;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies coordinates into the existing v1 object instead of replacing it. Because the
        /// surfaces hold these same Vector3 objects (CyRoofEdge is cast from Vector3), the corner
        /// moves in every place that references it.
        /// </summary>
        private static void SetVec(Vector3 v1, Vector3 v2)
        {
            v1.x = v2.x;
            v1.y = v2.y;
            v1.z = v2.z;
        }

        /// <summary>
        /// Closes small gaps between neighbouring roof surfaces. An edge runs from rfe to rfeNext
        /// and its neighbour edge runs the other way, so the pair should satisfy rfe =
        /// rfeNeighbourNext and rfeNext = neighbourRfe. When either pair is more than 1e-8 apart,
        /// both are less than 0.001 apart, and the two planes intersect, the side whose edge
        /// already lies on the intersection line is kept and the other side's points are moved onto
        /// it. Returns false only when an exception ends the pass.
        /// </summary>
        public static bool RemoveSpacesBetweenEdges(CyRoofStyle roofLayer)
        {
            try
            {
                double tolerance = 0.00000001;
                double deviation = 0.001;
                foreach (Poly3 poly in roofLayer.GetRoofPolygons())
                {
                    CyRoofSurface surface = (CyRoofSurface)poly;
                    foreach (Vector3 v in surface.Points)
                    {
                        CyRoofEdge rfe = (CyRoofEdge)v;
                        if (rfe.Info.NeighbourEdge != null)
                        {
                            CyRoofSurface neighbourRfs = rfe.Info.NeighbourSurface;
                            CyRoofEdge neighbourRfe = rfe.Info.NeighbourEdge;
                            int thisIndex = surface.Points.IndexOf(rfe);
                            int neighbourIndex = neighbourRfs.Points.IndexOf(neighbourRfe);
                            // get the next edges for the current surface and the neighbour
                            CyRoofEdge rfeNext = (CyRoofEdge)surface.Points[(thisIndex + 1) % surface.Points.Count];
                            CyRoofEdge rfeNeighbourNext = (CyRoofEdge)neighbourRfs.Points[(neighbourIndex + 1) % neighbourRfs.Points.Count];
                            // Example: rfe at (0,0,5) and rfeNeighbourNext at (0.0004,0,5) are
                            // 0.0004 apart, so the pair is a candidate; a gap of 0.002 is left
                            // alone because it exceeds deviation.
                            if ((rfe.GetDistanceTo(rfeNeighbourNext) > tolerance) || (rfeNext.GetDistanceTo(neighbourRfe) > tolerance))
                            {
                                Plane p1 = surface.GetPolygonPlane();
                                Plane p2 = neighbourRfs.GetPolygonPlane();
                                IntersectionResult ir = p1.Intersection(p2);
                                if (ir.IsIntersecting &&
                                    (rfe.GetDistanceTo(rfeNeighbourNext) < deviation) &&
                                    (rfeNext.GetDistanceTo(neighbourRfe) < deviation))
                                {
                                    double d1 = Math.Abs(ir.IntersectionLine.GetDistanceTo(rfe));
                                    double d2 = Math.Abs(ir.IntersectionLine.GetDistanceTo(rfeNext));

                                    // This edge lies on the intersection line of the planes, so
                                    // the neighbour's two corners are moved onto this edge's ends.
                                    if (d1 < tolerance && d2 < tolerance)
                                    {
                                        SetVec(neighbourRfe, rfeNext);
                                        SetVec(rfeNeighbourNext, rfe);
                                    }
                                    else
                                    {
                                        // Otherwise the neighbour's edge is tested, and if it lies
                                        // on the line, this edge's corners are snapped to it. If
                                        // neither edge lies on the line, nothing changes.
                                        double d3 = ir.IntersectionLine.GetDistanceTo(neighbourRfe);
                                        double d4 = ir.IntersectionLine.GetDistanceTo(rfeNeighbourNext);
                                        if (d3 < tolerance && d4 < tolerance)
                                        {
                                            SetVec(rfe, rfeNeighbourNext);
                                            SetVec(rfeNext, neighbourRfe);
                                        }
                                    }

                                }
                            }
                        }
                    }
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Computes the roof layer and then runs the follow-up steps on it: close gaps between
        /// neighbours, find opposite sections through ridge-edge neighbours, and refresh the roof
        /// window lists and holes. If the layer computation fails, none of the follow-up steps run.
        /// </summary>
        protected bool ComputeRoof()
        {
            if (this.Roof.ComputeRoof())
            {
                RemoveSpacesBetweenEdges(this.Roof);
                SetOppositeSections();
                PairRoofsections();
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// This function triangulates the list of polygons at the time. Afterwards the new polygons are stored in the 'faceList'.
        /// Why is this function needed? Because of the projection in x,y direction, it is possible that points in different heights would have
        /// the same x,y position. Then the triangulation goes wrong.
        /// </summary>
        public static void AddFacePoly(Poly3List faceList, Poly3 face)
        {
            // Adds face to faceList unchanged when it is planar, and as triangles when it is not.
            // A face counts as planar when every point lies within 1e-7 of the plane through its
            // first point, using the normal from GetPolygonPlane. A face without a plane is
            // skipped, and exceptions are logged.
            try
            {
                bool directAdd = true;
                Plane plane = face.GetPolygonPlane();
                if (plane == null)
                {
                    return;
                }
                double maxDeviaton = 0.0000001;
                PlanePN polyPlane = new PlanePN(face.Points[0], plane.Normal, null);

                foreach (Vector3 p in face.Points)
                {
                    if (Util.Abs(polyPlane.DistanceToPoint(p)) > maxDeviaton)
                    {
                        directAdd = false;
                        break;
                    }
                }
                if (directAdd)
                {
                    // special: an extra triangulation is not necessary
                    faceList.Add(face);

                    return;
                }


                // the points have to be moved first ...
                Vector3 org = face.Points[0];
                Vector3 norm = polyPlane.Normal;
                // The transform first moves the first point to the origin, then applies rotations
                // whose arguments come from the normal's components. Example: normal (0, 0.6, 0.8)
                // gives dsubxy 0.6, d 1, ay -0.6, az 0.8 and ax 0, so RotationZ(1, 0) is followed
                // by RotationX(0.8, -0.6).
                Matrix34 m = Matrix34.Translation(-org.x, -org.y, -org.z);
                double dsubxy = Math.Sqrt(norm.x * norm.x + norm.y * norm.y);
                if (dsubxy > 0.00000001)
                {
                    // create a horizontal plane with a parallel translation (XYZ)
                    double d = Math.Sqrt(dsubxy * dsubxy + norm.z * norm.z);
                    double ay = -dsubxy / d;
                    double az = norm.z / d;
                    double ax = -norm.x / dsubxy;

                    Matrix34 rmat = Matrix34.RotationZ(norm.y / dsubxy, ax);
                    m = m * rmat;
                    rmat = Matrix34.RotationX(az, ay);
                    m = m * rmat;
                }
                else if (norm.z < -0.00000001)
                {
                    // axis-to-axis mirroring
                    m = m * Matrix34.RotationX(1f, 0f);
                }

                // Whenever the normal has a negative Y component, an extra RotationZ(-1, 0) is
                // appended after the rotations above.
                if (norm.y < -0.00000001)
                {
                    m = m * Matrix34.RotationZ(-1f, 0f);
                }

                // apply the matrix to get the new points for the polygon
                Poly3 poly = new Poly3();
                foreach (Vector3 p in face.Points)
                {
                    poly.Points.Add(m.MultPoint(p));
                }

                // The inverse matrix maps each triangle from the tessellation frame back to the
                // face's original coordinates, so faceList receives the triangles in place of the
                // face.
                Matrix34 invMat = Matrix34.Invert(m);

                // create new triangles for the outer points
                Triangle3List list = Torvolio.CyVisu.Tesselator.Tesselate(poly);
                foreach (Triangle3 tri in list)
                {
                    Poly3 newPoly = new Poly3();
                    newPoly.Points.Add(invMat.MultPoint(tri.p1));
                    newPoly.Points.Add(invMat.MultPoint(tri.p2));
                    newPoly.Points.Add(invMat.MultPoint(tri.p3));
                    faceList.Add(newPoly);
                }
            }
            catch (Exception ex)
            {
                Logging.Log((object)null, ex);
            }
        }

        /// <summary>
        /// Diff holes solids.
        /// </summary>
        public static void DiffHoleSolids(Poly3 surPolyTop, int matID, ref Solid solid)
        {
            // Subtracts one prism per hole of the surface from solid. For each hole with at least
            // three points, the top face is the hole raised by extend and the floor is the same
            // outline reversed and lowered by extend2, so the prism spans from hole z - 2 to hole
            // z + 2; a hole corner at z 5 gives top 7 and floor 3. Side quads join consecutive top
            // points in reverse order. A surface that is not a CyRoofSurface, or has no holes,
            // leaves solid unchanged.
            CyRoofSurface surPoly = surPolyTop as CyRoofSurface;
            if (surPoly == null || surPoly.Holes == null)
            {
                return;
            }
            //create hole solids
            foreach (Poly3 poly in surPoly.Holes)
            {
                CyRoofSurface holeCyFace = (CyRoofSurface)poly;

                if (holeCyFace.Points.Count >= 3)
                {
                    // create the hole solid
                    Poly3List faces = new Poly3List();

                    double extend = 2.0;
                    double extend2 = extend * 2;
                    Poly3 qTop = new Poly3();
                    for (int j = 0; j < holeCyFace.Points.Count; j++)
                    {
                        Vector3 v1 = holeCyFace.Points[j];
                        qTop.Points.Add(new Vector3(v1.x, v1.y, v1.z + extend));
                    }


                    Poly3 qFloor = new Poly3();
                    for (int j = qTop.Points.Count - 1; j >= 0; j--)
                    {
                        Vector3 v1 = qTop.Points[j];
                        qFloor.Points.Add(new Vector3(v1.x, v1.y, v1.z - extend2));
                    }
                    faces.Add(qTop);
                    faces.Add(qFloor);
                    int cnt = qTop.Points.Count;
                    for (int j = 0; j < cnt; j++)
                    {
                        int jNext = j + 1;
                        if (jNext >= cnt)
                            jNext = 0;
                        Vector3 v1 = qTop.Points[j], v2 = qTop.Points[jNext];
                        Poly3 poly1 = new Poly3();
                        poly1.Points.Add(new Vector3(v2.x, v2.y, v2.z));
                        poly1.Points.Add(new Vector3(v1.x, v1.y, v1.z));
                        poly1.Points.Add(new Vector3(v1.x, v1.y, v1.z - extend2));
                        poly1.Points.Add(new Vector3(v2.x, v2.y, v2.z - extend2));
                        faces.Add(poly1);
                    }
                    Solid solidTemp = new Solid();
                    solidTemp.Construct(faces, matID);
                    solid.Difference(solidTemp);
                }
            }
        }

        /// <summary>
        /// This function inserts the solid into the solid list.
        /// </summary>
        /// <param name="slist">The target list.</param>
        /// <param name="s">The solid to insert.</param>
        public static void AddSolid(SolidCollList slist, Solid s)
        {
            // An exception from the list insert is logged and swallowed, so a failed insert just
            // leaves that solid out.
            try
            {
                slist.Add(s);
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Adds to this element's own Solids list. Solids added this way during
        /// AECRoofElementCreateSolids receive the story-level translation at the end of that
        /// method.
        /// </summary>
        internal void AddSolidLow(Solid s)
        {
            AddSolid(Solids, s);
        }

        /// <summary>
        /// Builds the solid between a roof surface and a horizontal level. The surface outline is
        /// projected to XY and cleaned, swept upward from zLow by height, and split by the surface
        /// plane; the first part from Split is returned for toTop, the second otherwise. Example
        /// with toTop, surface z 3 to 5 and levelZ 26: zLow 3, height 24, prism from 3 to 27.
        /// Without toTop and levelZ -17: zLow -17, height 23, prism from -17 to 6. Returns null
        /// when fewer than three XY points remain, or on an exception.
        /// </summary>
        static Solid CreateSolidHelper(bool toTop, double levelZ, CyRoofSurface surface, int matIDsurface, int matIDlaterial)
        {
            try
            {
                Solid solid = new Solid();
                Poly3 polygonPlane = new Poly3();
                foreach (Vector3 pointPq in surface.Points)
                {
                    Vector3 point = new Vector3(pointPq.x, pointPq.y, pointPq.z);
                    polygonPlane.Points.Add(point);
                }

                BBox3 bbox = polygonPlane.GetBBox();
                double zLow = bbox.min.z;
                double height;

                if (!toTop)
                {
                    zLow = levelZ;
                    height = bbox.max.z - zLow + 1;     // this is a height value -> add 1mm for safety reasons
                }
                else
                {
                    height = levelZ - bbox.min.z + 1;   // this is a height value -> add 1mm for safety reasons
                }

                // remove duplicate points
                Poly2 poly2 = new Poly2();
                foreach (Vector3 point3 in polygonPlane.Points)
                {
                    Vector2 point2 = new Vector2(point3.x, point3.y);
                    poly2.Points.Add(point2);
                }
                // Neighbouring points closer than 0.00001 are merged. A vertical rectangular
                // surface, for example, collapses to two XY points and yields no solid.
                poly2.Points.RemoveDuplicates(0.00001); // remove neighboured identical points
                if (poly2.Points.Count < 3)
                {
                    return null;
                }
                // Colinear points are only removed when duplicates were actually dropped.
                if (poly2.Points.Count < polygonPlane.Points.Count)
                {
                    poly2.Points.RemoveColinearPoints(poly2.Closed); // remove colinear points
                }
                poly2.Winding = Util.WindingRule.RuleNonzero;     // holes has to be in opposite winding direction, as well as to 'polygonPlane'
                Poly3 polyAtZLow = new Poly3(poly2, zLow);

                Vector3 sweepVector = new Vector3(0, 0, height);
                // All sides of the prism get the lateral material; the cut face created by Split
                // gets matIDsurface.
                solid.Sweep(polyAtZLow, sweepVector, matIDlaterial, matIDlaterial, matIDlaterial);
                Plane polygonPlaneTesselation = surface.GetPolygonPlane();

                Solid splitPartOne = new Solid();
                Solid splitPartTwo = new Solid();
                solid.Split(polygonPlaneTesselation, splitPartOne, splitPartTwo, matIDsurface);
                if (toTop)
                {
                    return splitPartOne;
                }
                else
                {
                    return splitPartTwo;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        /// <summary>
        /// Convenience overload that uses one material for both the cut surface and the prism
        /// sides.
        /// </summary>
        public static Solid CreateRoofsurfaceInvertSolid(bool toTop, CyRoofStyle roof, CyRoofSurface surface, int matID)
        {
            return CreateRoofsurfaceInvertSolid(toTop, roof, surface, matID, matID);
        }

        /// <summary>
        /// The far level lies ROOFSOLID_HEIGHT beyond the whole roof, not just this surface, so all
        /// surface solids of one roof share the same top or bottom level. Curved surfaces are
        /// handled rung by rung and the rung solids are united. Rungs that yield no solid are
        /// skipped, so a curved surface whose rungs all fail gives an empty solid instead of null.
        /// </summary>
        public static Solid CreateRoofsurfaceInvertSolid(bool toTop, CyRoofStyle roof, CyRoofSurface surface, int matIDsurface, int matIDlaterial)
        {
            try
            {
                double levelZ;
                if (toTop)
                {
                    levelZ = roof.Max.z + ROOFSOLID_HEIGHT;
                }
                else
                {
                    levelZ = roof.Min.z - ROOFSOLID_HEIGHT;
                }
                if (surface.IsCurved)
                {
                    Solid solidComplete = new Solid();
                    foreach (Poly3 poly in surface.Rungs)
                    {
                        CyRoofSurface rungSurface = (CyRoofSurface)poly;
                        Solid solidHelper = CreateSolidHelper(toTop, levelZ, rungSurface, matIDsurface, matIDlaterial);
                        if (solidHelper != null)
                        {
                            solidComplete.Union(solidHelper);
                        }
                    }
                    return solidComplete;
                }
                return CreateSolidHelper(toTop, levelZ, surface, matIDsurface, matIDlaterial);
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }

        internal Solid CreateInverseRoofSolid(bool toTop)
        {
            // Builds the inverse solid with dormers from RoofCladdingBottom, stores it in
            // rafterHelpElement and returns that stored instance itself, not a clone.
            rafterHelpElement = new RoofSolidHelpElement(eRoofSolidTyp.AboveRafters, CreateInverseRoofSolid(toTop, true), null, 0, true);
            return rafterHelpElement.theSolid;
        }

        internal Solid CreateInverseRoofSolid(bool toTop, bool withDormers)
        {
            // Uses the cladding bottom layer with withTopLevel set to true; toTop only decides
            // whether the story level is added (see the next overload).
            return CreateInverseRoofSolid(RoofCladdingBottom, toTop, true, withDormers);
        }
        /// <summary>
        /// withTopLevel is passed as the direction argument of the virtual overload, so it chooses
        /// a solid above or below the roof layer. toTop only controls whether the result is
        /// translated by GetLevelZ when that is non-zero. The surface material is matWallDiffSolid
        /// for previews and 0 otherwise.
        /// </summary>
        internal Solid CreateInverseRoofSolid(CyRoofStyle roof, bool toTop, bool withTopLevel, bool withDormers)
        {
            int matIDsurface = matWallDiffSolid;
            if (isPreviewObject == false)
            {
                matIDsurface = 0;
            }
            Solid solid = CreateInverseRoofSolid(withDormers, withTopLevel, roof, matIDsurface);
            if (solid != null && toTop)
            {
                double zref = GetLevelZ();
                if (Util.Abs(zref) > 0.000001)
                    solid.Translate(0, 0, zref);
            }
            return solid;
        }

        /// <summary>
        /// Unites the inverse solids of the sections of roofLayer (optionally only dormer sections
        /// or only non-dormer sections), then adds any solids collected in solidDormerList. Each
        /// section goes through ToInverseRoofSolidPart, which returns true when the section was
        /// merged and false when complete was rolled back. The first failure at extension 0
        /// discards all partial work and restarts the whole build with extension 0.001; later
        /// failures go to the retry loop, which varies rounding and growth.
        /// </summary>
        public Solid CreateInverseRoofSolid(bool toTop, CyRoofStyle roofLayer, eRoofSolidDormerType dormerType, int matIDsurface, int matIDlaterial, double extension = 0)
        {
            try
            {
                Solid complete = new Solid();
                complete.IgnoreIntegrity = true;
                Vector3List vl = new Vector3List();

                SolidCollList solidDormerList = null;
                int sections = roofLayer != null ? roofLayer.GetSectionCount() : 0;
                for (int j = 0; j < sections; j++)
                {
                    CyRoofSection section = roofLayer.GetSection(j);
                    if (section == null)
                    {
                        continue;
                    }
                    if (dormerType == eRoofSolidDormerType.onlyDormers)
                    {
                        // don't create non dormer roof layers
                        if (!section.IsDormer)
                        {
                            continue;
                        }
                    }
                    else if (dormerType == eRoofSolidDormerType.onlyRoofSurfaces)
                    {
                        // don't create dormer roof layers
                        if (section.IsDormer)
                        {
                            continue;
                        }
                    }
                    bool hasError = ToInverseRoofSolidPart(section, ref solidDormerList, ref complete, toTop, roofLayer, matIDsurface, matIDlaterial, extension);
                    // At most one restart happens: the recursive call starts with extension 0.001,
                    // which is not below 0.00001, so its failures go to the retry loop instead.
                    if (!hasError && extension < 0.00001)
                    {
                        // The partial results of this attempt, complete and any collected dormer
                        // solids, are disposed before the restart builds everything anew.
                        complete.Dispose();
                        if (solidDormerList != null)
                        {
                            foreach (Solid so in solidDormerList)
                            {
                                if (so != null)
                                {
                                    so.Dispose();
                                }
                            }
                        }
                        return CreateInverseRoofSolid(toTop, roofLayer, dormerType, matIDsurface, matIDlaterial, 0.001);
                    }
                    // Retry loop of up to 10 rounds. The value passed as surfaceIndexRandom
                    // becomes SolidGrow's number of rounding decimals, and -1 means no rounding.
                    // Round one tries 7, then 7, 6, 5, 4, 3. Each later round first adds 0.0001 to
                    // extension and sets the value to -1, then tries -1, -1, 7, 6, 5, 4, because
                    // -2 after the decrement is reset to 7. The first successful merge ends the
                    // loop; if every round fails, the section stays out of complete.
                    if (!hasError)
                    {
                        int surfaceIndexRandom = 7;
                        for (int f = 0; f < 10; f++)
                        {
                            if (ToInverseRoofSolidPart(section, ref solidDormerList, ref complete, toTop, roofLayer, matIDsurface, matIDlaterial, extension, surfaceIndexRandom))
                            {
                                break;
                            }
                            for (int c = 0; c < 5; c++)
                            {
                                hasError = ToInverseRoofSolidPart(section, ref solidDormerList, ref complete, toTop, roofLayer, matIDsurface, matIDlaterial, extension, surfaceIndexRandom--);
                                if (hasError)
                                {
                                    break;
                                }
                                if (surfaceIndexRandom == -2)
                                {
                                    surfaceIndexRandom = 7;
                                }
                            }
                            if (hasError)
                            {
                                break;
                            }
                            extension += 0.0001;
                            surfaceIndexRandom = -1;
                        }
                    }
                }
                // Each collected solid is merged against a clone of complete. When a union fails
                // the integrity test, the clone replaces complete, so that solid is left out and
                // the rest is kept. Each collected solid is disposed after its attempt.
                if (solidDormerList != null)
                {
                    foreach (Solid solidDormer in solidDormerList)
                    {

                        Solid completeHelper = (Solid)complete.Clone();
                        complete.Union(solidDormer);
                        solidDormer.Dispose();
                        if (complete.IntegrityTest == false)
                        {
                            complete.Dispose();
                            complete = completeHelper;
                        }
                        else
                        {
                            completeHelper.Dispose();
                        }
                    }
                }
                return complete;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Builds the inverse solid of one section and merges it into complete. For each crease,
        /// the owned surfaces are grown by extension (with optional rounding), turned into inverse
        /// solids and united. If a surface solid is not computable but has an area above 0.00001,
        /// or the merged result fails the integrity test, complete is replaced by the backup taken
        /// before the union and false is returned; otherwise true.
        /// </summary>
        private bool ToInverseRoofSolidPart(CyRoofSection section, ref SolidCollList solidDormerList, ref Solid complete, bool toTop
        , CyRoofStyle roofLayer, int matIDsurface, int matIDlaterial, double extension = 0.0001, int surfaceIndexRandom = -1)
        {
            bool hasError = false;
            Solid solidSection = new Solid();
            int creaseCount = section.GetCreaseCount();
            for (int cr = 0; cr < creaseCount; cr++)
            {
                CyRoofCreaseBase crease = section.GetCrease(cr);
                if (crease != null)
                {
                    Poly3List diffFaces = this.GetRoofPolygons(crease);
                    if (diffFaces != null && diffFaces.Count > 0)
                    {
                        Solid diffSolid = new Solid();
                        for (int j2 = 0; j2 < diffFaces.Count; j2++)
                        {
                            CyRoofSurface surface = (CyRoofSurface)diffFaces[j2];
                            if (surface != null && surface.IsValid)
                            {
                                // SolidGrow writes the grown points into the surface and returns
                                // the original point objects. These are put back right after the
                                // solid is built, so the surface ends with its original points.
                                Vector3List vl = SolidGrow(surface, extension, surfaceIndexRandom);
                                Solid solidTempPartHelper = CreateRoofsurfaceInvertSolid(toTop, roofLayer, surface, matIDsurface, matIDlaterial);
                                if (solidTempPartHelper != null)
                                {
                                    if (solidTempPartHelper.IsComputable == true)
                                    {
                                        // A non-computable solid with near-zero area is dropped
                                        // silently; only one with real area marks the section as
                                        // failed.
                                        diffSolid = Solid.Union(diffSolid, solidTempPartHelper);
                                    }
                                    else if (solidTempPartHelper.Area() > 0.00001)
                                    {
                                        hasError = true;
                                    }
                                    solidTempPartHelper.Dispose();
                                }
                                surface.Points.Clear();
                                surface.Points.AddRange(vl);
                            }
                        }
                        if (diffSolid.IsComputable == true)
                        {
                            solidSection = Solid.Union(solidSection, diffSolid);
                        }
                        diffSolid.Dispose();
                    }
                }
            }
            // The backup is taken before the union so complete can be restored if the merged
            // result fails the integrity test.
            Solid completeBackup = (Solid)complete.Clone();
            Solid solidSectionBackup = (Solid)solidSection.Clone();
            if (solidSection.Area() > 0.00001)
            {
                complete.Union(solidSection);
            }
            if (complete.IntegrityTest == false || hasError == true)
            {
                complete.Dispose();
                complete = completeBackup;
                solidSection.Dispose();
                solidSectionBackup.Dispose();
                return false;
            }
            completeBackup.Dispose();
            solidSectionBackup.Dispose();
            solidSection.Dispose();
            return true;
        }

        /// <summary>
        /// Grows a roof surface inside its own plane and returns the original point objects. The
        /// surface is transformed by the plane's inverse matrix, read as an XY polygon, inflated by
        /// dEdgeOffset, turned back into 3D and, unless keepInPlane is set, transformed back. A
        /// roundDigits of 0 or more rounds every coordinate to that many decimals; -1 skips
        /// rounding. The new coordinates are copied into rfs.Points, which was cleared earlier.
        /// </summary>
        private Vector3List SolidGrow(CyRoofSurface rfs, double dEdgeOffset, int roundDigits, bool keepInPlane = false)
        {
            Vector3List solidPt = new Vector3List();

            solidPt.AddRange(rfs.Points);

            Matrix4 mat1 = rfs.GetPolygonPlane().CreateInverseMatrix();
            Poly3 surf1 = new Poly3(rfs);

            rfs.Points.Clear();
            surf1.Transform(mat1);
            Poly2 surfPoly = new Poly2(surf1, Util.AxisType.AxisXY);
            surfPoly.Inflate(dEdgeOffset);
            Poly3 surf2 = new Poly3(surfPoly);
            if (!keepInPlane)
            {
                surf2.Transform(mat1.Inverse());
            }

            if (roundDigits > -1)
            {
                // round the grown points to the given number of decimals
                foreach (Vector3 pt in surf2.Points)
                {
                    pt.x = Util.Round(pt.x, roundDigits);
                    pt.y = Util.Round(pt.y, roundDigits);
                    pt.z = Util.Round(pt.z, roundDigits);
                }
            }

            rfs.Points.CopyValuesFrom(surf2.Points);

            return solidPt;
        }

        /// <summary>
        /// Builds the inverse solid of the non-dormer surfaces in the toTop direction, with no
        /// story-level translation. With withDormers, each dormer's own inverse solid over its base
        /// polygon (taken one unit below the layer minimum) is subtracted. When a dormer returns
        /// none, its upward inverse roof solid without dormers is united instead.
        /// </summary>
        public virtual Solid CreateInverseRoofSolid(bool withDormers, bool toTop, CyRoofStyle roofLayer, int matID)
        {
            try
            {
                Solid complete = CreateInverseRoofSolid(toTop, roofLayer, eRoofSolidDormerType.onlyRoofSurfaces, matID, matID);

                // create the dormer solid
                if (withDormers)
                {
                    foreach (RoofSection rs in RoofProps.RoofSections)
                    {
                        if (rs.dormers != null)
                        {
                            foreach (IBaseObject ibo in rs.dormers)
                            {
                                BaseDormer baseDormer = (BaseDormer)ibo;
                                Poly3List dormerBase = baseDormer.GetBasePolygon(roofLayer, roofLayer.Min.z - 1.0);
                                Solid solidHelp = baseDormer.CreateInverseDormerSolid(dormerBase, roofLayer, matID);
                                if (solidHelp != null)
                                {
                                    complete.Difference(solidHelp);
                                }
                                else
                                {
                                    solidHelp = baseDormer.CreateInverseRoofSolid(false, true, roofLayer, matID);
                                    if (solidHelp != null)
                                    {
                                        complete.Union(solidHelp);
                                    }
                                }
                            }
                        }
                    }
                }
                return complete;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// The solid is always generated in the map coordinate system.
        /// If you only want to use the solid via 'IGeoObject' function in Viewmanager then
        /// better use <see cref="GetGeometry"/> instead.
        /// </summary>
        public Solid GetRoofSolid()
        {
            return GetRoofSolid(eRoofSolidTyp.AboveConstructionLayer, 0);
        }

        public Solid GetRoofSolid(eRoofSolidTyp typ, double distance)
        {
            return GetRoofSolid(typ, distance, true);
        }

        /// <summary>
        /// Creates a roof layer from the distance and the layer properties of the help element.
        /// </summary>
        /// <param name="helpEle">Holds the distance (we recommend to use 'RoofSection.DefaultOverhang') and the general CyRoof layer properties.</param>
        public virtual CyRoofStyle CreateLayer(RoofSolidHelpElement helpEle)
        {
            // An empty Roof is rebuilt first, because the offset layer is derived from Roof's
            // sections; helpEle supplies the distance and the layer properties.
            if (Roof.GetSectionCount() < 1) RebuildSurfaces(true);
            return CyRoofStyle.CreateLayer(Roof, helpEle.distance, helpEle.layerProps);
        }

        /// <summary>
        /// Precondition: The roof layer is up to date, it's created when called function 'RebuildSurfaces'.
        /// Abstract roof: needs to be created before any roof solid is requested.
        /// Post-Condition: -
        /// </summary>
        public Solid GetRoofSolid(eRoofSolidTyp typ, double distance, bool withDormers)
        {
            try
            {
                // Each case builds an offset layer of Roof or uses an existing layer, turns it
                // into an inverse solid and, for the cached types, stores the request and solid in
                // its help element. Cached results are returned as Clone() results, not as the
                // cached instance. Unlisted types return null; exceptions are logged and return
                // null.
                switch (typ)
                {
                    // Not cached: RoofCladdingTop is used when it has sections; otherwise
                    // RebuildSurfaces is tried once, and the layer is used after a successful
                    // rebuild. Returns null when the rebuild fails.
                    case eRoofSolidTyp.AboveCladding:
                        {
                            if (RoofCladdingTop != null && RoofCladdingTop.GetSectionCount() > 0)
                            {
                                return CreateInverseRoofSolid(RoofCladdingTop, true, true, withDormers);
                            }
                            if (RebuildSurfaces(true))
                            {
                                return CreateInverseRoofSolid(RoofCladdingTop, true, true, withDormers);
                            }
                            return null;
                        }
                    case eRoofSolidTyp.AboveRaftersCladding:
                        {
                            // A cladding layer without wall distances, at the requested distance.
                            // It is built only when TestCreate asks for it; otherwise the cached
                            // solid is reused. A null cached solid gives a new empty Solid instead
                            // of null.
                            CyRoofLayerProperties props = new CyRoofLayerProperties();
                            props.claddingLayer = true;
                            props.withWallDistances = false;
                            RoofSolidHelpElement helpEle = new RoofSolidHelpElement(typ, null, props, distance, withDormers);
                            if (RoofSolidHelpElement.TestCreate(aboveRaftersCaddingHelpElement, helpEle))
                            {
                                CyRoofStyle roofLayer = CreateLayer(helpEle);
                                helpEle.theSolid = CreateInverseRoofSolid(roofLayer, true, true, withDormers);
                                aboveRaftersCaddingHelpElement = helpEle;
                            }
                            if (aboveRaftersCaddingHelpElement.theSolid != null)
                            {
                                return aboveRaftersCaddingHelpElement.theSolid.Clone() as Solid;
                            }
                            else
                            {
                                return new Solid();
                            }
                        }
                    case eRoofSolidTyp.AboveConstructionLayer:
                        {
                            // With dormers, the solid is built straight from Roof, and distance
                            // only becomes part of the cached request. Without dormers, a layer
                            // flagged withoutEavesbreaks is derived from helpEle and cached in its
                            // own field.
                            RoofSolidHelpElement helpEle = new RoofSolidHelpElement(typ, null, null, distance, withDormers);
                            if (withDormers)
                            {
                                if (RoofSolidHelpElement.TestCreate(aboveConstructionLayerHelpElement, helpEle))
                                {
                                    aboveConstructionLayerHelpElement = new RoofSolidHelpElement(typ, CreateInverseRoofSolid(Roof, true, true, true), null, distance, withDormers);
                                }
                                return aboveConstructionLayerHelpElement.theSolid.Clone() as Solid;
                            }
                            else
                            {
                                if (RoofSolidHelpElement.TestCreate(aboveConstructionLayerWithoutDormersHelpElement, helpEle))
                                {
                                    helpEle.layerProps.withoutEavesbreaks = true;
                                    CyRoofStyle roofLayer = CreateLayer(helpEle);
                                    helpEle.theSolid = CreateInverseRoofSolid(roofLayer, true, true, false);
                                    aboveConstructionLayerWithoutDormersHelpElement = helpEle;
                                }
                                return aboveConstructionLayerWithoutDormersHelpElement.theSolid.Clone() as Solid;
                            }
                        }
                    case eRoofSolidTyp.AboveRoofStructureBottom:
                        {
                            // default value
                            double d = RoofProps.DefaultCrease.Rafter.Height;
                            // A distance within 1e-6 of zero selects the default, the rafter
                            // height of the default crease. Example: distance 0 with rafter height
                            // 0.2 builds the layer at 0.2; distance 0.15 uses 0.15.
                            if (Util.Abs(distance) > 1e-6)
                                d = distance;
                            RoofSolidHelpElement helpEle = new RoofSolidHelpElement(typ, null, null, d, withDormers);
                            if (RoofSolidHelpElement.TestCreate(roofStructureBottomHelpElement, helpEle))
                            {
                                CyRoofStyle roofLayer = CreateLayer(helpEle);
                                helpEle.theSolid = CreateInverseRoofSolid(roofLayer, true, true, withDormers);
                                roofStructureBottomHelpElement = helpEle;
                            }
                            return roofStructureBottomHelpElement.theSolid.Clone() as Solid;
                        }
                    case eRoofSolidTyp.AboveInternalCladding:
                        {
                            // Uses the same default rule, with the default construction thickness;
                            // this layer keeps wall distances and drops eaves breaks.
                            CyRoofLayerProperties props = new CyRoofLayerProperties();
                            props.claddingLayer = false;
                            props.withWallDistances = true;
                            props.withoutEavesbreaks = true;
                            // default value
                            double d = RoofProps.DefaultCrease.ConstructionThickness;
                            if (Util.Abs(distance) > 1e-6)
                                d = distance;
                            RoofSolidHelpElement helpEle = new RoofSolidHelpElement(typ, null, props, d, withDormers);
                            if (RoofSolidHelpElement.TestCreate(aboveInternalCaddingHelpElement, helpEle))
                            {
                                CyRoofStyle roofLayer = CreateLayer(helpEle);
                                helpEle.theSolid = CreateInverseRoofSolid(roofLayer, true, true, withDormers);
                                aboveInternalCaddingHelpElement = helpEle;
                            }
                            return aboveInternalCaddingHelpElement.theSolid.Clone() as Solid;
                        }
                    case eRoofSolidTyp.BelowTopSideOfIntenalCladdingLayer:
                        {
                            // Rebuilt on every call, with no cache test. The default distance is
                            // the internal cladding distance minus its thickness, e.g. 0.05 - 0.02
                            // = 0.03. The solid lies below the layer (withTopLevel false) and is
                            // not translated to the story level.
                            CyRoofLayerProperties props = new CyRoofLayerProperties();
                            props.claddingLayer = false;
                            props.withWallDistances = true;
                            // default value
                            double d = RoofProps.CladdingProps.InternalDistance - RoofProps.CladdingProps.InternalThickness;
                            if (Util.Abs(distance) > 1e-6)
                                d = distance;
                            RoofSolidHelpElement helpEle = new RoofSolidHelpElement(typ, null, props, d, withDormers);
                            CyRoofStyle roofLayer = CreateLayer(helpEle);
                            helpEle.theSolid = CreateInverseRoofSolid(roofLayer, false, false, withDormers);
                            belowInternalCaddingHelpElement = helpEle;
                            if (belowInternalCaddingHelpElement.theSolid != null)
                            {
                                return belowInternalCaddingHelpElement.theSolid.Clone() as Solid;
                            }
                            else
                            {
                                return new Solid();
                            }
                        }
                    default:
                        return null;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return null;
            }
        }

        /// <summary>
        /// Builds the wall diff solids: one beam of width 0.1 along each section's reference edge,
        /// unless the section's WallInfo says not to create it. Each beam is cut by the inverse
        /// solid above the roof underside (that of the parent roof for dormers), tagged with its
        /// section through its SolidObj, and added to the solid list. rafterHelpElement holds that
        /// inverse solid only while this method runs and is set back to null at the end.
        /// </summary>
        internal void CreateDiffHelpSolids()
        {
            try
            {
                // levelZ is at most 0 and at least 0.5 below the roof minimum: a roof minimum of
                // 2.7 gives 0, and -0.2 gives -0.7. The beam height runs from there to the roof
                // maximum plus DefaultOpeningExtrudeFaces.
                double levelZ = Math.Min(0.0, this.Roof.Min.z - 0.5);
                double height = this.Roof.Max.z + DefaultOpeningExtrudeFaces - levelZ;
                NcTree tree = new NcTree();
                NcNode root = tree.Root;
                RoofSectionList rfss = RoofProps.RoofSections;
                for (int i = 0; i < rfss.Count; i++)
                {
                    RoofSection rfs = rfss[i];
                    if (rfs.WallInfo == null || rfs.WallInfo.Create)
                    {
                        Line3 axis = (Line3)rfs.ReferenceEdge.Clone();
                        axis.p1.z = levelZ;
                        axis.p2.z = levelZ;
                        NcBaseNode resultNode = root.CreateBeamNode(true, "Wall", axis.p1, axis.p2, eAxisPosture.Center, 0.1, height, matWallDiffSolid);
                        // The node keeps its RoofSection; below it is copied onto the SolidObj,
                        // matching the SolidObj-to-RoofSection tag chain that
                        // SetSectionTransparent looks for.
                        resultNode.Tag = rfss[i];
                    }
                }
                if (this is BaseDormer)
                {
                    rafterHelpElement = new RoofSolidHelpElement(eRoofSolidTyp.AboveRafters, this.ParentRoof.CreateInverseRoofSolid(false, true), null, 0, false);
                }
                else
                {
                    // CreateInverseRoofSolid(false, true) is the (toTop, withDormers) overload. It
                    // gives the solid above the cladding bottom without the story-level
                    // translation, which AECRoofElementCreateSolids later applies to all solids,
                    // beams included.
                    rafterHelpElement = new RoofSolidHelpElement(eRoofSolidTyp.AboveRafters, CreateInverseRoofSolid(false, true), null, 0, false);
                }
                SolidObjCollection solidList = tree.CreateSolids();
                foreach (SolidObj solidObj in solidList)
                {
                    NcNode resultNode = solidObj.mNcRef as NcNode;
                    if (resultNode != null)
                    {
                        if (rafterHelpElement != null)
                        {
                            Solid solidResult = Solid.Difference(solidObj.mCySolid, rafterHelpElement.theSolid);
                            solidObj.Tag = resultNode.Tag;
                            solidResult.Tag = solidObj;
                            AddSolidLow(solidResult);
                        }
                        else
                        {
                            solidObj.Tag = resultNode.Tag;
                            solidObj.mCySolid.Tag = solidObj;
                            AddSolidLow(solidObj.mCySolid);
                        }
                    }
                }
                rafterHelpElement = null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Trims one purlin against the polygon edges in plan. Every edge crossing the purlin's 2D
        /// line gives a point whose z holds its distance along the purlin from the start, tagged
        /// with that edge, and the points are sorted by that distance. The first and last points
        /// decide the start and end: an overhang shorter than offsetVisible gets a saw cut along
        /// the crossing edge, a longer one gets the configured purlin head. Example: length 10,
        /// crossings at 1.5 and 8, offsetVisible 0.5 give heads at both ends; a crossing at 0.3
        /// instead of 1.5 gives a saw cut at the start.
        /// </summary>
        private void ClippPurlin(Line2List polyEdges, RayXYZ purlin, double offsetVisible)
        {
            try
            {
                Vector2 v2 = new Vector2();
                Vector2 p = new Vector2(purlin.Org);
                Vector2 p2 = new Vector2(purlin.End);
                Line2 purlinLine = new Line2(p, p2);
                Vector2 unitVec = (p2 - p) * (1.0 / purlinLine.Length);
                Vector3List cList = new Vector3List();
                foreach (Line2 l1 in polyEdges)
                {
                    if (l1.IntersectLine(purlinLine, v2) == Line2.IntersectLineResult.IntersectAtPoint)
                    {
                        Vector3 point = new Vector3(v2);
                        Vector2 v3 = v2 - p;
                        point.z = unitVec.x * v3.x + unitVec.y * v3.y;
                        point.Tag = l1;
                        cList.Add(point);
                    }
                }
                // A purlin that crosses no edge is left untouched.
                if (cList.Count < 1)
                {
                    return;
                }
                // Shell sort by z, the distance along the purlin. Values are swapped with
                // CopyValuesFrom, so the list keeps its point objects and only their contents
                // move.
                int iCnt = cList.Count;
                int i0, i1 = 0, il = 0;
                Vector3 vHelper = new Vector3();
                //  http://rosettacode.org/wiki/Sorting_algorithms/Shell_sort#C.23
                for (i1 = iCnt / 2; i1 > 0; i1 /= 2)
                {
                    for (il = i1; il < iCnt; ++il)
                    {
                        for (i0 = il - i1; i0 >= 0 && cList[i0].z > cList[i0 + i1].z; i0 -= i1)
                        {
                            vHelper.CopyValuesFrom(cList[i0]);
                            cList[i0].CopyValuesFrom(cList[i0 + i1]);
                            cList[i0 + i1].CopyValuesFrom(vHelper);
                        }
                    }
                }
                // The NC node of the purlin is expected in the Tag of its origin point; without
                // it, no machining is placed.
                NcNode root = purlin.Org.Tag as NcNode;
                if (root == null)
                {
                    return;
                }
                // Destruct left intersection point
                Vector3 vBegin = new Vector3(cList[0]);
                // Start overhang: the first crossing lies more than 0.0001 from the purlin origin.
                if (vBegin.z > 0.0001)
                {
                    if (vBegin.z < offsetVisible)
                    {
                        Line2 resultLine = vBegin.Tag as Line2;
                        if (resultLine != null)
                        {
                            Vector2 unitVec2 = resultLine.p2 - resultLine.p1;
                            // The saw plane is vertical and perpendicular to the crossing edge in
                            // plan. Its normal is the edge direction turned by 90° in XY, and it
                            // passes through the crossing point raised to the origin's height.
                            Vector3 plVectorLL = Vector3.Normalize(new Vector3(-unitVec2.y, unitVec2.x, 0.0));
                            vBegin.z = purlin.Org.z;
                            PlanePN plLL = new PlanePN(vBegin, plVectorLL);
                            CncSaws.CNC_PlaceSaw(root, purlin.Org, plLL, null, -0.1, false);
                        }
                    }
                    else
                    {
                        ClippPurlinCranked(root, purlin.Org);
                    }
                }

                // Destruct right intersection point
                vBegin = new Vector3(cList[iCnt - 1]);
                // The end overhang is the length of the purlin direction minus the distance of the
                // last crossing.
                double b1 = vBegin.z;
                double a1 = purlin.Dir.Length - b1;
                if (a1 > 0.0001)
                {
                    if (a1 < offsetVisible)
                    {
                        Line2 resultLine = vBegin.Tag as Line2;
                        if (resultLine != null)
                        {
                            Vector2 unitVec2 = resultLine.p2 - resultLine.p1;
                            Vector3 plVectorLL = Vector3.Normalize(new Vector3(-unitVec2.y, unitVec2.x, 0.0));
                            vBegin.z = purlin.Org.z;
                            PlanePN plLL = new PlanePN(vBegin, plVectorLL);
                            CncSaws.CNC_PlaceSaw(root, purlin.End, plLL, null, -0.1, false);
                        }
                    }
                    else
                    {
                        ClippPurlinCranked(root, purlin.End);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }
        /// <summary>
        /// Places the configured purlin head at the end point vEnd of refNode. For element types
        /// whose namespace contains fenvivan, the parent story level is first subtracted from the
        /// point. AngledCut adds a saw with an end plane across the beam and a back plane with
        /// normal (-1,0,-1) or (1,0,-1) in page coordinates, offset by a quarter of sizeZ; the side
        /// depends on whether the point is at the beam's beginning. Circle1 adds a convex profile
        /// sized from sizeZ. Other head types add nothing.
        /// </summary>
        private void ClippPurlinCranked(NcNode refNode, Vector3 vEnd)
        {
            Vector3 m = new Vector3();
            string @namespace = this.GetType().Namespace;
            m = new Vector3(vEnd);
            if (@namespace != null && @namespace.ToLower().Contains("fenvivan"))
            {
                m.z -= this.ParentStory.Props.Level;
            }
            PurlinHeadType headType = RoofProps.DefaultVergeProps.HeadType;
            switch (headType)
            {
                case PurlinHeadType.AngledCut:
                    {
                        NcPage ncPage = new NcPage(refNode, eRefPageTyp.TopLeftBack);
                        Matrix34 matrix = ncPage.matrix;
                        bool flag = refNode.BeamIsPointOnBegin(m);
                        double num5 = ncPage.sizeZ * 0.25;
                        if (flag)
                        {
                            Vector3 locPt = ncPage.matrixInvers.MultPoint(m);
                            Vector3 v = new Vector3(-1.0, 0.0, 0.0);
                            PlanePN planeNormal = new PlanePN(matrix.MultPoint(locPt), matrix.MultNormalNotNormalize(v), null);
                            Vector3 v2 = new Vector3(num5, 0.0, -ncPage.sizeZ);
                            Vector3 v3 = new Vector3(-1.0, 0.0, -1.0);
                            PlanePN planeNormalBack = new PlanePN(matrix.MultPoint(locPt + v2), matrix.MultNormal(v3));
                            CncSaws.CNC_PlaceSaw(refNode, m, planeNormal, planeNormalBack, 0.0, false);
                        }
                        else
                        {
                            Vector3 locPt = ncPage.matrixInvers.MultPoint(m);
                            Vector3 v = new Vector3(1.0, 0.0, 0.0);
                            PlanePN planeNormal = new PlanePN(matrix.MultPoint(locPt), matrix.MultNormalNotNormalize(v), null);
                            Vector3 v2 = new Vector3(-num5, 0.0, -ncPage.sizeZ);
                            Vector3 v3 = new Vector3(1.0, 0.0, -1.0);
                            PlanePN planeNormalBack = new PlanePN(matrix.MultPoint(locPt + v2), matrix.MultNormal(v3));
                            CncSaws.CNC_PlaceSaw(refNode, m, planeNormal, planeNormalBack, 0.0, false);
                        }
                        break;
                    }
                case PurlinHeadType.Circle1:
                    {
                        NcPage ncPage = new NcPage(refNode, eRefPageTyp.TopLeftBack);
                        Matrix34 matrix = ncPage.matrix;
                        bool flag = refNode.BeamIsPointOnBegin(m);
                        
                        CncSaws.ParaSawConvexProfile profile = new CncSaws.ParaSawConvexProfile();
                        // Profile sizes by sizeZ. Above 0.22, depth and back cut are min(0.03,
                        // sizeZ/8) and the radius is sizeZ - 4·depth (0.24 gives 0.03 and 0.12).
                        // Above 0.159 they are min(0.02, sizeZ/6) (0.18 gives 0.02 and 0.10).
                        // Otherwise they are min(0.02, sizeZ/5), with radius sizeZ - 2.5·depth
                        // (0.12 gives 0.02 and 0.07).
                        if (ncPage.sizeZ > 0.22)
                        {
                            profile.dDepth = Util.Min(0.03, ncPage.sizeZ / 8.0);
                            profile.dRadius = ncPage.sizeZ - 4.0 * profile.dDepth;
                            profile.dBackCut = Util.Min(0.03, ncPage.sizeZ / 8.0);
                            profile.refPage = eRefPageTyp.TopLeftBack;
                        }
                        else if (ncPage.sizeZ > 0.159)
                        {
                            profile.dDepth = Util.Min(0.02, ncPage.sizeZ / 6.0);
                            profile.dRadius = ncPage.sizeZ - 4.0 * profile.dDepth;
                            profile.dBackCut = Util.Min(0.02, ncPage.sizeZ / 6.0);
                            profile.refPage = eRefPageTyp.TopLeftBack;
                        }
                        else
                        {
                            profile.dDepth = Util.Min(0.02, ncPage.sizeZ/5.0);
                            profile.dRadius = ncPage.sizeZ - 2.5 * profile.dDepth;
                            profile.dBackCut = Util.Min(0.02, ncPage.sizeZ / 5.0);
                            profile.refPage = eRefPageTyp.TopLeftBack;
                        }
                        // RL and the local point choose the beam end: RL 1 at x 0 when the point
                        // is at the beam's beginning, otherwise RL 0 at x = sizeX.
                        if (flag)
                        {
                            profile.RL = 1;
                            profile.locPt = new Vector3(0.0, 0.0, 0.0);
                        }
                        else
                        {
                            profile.RL = 0;
                            profile.locPt = new Vector3(ncPage.sizeX, 0.0, 0.0);
                        }
                        NcNode mc = profile.New_CNC();
                        if (mc != null)
                        {
                            refNode.CNC_PlaceMachineOperation(mc, profile.locPt);
                        }
                        break;
                    }
            }

        }
        /// <summary>
        /// Applies ClippPurlin to every purlin ray, using the verge's visible length as threshold.
        /// Lengths below -0.0001 become 0, and with 0 every overhang receives the head rather than
        /// a saw cut.
        /// </summary>
        public void ClippPurlins(Line2List polyEdges, RayXYZArray purlins)
        {
            try
            {
                double offsetVisible = RoofProps.DefaultVergeProps.VisibleLength;
                if (offsetVisible < -0.0001)
                {
                    offsetVisible = 0;
                }

                foreach (RayXYZ rayPurlin in purlins.Rays)
                {
                    ClippPurlin(polyEdges, rayPurlin, offsetVisible);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        internal void PreviewRefreshColor()
        {
            try
            {
                if (isPreviewObject)
                {
                    if (currentRoofSectionIndex > -1)
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Set the current roof section index.
        /// </summary>
        /// <param name="roofSectionIndex">-1 for all</param>
        public void PreviewSetCurrentMaterial(int roofSectionIndex)
        {
            currentRoofSectionIndex = roofSectionIndex;
            PreviewRefreshColor();
        }

        /// <summary>
        /// Transforms the two reference-edge end points of every section in place and passes the
        /// matrix to each crease's ResetMatrix; OnTransformAfterRoofStyle calls this first.
        /// </summary>
        internal void TransformRoofSections(Matrix4 m)
        {
            foreach (RoofSection rs in RoofProps.RoofSections)
            {
                rs.ReferenceEdge.p1.Transform(m);
                rs.ReferenceEdge.p2.Transform(m);
                foreach (RoofCrease crease in rs.RoofCreases)
                {
                    crease.ResetMatrix(m);
                }
            }
        }

        /// <summary>
        /// Derived classes may override this; the shared build stays reachable through
        /// AECRoofElementCreateSolids.
        /// </summary>
        protected virtual bool CreateSolids()
        {
            return AECRoofElementCreateSolids();
        }

        /// <summary>
        /// Rebuilds the solid list from scratch. It clears the geometry, starts a new chimney clip
        /// list and disposes an existing visualization object. Previews first get the wall diff
        /// solids, while non-previews drop rafterHelpElement. Schematic previews then receive only
        /// the cladder's roof solids; otherwise metal cladding parts, the principal cornice and the
        /// timber structure are added as enabled. Finally every solid is translated to the story
        /// level, and the result tells whether any solid exists.
        /// </summary>
        protected bool AECRoofElementCreateSolids()
        {
            ClearSolidGeometry();

            tempChimneyClippSolidList = new List<Solid>();
            if (visualizationObject != null)
            {
                DisposeVisualizationObject(false);
            }

            if (isPreviewObject)
            {
                CreateDiffHelpSolids();
            }
            else
            {
                rafterHelpElement = null;
            }

            AECRoofCladder roofBoardings = new AECRoofCladder(this);
            if (isPreviewObject && RoofProps.ShowSchematically)
            {
                roofBoardings.CreateRoofSolids();
            }
            else
            {
                // Metal parts are made only when the cladding is a screw panel and cladding
                // details are enabled; for previews, ShowCladdingDetails must also be set.
                if ((!isPreviewObject || RoofProps.ShowCladdingDetails) && roofBoardings.IsScrewPanel() && withCladdingDetails)
                {
                    NcTree tree = new NcTree();
                    roofBoardings.CreateMetalParts(tree.Root);
                    SolidObjCollection solidList = tree.CreateSolids();
                    foreach (SolidObj solidObj in solidList)
                    {
                        // Solids of NC nodes with Typ 10302 are rebuilt by
                        // AECRoofCladder.RebuildSolid with the ridge tile material and, when
                        // rebuilt, lose the inverted texture matrix. All other solids take the
                        // inverse of their node matrix as texture matrix. In both cases the
                        // SolidObj is stored in the solid's Tag before the solid is added.
                        if (solidObj.mNcRef != null && solidObj.mNcRef.Typ == 10302)
                        {
                            Solid solidResulting = AECRoofCladder.RebuildSolid(
                                    Matrix34.Invert(solidObj.mMatrix),
                                    solidObj.mMatrix, solidObj.mCySolid, this.matRidgeTile);
                            if (solidResulting != null)
                            {
                                solidObj.mCySolid = solidResulting;
                                solidObj.mCySolid.TextureMatrixInverted = null;
                            }
                            solidObj.mCySolid.Tag = solidObj;
                            AddSolidLow(solidObj.mCySolid);
                        }
                        else
                        {
                            solidObj.mCySolid.TextureMatrixInverted = Matrix34.Invert(solidObj.mMatrix);
                            solidObj.mCySolid.Tag = solidObj;
                            AddSolidLow(solidObj.mCySolid);
                        }
                    }
                    // When the cladder produced a metal tree, all its solids are united into one,
                    // and a fresh clone of that union is subtracted from every cladding solid. The
                    // material ID read before the subtraction is set again afterwards, so the
                    // cladding keeps its material.
                    if (roofBoardings.MetalTree != null)
                    {
                        SolidObjCollection solidListFm = roofBoardings.MetalTree.CreateSolids();

                        if (solidListFm.Count > 0)
                        {
                            Solid solidResultingFM = new Solid();
                            foreach (SolidObj solidObj in solidListFm)
                            {
                                solidResultingFM.Union(solidObj.mCySolid);
                            }
                            foreach (Solid s in roofBoardings.CladdingSolids)
                            {
                                Solid sClone = (Solid)solidResultingFM.Clone();
                                int dim = s.GetMaterialID();
                                s.Difference(sClone);
                                s.SetMaterialID(dim);
                                sClone.Dispose();
                            }
                        }
                    }
                }

                // The cornice is always built for non-previews, and for previews only when
                // ShowPrincipalCornice is set; its solids take the inverted node matrix as texture
                // matrix.
                if (RoofProps.ShowPrincipalCornice || !isPreviewObject)
                {
                    NcTree ncTreeCornice = new NcTree();
                    RoofPrincipalCorniceDetails rpcd = new RoofPrincipalCorniceDetails(this);
                    rpcd.L_CreateDetails(ncTreeCornice.Root);

                    SolidObjCollection solidListCornice = ncTreeCornice.CreateSolids();
                    foreach (SolidObj solidObj in solidListCornice)
                    {
                        solidObj.mCySolid.TextureMatrixInverted = Matrix34.Invert(solidObj.mMatrix);
                        solidObj.mCySolid.Tag = solidObj;
                        AddSolidLow(solidObj.mCySolid);
                    }
                }

                // Timber solids need the withRoofStructure switch and, for previews,
                // ShowRoofStructure as well; RoofTimberSection writes them straight into Solids.
                if (withRoofStructure)
                {
                    if (!isPreviewObject || RoofProps.ShowRoofStructure)
                    {
                        RoofTimberSection roofTimberPartsFill = new RoofTimberSection(this);
                        roofTimberPartsFill.CreateSolids(Solids);
                    }
                }
            }

            // check the parent story
            double dZ = GetLevelZ();
            // Every solid in Solids, including the timber and wall diff solids, is translated by
            // the story level; a level of 3 moves each solid up by 3. Offsets within 1e-8 of zero
            // are skipped.
            if (Util.Abs(dZ) > 0.00000001)
            {
                foreach (Solid s in Solids)
                {
                    s.Translate(0, 0, dZ);
                }
            }

            return solids.Count > 0;
        }

        /// <summary>
        /// Builds the scene group only when none exists: one child per solid that AllowInsert
        /// accepts with the flags stored by Insert3DRep, using VisualizationMaterials. The group
        /// takes the object GUID, is selectable and has LockDispose set. When a group already
        /// exists, it is returned unchanged.
        /// </summary>
        private ISceneNode CreateVisualizationObjects()
        {
            if (visualizationObject == null)
            {
                IGroupNode group = SceneManager.CreateGroupNode();
                group.GUID = ObjectGuid;

                foreach (Solid csolid in solids)
                {
                    if (AllowInsert(csolid.GetMaterialID(), showCladdingTypePrincipalSurface, showCladdingTypeTrough, showCladdingTypeVally))
                    {
                        ISceneNode vizObj = csolid.VisualizationObject(VisualizationMaterials);
                        group.AddChild(vizObj);
                    }
                }
                visualizationObject = group;
                group.Selectable = true;
                group.LockDispose = true;
            }

            return visualizationObject;
        }

        /// <summary>
        /// Decides visibility by material ID. With sub-type 0 off, cladding, ridge tile and verge
        /// tile are hidden; with sub-type 1 off, rafters and the three purlin kinds; with sub-type
        /// 2 off, gutter, valley board, boarding and principal cornice. Other materials are always
        /// shown. Unset material fields hold -1, so when a sub-type is off, a solid whose material
        /// ID is -1 is hidden as well.
        /// </summary>
        private bool AllowInsert(int matid, bool showCladdingTypePrincipalSurface, bool showCladdingTypeTrough, bool showCladdingTypeVally)
        {
            if (showCladdingTypePrincipalSurface == false)
            {
                if (matid == matCladding || matid == matRidgeTile || matid == matVergeTile)
                {
                    return false;
                }
            }

            if (showCladdingTypeTrough == false)
            {
                if (matid == matRafter || matid == matRidgePurlin || matid == matCentrePurlin || matid == matInfPurlin)
                {
                    return false;
                }
            }

            if (showCladdingTypeVally == false)
            {
                if (matid == matRainGutter || matid == matValleyBoard || matid == matBoarding || matid == matPrincipalCornice)
                {
                    return false;
                }
            }

            return true;
        }

        #region IAreaProvider Members

        /// <summary>
        /// Area of the result for the given options; 0 when no result is produced, such as for area
        /// types other than the cladding area.
        /// </summary>
        public double GetArea(params object[] options)
        {
            AreaResult res = GetAreaResult(options);

            if (res != null)
            {
                return res.Area;
            }

            return 0;
        }

        /// <summary>
        /// options[0] may select the area type; anything else keeps RoofCladdingArea, and only that
        /// type is computed. Owned surfaces of RoofCladdingBottom become polygons, with their holes
        /// and roof window openings added as holes. Curved surfaces contribute their rungs without
        /// holes. The whole set is translated to the story level before the result is created.
        /// </summary>
        public AreaResult GetAreaResult(params object[] options)
        {
            RoofAreaType areaType = RoofAreaType.RoofCladdingArea;
            if (options != null && options.Length > 0)
            {
                if (options[0] != null && options[0] is RoofAreaType)
                {
                    areaType = (RoofAreaType)options[0];
                }
            }
            if (areaType == RoofAreaType.RoofCladdingArea)
            {
                Poly3ExList plyList = new Poly3ExList();

                Poly3List polys = GetRoofPolygons(RoofCladdingBottom);
                foreach (Poly3 poly in polys)
                {
                    CyRoofSurface surface = (CyRoofSurface)poly;

                    if (surface.Rungs == null)
                    {
                        // no rungs
                        Poly3Ex ply = new Poly3Ex(new Poly3(surface));

                        if (surface.Holes != null)
                        {
                            foreach (Poly3 h in surface.Holes)
                            {
                                CyRoofSurface holeSurface = (CyRoofSurface)h;
                                ply.AddHole(new Poly3(holeSurface));
                            }
                        }

                        RoofCrease crease;
                        if (surface.Crease != null)
                            crease = surface.Crease.CreaseDataReference as RoofCrease;
                        else
                            crease = null;

                        // Roof windows become holes: the top-view outline is placed with the
                        // window's transformation, and each point is dropped vertically onto the
                        // surface plane so the hole lies in the sloped surface. For a plane z = 3
                        // + 0.5·x, a point at x 2 gets height 4.
                        if (crease != null && crease.RoofWindowList != null && crease.RoofWindowList.Count > 0)
                        {
                            // The reference plane is required
                            Plane plPoly = surface.GetPolygonPlane();

                            foreach (BaseOpening opening in crease.RoofWindowList)
                            {
                                BaseRoofWindow window = (BaseRoofWindow)opening;
                                Poly3 rwPoly = window.GetTopViewPoly();

                                rwPoly.Transform(window.Transformation.Matrix);

                                // Projection
                                foreach (Vector3 v in rwPoly.Points)
                                {
                                    v.z = plPoly.GetZHeightAt(v.x, v.y);
                                }

                                ply.AddHole(rwPoly);
                            }
                        }

                        plyList.Add(ply);
                    }
                    else
                    {
                        // has rungs
                        foreach (Poly3 poly2 in surface.Rungs)
                        {
                            Poly3Ex ply = new Poly3Ex(new Poly3((CyRoofSurface)poly2));

                            plyList.Add(ply);
                        }
                    }
                }
                plyList.Translate(new Vector3(0, 0, GetLevelZ()));

                return FormulaCreator.CreateAreaResult(plyList);
            }
            return null;

        }

        #endregion

        #region ILengthProvider Members

        /// <summary>
        /// Sums the lengths of all polygons in the length result; 0 when there is no result.
        /// </summary>
        public double GetLength(params object[] options)
        {
            LengthResult res1 = GetLengthResult(options);
            double l = 0;
            if (res1 != null)
            {
                foreach (Poly3 poly in res1.Polygons)
                {
                    l += poly.Length;
                }
            }
            return l;
        }

        /// <summary>
        /// options[0] may select the length type; the default is EavesLength. Matching edges of all
        /// owned surfaces of RoofCladdingBottom, of their holes, and of the rungs of curved
        /// surfaces are collected as lines at story height. These are joined into polygons with the
        /// odd winding rule; the result is null when no polygon forms.
        /// </summary>
        public LengthResult GetLengthResult(params object[] options)
        {
            RoofLengthType typ = RoofLengthType.EavesLength;
            if (options != null && options.Length > 0)
            {
                if (options[0] != null && options[0] is RoofLengthType)
                {
                    typ = (RoofLengthType)options[0];
                }
            }
            Line3List linelist1 = new Line3List();
            Poly3List polys = GetRoofPolygons(RoofCladdingBottom);
            double levelZ = GetLevelZ();
            foreach (Poly3 poly in polys)
            {
                CyRoofSurface surface = (CyRoofSurface)poly;

                if (surface.Rungs == null)
                {
                    // no rungs
                    PerformRoofsurfacePoints(surface, typ, levelZ, linelist1);
                    if (surface.Holes != null)
                    {
                        foreach (Poly3 pi in surface.Holes)
                        {
                            PerformRoofsurfacePoints((CyRoofSurface)pi, typ, levelZ, linelist1);
                        }
                    }
                }
                else { 
                    // has rungs
                    foreach (Poly3 poly2 in surface.Rungs)
                    {
                        PerformRoofsurfacePoints((CyRoofSurface)poly2, typ, levelZ, linelist1);
                    }
                }
            }

            Poly3List linePolyList = linelist1.CreatePolygons(false, Util.WindingRule.RuleOdd);

            if (linePolyList != null && linePolyList.Count > 0)
            {
                return FormulaCreator.CreateLengthResult(linePolyList);
            }

            return null;
        }

        /// <summary>
        /// For each corner of the surface, adds the edge from that corner to its P2 when the edge's
        /// TypeID matches the sub-type of the requested length kind. Edges shared with a neighbour
        /// are skipped while inactive. Matching lines are translated by levelZ. An exception on one
        /// edge only skips that edge.
        /// </summary>
        static private void PerformRoofsurfacePoints(CyRoofSurface surface, RoofLengthType typ, double levelZ, Line3List showLineList)
        {
            foreach (Vector3 v in surface.Points)
            {
                CyRoofEdge edge = (CyRoofEdge)v;

                try
                {
                    if ((Vector3)edge.Info.NeighbourEdge != null)
                    {
                        if (!edge.Info.IsActive)
                        {
                            // skip inactive edges between neighbouring surfaces
                            continue;
                        }
                    }
                    Line3 lineSegment = null;

                    // Mapping of length kinds to visibility sub-types: eaves to 2, angle lines to
                    // 7 and 8, ridge to 3, valley to 9 and 10, verge to 5.
                    switch (typ)
                    {
                        case RoofLengthType.EavesLength:
                            if (edge.Info.TypeID == (int)ObjectSubSetType.VisibilitySubType2)
                            {
                                // eaves line
                                lineSegment = new Line3(edge, edge.P2);
                            }
                            break;
                        case RoofLengthType.AngleLength:
                            if (edge.Info.TypeID == (int)ObjectSubSetType.VisibilitySubType7 || edge.Info.TypeID == (int)ObjectSubSetType.VisibilitySubType8)
                            {
                                // angle line or main diagonal angle line
                                lineSegment = new Line3(edge, edge.P2);
                            }
                            break;
                        case RoofLengthType.RidgeLength:
                            if (edge.Info.TypeID == (int)ObjectSubSetType.VisibilitySubType3)
                            {
                                // the roof ridge (can be a ridge or valley type in this case :/ )
                                lineSegment = new Line3(edge, edge.P2);
                            }
                            break;
                        case RoofLengthType.ValleyLength:
                            if (edge.Info.TypeID == (int)ObjectSubSetType.VisibilitySubType9 || edge.Info.TypeID == (int)ObjectSubSetType.VisibilitySubType10)
                            {
                                // sub ridge line or sub valley line
                                lineSegment = new Line3(edge, edge.P2);
                            }
                            break;
                        case RoofLengthType.VergeLength:
                            if (edge.Info.TypeID == (int)ObjectSubSetType.VisibilitySubType5)
                            {
                                // verge line
                                lineSegment = new Line3(edge, edge.P2);
                            }
                            break;
                    }
                    if (lineSegment != null)
                    {
                        lineSegment.Translate(0, 0, levelZ);
                        showLineList.Add(lineSegment);
                    }
                }
                catch
                {
                }
            }
        }
        #endregion

        public override bool ShowFillPropsInSectionView
        {
            get
            {
                return false;
            }
        }

        public override bool AllowDrawCustom
        {
            get
            {
                return false;
            }
        }
    }
}
