/*
 * Holds the editable settings of a foundation element (level, thickness, foundation type, contour
 * line style, texture transform, fill flag, two texture vectors and a conus flag) and moves them
 * between dialogs, saved defaults, clones and serialized data. The copy constructor, Clone and
 * CopyValuesTo all lead into the private CopyValues, which writes into the destination's own
 * line-properties and transform objects. ReadDefaults and WriteDefaults exchange values with a
 * config category and with the user material bank, and fall back to a database default material
 * when the list is empty. The preview methods keep one BaseFoundation built from these settings
 * and redraw it in a 3D preview that must be assigned first.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyGUI.Resources;
using Torvolio.Preview;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Elements.Foundation
{
    [Serializable]
    [ClassVersion(10)]
    public class BaseFoundationProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
    {
        /// <summary>
        /// Starts at 0.0 in the type constructor and falls back to 0.0 in ReadDefaults when the
        /// config has no value.
        /// </summary>
        private double level;
        private double thickness;
        /// <summary>
        /// Decides the default thickness (BasePlate 0.4, other types 0.8) and the name GetTypeName
        /// returns; InitType changes it together with the thickness.
        /// </summary>
        private FoundationType foundationType;
        /// <summary>
        /// Replaced only in constructors; copies and ReadDefaults write into the existing instance.
        /// </summary>
        private readonly LineProperties linePropertiesBPoly;
        /// <summary>
        /// 3D preview host supplied through Preview3D; both preview methods do nothing while it is
        /// null.
        /// </summary>
        private TorvolioPreview preview3D;
        /// <summary>
        /// BaseFoundation built lazily by the preview methods from the parent's contour and this
        /// object's dialog data, then kept for later updates.
        /// </summary>
        private BaseFoundation preview;
        /// <summary>
        /// Registered in visuMatList by every constructor; CopyValues and ReadDefaults change its
        /// contents in place, so that registration stays valid.
        /// </summary>
        private readonly Transform3D texTransform;
        private bool useMaterialFillProps;
        /// <summary>
        /// Either null or a two-element array; serialized as texMat0 and texMat1 and rebuilt only
        /// when both come back non-null.
        /// </summary>
        private Vector3[] texMat;
        /// <summary>
        /// Set only through InitType, CopyValues and deserialization, since IsConus has no setter.
        /// </summary>
        private bool isConus;
        /// <summary>
        /// Matches the ClassVersion attribute and the DataVersion value written in the constructor
        /// and in GetObjectData.
        /// </summary>
        private const int CURRENT_VERSION = 10;
        private const double DEFAULT_THICKNESS = 0.8;
        private const double BASEPLATE_THICKNESS = 0.4;
        private const double FOUNDATION_THICKNESS = 0.8;
        /// <summary>
        /// Exposed through TextureTransformList and holds the texture transform added by the
        /// constructors.
        /// </summary>
        private readonly Transform3DList visuMatList = new Transform3DList(1);

        /// <summary>
        /// Builds a fresh instance for a type; the type is also passed to the base as its subtype
        /// number, and default materials are created only on request.
        /// </summary>
        public BaseFoundationProperties(FoundationType type, bool createDefaultMaterials)
                    : base(typeof(BaseFoundation), (int)type)
        {
            DataVersion = 10;
            this.foundationType = type;
            this.level = 0.0;
            this.thickness = type == FoundationType.BasePlate ? 0.4 : 0.8; // BasePlate:400mm, Other:800mm
            this.linePropertiesBPoly = new LineProperties(LineProperties.Default);
            this.linePropertiesBPoly.PenStyle = PenStyle.Dotted;
            // visuals
            this.texTransform = new Transform3D();
            this.visuMatList.Add(this.texTransform);
            this.useMaterialFillProps = false;

            if (createDefaultMaterials)
                this.CreateDefaultMaterials();
        }

        /// <summary>
        /// Copy constructor used by Clone: the reference-type fields get new empty objects first,
        /// so CopyValues fills them from source instead of sharing source's instances.
        /// </summary>
        public BaseFoundationProperties(BaseFoundationProperties source) : base(source)
        {
            if (source == null) throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseFoundationProperties' object using a null reference.");
            this.linePropertiesBPoly = new LineProperties();
            this.texTransform = new Transform3D();
            this.visuMatList.Add(this.texTransform);
            source.CopyValues(this);
        }

        /// <summary>
        /// Reads the fields in a fixed order inside one try block. The first missing key throws,
        /// the catch swallows it, and every field after it keeps its default. For example, data
        /// without texMat0 leaves texMat null and isConus false.
        /// </summary>
        protected BaseFoundationProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
            try
            {
                level = (double)info.GetValue("Level", typeof(double));
                thickness = (double)info.GetValue("Thickness", typeof(double));
                foundationType = (FoundationType)info.GetInt32("FoundationType");
                // line properties
                linePropertiesBPoly = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
                // visuals
                texTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
                this.visuMatList.Add(this.texTransform);
                useMaterialFillProps = info.GetBoolean("UseMaterialFillProps");

                // texture materialobject
                Vector3 texMat0 = (Vector3)info.GetValue("texMat0", typeof(Vector3));
                Vector3 texMat1 = (Vector3)info.GetValue("texMat1", typeof(Vector3));
                // GetObjectData writes null for both vectors when texMat is null, so such data
                // round-trips to a null array.
                if ((texMat0 != null) && (texMat1 != null))
                    this.texMat = new Vector3[] { texMat0, texMat1 };

                this.isConus = info.GetBoolean("isConus");
            }
            catch
            {
                // OK; for upwards compatiblity
            }

            // The line properties and texture transform are still null when the catch skipped
            // them. These fallbacks give the same dotted default line as the type constructor and
            // a new transform registered in visuMatList.
            if (linePropertiesBPoly == null)
            {
                linePropertiesBPoly = new LineProperties(LineProperties.Default);
                linePropertiesBPoly.PenStyle = PenStyle.Dotted;
            }
            if (texTransform == null)
            {
                texTransform = new Transform3D();
                this.visuMatList.Add(this.texTransform);
            }
        }

        /// <summary>
        /// Lets the base copy its own values into destination first, then copies this class's
        /// fields through CopyValues; copying onto itself does nothing.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null) throw new BaseArgumentNullException("destination");
            if (destination == this) return;

            BaseFoundationProperties newData = (BaseFoundationProperties)destination;
            if (newData == null)
                throw new BaseArgumentException("Parameter has not type 'BaseFoundationProperties'.", "destination");

            base.CopyValuesTo(destination);

            this.CopyValues(newData);
        }

        /// <summary>
        /// Reverses the direction by asking source to copy into this object, so both directions
        /// share one code path.
        /// </summary>
        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null) throw new BaseArgumentNullException("source");
            if (source == this) return;
            if (((BaseFoundationProperties)source) == null) throw new BaseArgumentException("Parameter has not type 'BaseFoundationProperties'.", "source");

            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Adds no pages itself; it raises the adding and then the added events so subscribers can
        /// insert pages, and it always reports success.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
            this.FireAddingDialogPages(e);

            this.FireAddedDialogPages(e);

            return true;
        }

        /// <summary>
        /// Config values replace the current fields. The material fallbacks run even when there is
        /// no config: first the user material bank entry for this type, then a freshly created
        /// default material. The result only tells whether a config category was present.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory config = eventArgs.ConfigCategory;
            if (config != null)
            {
                // These defaults match the constructor: level 0 and the thickness of this type.
                this.level = config.GetValue("Level", 0.0);
                // The default thickness depends on foundationType, so the type must be set before
                // defaults are read; foundationType and isConus are not read from the config.
                this.thickness = config.GetValue("Thickness", foundationType == FoundationType.BasePlate ? BASEPLATE_THICKNESS : FOUNDATION_THICKNESS);
                this.texTransform.Matrix = config.GetValue<Matrix4>("TexTransform", Matrix4.identityMatrix);
                this.useMaterialFillProps = config.GetValue<bool>("UseMaterialFillProps", false);
                this.linePropertiesBPoly.ReadDefaults(eventArgs);
            }

            // fallback logic for no materials in list
            if (this.materials.Count == 0)
            {
                AECMaterial tmp = AECManager.UserMaterials[UniqueTypeDescription, 0, 0];
                if (tmp != null) 
                    this.materials.Add(tmp);
            }
            if (this.materials.Count == 0)
                this.CreateDefaultMaterials();

            return (config != null);
        }

        /// <summary>
        /// Returns false without touching the material bank when there is no config category.
        /// Otherwise it stores the four scalar settings, adds the current material to the user bank
        /// and writes the bank, then returns whether the configuration persisted.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory config = eventArgs.ConfigCategory;
            if (config == null) 
                return false;

            config.SetValue("Level", this.level);
            config.SetValue("Thickness", this.thickness);
            config.SetValue("TexTransform", this.texTransform.Matrix);
            config.SetValue("UseMaterialFillProps", this.useMaterialFillProps);

            // update materials in item bank every time the settings are saved
            AECManager.UserMaterials.Add(new AECMaterialContainerElement(UniqueTypeDescription, 0, 0, this.Material as AECMaterial));
            AECManager.UserMaterials.Write(); 
            return config.Configuration.PersistChanges();
        }

        public TorvolioPreview  Preview3D
        {
            get { return this.preview3D; }
            set { this.preview3D = value; }
        }

        public object PreviewObject
        {
            get { return this.preview; }
        }

        /// <summary>
        /// Builds the preview once. It uses a clone of the parent foundation's contour so preview
        /// edits leave the parent untouched, or a null contour when the parent is not a
        /// BaseFoundation. It then replaces the scene content and shows it all.
        /// </summary>
        public void CreatePreviewObject()
        {
            if (this.preview3D != null)
            {
                if (this.preview == null)
                {
                    BaseFoundation bFoundation = base.Parent as BaseFoundation;
                    if (bFoundation != null)
                        this.preview = new BaseFoundation((Poly2)bFoundation.Contour.Clone(), this.DialogDataObjects);
                    else
                        this.preview = new BaseFoundation(null, this.DialogDataObjects);
                }

                this.preview3D.Scene.ClearScene();
                this.preview3D.Scene.AddObject(this.preview.CreateVisualizationObject());
                this.preview3D.ShowAll();
            }
        }

        /// <summary>
        /// Unlike CreatePreviewObject, this pushes changed dialog data into an existing preview
        /// with ApplyDataToObject before redrawing, and it uses GetVisualizationObject and Refresh.
        /// A preview created here on first use gets no ApplyDataToObject call.
        /// </summary>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            if (this.preview3D != null)
            {
                if (this.preview == null)
                {
                    BaseFoundation bFoundation = base.Parent as BaseFoundation;
                    if (bFoundation != null)
                        this.preview = new BaseFoundation((Poly2)bFoundation.Contour.Clone(), this.DialogDataObjects);
                    else
                        this.preview = new BaseFoundation(null, this.DialogDataObjects);
                }
                else
                    this.preview.ApplyDataToObject(this, eventArgs);

                this.preview3D.Scene.ClearScene();
                this.preview3D.Scene.AddObject(this.preview.GetVisualizationObject());
                this.preview3D.Refresh();
            }
        }

        /// <summary>
        /// Replaces the material list rather than appending to it: old entries have their visual
        /// materials disposed before the clear. The list ends empty if the database returns no
        /// material.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            // check if materials list contains old default stuff
            if (this.materials.Count > 0)
            {
                this.materials.DisposeVisuMaterials();
                this.materials.Clear();
            }
            AECMaterial m = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFoundationCommon"), false, true);
            if (m != null) m.FillStyle.FillStyle = FillStyle.Solid;
            if (m != null) this.materials.Add(m);
        }

        #region implementation of ITransformableProperty
        public override Transform3DList TextureTransformList
        {
            get { return this.visuMatList; }
        }
        #endregion

        #region method - ICloneable Members

        /// <summary>
        /// Goes through the copy constructor, so this class's fields are copied by CopyValues.
        /// </summary>
        public override object Clone()
        {
            return new BaseFoundationProperties(this);
        }

        #endregion

        #region method - ISerializable Members

        /// <summary>
        /// Key names must stay in step with the deserializing constructor; FoundationType is
        /// written as the enum and read back there with GetInt32.
        /// </summary>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            this.DataVersion = 10;
            base.GetObjectData(info, context);
            info.AddValue("Level", this.level);
            info.AddValue("Thickness", this.thickness);
            info.AddValue("LineProps", this.linePropertiesBPoly);
            info.AddValue("TexTransform", this.texTransform);
            info.AddValue("UseMaterialFillProps", this.useMaterialFillProps);
            // Null-conditional access writes null for both keys when texMat is null.
            info.AddValue("texMat0", this.texMat?[0]);
            info.AddValue("texMat1", this.texMat?[1]);
            info.AddValue("FoundationType", this.foundationType);
            info.AddValue("isConus", this.IsConus);
        }

        #endregion

        /// <summary>
        /// Takes the thickness from the event, then fires the dialog update so the editors can show
        /// the new value.
        /// </summary>
        public void OnThicknessChanged(ThicknessChangedEventArgs e)
        {
            this.Thickness = e.Thickness;
            this.FireUpdateDialog(null);
        }

        #region properties
        #region -> level
        [AssignableProperty(typeof(ResourceHelper), "strLevel", AssignablePropertyType.Length | AssignablePropertyType.Numeric)]
        public double Level
        {
            get { return this.level; }
            set { this.level = value; }
        }
        #endregion

        #region -> thickness
        [AssignableProperty(typeof(ResourceHelper), "strThickness", AssignablePropertyType.Length | AssignablePropertyType.Numeric)]
        public double Thickness
        {
            get { return this.thickness; }
            set { this.thickness = value; }
        }
        #endregion

        #region -> foundationType
        [AssignableProperty(typeof(ResourceHelper), "strFoundationType", AssignablePropertyType.Length | AssignablePropertyType.Numeric)]
        public FoundationType FoundationType
        {
            get { return this.foundationType; }
            set { this.foundationType = value; }
        }
        #endregion

        #region -> linePropertiesBPoly
        [AssignableProperty(typeof(ResourceHelper), "strContourLineProps", AssignablePropertyType.None)]
        public LineProperties LineProps
        {
            get { return this.linePropertiesBPoly; }
        }
        #endregion

        #region -> fillProps
        /// <summary>
        /// Fill style of the first material, or the shared default fill when the list is empty.
        /// </summary>
        public HatchFillProperties FillProps
        {
            get
            {
                if (this.materials.Count > 0)
                    return this.materials[0].FillStyle;
                return HatchFillProperties.Default;
            }
        }
        #endregion

        #region -> texTransform
        [AssignableProperty(typeof(ResourceHelper), "strTextureTransform", AssignablePropertyType.TextureTransform)]
        public Transform3D TextureTransform
        {
            get { return this.texTransform; }
        }
        #endregion

        #region implementation of IFillableProperty
        #region -> useMaterialFillProps
        [AssignableProperty(typeof(ResourceHelper), "strUseMaterialFillProps", AssignablePropertyType.Flag)]
        public bool UseMaterialFillProps
        {
            get { return this.useMaterialFillProps; }
            set { this.useMaterialFillProps = value; }
        }
        #endregion

        #region -> material
        /// <summary>
        /// First entry of Materials, or AECMaterial.Default when there is none; WriteDefaults
        /// stores this value in the user material bank.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strMaterial", AssignablePropertyType.Material)]
        public IAECMaterial Material
        {
            get
            {
                if (this.Materials.Count > 0)
                    return this.Materials[0];
                return AECMaterial.Default;
            }
        }
        #endregion
        #endregion

        #region -> textMaterial
        public Vector3[] TexMat
        {
            get { return this.texMat; }
            set { this.texMat = value; }
        }
        #endregion

        #region -> isConus
        public bool IsConus
        {
            get { return isConus; }
        }
        
        #endregion
        #endregion

        #region method - CopyValues
        /// <summary>
        /// Copies field by field into an existing destination. Line properties and texture
        /// transform are copied into the destination's own objects, so references to them, such as
        /// its visuMatList entry, stay valid. texMat is copied as new vectors, and a null source
        /// array leaves the destination's array as it was.
        /// </summary>
        private void CopyValues(BaseFoundationProperties destination)
        {
            destination.level = this.level;
            destination.thickness = this.thickness;
            this.linePropertiesBPoly.CopyValuesTo(destination.linePropertiesBPoly);
            this.texTransform.CopyValuesTo(destination.texTransform);
            destination.useMaterialFillProps = this.useMaterialFillProps;
            if (this.texMat != null)
            {
                if (destination.texMat == null)
                    destination.texMat = new Vector3[2];
                destination.texMat[0] = new Vector3(this.texMat[0]);
                destination.texMat[1] = new Vector3(this.texMat[1]);
            }
            destination.foundationType = this.foundationType;
            destination.isConus = IsConus;
        }
        #endregion
        #region rest
        /// <summary>
        /// Sets the type and conus flag and resets thickness to the type's default: 0.4 for
        /// BasePlate, 0.8 for strip and bucket foundations. A type not listed keeps the current
        /// thickness.
        /// </summary>
        public void InitType(FoundationType fType, bool isConus)
        {
            this.isConus = isConus;
            this.foundationType = fType;
            if (fType == FoundationType.BasePlate)
                this.thickness = 0.4;
            else if (fType == FoundationType.StripFoundation)
                this.thickness = 0.8;
            else if (fType == FoundationType.BucketFoundation)
                this.thickness = 0.8;
        }
        /// <summary>
        /// Any type other than BasePlate and StripFoundation returns the bucket foundation name.
        /// </summary>
        public string GetTypeName()
        {
            if (this.foundationType == FoundationType.BasePlate)
                return Torvolio.CaltaRa.Resources.Strings.strBasePlateSingular;
            if (this.foundationType == FoundationType.StripFoundation)
                return Resources.Strings.strFoundationSingular;
            return Resources.Strings.strBucketFoundationSingular;
        }
        #endregion
    }
}
