using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CaltaRa.Materials;
using Torvolio.Preview;

namespace Torvolio.CaltaRa.Elements.Terrain
{
    /// <summary>
    /// Data object representing input data of terrain bed element.
    /// </summary>
    [Serializable, Torvolio.PrilaZo.Attributes.ClassVersion(12)]
    public class TerrainElementBedProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
    {
        #region Constructors
        /// <summary>
        /// Instantiate a terrain element bed with default data.
        /// </summary>
        public TerrainElementBedProperties()
            : this(false)
        {
            // The default outline is a closed 2 by 3 rectangle centred on the origin, corners
            // ordered clockwise in plan: (-1, 1.5), (1, 1.5), (1, -1.5), (-1, -1.5).
            poly.Points.Add(new Vector3(-1d, 1.5d, 0d));
            poly.Points.Add(new Vector3(1d, 1.5d, 0d));
            poly.Points.Add(new Vector3(1d, -1.5d, 0d));
            poly.Points.Add(new Vector3(-1d, -1.5d, 0d));
        }

        /// <summary>
        /// Instantiate a terrain element bed with default data.
        /// </summary>
        /// <param name="createDefaultMaterials">true, if a default material should be created, false otherwise.</param>
        public TerrainElementBedProperties(bool createDefaultMaterials)
            : base(typeof(TerrainElementBed), 0)
        {
            // Only the parameterless constructor fills this polygon; other callers start with an
            // empty outline and must set Poly themselves.
            poly = new Poly3();
            preview = null;
            previewObject = null;
            // Line and fill styles are copied from the shared defaults so that editing this
            // instance never alters the shared templates.
            lineProps = new LineProperties(LineProperties.Default);
            fillProps = new HatchFillProperties(HatchFillProperties.Empty);
            editInDialog = false;
            textureTransform = new Transform3D();
            // The same transform instance is added twice, so both list entries always refer to one
            // object and a change to either entry applies to both surfaces.
            textureTransformList.Add(textureTransform);
            textureTransformList.Add(textureTransform);
            // Defaults in model units: 0.01 above terrain and 0.04 excavation depth; the
            // deserialization constructor falls back to the same pair.
            height = 0.01d;
            heightBelowGround = 0.04d;
            if (createDefaultMaterials)
            {
                // Without this, the material list stays empty until ReadDefaults or
                // CreateDefaultMaterials fills it, and Material then returns AECMaterial.Default.
                CreateDefaultMaterials();
            }
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source">TerrainElementBedProperties instance to be copied.</param>
        public TerrainElementBedProperties(TerrainElementBedProperties source)
            : base((AECProperties)source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source", "Trying to initialize a 'TerrainElementBedProperties' object using a null reference.");
            }
            // The base constructor has already copied the shared data; CopyValuesTo then brings
            // over the bed-specific fields, and skips the base part again only if the objects are
            // identical.
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Initializes a new instance of the TerrainElementBedProperties class that is serializable.
        /// </summary>
        /// <param name="info">The SerializationInfo to populate data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        protected TerrainElementBedProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            poly = (Poly3)info.GetValue("Poly", typeof(Poly3));
            lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
            textureTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
            // Data version 11 and later stores the fill as HatchFillProperties; older data holds
            // plain FillProperties, which are wrapped in a hatch fill on load.
            if (DataVersion > 10)
            {
                fillProps = (HatchFillProperties)info.GetValue("FillProps", typeof(HatchFillProperties));
            }
            else
            {
                fillProps = new HatchFillProperties((FillProperties)info.GetValue("FillProps", typeof(FillProperties)));
            }
            // Rebuild the two-entry list around the loaded transform, keeping the same
            // shared-instance rule as the other constructors.
            textureTransformList.Add(textureTransform);
            textureTransformList.Add(textureTransform);
            // Heights were first stored in data version 12; older data, or a version-12 stream
            // without these entries, falls back to the 0.01 and 0.04 defaults.
            if (DataVersion > 11)
            {
                try
                {
                    height = info.GetDouble("Height");
                    heightBelowGround = info.GetDouble("HeightBelowGround");
                }
                catch
                {
                    height = .01d;
                    heightBelowGround = .04d;
                }
            }
            else
            {
                height = .01d;
                heightBelowGround = .04d;
            }
        }
        #endregion

        #region Methodes
        /// <summary>
        /// Copy values from the current instance to another TerrainElementBedProperties object.
        /// The objects must be of same type.
        /// </summary>
        /// <param name="destination">A TerrainElementBedProperties object the values should be copied to.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            // Copying onto itself would clear this instance's own texture list before refilling
            // it, so return early.
            if (destination == this)
            {
                return;
            }
            // A direct cast throws InvalidCastException for a wrong type before the null check
            // below is reached, so that check only guards against a null that has already been
            // rejected.
            TerrainElementBedProperties propertyData = (TerrainElementBedProperties)destination;
            if (propertyData == null)
            {
                throw new BaseArgumentException("Parameter has not type 'TerrainElementBedProperties'.", "destination");
            }
            base.CopyValuesTo(destination);
            // The outline is cloned so that destination and source never share one polygon.
            propertyData.poly = (Poly3)poly.Clone();
            // Existing nested style objects on the destination are overwritten in place, so
            // outside references to them stay valid; new ones are only created when the
            // destination has none.
            if (propertyData.lineProps == null)
            {
                propertyData.lineProps = new LineProperties(lineProps);
            }
            else
            {
                ((CyDialogData)lineProps).CopyValuesTo((CyDialogData)propertyData.lineProps);
            }
            if (propertyData.fillProps == null)
            {
                propertyData.fillProps = new HatchFillProperties(fillProps);
            }
            else
            {
                ((CyDialogData)fillProps).CopyValuesTo((CyDialogData)propertyData.fillProps);
            }
            propertyData.editInDialog = editInDialog;
            if (propertyData.textureTransform == null)
            {
                propertyData.textureTransform = new Transform3D(textureTransform);
            }
            else
            {
                textureTransform.CopyValuesTo(propertyData.textureTransform);
            }
            // The destination list is rebuilt so that both entries point at the destination's own
            // transform and never at the source's.
            propertyData.textureTransformList.Clear();
            propertyData.textureTransformList.Add(propertyData.textureTransform);
            propertyData.textureTransformList.Add(propertyData.textureTransform);            
            propertyData.height = height;
            propertyData.heightBelowGround = heightBelowGround;
            propertyData.ObjectName = ObjectName;
        }

        /// <summary>
        /// Add the dialog pages for manipulating the element bed properties.
        /// </summary>
        /// <param name="args">An instance of CyDialogPageArgs which should be filled with data.</param>
        /// <returns>Always true.</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(e);
            FireAddedDialogPages(e);
            return true;
        }

        /// <summary>
        /// Read default values for this object.
        /// </summary>
        /// <param name="eventArgs">DialogDefaultsEventArgs for getting configuration options.</param>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool r = true;
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category != null)
            {
                // read the transformation matrix for the texture
                CyConfigOption option = category.Options["TexTransform"];
                // A missing or empty saved texture matrix resets the texture placement to identity
                // instead of keeping the current value.
                if (option != null && option.Value != null)
                {
                    Matrix4 texMatrix = (Matrix4)option.Value;
                    textureTransform.Matrix = texMatrix;
                }
                else
                {
                    textureTransform.Matrix = Matrix4.identityMatrix;
                }
                lineProps.ReadDefaults(eventArgs);
                ((FillProperties)fillProps).ReadDefaults(eventArgs);

                // read user material for object
                AECMaterial defaultMat = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];
                // With no saved user material for this type, the database default for terrain beds
                // is used.
                if (defaultMat == null)
                {
                    defaultMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementBed"), false, true);
                }
                if (defaultMat != null)
                {
                    // The material is appended, so calling this on an instance that already holds
                    // materials leaves the earlier ones in place at index 0.
                    materials.Add(defaultMat);
                }
            }
            else
            {
                r = false;
            }
            // This runs even when the configuration category is missing, so the bed always ends up
            // with at least the default materials if the database can create them.
            if (materials.Count == 0)
            {
                CreateDefaultMaterials();
            }
            return r;
        }

        /// <summary>
        /// Write default values to configuration.
        /// </summary>
        /// <param name="eventArgs">DialogDefaultsEventArgs for getting configuration options.</param>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (null == category)
            {
                return false;
            }
            // The second argument lets the option be created when it does not exist yet.
            CyConfigOption option = category.Options["TexTransform", true];
            if (option != null)
            {
                option.Value = textureTransform.Matrix;
            }
            lineProps.WriteDefaults(eventArgs);
            ((FillProperties)fillProps).WriteDefaults(eventArgs);

            // save owner material as user material
            AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, 0, 0, materials[0] as AECMaterial));
            AECManager.UserMaterials.Write();
            // The result of this call is the return value, so a failed persist reports false even
            // though the user materials were already written.
            return category.Configuration.PersistChanges();
        }
        #endregion

        #region ICyDialogPreviewProvider
        private TorvolioPreview preview;
        private TerrainElementBed previewObject;
        /// <summary>
        /// Gets or sets the preview window object.
        /// </summary>
        public TorvolioPreview Preview3D
        {
            get
            {
                return preview;
            }
            set
            {
                preview = value;
            }
        }

        /// <summary>
        /// Gets the preview object.
        /// </summary>
        public object PreviewObject
        {
            get
            {
                return previewObject;
            }
        }
        #endregion

        #region Private data
        private const int CurrentDataVersion = 12;
        private LineProperties lineProps;
        private HatchFillProperties fillProps;
        private Poly3 poly;
        private bool editInDialog;
        private Transform3D textureTransform;
        private double height;
        private double heightBelowGround;
        /// <summary>
        /// Returns the Transformation list for the surface.
        /// </summary>
        private readonly Transform3DList textureTransformList = new Transform3DList(1);
        #endregion

        #region Preview handling

        /// <summary>
        /// Create a preview object allowing for previewing the element bed in the dialog.
        /// </summary>
        public void CreatePreviewObject()
        {
            if (preview != null)
            {
                if (previewObject == null)
                {
                    // The preview element is built from this properties instance once and reused
                    // on later calls.
                    previewObject = new TerrainElementBed(this);
                }
                preview.Scene.ClearScene();
                preview.Scene.AddObject(previewObject.CreateVisualizationObject());
                preview.ShowAll();
            }
        }

        /// <summary>
        /// Update the preview of element bed while changing the properties in the dialog.
        /// </summary>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            if (preview != null)
            {
                // create visualization object only on demand
                if (previewObject == null)
                {
                    // On the first change the new element already reflects the current data, so
                    // applying the data again is only needed for an existing element.
                    previewObject = new TerrainElementBed(this);
                }
                else
                {
                    ((BaseObject)previewObject).ApplyDataToObject(this, eventArgs);
                }

                // The scene is redrawn only for data changes; other reasons update the preview
                // element without refreshing the window.
                if (eventArgs.Reason == DialogChangeReason.Data)
                {
                    preview.Scene.ClearScene();
                    preview.Scene.AddObject(previewObject.GetVisualizationObject());
                    preview.ShowAll();
                    ((Control)preview).Refresh();
                }
            }
        }
        #endregion

        #region Serializable Members

        /// <summary>
        /// Clone the element bed properties.
        /// </summary>
        /// <returns>A copy of element bed properties as new heap-based element bed properties.</returns>
        public override object Clone()
        {
            return new TerrainElementBedProperties(this);
        }

        /// <summary>
        /// Populates a SerializationInfo with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The SerializationInfo to populate data.</param>
        /// <param name="context">The destination (see StreamingContext) for this serialization.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Always write the current version so that the deserialization constructor reads the
            // height entries and the hatch fill format.
            base.DataVersion = CurrentDataVersion;
            base.GetObjectData(info, context);
            info.AddValue("Poly", poly);
            info.AddValue("LineProps", lineProps);
            info.AddValue("FillProps", fillProps);
            info.AddValue("TexTransform", textureTransform);
            info.AddValue("Height", height);
            info.AddValue("HeightBelowGround", heightBelowGround);
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the polygon defining the terrain element.
        /// </summary>
        public Poly3 Poly
        {
            get
            {
                return poly;
            }
            set
            {
                poly = value;
            }
        }

        /// <summary>
        /// Gets the line properties.
        /// </summary>
        [Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strLineProps", Torvolio.PrilaZo.Attributes.AssignablePropertyType.CommonLevel2)]
        public LineProperties LineProps
        {
            get
            {
                return lineProps;
            }
        }

        /// <summary>
        /// Gets the fill properties.
        /// </summary>
        [Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strFilling", Torvolio.PrilaZo.Attributes.AssignablePropertyType.CommonLevel2)]
        public HatchFillProperties FillProps
        {
            get
            {
                return fillProps;
            }
        }

        /// <summary>
        /// Gets or sets whether to edit a newly inserted bed via a dialog.
        /// </summary>
        public bool EditInDialog
        {
            get
            {
                return editInDialog;
            }
            set
            {
                editInDialog = value;
            }
        }

        /// <summary>
        /// Gets or sets the excavation depth.
        /// </summary>
        [Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strExcavationDepth", Torvolio.PrilaZo.Attributes.AssignablePropertyType.InitOnly)]
        public double HeightBelowGround
        {
            get
            {
                return heightBelowGround;
            }
            set
            {
                heightBelowGround = value;
            }
        }

        /// <summary>
        /// Gets or sets the height of the element above terrain level.
        /// </summary>
        [Torvolio.PrilaZo.Attributes.AssignableProperty(typeof(ResourceHelper), "strHeightAboveTerrain", Torvolio.PrilaZo.Attributes.AssignablePropertyType.InitOnly)]
        public double Height
        {
            get
            {
                return height;
            }
            set
            {
                height = value;
            }
        }
        #endregion

        /// <summary>
        /// Gets the texture transformation.
        /// </summary>
        public Transform3D TextureTransform
        {
            get
            {
                // Both list entries are the same instance, so the last entry is also the one
                // created or loaded with this instance.
                return textureTransformList[textureTransformList.Count - 1];
            }
        }

        /// <summary>
        /// Gets the texture transformation.
        /// </summary>
        public override Transform3DList TextureTransformList
        {
            get
            {
                return textureTransformList;
            }
        }

        /// <summary>
        /// Gets the assigned material.
        /// </summary>
        public IAECMaterial Material
        {
            get
            {
                // Falls back to the shared default material when none is assigned, so callers
                // never receive null here.
                if (Materials.Count > 0)
                {
                    return Materials[0];
                }
                return AECMaterial.Default;
            }
        }

        /// <summary>
        /// This method creates default materials for all materials used in element.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            // Visualization materials are released before clearing so that the replaced materials
            // do not keep their visual resources.
            if (materials.Count > 0)
            {
                materials.DisposeVisuMaterials();
                materials.Clear();
            }
            // Two materials of the same default kind are created, one for each texture transform
            // entry; an entry is skipped when the database returns null.
            AECMaterial material = AECManager.MaterialDatabase.CreateMaterial(
                AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementBed"), false, true);
            if (material != null)
            {
                materials.Add(material);
            }
            material = AECManager.MaterialDatabase.CreateMaterial(
                AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatTerrainElementBed"), false, true);
            if (material != null)
            {
                materials.Add(material);
            }
        }
    }
}
