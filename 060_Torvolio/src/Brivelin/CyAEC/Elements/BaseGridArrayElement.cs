/*
 * Represents an abstract AEC element for one grid array. It is drawn as a thin helper slab over
 * the array's outline, plus a marker node that only shows while the element or its parent is
 * selected. The grid data lives in fieldArray, which is copied through CopyValuesTo and stored
 * during serialization. After deserialization the H and V profiles are reloaded from the property
 * file paths and Rebuild recreates geometry and visuals. The copy and deserialization constructors
 * subscribe to DocumentWritten, and Dispose removes that handler. Excluded view subtypes hide the
 * marker (Flags[0]) or the other children (Flags[1]) in 2D and 3D.
 */
using System;
using System.Runtime.Serialization;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Collections;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Enums;
using Brivelin.PrilaZo.Attributes;

using Brivelin.CyCore;
using Brivelin.CyCore.V2D;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Grids;
using Brivelin.CyCore.Enums;

using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Geo2D;

using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;

using Brivelin.CySolid;

using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;

using Brivelin.CyAEC;    
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Profile;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Materials;
using Brivelin.CyAEC.Cu;

namespace Brivelin.CyAEC.Elements
{
    /// <summary>
    /// This class adds only fieldArray to the serialized data. Orientation, position and profiles
    /// are not written by its own GetObjectData.
    /// </summary>
    [Serializable]
    [ClassVersion(1)]
    public abstract class BaseGridArrayElement:AECElement 
    {
        #region Class Variables
        /// <summary>
        /// Set by the protected constructor and carried over by CopyValuesTo.
        /// </summary>
        private GridOrientation fieldGridOrientation;
        private GridPosition fieldGridPosition;
        /// <summary>
        /// Filled in OnDeserializationFinished from Props.ProfileFileH and ProfileFileV, but only
        /// when those files exist, or set through the public properties.
        /// </summary>
        private Profile2 profileH;
        private Profile2 profileV;

        /// <summary>
        /// Marker state is not serialized; CreateVisualizationObject sets the marker node again
        /// from the first child of the new visualization object.
        /// </summary>
        [NonSerialized]
        private IMaterial fieldMarkerMaterial;
        [NonSerialized]
        private ISceneNode fieldMarkerNode;

        /// <summary>
        /// Holds the grid of fields this element stands for. CopyValuesTo either clones it or
        /// copies into an existing instance, and deserialization sets its Parent back to this
        /// element.
        /// </summary>
        protected GridArrayBase fieldArray;
        /// <summary>
        /// Set by Delete so that the IsSelected setter stops touching field visuals from then on.
        /// </summary>
        private bool destroyed=false;

        private const int fieldVersion = 1;

        #endregion

        public abstract override object CloneUndo();
        public abstract override object Clone();

        #region Constructors and destructors

        /// <summary>
        /// Stores the result of Clone for each non-null property item rather than the item itself.
        /// Unlike the other two constructors, this one does not subscribe to DocumentWritten.
        /// </summary>
        protected BaseGridArrayElement(Document document, BasePropertiesCollList propList,GridOrientation gridOrientation,GridArrayBase array)
            : base(document)
        {
            fieldGridOrientation = gridOrientation;
            fieldArray = array;

            foreach (BaseProperties item in propList)
                if (item != null)
                    objectProps.Add((BaseProperties)((CyDialogData)item).Clone());
        }

        /// <summary>
        /// Reacts only when this element's own document was written, and then empties
        /// visualizationMaterials, removing entries from the end.
        /// </summary>
        private void Application_DocumentWritten(DocumentEventArgs e)
        {
            if (e.Document == Document)
            {
                while (visualizationMaterials.Count > 0)
                    visualizationMaterials.RemoveAt(visualizationMaterials.Count - 1);
            }
        }

        /// <summary>
        /// The base copy runs first, then orientation, position and the grid array come from source
        /// via CopyValuesTo. The handler added here is removed again in Dispose.
        /// </summary>
        public BaseGridArrayElement(BaseGridArrayElement source)
            : base(source)
        {
            source.CopyValuesTo(this);
            //source sollte eigentlich nie gelöscht werden, deshalb kann an dieser Stelle das Event global abboniert werden.
            Brivelin.CyCore.Application.DocManager.DocumentWritten += new DocumentEventHandler(Application_DocumentWritten);
        }

        /// <summary>
        /// Any failure while reading fieldArray is swallowed, so fieldArray stays null if the entry
        /// is missing, fails to load or is not a GridArrayBase.
        /// </summary>
        public BaseGridArrayElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            try
            {
                fieldArray = info.GetValue("fieldArray", typeof(GridArrayBase)) as GridArrayBase;
                if (fieldArray != null) fieldArray.Parent = this;
            }
            catch { }

            Brivelin.CyCore.Application.DocManager.DocumentWritten += new DocumentEventHandler(Application_DocumentWritten);
        }

        #endregion

        #region Interface IGridArrayElement
        public GridPosition Position
        {
            get { return fieldGridPosition; }
            set { fieldGridPosition = value; }
        }

        /// <summary>
        /// Returns the first objectProps entry that is a BaseGridArrayElementProperties, or null.
        /// ConstructSolidGeometry, OnAppliedData and OnDeserializationFinished use the result
        /// without a null check, so such an entry must be present.
        /// </summary>
        public virtual Brivelin.CyAEC.Elements.Grids.BaseGridArrayElementProperties Props
        {
            get
            {
                foreach (BaseProperties item in objectProps)
                {
                    Brivelin.CyAEC.Elements.Grids.BaseGridArrayElementProperties prop =item as Brivelin.CyAEC.Elements.Grids.BaseGridArrayElementProperties;
                    if(prop!=null)
                        return prop;
                }
                return null;
            }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Copies orientation, position and grid array, not the properties or profiles. When the
        /// destination already has an array, its values are overwritten in place so existing
        /// references to that array stay valid; otherwise it receives a clone. Copying onto itself
        /// does nothing.
        /// </summary>
        public void CopyValuesTo(BaseGridArrayElement destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            destination.fieldGridOrientation = fieldGridOrientation;
            destination.Position = Position;

            if (destination.fieldArray == null)
                destination.fieldArray = fieldArray.Clone() as Brivelin.CyCore.Grids.GridArrayBase;
            else
                destination.fieldArray.CopyValuesFrom(fieldArray);
        }

        /// <summary>
        /// Swaps the roles and delegates to CopyValuesTo, with the same null and self checks.
        /// </summary>
        public void CopyValuesFrom(BaseGridArrayElement source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Clears the old solids first, so with DrawHelpElement off the element ends up with no
        /// solid at all. Otherwise the outline is swept into a slab 0.001 thick along z and placed
        /// with the transformation of the array's parent, which must be a BaseObject.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            ClearSolidGeometry();
            if (!Props.DrawHelpElement)
                return;

            Brivelin.CySolid.Solid sweepResult=new Brivelin.CySolid.Solid();
            Vector3 dir = new Vector3(0, 0, 0.001);
            sweepResult.Sweep(GetOutline(), dir, 0, 0, 0);

            solids.Add(sweepResult);

            sweepResult.Transform(((BaseObject)this.fieldArray.Parent).Transformation.Matrix);
        }

        #endregion

        /// <summary>
        /// Does nothing without a parent or visualization object. The marker is inserted only while
        /// this element or its parent is selected and Flags[0] of the matching excluded subtype is
        /// off. The other children are inserted unless Flags[1] is set.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            VisibilitySubType type = viewMan.ViewVisibilities.ExcludedSubTypes.Find(types => types.BaseObjectType == this.GetType());
            if (Parent == null)
                return;
            if (visualizationObject == null)
                return;

            GetOutline().Transform(Transformation.Matrix);

            // Each 2D mesh object receives the inverse of the view transform.
            Matrix4 invTransf = viewMan.Transform.Inverse();
            if (this.fieldMarkerNode != null)
            {
                if (Parent.IsSelected || IsSelected)
                {
                    if (type == null || !type.Flags[0])
                    {
                        V2DMeshObject v2Obj = new V2DMeshObject(this.fieldMarkerNode, this.fieldMarkerNode.GetWorldPosition(), invTransf, new LineProperties(), V2DObjectBehaviorFlags.ScreenScaledGeometry 
                            | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ViewOrientated, viewMan.RepresentationFlags);
                        viewMan.InsertV2DObject(this, v2Obj);
                    }
                }
            }

            if (type == null || !type.Flags[1])
            {
                // Every child except the marker is inserted, each placed at the world position of
                // child 0.
                for (int i = 0; i < visualizationObject.ChildCount; i++)
                {
                    if (visualizationObject.GetChild(i) != this.fieldMarkerNode)
                        viewMan.InsertV2DObject(this, new V2DMeshObject(visualizationObject.GetChild(i), visualizationObject.GetChild(0).GetWorldPosition(), invTransf, new LineProperties(),
                            V2DObjectBehaviorFlags.ScreenScaledGeometry | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ViewOrientated, viewMan.RepresentationFlags));
                }
            }
        }

        /// <summary>
        /// Marker cases: if Flags[0] is excluded and nothing is selected, the marker is removed; if
        /// something is selected and Flags[0] is not excluded, it is added, with FindChild
        /// preventing a duplicate; otherwise it is removed. With an excluded subtype and more than
        /// one child, every child, the marker included, becomes visible exactly when Flags[1] is
        /// off.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            VisibilitySubType type = viewMan.ViewVisibilities.ExcludedSubTypes.Find(types => types.BaseObjectType ==this.GetType());

            if (Parent != null && visualizationObject != null)
            {
                if ((type != null && type.Flags[0]) && !(Parent.IsSelected || IsSelected) && this.fieldMarkerNode != null)
                    visualizationObject.RemoveChild(this.fieldMarkerNode);
                else if (this.fieldMarkerNode != null && (Parent.IsSelected || IsSelected) && (type == null || !type.Flags[0]))
                {
                    if (visualizationObject.FindChild(this.fieldMarkerNode) < 0)
                        visualizationObject.AddChild(this.fieldMarkerNode);
                }
                else if (this.fieldMarkerNode != null)
                    visualizationObject.RemoveChild(this.fieldMarkerNode);

                if (type != null && visualizationObject.ChildCount > 1)
                {
                    for (int i = 0; i < visualizationObject.ChildCount; i++)
                        visualizationObject.GetChild(i).Visible = !type.Flags[1];
                }
            }

            base.Insert3DRep(viewMan);
        }

        /// <summary>
        /// Geometry and visuals are rebuilt before the base class handles the new story.
        /// </summary>
        public override void OnNewStoryInserted(BStory story, double offset)
        {
            ConstructSolidGeometry();
            CreateVisualizationObject();
            base.OnNewStoryInserted(story, offset);
        }


        #region Private methods
        /// <summary>
        /// Runs only while the document still finds this element by its Guid. Views are disabled,
        /// the element is removed from them, geometry and visuals are rebuilt, the tree is updated,
        /// and modified events are fired. Exceptions are logged instead of thrown, and
        /// updatingObject is reset even on failure.
        /// </summary>
        public void Rebuild()
        {
            try
            {
                updatingObject = true;

                BaseObject baseObject = objectDocument != null ? objectDocument.FindBaseObjectByGuid(objectGuid) : null;
                if (baseObject != null)
                {
                    this.Document.DisableAllViewMans(ViewManUpdateFlags);
                    objectDocument.ViewManRemove(this, false);
                    ConstructSolidGeometry();
                    CreateVisualizationObject();

                    if (objectDocument != null)
                    {
                        if (Foil != null)
                        {
                            if (IsTreeElement || IsPartOfTree)
                            {
                                // The root triggers a full tree update, while any other tree
                                // member updates only its own bough.
                                AECElement root = this.GetRoot();
                                if (this == root)
                                {
                                    Object treeData = GetUpdateData(TreeMutationReason.Changed);
                                    UpdateTree(Document.UndoMode.Create, treeData, false, true, false);
                                }
                                else
                                {
                                    UpdateBough(this, Document.UndoMode.Create);
                                }
                            }
                        }

                        UpdateModified(new BaseObjectEventArgs(this, BaseObjectEventDescription.Created));
                        FireBaseObjectModifiedEvent(BaseObjectEventDescription.Created);

                        UpdateModified(new BaseObjectEventArgs(this, BaseObjectEventDescription.Created));
                        FireBaseObjectModifiedEvent(BaseObjectEventDescription.LengthChanged);

                        // Clipping is switched on if it was off, so it stays enabled after a
                        // rebuild.
                        if (!AECManager.ClippingEnabled())
                            AECManager.EnableClipping();

                        if (DataApplied == true)
                            AECManager.ChangeElement(this);
                    }
                }
            }
            catch(Exception e)
            {
                Logging.Log(this,e);
            }
            finally
            {
                updatingObject = false;
            }
        }
        #endregion
        /// <summary>
        /// Indexes past the end are clamped, so they append; for example, with 3 materials, index
        /// 10 inserts at position 3.
        /// </summary>
        public virtual void AddMaterial(IAECMaterial material, int index, bool onlyVisuMaterial = false)
        {
            if (index > visualizationMaterials.Count)
                index = visualizationMaterials.Count;
            //Binding des VisuMaterial an das Hüllenmaterial
            visualizationMaterials.Insert(index, material.VisuMaterial);
        }

        /// <summary>
        /// Trims the list to its first two entries, which ChangeVisuMaterial treats as the leading
        /// slots.
        /// </summary>
        public virtual void SetMaterials(AECMaterialList materials)
        {
            while (VisualizationMaterials.Count > 2)
                visualizationMaterials.RemoveAt(visualizationMaterials.Count - 1);
        }

        /// <summary>
        /// The index counts from after the two leading materials, so index 0 means slot 2. With 4
        /// materials, index 1 replaces slot 3; with 3 materials, index 1 appends at slot 3; with 2
        /// materials, index 1 returns unchanged.
        /// </summary>
        public virtual void ChangeVisuMaterial(IMaterial newMaterial, int index)
        {
            //Das erste Material ist immer das Cutmaterial  
            if (visualizationMaterials.Count < index + 2)
                return;
            if (visualizationMaterials.Count > index + 2)
                visualizationMaterials.RemoveAt(index + 2);
            visualizationMaterials.Insert(index + 2, newMaterial);
        }

        #region private Methods
        private Poly3 GetOutline()
        {
            if (fieldArray.BorderLines[0] == null)//bei insert panel, ohne Punkt-Selektion am Außenbereich,
                return new Poly3();
            Poly2 result = new Poly2();

            result.Points.Add(new Vector2(fieldArray.BorderLines[0].p1));
            result.Points.Add(new Vector2(fieldArray.BorderLines[0].p2));
            result.Points.Add(new Vector2(fieldArray.BorderLines[1].p2));
            result.Points.Add(new Vector2(fieldArray.BorderLines[1].p1));
            result.Inflate(-0.01);
            return new Poly3(result);
        }

        /// <summary>
        /// Creates a white base material with diffuse intensity 0.8 for the marker.
        /// </summary>
        private void CreateMarkerMaterial()
        {
            fieldMarkerMaterial = SceneManager.CreateBaseMaterial();

            fieldMarkerMaterial.DiffuseIntensity = 0.8;
            fieldMarkerMaterial.BaseColor = new Color4(System.Drawing.Color.White);
        }

        /// <summary>
        /// Empty hook that subclasses may override.
        /// </summary>
        public virtual void UpdateFields()
        {

        }
        #endregion

        #region Interface IViewManElement

        /// <summary>
        /// The getter returns the stored flag. Unless the element is destroyed, the setter passes
        /// the new value on to each grid field's visual object that exists. On deselection with a
        /// BaseGridElement parent, it also tells the parent to hide its rows.
        /// </summary>
        public override bool IsSelected
        {
            get
            {
                return objectSelected;
            }
            set
            {
                objectSelected = value;

                if (destroyed)
                    return;

                BaseGridElement grid = Parent as BaseGridElement;
                for (int i = 0; i < fieldArray.GridFields.Count; i++)
                {
                    if(fieldArray.GridFields[i].VisuObject!=null)
                        fieldArray.GridFields[i].VisuObject.Selected = value;
                }

                if(grid!=null && !value)
                    grid.ChangeRowVisibility(false);
            }
        }

        /// <summary>
        /// The flag is set before base deletion, so selection changes from then on skip the field
        /// visuals.
        /// </summary>
        public override void Delete(bool createUndoEntry)
        {
            destroyed = true;
            base.Delete(createUndoEntry);
        }

        /// <summary>
        /// A new delegate instance still removes the earlier subscription, because delegates
        /// compare equal by target and method.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            Brivelin.CyCore.Application.DocManager.DocumentWritten -= new DocumentEventHandler(Application_DocumentWritten);
            base.Dispose(disposing);
        }

        #endregion
        #region Interface IMutableObject

        /// <summary>
        /// Always returns false, so no modification applies to this element.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            return false;
        }
        #endregion

        /// <summary>
        /// Each field not marked Deleted becomes NotExisting when NoElements is set, and Changed
        /// otherwise. The material id is copied to every field, deleted ones included, before the
        /// base class handles the applied data.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            foreach (GridField field in fieldArray.GridFields)
            {
                if(field.State!=FieldState.Deleted)
                {
                    if (Props.NoElements)
                        field.State = FieldState.NotExisting;
                    else
                        field.State = FieldState.Changed;
                }
                field.MaterialId = Props.MaterialId;
            }
            
            base.OnAppliedData(eventArgs);
        }

        #region Interface ISerialization

        /// <summary>
        /// The key "fieldArray" must match the one read in the deserialization constructor.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("fieldArray", fieldArray);
        }

        #region Interface IProfile
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
        }

        /// <summary>
        /// The loader is looked up by the extension of the name passed in. A profile is loaded only
        /// when its path is non-empty and the file exists; otherwise the current value is kept.
        /// Rebuild then recreates geometry and visuals.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            BaseGridArrayElementProperties props = Props;
            ProfileLoader loader = IOManager.IOCategories[AECCategoryType.Profiles].IORegister.FindLoaderByExtension("test.profile") as ProfileLoader;
            if (loader != null)
            {
                if (!String.IsNullOrEmpty(props.ProfileFileH)&& System.IO.File.Exists(props.ProfileFileH))
                    profileH = loader.Load(props.ProfileFileH) as Profile2;
                if(!String.IsNullOrEmpty(props.ProfileFileV) && System.IO.File.Exists(props.ProfileFileV))
                    profileV = loader.Load(props.ProfileFileV) as Profile2;
            }
            Rebuild();
        }

        /// <summary>
        /// The setter only stores the profile; it does not trigger a rebuild.
        /// </summary>
        public Profile2 ProfileH
        {
            get { return profileH; }
            set
            {
                profileH = value;
            }

        }

        public Profile2 ProfileV
        {
            get { return profileV; }
            set
            {
                profileV = value;
            }
        }
        #endregion
        #endregion

        /// <summary>
        /// The getter is true only while a visualization object exists and contains the marker. The
        /// setter adds the marker once or removes it, and does nothing without a visualization
        /// object or marker node.
        /// </summary>
        public bool MarkerVisible
        {
            get { return visualizationObject != null && visualizationObject.FindChild(this.fieldMarkerNode)>-1; }
            set
            {
                if (visualizationObject == null)
                    return;
                if (value == true && this.fieldMarkerNode != null)
                {
                    if(visualizationObject.FindChild(this.fieldMarkerNode)<0)
                        visualizationObject.AddChild(this.fieldMarkerNode);
                }
                else if (value == false && this.fieldMarkerNode != null)
                    visualizationObject.RemoveChild(this.fieldMarkerNode);
            }
        }

        /// <summary>
        /// Returns null when the new visualization object has no children, and in that case the
        /// marker node keeps its previous value. Otherwise the first child becomes the marker.
        /// </summary>
        public override ISceneNode CreateVisualizationObject()
        {
            base.CreateVisualizationObject();
            if (visualizationObject.ChildCount == 0)
                return null;
            fieldMarkerNode = visualizationObject.GetChild(0);
            return visualizationObject;
        }
    }
}
