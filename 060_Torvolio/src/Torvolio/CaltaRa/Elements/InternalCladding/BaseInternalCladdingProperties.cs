/*
 * Holds the editable parameters of an internal cladding (a thickness, one texture transform and
 * its materials) together with the dialog page that edits them. The properties object adds that
 * page to the dialog, reads and writes dialog defaults through a configuration category and the
 * user material store, serializes its own two values, and builds a preview copy of its parent
 * cladding. Its Thickness property reads from and pushes to the parent cladding's layout when
 * there is one, so the stored field is only the fallback. On init the page fills its selectors,
 * searches the dialog for a page whose data is a BaseLayoutProperties, and hooks the properties'
 * OnThicknessChanged to that layout's ThicknessChanged event. UpdateDialogData moves values
 * between the width editor and the properties, guarded by updatingDialogData so control events
 * raised during the transfer do not re-enter it.
 */
namespace Torvolio.CaltaRa.Elements.InternalCladding
{
    using System;
    using System.Drawing;
    using System.Resources;
    using System.Runtime.Serialization;
    using System.Windows.Forms;
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Layer;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Graphics3D;
    using Torvolio.CyCore.Serialization;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyGUI.Controls;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CySolid.Collections;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Configuration;
    using Torvolio.PrilaZo.Globalization;
    using Torvolio.PrilaZo.Serialization;
    using Torvolio.CyVisu.Collections;
    using Torvolio.CyVisu.Public;
    using Torvolio.Preview;
    using Infragistics.Win.Misc;
    using ResourceHelper = Torvolio.CaltaRa.ResourceHelper;

    #region class BaseInternalCladdingProperties

    /// <summary>
    /// Stores the parameters of an internal cladding which are edited in the dialog.
    /// </summary>
    [Serializable]
    public class BaseInternalCladdingProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
    {
        #region - Fields -

        /// <summary>
        /// Fallback thickness, returned by Thickness only when the parent cladding has no layout;
        /// the creating constructor sets it to 0.04.
        /// </summary>
        double m_Thickness;
        /// <summary>
        /// The single texture transform. It is readonly and is also element 0 of
        /// m_TexTransformList, so edits made through the list, the page's selector or ReadDefaults
        /// all land in this instance, and this instance is what gets serialized.
        /// </summary>
        readonly Transform3D m_TexTransform;
        TorvolioPreview m_Preview3D;
        BaseInternalCladding m_PreviewObject;
        /// <summary>
        /// Sized for one entry; every constructor adds m_TexTransform as its only item, and all
        /// callers index it with [0].
        /// </summary>
        readonly Transform3DList m_TexTransformList = new Transform3DList(1);

        #endregion	// Fields

        #region - Construction -

        /// <summary>
        /// Creates properties for a new element with the default thickness and a fresh
        /// identity-style transform.
        /// </summary>
        public BaseInternalCladdingProperties(bool createDefaultMaterials) :
            base(typeof(BaseInternalCladding), 0)
        {
            // Default thickness, used until defaults, a copy or the parent layout supply another
            // value.
            m_Thickness = 0.04;
            m_TexTransform = new Transform3D();

            // Initialize texture transform list
            m_TexTransformList.Add(m_TexTransform);

            // With false the material list stays empty; ReadDefaults later adds one material if it
            // is still empty at that point.
            if(createDefaultMaterials) {
                CreateDefaultMaterials();
            }
        }

        /// <summary>
        /// Copy constructor: the base call copies the AEC part, then the transform and thickness
        /// are copied into new storage owned by this instance.
        /// </summary>
        public BaseInternalCladdingProperties(BaseInternalCladdingProperties source)
            : base(source as AECProperties)
        {
            // Rejects a null source with BaseArgumentNullException.
            if(source == null) {
                throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseInternalCladdingProperties' object using a null reference.");
            }
            // Copy values of this class
            m_TexTransform = new Transform3D(source.m_TexTransform);

            // Runs in the source's context and writes into this object: it sets the thickness and
            // copies the source transform's values into this object's m_TexTransform.
            source.CopyValuesToImpl(this);

            // Initialize texture transform list
            m_TexTransformList.Add(m_TexTransform);
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        protected BaseInternalCladdingProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Custom deserialization for all new members of derived classes.
            m_Thickness = (double)info.GetValue("Thickness", typeof(double));
            // Keys "Thickness" and "TexTransform" must match those written by GetObjectData, or
            // deserialization of saved data fails.
            m_TexTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
            // Initialize texture transform list
            m_TexTransformList.Add(m_TexTransform);
        }

        #endregion	// Construction + Beseitigung

        #region - ICyDialogData Members -

        /// <summary>
        /// Copy all parameters of this instance to the destination object (DEEP COPY).
        /// </summary>
        /// <param name="destination">The destination where to copy to.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // Parameter validation
            if(destination == null) {
                // A null destination is an argument error; a destination of another type fails at
                // the cast that follows.
                throw new BaseArgumentNullException("destination");
            }
            // Copying onto itself is skipped, since there would be nothing to change.
            if(destination == this) {
                return;
            }

            // Convert to the actual type
            BaseInternalCladdingProperties destProps = (BaseInternalCladdingProperties)destination;
            if(destProps == null) {
                throw new BaseArgumentException("Parameter has not type 'BaseInternalCladdingProperties'.", "destination");
            }

            // Copy AEC properties
            base.CopyValuesTo(destination);

            // Copy values of this class
            CopyValuesToImpl(destProps);
        }

        #endregion - ICyDialogData Members -

        #region - ICyDialogPageProvider Members -

        /// <summary>
        /// Creates one page bound to this object, gives it tree and list icons, and attaches it
        /// under the parent page node when one is given, otherwise at the top level of the
        /// container. Always reports success.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            InternalCladdingPropertiesPage page = new InternalCladdingPropertiesPage();

            // The page reads and writes through its Data reference, which it casts back to
            // BaseInternalCladdingProperties.
            page.SetDataReference(this);

            page.TreeImage = ResourceHelper.LoadBitmap("imgInternalCladding16");
            page.ListImage = ResourceHelper.LoadBitmap("imgInternalCladding32");

            // A null ParentPageNode means the page becomes a top-level node of the dialog.
            if(args.ParentPageNode != null) {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else {
                args.PageContainer.PageNodes.Add(page);
            }

            return true;
        }

        #endregion	// ICyDialogPageProvider Members

        #region - ICyDialogDefaultsProvider Members -

        /// <summary>
        /// Loads stored defaults from the category if it exists. A missing thickness option keeps
        /// the current value, but a missing transform option resets the transform to identity. The
        /// material step runs whether or not there is a category; the return value only tells
        /// whether a category was present.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            CyConfigOption option;

            if(category != null) {
                // Read category values
                option = category.Options["Thickness"];

                if((option != null) && (option.Value != null)) {
                    // The stored value is cast straight to double, matching what WriteDefaults
                    // stores.
                    m_Thickness = (double)option.Value;
                }

                option = category.Options["TextureTransform"];

                if((option != null) && (option.Value != null)) {
                    Matrix4 texTransformMatrix = (Matrix4)option.Value;

                    // Writes through list element 0, i.e. into m_TexTransform itself.
                    m_TexTransformList[0].Matrix = texTransformMatrix;
                }
                else {
                    // No stored matrix resets the texture transform to identity.
                    m_TexTransformList[0].Matrix = Matrix4.identityMatrix;
                }
            }

            // Create list with 1 material if material list is empty
            if(materials.Count == 0) {
                // Looks up a user material under the key (UniqueTypeDescription, 0, 0), the same
                // key WriteDefaults stores the current material under.
                AECMaterial defaultMat = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];

                if(defaultMat == null) {
                    // Without a stored user material, the material database's default
                    // internal-cladding material is created instead.
                    defaultMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatInternalCladding"), false, true);
                }

                materials.Add(defaultMat);
            }

            // True only when a configuration category was supplied.
            return (category != null);
        }

        /// <summary>
        /// Stores thickness and texture matrix into the category, records the current Material in
        /// the user material store and writes that store, then returns the result of persisting the
        /// configuration. Returns false without doing anything when there is no category.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;

            if(category == null) {
                return false;
            }

            // Write category values
            CyConfigOption option;

            // Options are requested with the extra true argument here, unlike the plain lookup in
            // ReadDefaults.
            option = category.Options["Thickness", true];

            if(option != null) {
                option.Value = m_Thickness;
            }

            option = category.Options["TextureTransform", true];

            if(option != null) {
                option.Value = (m_TexTransformList[0] as Transform3D).Matrix;
            }

            // Material yields the first material or AECMaterial.Default, so a value is always
            // passed even when the list is empty.
            AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, 0, 0, Material as AECMaterial));
            AECManager.UserMaterials.Write();

            return category.Configuration.PersistChanges();
        }

        #endregion	// ICyDialogDefaultsProvider Members

        #region - ICloneable Members -

        /// <summary>
        /// Goes through the copy constructor, so the clone gets its own transform instance.
        /// </summary>
        public override object Clone()
        {
            return new BaseInternalCladdingProperties(this);
        }

        #endregion	// ICloneable Members

        #region - ISerializable Members -

        /// <summary>
        /// Writes the base values, then the two values of this class under the keys the
        /// deserialization constructor reads.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Serialize the base objects' values
            base.GetObjectData(info, context);

            // Custom part for members of derived classes
            info.AddValue("Thickness", m_Thickness);
            info.AddValue("TexTransform", m_TexTransform);
        }

        #endregion - EndOfClass: ISerializable MEMBERS -

        #region - ICyDialogPreviewProvider Members -

        /// <summary>
        /// Set by the dialog; while it is null both preview methods do nothing.
        /// </summary>
        public TorvolioPreview Preview3D
        {
            get {
                return m_Preview3D;
            }
            set {
                m_Preview3D = value;
            }
        }

        /// <summary>
        /// Null until a preview was built from a parent cladding.
        /// </summary>
        public object PreviewObject
        {
            get {
                return m_PreviewObject;
            }
        }

        /// <summary>
        /// Creates a 3D object for the preview.
        /// </summary>
        public void CreatePreviewObject()
        {
            // Update the preview.
            if(m_Preview3D != null) {
                // get parent cladding
                BaseInternalCladding parentCladdingWall = null;

                // A preview can only be built when the Parent is a BaseInternalCladding; otherwise
                // the scene is just cleared.
                if(base.Parent != null && base.Parent is BaseInternalCladding) {
                    parentCladdingWall = this.Parent as BaseInternalCladding;
                }
                // Create cloned cladding for preview
                if(m_PreviewObject == null && parentCladdingWall != null) {
                    // Built only once; later calls reuse the same preview object.
                    m_PreviewObject = new BaseInternalCladding(parentCladdingWall);
                    // Geometry is constructed, then the generated solids are replaced by the list
                    // returned from the parent's Solids.Clone(), so the preview shows the parent's
                    // current solids rather than freshly built ones.
                    m_PreviewObject.ConstructSolidGeometry();

                    // remove solids of cloned cladding
                    m_PreviewObject.Solids.Clear();

                    // clone solids of the parent cladding and assign them to the cloned cladding.
                    m_PreviewObject.Solids.AddRange((SolidCollList)parentCladdingWall.Solids.Clone());
                }

                // The scene is emptied on every call so that only the current preview object is
                // shown.
                m_Preview3D.Scene.ClearScene();

                if(m_PreviewObject != null) {
                    ISceneNode previewObject = m_PreviewObject.GetVisualizationObject();

                    m_Preview3D.Scene.AddObject(previewObject);
                }
                // Create ends with ShowAll, whereas UpdatePreviewObject ends with Refresh.
                m_Preview3D.ShowAll();
            }
        }

        /// <summary>
        /// Updates the 3D object for the preview.
        /// </summary>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            // Update the preview.
            if(m_Preview3D != null) {
                // get parent cladding
                BaseInternalCladding parentCladdingwall = null;

                if(base.Parent != null && base.Parent is BaseInternalCladding) {
                    parentCladdingwall = this.Parent as BaseInternalCladding;
                }

                // On the first call the preview is only created from the parent, without
                // ConstructSolidGeometry or applying the dialog data; later calls apply this
                // object's data to the existing preview through ApplyDataToObject.
                if(m_PreviewObject == null) {
                    if(parentCladdingwall != null) {
                        m_PreviewObject = new BaseInternalCladding(parentCladdingwall);
                        m_PreviewObject.Solids.Clear();
                        m_PreviewObject.Solids.AddRange((SolidCollList)parentCladdingwall.Solids.Clone());
                    }
                }
                else {
                    m_PreviewObject.ApplyDataToObject(this, eventArgs);
                }

                m_Preview3D.Scene.ClearScene();

                if(m_PreviewObject != null) {
                    m_Preview3D.Scene.AddObject(m_PreviewObject.GetVisualizationObject());
                }

                m_Preview3D.Refresh();
            }
        }

        #endregion	// ICyDialogPreviewProvider Members

        #region - BaseInternalCladdingProperties Members -
        /// <summary>
        /// Creates the default collection of AECMaterials.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            // Any existing materials have their visualization materials disposed before the list
            // is cleared.
            if(materials.Count > 0) {
                materials.DisposeVisuMaterials();
                materials.Clear();
            }

            // If the database returns null, the list ends up empty and Material falls back to
            // AECMaterial.Default.
            AECMaterial newMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatInternalCladding"), false, true);

            if(newMaterial != null) {
                materials.Add(newMaterial);
            }
        }

        // Auf Änderungsereignisse des LayoutPage
        public void OnThicknessChanged(ThicknessChangedEventArgs e)
        {
            // Goes through the Thickness setter, which also calls AdjustLayout on the parent
            // cladding's layout when there is one, then asks the dialog to redisplay.
            Thickness = e.Thickness;

            // Dialog aktualisieren
            FireUpdateDialog(null);
        }

        /// <summary>
        /// With a parent cladding that has a Layout, the getter returns the layout's thickness and
        /// ignores m_Thickness; for example a stored 0.04 with a layout thickness of 0.06 reads as
        /// 0.06. The setter forwards the value to Layout.AdjustLayout and always stores it in the
        /// field too.
        /// </summary>
        public double Thickness
        {
            get {
                // 31)16.08.2012: Update thickness based on parent layout if exist.
                BaseInternalCladding parentCladdingwall= this.Parent as BaseInternalCladding;

                if(parentCladdingwall != null && parentCladdingwall.Layout != null) {
                    return parentCladdingwall.Layout.Thickness;
                }
                else {
                    return m_Thickness;
                }
            }
            set {
                // 31)16.08.2012: pass Thicknesschange also to parent layout.
                BaseInternalCladding parentCladdingwall = this.Parent as BaseInternalCladding;

                if(parentCladdingwall != null && parentCladdingwall.Layout != null) {
                    parentCladdingwall.Layout.AdjustLayout(value);
                }

                m_Thickness = value;
            }
        }

        /// <summary>
        /// Returns the shared list, so callers edit m_TexTransform directly.
        /// </summary>
        public override Transform3DList TextureTransformList
        {
            get {
                return m_TexTransformList;
            }
        }

        /// <summary>
        /// The first material, or AECMaterial.Default when the list is empty.
        /// </summary>
        public IAECMaterial Material
        {
            get {
                if(this.Materials.Count> 0)
                    return Materials[0];
                return AECMaterial.Default;
            }
        }
        #endregion	// BaseInternalCladdingProperties Members

        #region - Implementation -

        /// <summary>
        /// Copies values into the destination's existing transform instead of replacing it, so the
        /// destination's readonly field and its list entry keep pointing at the same object.
        /// </summary>
        void CopyValuesToImpl(BaseInternalCladdingProperties destination)
        {
            destination.m_Thickness = m_Thickness;
            
            m_TexTransform.CopyValuesTo(destination.m_TexTransform);
        }

        #endregion	// Implementation
    }   // class BaseInternalCladdingProperties

    #endregion	// class BaseInternalCladdingProperties

    #region class InternalCladdingPropertiesPage

    /// <summary>
    /// Create Dialogpage to edit the internal cladding properties.
    /// </summary>
    public class InternalCladdingPropertiesPage : CyUserDialogPage
    {
        #region - Construction -

        /// <summary>
        /// Builds all controls and wires their events.
        /// </summary>
        public InternalCladdingPropertiesPage() : this(false)
        {
        }

        /// <summary>
        /// With preInitialize no controls are created; only the page size and text are read from
        /// the resources into preInitSize and preInitText. Otherwise the page is fully built.
        /// </summary>
        public InternalCladdingPropertiesPage(bool preInitialize)
        {
            if(preInitialize) {
                // Set the preinitialized property
                preInitialized = true;

                // Retain original size and text of the dialog page since it will be reset by 
                // InitializeComponent.
                ResourceManager resources = new ResourceManager(typeof(InternalCladdingPropertiesPage));

                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
            }
            else {
                InitializePage();
            }
        }

        /// <summary>
        /// After the base disposal, the properties' handler is detached from the layout's
        /// ThicknessChanged event, so the layout stops calling OnThicknessChanged on a closed
        /// dialog's data.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if(disposing) {
                if(components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);

            BaseInternalCladdingProperties claddingProp = Data as BaseInternalCladdingProperties;

            if((m_cladHelper != null) && (claddingProp != null)) {
                m_cladHelper.ThicknessChanged -= new ThicknessChangedFunc(claddingProp.OnThicknessChanged);
            }
        }
        #endregion	// Construction + Beseitigung

        #region - BaseDialogPage Members -

        /// <summary>
        /// Fills the material selector with updatingDialogData set, so that selection events raised
        /// meanwhile make UpdateDialogData return at once instead of writing back. Then it finds
        /// the layout page data and subscribes to its thickness changes before calling the base.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            BaseInternalCladdingProperties claddingwallProps = Data as BaseInternalCladdingProperties;

            // Load AECMaterialSelection
            if(claddingwallProps != null && claddingwallProps.Materials.Count > 0) {
                updatingDialogData = true;

                aecMaterialSelector.InitializeSelection(claddingwallProps.Materials, 0);

                updatingDialogData = false;
            }

            if(claddingwallProps != null) {
                // The selector receives the same Transform3D instance the properties hold, so
                // edits in the selector change that instance.
                this.textureTransformSelector.TextureTransform = claddingwallProps.TextureTransformList[0];
            }

            // Done here rather than in the constructor because the search needs PageNode and its
            // container to exist.
            m_cladHelper = findCladHelper();

            if(m_cladHelper != null && claddingwallProps != null) {
                m_cladHelper.ThicknessChanged += new ThicknessChangedFunc(claddingwallProps.OnThicknessChanged);
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// With false the width editor is loaded from the data; with true the editor and selector
        /// values are applied to the data. updatingDialogData is set for the duration so
        /// nedWidth.ValueChanged does not trigger another pass.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if(updatingDialogData) {
                return UpdateDialogDataResult.NoException;
            }

            BaseInternalCladdingProperties claddingProp = Data as BaseInternalCladdingProperties;

            if(claddingProp == null) {
                return UpdateDialogDataResult.Failed;
            }

            updatingDialogData = true;

            UpdateDialogDataResult result;

            if(!updateDialogData) {
                if(m_cladHelper != null) {
                    // The layout's own thickness takes precedence over the properties' value when
                    // a layout page was found.
                    nedWidth.Value = m_cladHelper.Thickness;
                }
                else {
                    nedWidth.Value = claddingProp.Thickness;
                }

                result = UpdateDialogDataResult.DialogUpdated;
            }
            else {
                // Setting Thickness can already adjust the parent cladding's layout; the layout
                // found on the dialog is then adjusted separately below.
                claddingProp.Thickness = nedWidth.Value;
                // Copies values from the selector into the list's existing transform instead of
                // replacing it.
                claddingProp.TextureTransformList[0].CopyValuesFrom(textureTransformSelector.TextureTransform);

                if(m_cladHelper != null) {
                    m_cladHelper.AdjustLayout(claddingProp.Thickness);
                }

                result = UpdateDialogDataResult.DataApplied;
            }

            updatingDialogData = false;

            return result;
        }

        #endregion	// BaseDialogPage Members

        #region - Implementation -
        /// <summary>
        /// Texture and material changes go through OnVisualSubParamChanged, width changes through
        /// onThicknessValueChanged.
        /// </summary>
        void InitializePage()
        {
            InitializeComponent();

            textureTransformSelector.TextureTransformed += new EventHandler(OnVisualSubParamChanged);
            aecMaterialSelector.MaterialChanged += new EventHandler(OnVisualSubParamChanged);
            nedWidth.ValueChanged += new EventHandler(onThicknessValueChanged);
        }

        /// <summary>
        /// Each control's resource key must exist in the page's resource file; several keys differ
        /// from the field names (grpMaterial, lblLineProperties, grpDimensions, edtWidth), so
        /// renaming a field must not rename its key.
        /// </summary>
        void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InternalCladdingPropertiesPage));

            this.grbMaterial = new Infragistics.Win.Misc.UltraGroupBox();
            this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
            this.lblMaterial = new System.Windows.Forms.Label();
            this.grbDimensions = new Infragistics.Win.Misc.UltraGroupBox();
            this.nedWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWidth = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.grbMaterial)).BeginInit();
            this.grbMaterial.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbDimensions)).BeginInit();
            this.grbDimensions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nedWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpMaterial
            // 
            this.grbMaterial.Controls.Add(this.textureTransformSelector);
            this.grbMaterial.Controls.Add(this.aecMaterialSelector);
            this.grbMaterial.Controls.Add(this.lblMaterial);
            resources.ApplyResources(this.grbMaterial, "grpMaterial");
            this.grbMaterial.Name = "grpMaterial";
            // 
            // textureTransformSelector
            // 
            resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
            this.textureTransformSelector.Name = "textureTransformSelector";
            this.textureTransformSelector.TextureTransform = null;
            // 
            // aecMaterialSelector
            // 
            resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
            this.aecMaterialSelector.Name = "aecMaterialSelector";
            // 
            // lblLineProperties
            // 
            resources.ApplyResources(this.lblMaterial, "lblLineProperties");
            this.lblMaterial.Name = "lblLineProperties";
            // 
            // grpDimensions
            // 
            this.grbDimensions.Controls.Add(this.nedWidth);
            this.grbDimensions.Controls.Add(this.lblWidth);
            resources.ApplyResources(this.grbDimensions, "grpDimensions");
            this.grbDimensions.Name = "grpDimensions";
            // 
            // edtWidth
            // 
            this.nedWidth.BackColor = System.Drawing.Color.Transparent;
            this.nedWidth.LabelWidth = 24;
            resources.ApplyResources(this.nedWidth, "edtWidth");
            this.nedWidth.Name = "edtWidth";
            this.nedWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.NonNegative;
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // InternalCladdingPropertiesPage
            // 
            this.Controls.Add(this.grbDimensions);
            this.Controls.Add(this.grbMaterial);
            this.Name = "InternalCladdingPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grbMaterial)).EndInit();
            this.grbMaterial.ResumeLayout(false);
            this.grbMaterial.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbDimensions)).EndInit();
            this.grbDimensions.ResumeLayout(false);
            this.grbDimensions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nedWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion Implementation
        // Locate the page whose data object holds the layout
        BaseLayoutProperties findCladHelper()
        {
            // Scans the container's top-level page nodes, skipping this page, and looks at each
            // node's data object and then at its direct children. Returns the first
            // BaseLayoutProperties found, or null; deeper levels are not searched.
            BaseLayoutProperties layout = null;

            foreach(CyPageNode pageNode in this.PageNode.DialogPageContainer.PageNodes) {
                // Only this page's node is skipped; its child pages are not examined.
                if(pageNode.DialogPage == this)
                    continue;

                // Check if parent page is the edit page
                layout = pageNode.DataObject as BaseLayoutProperties;

                if(layout != null)
                    break;

                // Checks one level of child pages when the node itself holds no layout.
                foreach(CyPageNode childPageNode in pageNode.PageNodes) {
                    layout = childPageNode.DataObject as BaseLayoutProperties;

                    if(layout != null)
                        break;
                }

                if(layout != null)
                    break;
            }

            return layout;
        }

        /// <summary>
        /// The dialog's layout is adjusted at once with the typed width, then the change is passed
        /// on to the connected objects.
        /// </summary>
        void onThicknessValueChanged(object sender, System.EventArgs e)
        {
            if(m_cladHelper != null) {
                m_cladHelper.AdjustLayout(nedWidth.Value);
            }

            // Causes the transmission of the change of a parameter to all connected objects
            OnDialogPageChanged(sender, e);
        }

        #region Controls

        UltraGroupBox                   grbDimensions;
        UltraGroupBox                   grbMaterial;

        Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
        AECMaterialSelector             aecMaterialSelector;
        /// <summary>
        /// Thickness editor, restricted to non-negative values.
        /// </summary>
        NumericEditor                   nedWidth;
        Label                           lblMaterial;
        Label                           lblWidth;

        #endregion	// Steuerelemente

        /// <summary>
        /// Layout properties found on another page of the dialog; null when the dialog has none, in
        /// which case the width is shown from the properties' own Thickness.
        /// </summary>
        BaseLayoutProperties m_cladHelper;

        // Variablen des Designers
        private System.ComponentModel.Container components = null;
    } // InternalCladdingPropertiesPage

    #endregion	// class InternalCladdingPropertiesPage
}   // namespace Torvolio.CyAEC.Elements.InternalCladding
