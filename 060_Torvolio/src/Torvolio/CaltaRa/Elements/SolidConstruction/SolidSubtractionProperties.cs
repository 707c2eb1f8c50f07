using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Resources;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CySolid;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.SolidConstruction
{
    /// <summary>
    /// Dialog properties used for the solid subtraction CSG primitive.
    /// </summary>
    [ Serializable ]
    public class SolidSubtractionProperties
      : SolidProperties,
      ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Initializes content based on the type of the primitive.
        /// </summary>
        /// <param name="primitiveType">Type of the primitive for which
        /// the property page is created.</param>
        public SolidSubtractionProperties( PrimitiveType primitiveType )
          : base( typeof( BaseSolidSubtraction ), primitiveType )
        {
            // The preview shows this primitive as a raster image page rather than a vector one;
            // other solid property classes may choose differently.
            preferedPageDialog = PageDialogType.RasterImage;

            // Create the line properties.
            lineProps = new LineProperties();

            // Initialize rest.
            elementSubtraction = true;
            // Element and object settings start identical: both subtract, both limited to the own
            // foil, and both foil lists stay empty until OnParentUpdatedEventHandler fills them
            // from the parent.
            elementScope = ObjectScopeType.Self;
            elementFoils = new BaseObjectCollList();
            // IsUnique keeps a foil from appearing twice, so AddRange from another list or from
            // the document never duplicates entries.
            elementFoils.IsUnique = true;
            // The list carries its scope in Tag so that whoever receives the list alone, such as
            // the ElementFoils setter, can read the scope back from it.
            elementFoils.Tag = elementScope;
            excludedElementTypes = new TypeList();
            excludedElementTypes.IsUnique = true;
            objectSubtraction = true;
            objectScope = ObjectScopeType.Self;
            objectFoils = new BaseObjectCollList();
            objectFoils.IsUnique = true;
            objectFoils.Tag = objectScope;
            excludedObjectTypes = new TypeList();
            excludedObjectTypes.IsUnique = true;
        }

        /// <summary>
        /// Initializes content of the dialog with the properties of the
        /// given construction element properties.
        /// </summary>
        /// <param name="sourceConstruction">Element, from which this
        /// elements properties are preinitialized.</param>
        public SolidSubtractionProperties(
          SolidConstructionProperties sourceConstruction )
          : base( sourceConstruction )
        {
            if (sourceConstruction == null)
                throw new BaseArgumentNullException("sourceConstruction");

            // The base constructor copies from a construction of another kind, so the element type
            // must be reset here or the properties would describe the source solid instead of a
            // subtraction.
            type = typeof( BaseSolidSubtraction );

            // Create a copy of the line properties.
            lineProps = new LineProperties(sourceConstruction.LineProps);

            // Initialize rest.
            elementSubtraction = true;
            // Only the line style is taken from the source construction; the subtraction settings
            // always start at their defaults because the source has none.
            elementScope = ObjectScopeType.Self;
            elementFoils = new BaseObjectCollList();
            elementFoils.IsUnique = true;
            elementFoils.Tag = elementScope;
            excludedElementTypes = new TypeList();
            excludedElementTypes.IsUnique = true;
            objectSubtraction = true;
            objectScope = ObjectScopeType.Self;
            objectFoils = new BaseObjectCollList();
            objectFoils.IsUnique = true;
            objectFoils.Tag = objectScope;
            excludedObjectTypes = new TypeList();
            excludedObjectTypes.IsUnique = true;
        }

        /// <summary>
        /// Initialize properties with the given other instance.
        /// </summary>
        /// <param name="source">SolidSubtractionProperties object that
        /// provides the values to be provided.</param>
        public SolidSubtractionProperties(
          SolidSubtractionProperties source )
          : base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            // Copy values to this instance.
            lineProps = new LineProperties(source.lineProps);
            elementSubtraction = source.elementSubtraction;
            elementScope = source.elementScope;
            // The foil lists are cloned rather than shared, so editing the copy in a dialog cannot
            // change the original's lists.
            elementFoils = (BaseObjectCollList)source.elementFoils.Clone();
            // Tag is set again after cloning because the shown code does not rely on Clone
            // carrying it over.
            elementFoils.Tag = source.elementFoils.Tag;
            excludedElementTypes = (TypeList)source.excludedElementTypes.Clone();
            objectSubtraction = source.objectSubtraction;
            objectScope = source.objectScope;
            objectFoils = (BaseObjectCollList)source.objectFoils.Clone();
            objectFoils.Tag = source.objectFoils.Tag;
            excludedObjectTypes = (TypeList)source.excludedObjectTypes.Clone();
        }

        /// <summary>
        /// Initialize a new instance with the given information. Used to
        /// deserialize an instance of this class.
        /// </summary>
        /// <param name="info">SerializationInfo object which contains the
        /// information required to serialize the ObjectReference object.</param>
        /// <param name="context">StreamingContext structure which contains
        /// the source and destination of the serialized stream associated
        /// with the ObjectReference object.</param>
        protected SolidSubtractionProperties(SerializationInfo info, StreamingContext context)
          : base(info, context)
        {
            // Get values from the serialization info.
            lineProps = (LineProperties)info.GetValue("lineProps", typeof(LineProperties));
            // Keys and types here must match GetObjectData exactly; scopes travel as Int32, so a
            // renamed key or a changed enum number breaks loading of stored files.
            elementSubtraction = info.GetBoolean("elementSubtraction");
            elementScope = (ObjectScopeType)info.GetInt32("elementScope");
            // Foils cannot be stored as references, only their GUIDs are read here; the lists stay
            // empty until ReconstructReferences resolves the GUIDs against a document.
            elementFoils = new BaseObjectCollList();
            elementFoils.IsUnique = true;
            elementFoils.Tag = elementScope;
            elementFoilsGuids = (GuidCollList)info.GetValue("elementFoilsGuids", typeof(GuidCollList));
            excludedElementTypes = (TypeList)info.GetValue("excludedElementTypes", typeof(TypeList));
            // IsUnique is set again because the deserialized TypeList is used as it comes from the
            // stream.
            excludedElementTypes.IsUnique = true;
            objectSubtraction = info.GetBoolean("objectSubtraction");
            objectScope = (ObjectScopeType)info.GetInt32("objectScope");
            objectFoils = new BaseObjectCollList();
            objectFoils.IsUnique = true;
            objectFoils.Tag = objectScope;
            objectFoilsGuids = (GuidCollList)info.GetValue("objectFoilsGuids", typeof(GuidCollList));
            excludedObjectTypes = (TypeList)info.GetValue("excludedObjectTypes", typeof(TypeList));
            excludedObjectTypes.IsUnique = true;
        }

        /// <summary>
        /// Copies the values of this data object to the given destination data object.
        /// </summary>
        /// <param name="destination">A CyGUI.Base.CyDialogData object that gets
        /// the new values.</param>
        /// <exception cref="T:Torvolio.CyUtil.BaseArgumentNullException">Thrown
        /// when a necessary argument is missing.</exception>
        /// <exception cref="T:Torvolio.CyUtil.BaseArgumentException">Thrown
        /// when the first argument is not of the excepted type.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            // Copying onto itself would clear the destination lists, which are this object's own
            // lists, before AddRange reads them and lose every entry.
            if (destination == this)
                return;

            var dest = destination as SolidSubtractionProperties;
            if (dest == null)
                throw new BaseArgumentException(
                    "Parameter has not type 'SolidSubtractionProperties'.",
                    "destination");

            // First of all we will copy the base part.
            base.CopyValuesTo(dest);

            // The destination keeps its own list and line objects and only receives contents, so
            // references held by a dialog stay valid.
            dest.lineProps.CopyValuesFrom(lineProps);
            dest.elementSubtraction = elementSubtraction;
            dest.elementScope = elementScope;
            dest.elementFoils.Clear();
            dest.elementFoils.AddRange(elementFoils);
            // Tag is set from the destination scope after the copy so that list and scope agree
            // even if the destination list had a different Tag.
            dest.elementFoils.Tag = dest.elementScope;
            dest.excludedElementTypes.Clear();
            dest.excludedElementTypes.AddRange(excludedElementTypes);
            dest.objectSubtraction = objectSubtraction;
            dest.objectScope = objectScope;
            dest.objectFoils.Clear();
            dest.objectFoils.AddRange(objectFoils);
            dest.objectFoils.Tag = dest.objectScope;
            dest.excludedObjectTypes.Clear();
            dest.excludedObjectTypes.AddRange(excludedObjectTypes);
        }

        /// <summary>
        /// A sub type may be separated in further sub types. This method
        /// returns a suitable section name of this dialog object.
        /// </summary>
        /// <param name="categoryType"><see cref="T:CyConfigCategoryType"/>
        /// that defines the used section.</param>
        /// <returns>String which contains the section name.</returns>
        public override string GetCategoryName( CyConfigCategoryType categoryType )
        {
            // Get the primitive type of the selected node or of the solid
            // tree root if it is a leaf. Otherwise return an empty string.
            PrimitiveType primitiveType = PrimitiveType.TreeArrangement;
            // A root that is a single leaf wins over the selected node; with a composed tree and
            // no selected leaf the type stays TreeArrangement and no section name is returned.
            CsgNodeSolid nodeSolid = selectedNode as CsgNodeSolid;
            CsgNodeSolid rootSolid = solidTree.Root as CsgNodeSolid;
            if ((rootSolid != null) && (rootSolid.IsLeaf))
            {
                primitiveType = rootSolid.PrimitiveType;
            }
            else if (nodeSolid != null)
            {
                primitiveType = nodeSolid.PrimitiveType;
            }

            if (primitiveType == PrimitiveType.TreeArrangement)
                return string.Empty;

            return GlobalConfig.GetCategoryName(
                categoryType, type, (int)primitiveType, this);
        }

        /// <summary>
        /// Retrieves the default values of this dialog object from the given
        /// <see cref="CyConfigCategory"/> object within goven
        /// <see cref="CyDialogDefaultsEventArgs"/> object, if it is not null.
        /// </summary>
        /// <param name="eventArgs">Event arguments of the
        /// <see cref="CyGUI.Base.ICyDialogDefaultsProvider.ReadDefaults"/> event.</param>
        /// <returns>True if default values could be retrieved successfully, otherwise false.</returns>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // With no category only the material fallback runs, and false is returned even though
            // materials may have been filled in.
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                // Retrieve defaults for the root if it is a leaf.
                CsgNodeSolid rootSolid = solidTree.Root as CsgNodeSolid;
                if ((rootSolid != null) && (rootSolid.IsLeaf))
                {
                    rootSolid.ReadDefaults(category);
                }

                // Read values for the line properties.
                lineProps.ReadDefaults(eventArgs);

                // Read values for elements.
                elementSubtraction = category.GetValue<bool>("ElementSubtraction", true);
                // Scopes are stored as int; a stored number outside the enum is cast through
                // unchecked and kept as it is.
                elementScope = (ObjectScopeType)category.GetValue<int>("ElementScope", (int)ObjectScopeType.Self);
                elementFoils.Tag = elementScope;

                // Read values for objects.
                objectSubtraction = category.GetValue<bool>("ObjectSubtraction", true);
                objectScope = (ObjectScopeType)category.GetValue<int>("ObjectScope", (int)ObjectScopeType.Self);
                objectFoils.Tag = objectScope;
            }

            // We need at least one material in any case:
            if (materials.Count == 0)
            {
                // The first user material stored for this type and sub type (index 0) is tried
                // before falling back to built-in defaults, so at least one material always exists
                // when CreateDefaultMaterials succeeds.
                AECMaterial mat = AECManager.UserMaterials[
                    UniqueTypeDescription, subType, 0] as AECMaterial;

                if (mat != null)
                    materials.Add(mat);
            }
            if (materials.Count == 0)
                CreateDefaultMaterials();

            return (category != null);
        }

        /// <summary>
        /// Writes the progress informations of this dialog control to the
        /// in <see cref="CyDialogDefaultsEventArgs"/> contained
        /// <see cref="CyConfigCategory"/> object, if it is not null.
        /// </summary>
        /// <param name="eventArgs">Event arguments of the
        /// <see cref="CyGUI.Base.ICyDialogDefaultsProvider.WriteDefaults"/> event.</param>
        /// <returns>True if default values could be written successfully, otherwise false.</returns>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Without a category nothing is written, including the user material.
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            // Use separate sections for each primitives.
            CsgNodeSolid localSolid = selectedNode as CsgNodeSolid;
            CsgNodeSolid rootSolid = solidTree.Root as CsgNodeSolid;
            // Same priority as GetCategoryName: a single leaf root first, otherwise the selected
            // solid node.
            if ((rootSolid != null) && (rootSolid.IsLeaf))
            {
                rootSolid.WriteDefaults(category);
            }
            else if (localSolid != null)
            {
                localSolid.WriteDefaults(category);
            }

            // Write values for the line properties.
            lineProps.WriteDefaults(eventArgs);

            // Write values for elements.
            category.SetValue("ElementSubtraction", elementSubtraction);
            // Written as int to match the reading in ReadDefaults; foil lists and excluded types
            // are not part of the defaults.
            category.SetValue("ElementScope", (int)elementScope);

            // Write values for objects.
            category.SetValue("ObjectSubtraction", objectSubtraction);
            category.SetValue("ObjectScope", (int)objectScope);

            // Write the first material only to the AEC material manager.
            if (materials.Count > 0)
            {
                // Write user defaults for materials.
                AECManager.UserMaterials.Add(new AECMaterialContainerElement(
                    UniqueTypeDescription, subType, 0,
                    materials[0] as AECMaterial));

                // Only materials[0] is saved, matching ReadDefaults which reads back index 0 only.
                AECManager.UserMaterials.Write();
            }

            // The result reports only whether the configuration was persisted, not the material
            // write.
            return category.Configuration.PersistChanges();
        }

        /// <summary>
        /// Gets a pointer to the <see cref="CyCore.BaseObject"/> descendant, that
        /// should be used to preview the state of this dialog content.
        /// </summary>
        /// <value>The value is null, if no object is available to be used for
        /// preview. Otherwise it is the reference to a <see cref="CyCore.BaseObject"/>
        /// descendant.</value>
        public override object PreviewObject
        {
            get { return previewObject; }
        }

        /// <summary>
        /// Creates the preview object for this property dialog.
        /// </summary>
        public override void CreatePreviewObject()
        {
            // Construct a preview object.
            if (previewObject == null)
            {
                // The preview object is built once and afterwards only updated with
                // ApplyDataToObject, which avoids rebuilding the solid geometry on each change.
                previewObject = new BaseSolidSubtraction(null, DialogDataObjects, true);
                previewObject.ConstructSolidGeometry();
            }
            else
            {
                ((BaseObject)previewObject).ApplyDataToObject(this, null);
            }

            // Construct the 3D preview visualisation.
            if (preview3D != null)
            {
                // The scene is cleared first so that each call leaves one visualization and not a
                // stack of them.
                preview3D.Scene.ClearScene();
                preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
                preview3D.ShowAll();
            }
        }

        /// <summary>
        /// Gets called when the dialog data changed to update in its the preview object.
        /// </summary>
        /// <param name="eventArgs">Contains the event data.</param>
        public override void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            // Construct a preview object.
            if (previewObject == null)
            {
                previewObject = new BaseSolidSubtraction(null, DialogDataObjects, true);
                previewObject.ConstructSolidGeometry();
            }
            else
            {
                ((BaseObject)previewObject).ApplyDataToObject(this, eventArgs);
            }

            if (preview3D != null)
            {
                preview3D.Scene.ClearScene();
                preview3D.Scene.AddObject(previewObject.GetVisualizationObject());
                // Refresh is used here where CreatePreviewObject uses ShowAll, so the view is not
                // reset on each data change.
                preview3D.Refresh();
            }
        }

        /// <summary>
        /// When implemented by a class, creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>A new object that is a copy of this instance.</returns>
        public override object Clone()
        {
            return new SolidSubtractionProperties(this);
        }

        /// <summary>
        /// Populates a given <see cref="T:System.Runtime.Serialization.SerializationInfo"/> with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"/> to populate with data.</param>
        /// <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext"/>) for this serialization.</param>
        /// <exception cref="T:System.Security.SecurityException">The caller does not have the required permission. </exception>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Let the base class write its values too.
            base.GetObjectData(info, context);

            // Add values of this object.
            info.AddValue("lineProps", lineProps);
            // The GUID lists are rebuilt right before writing because only GUIDs, not foil
            // references, are serialized.
            UpdateFoilGuidLists();
            info.AddValue("elementSubtraction", elementSubtraction);
            info.AddValue("elementScope", (int)elementScope);
            info.AddValue("elementFoilsGuids", elementFoilsGuids);
            info.AddValue("excludedElementTypes", excludedElementTypes);
            info.AddValue("objectSubtraction", objectSubtraction);
            info.AddValue("objectScope", (int)objectScope);
            info.AddValue("objectFoilsGuids", objectFoilsGuids);
            info.AddValue("excludedObjectTypes", excludedObjectTypes);
        }

        /// <summary>
        /// Implements the creation of default materials.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            // Remove previous materials.
            if (materials.Count > 0)
            {
                // Visualization materials are disposed before clearing, since clearing alone would
                // leave them allocated.
                materials.DisposeVisuMaterials();
                materials.Clear();
            }

            AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(
                string.Empty, false, true) as AECMaterial;

            material.CreateDefaultVisuMaterial();
            // Default is a reddish color at 0.4 transparency, so the subtraction body stays
            // see-through in the view.
            material.VisuMaterial.BaseColor.Set(0.8, 0.2, 0.2);
            material.VisuMaterial.Transparency = 0.4;
            materials.Add(material);
        }

        /// <summary>
        /// Is called when the parent object has been loaded to reconstruct references.
        /// </summary>
        public override void OnReconstructReferences()
        {
            // First call the base method.
            base.OnReconstructReferences();

            // Get the parent object. Is it null, we can do nothing.
            BaseObject parent = Parent as BaseObject;
            // Without a parent there is no document to resolve foil GUIDs against, and the foil
            // lists stay as they are.
            if (parent != null)
            {
                // Reconstruct references for elements.
                ReconstructReferences(parent.Document);
            }
        }

        #region Additional properties

        /// <summary>
        /// Gets the line properties used to draw the elements contour lines.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strContourLineProps")]
        public LineProperties LineProps
        {
            get { return lineProps; }
        }

        /// <summary>
        /// Gets and sets a flag that indicates whether this element has effect
        /// on elements.
        /// </summary>
        public bool ElementSubtraction
        {
            get { return elementSubtraction; }
            set { elementSubtraction = value; }
        }

        /// <summary>
        /// Gets and sets the scope of elements that have effect on this
        /// element.
        /// </summary>
        public ObjectScopeType ElementScope
        {
            get { return elementScope; }
            set
            {
                elementScope = value;
                // Tag follows the scope on every change to keep list and scope in step.
                elementFoils.Tag = elementScope;
            }
        }

        /// <summary>
        /// Gets and sets the list of treated foils in case of the scope
        /// is set to List.
        /// </summary>
        public BaseObjectCollList ElementFoils
        {
            get { return elementFoils; }
            set
            {
                // The own list is refilled instead of replaced because the field is readonly and
                // others may hold it; null just empties the list.
                if (ReferenceEquals(value, elementFoils))
                {
                    value = (BaseObjectCollList)elementFoils.Clone();
                    value.Tag = elementFoils.Tag;
                }
                elementFoils.Clear();
                if (value != null)
                {
                    elementFoils.AddRange(value);
                    // A scope in the incoming list's Tag takes over this object's scope; otherwise
                    // the current scope is kept and stamped on the list.
                    if (value.Tag is ObjectScopeType)
                    {
                        elementScope = (ObjectScopeType)value.Tag;
                        elementFoils.Tag = elementScope;
                    }
                    else
                    {
                        elementFoils.Tag = elementScope;
                    }
                }
            }
        }

        /// <summary>
        /// Gets the list of element types that are treated and not allowed as elements.
        /// </summary>
        public TypeList ExcludedElementTypes
        {
            get { return excludedElementTypes; }
        }

        /// <summary>
        /// Gets and sets a flag that indicates whether this element has effect
        /// to objects.
        /// </summary>
        public bool ObjectSubtraction
        {
            get { return objectSubtraction; }
            set { objectSubtraction = value; }
        }

        /// <summary>
        /// Gets and sets the scope of elements that have effect on this
        /// element.
        /// </summary>
        public ObjectScopeType ObjectScope
        {
            get { return objectScope; }
            set
            {
                objectScope = value;
                objectFoils.Tag = objectScope;
            }
        }

        /// <summary>
        /// Gets and sets the list of treated foils in case of the scope
        /// is set to List.
        /// </summary>
        public BaseObjectCollList ObjectFoils
        {
            get { return objectFoils; }
            set
            {
                if (ReferenceEquals(value, objectFoils))
                {
                    value = (BaseObjectCollList)objectFoils.Clone();
                    value.Tag = objectFoils.Tag;
                }
                objectFoils.Clear();
                if (value != null)
                {
                    objectFoils.AddRange(value);
                    if (value.Tag is ObjectScopeType)
                    {
                        objectScope = (ObjectScopeType)value.Tag;
                        objectFoils.Tag = objectScope;
                    }
                    else
                    {
                        objectFoils.Tag = objectScope;
                    }
                }
            }
        }

        /// <summary>
        /// Gets the list of object types that are treated and not allowed as objects.
        /// </summary>
        public TypeList ExcludedObjectTypes
        {
            get { return excludedObjectTypes; }
        }

        #endregion /// Additional properties

        #region Additional methods

        /// <summary>
        /// Creates a solid object from the current properties data.
        /// </summary>
        /// <returns>A new created Solid object.</returns>
        public Solid CreateSolid()
        {
            return solidTree.Root.ComputeSolid(null);
        }

        /// <summary>
        /// Creates a preview image from the current properties data.
        /// </summary>
        /// <param name="width">The width of the preview image.</param>
        /// <param name="height">The height of the preview image.</param>
        /// <returns>A new created Image object.</returns>
        public Image CreatePreviewImage(int width, int height)
        {
            // Construct a preview object.
            if (previewObject == null)
            {
                // Outside a dialog there is no data object list, so a one-item list with this
                // instance is used to build the preview.
                if (DialogDataObjects == null)
                {
                    var list = new List<BaseProperties>(1);
                    list.Add(this);
                    previewObject = new BaseSolidSubtraction(null, list, true);
                }
                else
                {
                    previewObject = new BaseSolidSubtraction(null, DialogDataObjects, true);
                }

                previewObject.ConstructSolidGeometry();
            }
            else
            {
                ((BaseObject)previewObject).ApplyDataToObject(this, null);
            }

            return SceneManager.CreatePreviewForObject(previewObject.GetVisualizationObject(), width, height);
        }

        #endregion /// Additional methods

        #region Internal methods

        /// <summary>
        /// Gets called when the parent has been updated.
        /// </summary>
        /// <param name="eventArgs">The event argument sent by the sender.</param>
        internal void OnParentUpdatedEventHandler(BaseObjectEventArgs eventArgs)
        {
            // Get the parent object. If it is null, we can do nothing.
            BaseSolidSubtraction parent = Parent as BaseSolidSubtraction;
            if (parent == null)
                return;

            // Lists are filled from the scope only when both are empty, as for a new element;
            // otherwise the stored GUIDs are resolved instead. A scope other than Self or All
            // leaves its list empty here.
            if ((elementFoils.Count == 0) && (objectFoils.Count == 0))
            {
                switch (elementScope)
                {
                    case ObjectScopeType.Self:
                        elementFoils.Clear();
                        elementFoils.Add(parent.Foil);
                        break;

                    case ObjectScopeType.All:
                        elementFoils.Clear();
                        elementFoils.AddRange(parent.Document.GetSelectableFoils());
                        break;
                }

                switch (objectScope)
                {
                    case ObjectScopeType.Self:
                        objectFoils.Clear();
                        objectFoils.Add(parent.Foil);
                        break;

                    case ObjectScopeType.All:
                        objectFoils.Clear();
                        objectFoils.AddRange(parent.Document.GetSelectableFoils());
                        break;
                }
            }
            else
            {
                ReconstructReferences(parent.Document);
            }
        }

        /// <summary>
        /// Gets called when the child node has changed.
        /// </summary>
        /// <param name="eventArgs">The event argument sent by the sender.</param>
        internal void OnChildChangedEventHandler(BaseObjectEventArgs eventArgs)
        {
            UpdateFoilGuidLists();
        }

        /// <summary>
        /// Updates the guid lists of the linked foils.
        /// </summary>
        private void UpdateFoilGuidLists()
        {
            // Update element foil guids.
            if (elementFoilsGuids == null)
                elementFoilsGuids = new GuidCollList(elementFoils.Count);
            else
                elementFoilsGuids.Clear();

            // Null entries are skipped so that no empty GUID gets stored.
            foreach (BFoil foil in elementFoils)
            {
                if (foil != null)
                    elementFoilsGuids.Add(foil.ObjectGuid);
            }

            // Update object foil guids.
            if (objectFoilsGuids == null)
                objectFoilsGuids = new GuidCollList(objectFoils.Count);
            else
                objectFoilsGuids.Clear();

            foreach (BFoil foil in objectFoils)
            {
                if (foil != null)
                    objectFoilsGuids.Add(foil.ObjectGuid);
            }
        }

        /// <summary>
        /// Reconstructs referenced from guid maps for particular lists.
        /// </summary>
        /// <param name="document">Provides a pointer to the document.</param>
        private void ReconstructReferences(Document document)
        {
            // If document is null, we cannot do anything.
            if (document == null)
                return;

            // Reconstruct element foil references.
            if (elementFoilsGuids != null)
            {
                // GUIDs not found in the document, or not foils, are dropped, so a deleted foil
                // disappears from the list on reload.
                elementFoils.Clear();
                foreach (Guid guid in elementFoilsGuids)
                {
                    BFoil foil = document.FindBaseObjectByGuid(guid) as BFoil;
                    if (foil != null)
                        elementFoils.Add(foil);
                }
                // Tag is reset since Clear and refill must not leave the list without its scope.
                elementFoils.Tag = elementScope;
            }

            // Reconstruct object foil references.
            if (objectFoilsGuids != null)
            {
                objectFoils.Clear();
                foreach (Guid guid in objectFoilsGuids)
                {
                    BFoil foil = document.FindBaseObjectByGuid(guid) as BFoil;
                    if (foil != null)
                        objectFoils.Add(foil);
                }
                objectFoils.Tag = objectScope;
            }
        }

        #endregion /// Internal methods

        #region Fields

        /// <summary>
        /// Holds the line properties used to draw the contour lines.
        /// </summary>
        private readonly LineProperties lineProps;

        /// <summary>
        /// Holds whether this element has effect on elements.
        /// </summary>
        private bool elementSubtraction;

        /// <summary>
        /// Holds the scope of the affected elements.
        /// </summary>
        private ObjectScopeType elementScope;

        /// <summary>
        /// Holds the foils of the affected elements.
        /// </summary>
        private readonly BaseObjectCollList elementFoils;

        /// <summary>
        /// Holds the excluded element types.
        /// </summary>
        private readonly TypeList excludedElementTypes;

        /// <summary>
        /// Holds whether this element has effect on objects.
        /// </summary>
        private bool objectSubtraction;

        /// <summary>
        /// Holds the scope of the affected objects.
        /// </summary>
        private ObjectScopeType objectScope;

        /// <summary>
        /// Holds the foils of the affected objects.
        /// </summary>
        private readonly BaseObjectCollList objectFoils;

        /// <summary>
        /// Holds the excluded object types.
        /// </summary>
        private readonly TypeList excludedObjectTypes;

        /// <summary>
        /// Holds the guids of the element foils.
        /// </summary>
        private GuidCollList elementFoilsGuids;

        /// <summary>
        /// Holds the guids of the object foils.
        /// </summary>
        private GuidCollList objectFoilsGuids;

        /// <summary>
        /// Holds the object used for the preview.
        /// </summary>
        private BaseSolidSubtraction previewObject;

        #endregion /// Fields
    };
}
