/*
 * Holds the settings of a shutter attached to an opening: type, height, depth, side overlaps,
 * depth offset, object files for the normal and porch variants, fold settings and materials.
 * Values come from the constructor defaults, from serialized data or from a config category, and
 * CopyValuesTo carries them between instances. CreateShutterSolid turns them into a swept box
 * solid and stores its 2D footprint in ShutterRep. IsElementVisible checks the view's excluded
 * subtype flags for AdditionalElementVisibilityHelper. Materials slot 0 holds the shutter material
 * and slot 1 the fold material, filled by CreateDefaultMaterials, ReadDefaults or
 * OnReconstructReferences.
 */
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CySolid;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Configuration;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore.Collections;
using System.IO;

namespace Torvolio.CaltaRa.Elements.Openings
{
    /// <summary>
    /// The class version 100 equals CurrentFileVersion, which GetObjectData writes and which the
    /// deserializing constructor tests with DataVersion &gt; 99.
    /// </summary>
    [Serializable]
    [ClassVersion(100)]
    public class AdditionalElementsProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewUpdater
    {

        #region fields

        /// <summary>
        /// Default shutter object file, used when no file is set or a loaded path cannot be
        /// resolved to an existing file.
        /// </summary>
        private readonly string defaultShutter = "*Bauteile\\Fenster_Tueren\\Jalousien\\Typ_1\\Breite_1000\\Jalousie_1000_Kasten.cyg";
        private readonly string defaultShutterPorch = "*Bauteile\\Fenster_Tueren\\Jalousien\\Typ_2\\Breite_1000\\Jalousie_Vorbau_1000_Kasten.cyg";

        private double depth;
        private double height;
        private ShutterType type;
        private string shutterFile;
        private string shutterFilePorch;
        private bool leaveHeight;
        /// <summary>
        /// The x component widens the lintel solid on the right (+x) side and the y component on
        /// the left (-x) side; the default is 0.25 on each.
        /// </summary>
        private Vector2 overlap = new Vector2(0.25, 0.25);
        private Vector2 overlapPorch = new Vector2(0, 0);
        private double offsetDepth;
        /// <summary>
        /// Readonly, so the other members copy into it or set its Matrix; only the deserializing
        /// constructor replaces the instance.
        /// </summary>
        private readonly Transform3D lintelTextureTransform = new Transform3D();
        private const double defaultHeight = 0.2;
        private const int CurrentFileVersion = 100;

        private ICyDialogPreviewProvider preview;

        private FoldSettings foldProps = new FoldSettings();
        private bool scaleShutterObject = true;
        /// <summary>
        /// Serialized with the object but only read back from data whose DataVersion is above 99;
        /// older data keeps the empty list.
        /// </summary>
        private List<int> loadedShutterMaterialIds = new List<int>();

        #endregion

        #region constructor

        /// <summary>
        /// Default constructor initializing a new instance of <see cref="AdditionalElementsProperties"/>.
        /// </summary>
        public AdditionalElementsProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // Overlaps, fold settings and scaleShutterObject keep their field initializer values;
            // the shutter type starts as None.
            shutterFile = defaultShutter;
            shutterFilePorch = defaultShutterPorch;
            type = ShutterType.None;
            height = defaultHeight;
            depth = 0.2;
        }

        /// <summary>
        /// Copy c'tor.
        /// </summary>
        public AdditionalElementsProperties(AdditionalElementsProperties source)
            : base(source)
        {
            // This call binds to the private CopyValuesTo(AdditionalElementsProperties), so only
            // this class's fields are copied here, after the base constructor has handled its
            // part.
            source.CopyValuesTo(this);
        }

        public AdditionalElementsProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Any missing or mistyped entry throws, and the empty catch stops reading at that
            // point. Fields not yet read keep their initializer values or the type default, so
            // shutterFile stays null and height stays 0 if reading fails early.
            try
            {
                depth = info.GetDouble("depth");
                height = info.GetDouble("height");
                type = (ShutterType)info.GetInt32("type");
                shutterFile = info.GetString("shutterFile");

                // Check file path if relative or absolute
                string tmpAbsolutePath = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetAbsolutePath(shutterFile);
                // A path that resolves to an existing file is kept as stored. Otherwise it is
                // replaced by the relative form of the resolved path, and only when that gives
                // null does the default file take its place.
                if (tmpAbsolutePath == null || !File.Exists(tmpAbsolutePath))
                {
                    shutterFile = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetRelativePath(tmpAbsolutePath);
                    if (shutterFile == null)
                    {
                        shutterFile = defaultShutter;
                    }
                }

                leaveHeight = info.GetBoolean("leaveHeight");
                overlap = info.GetValue("overlap", typeof(Vector2)) as Vector2;
                overlapPorch = info.GetValue("overlapPorch", typeof(Vector2)) as Vector2;
                offsetDepth = info.GetDouble("offsetDepth");
                // Allowed despite readonly because this runs inside a constructor.
                lintelTextureTransform = (Transform3D)info.GetValue("lintelTextureTransform", typeof(Transform3D));
                shutterFilePorch = info.GetString("shutterFilePorch");

                // Check file path if relative or absolute
                tmpAbsolutePath = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetAbsolutePath(shutterFilePorch);
                if (tmpAbsolutePath == null || !File.Exists(tmpAbsolutePath))
                {
                    shutterFilePorch = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetRelativePath(tmpAbsolutePath);
                    if (shutterFilePorch == null)
                    {
                        shutterFilePorch = defaultShutterPorch;
                    }
                }

                foldProps = (FoldSettings)info.GetValue("foldProps", typeof(FoldSettings));
                scaleShutterObject = info.GetBoolean("scaleShutterObject");
                // Version 100 data carries the material id list; earlier data does not have the
                // entry.
                if (DataVersion > 99)
                    loadedShutterMaterialIds = (List<int>)info.GetValue("loadedShutterMaterialIds", typeof(List<int>));
            }
            catch { }
        }
        #endregion

        #region properties (cdf)

        [AssignableProperty(typeof(ResourceHelper), "strShutterHeight", AssignablePropertyType.Step)]
        public double Height
        {
            get { return height; }
            set { height = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterDepth", AssignablePropertyType.Step)]
        public double Depth
        {
            get { return depth; }
            set { depth = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterType", AssignablePropertyType.CyDictionary)]
        public ShutterType ShutterType
        {
            get { return type; }
            set { type = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterFile", AssignablePropertyType.Step)]
        public string ShutterFile
        {
            get 
            {
                // Stored in relative form and handed out as an absolute path.
                return IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetAbsolutePath(shutterFile);
            }
            set
            {
                // Null or empty clears the file to string.Empty. A value that does not resolve to
                // an existing file is ignored and the previous file stays. Any other value is
                // stored in relative form.
                if (value == null || value.Length < 1)
                {
                    shutterFile = string.Empty;
                    return;
                }
                string tmpAbsolutePath = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetAbsolutePath(value);
                if (tmpAbsolutePath == null || !File.Exists(tmpAbsolutePath))
                    return;
                shutterFile = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetRelativePath(tmpAbsolutePath);
            }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterFilePorch", AssignablePropertyType.Step)]
        public string ShutterFilePorch
        {
            get
            {
                return IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetAbsolutePath(shutterFilePorch);
            }
            set
            {
                // Same rules as ShutterFile, for the porch file.
                if (value == null || value.Length < 1)
                {
                    shutterFilePorch = string.Empty;
                    return;
                }
                string tmpAbsolutePath = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetAbsolutePath(value);
                if (tmpAbsolutePath == null || !File.Exists(tmpAbsolutePath))
                    return;
                shutterFilePorch = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetRelativePath(tmpAbsolutePath);
            }
        }

        public bool LeaveHeight
        {
            get { return leaveHeight; }
            set { leaveHeight = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterOverlap", AssignablePropertyType.CyDictionary)]
        public Vector2 Overlap
        {
            get { return overlap; }
            set { overlap = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterOverlapPorch", AssignablePropertyType.CyDictionary)]
        public Vector2 OverlapPorch
        {
            get { return overlapPorch; }
            set { overlapPorch = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterOffsetDepth", AssignablePropertyType.Step)]
        public double OffsetDepth
        {
            get { return offsetDepth; }
            set { offsetDepth = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strScaleShutterObject", AssignablePropertyType.Step)]
        public bool ScaleShutterObject
        {
            get { return scaleShutterObject; }
            set { scaleShutterObject = value; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strShutterMaterial", AssignablePropertyType.CyDictionary)]
        public IAECMaterial ShutterMaterial
        {
            // Slot 0 holds the shutter material; AECMaterial.Default stands in when the list is
            // empty.
            get { return (Materials.Count > 0) ? Materials[0] : AECMaterial.Default; }
        }

        [AssignableProperty(typeof(ResourceHelper), "strLintelTextureTransform", AssignablePropertyType.CyDictionary)]
        public Transform3D LintelTextureTransform 
        { 
            // No setter: callers change the returned instance in place, and copies go through
            // CopyValuesFrom.
            get { return lintelTextureTransform; } 
        }

        [AssignableProperty(typeof(ResourceHelper), "strFolds", AssignablePropertyType.CyPage)]
        public FoldSettings FoldProps
        {
            get { return foldProps; }
        }
        #endregion

        #region methods
        /// <summary>
        /// Copies the values of this <see cref="AdditionalElementsProperties"/> to the provided destination.
        /// </summary>
        /// <param name="destination">The destination to copy the values to.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            // The base values are copied first; the shutter fields follow only when the
            // destination is of this type.
            base.CopyValuesTo(destination);
            AdditionalElementsProperties data = destination as AdditionalElementsProperties;
            if (data == null) return;

            // Because data is typed as AdditionalElementsProperties, this resolves to the private
            // overload rather than recursing.
            CopyValuesTo(data);
        }

        public override object Clone()
        {
            return new AdditionalElementsProperties(this);
        }

        private void CopyValuesTo(AdditionalElementsProperties b)
        {
            // The overlaps are copied as new Vector2 objects so the two instances do not share
            // them. The texture transform and fold settings are copied into the destination's
            // existing objects.
            b.ShutterType = this.ShutterType;
            b.height = this.height;
            b.depth = this.depth;
            b.shutterFile = this.shutterFile;
            b.shutterFilePorch = this.shutterFilePorch;
            b.leaveHeight = this.leaveHeight;
            b.offsetDepth = this.offsetDepth;
            b.overlap = new Vector2(this.overlap);
            b.overlapPorch = new Vector2(this.overlapPorch);
            b.lintelTextureTransform.CopyValuesFrom(this.lintelTextureTransform);
            b.scaleShutterObject = this.scaleShutterObject;
            this.foldProps.CopyValuesTo(b.foldProps);
            // The fold material is taken from slot 1 of b's materials, which holds the fold
            // material when CreateDefaultMaterials has run. If b has fewer than two materials,
            // the copied fold material is kept.
            if (b.Materials.Count > 1)
                b.foldProps.Material = (AECMaterial)b.Materials[1];
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // first set version of class
            this.DataVersion = CurrentFileVersion;
            // DataVersion is set before the base call, matching the DataVersion > 99 check in the
            // deserializing constructor.
            base.GetObjectData(info, context);

            // The keys must match those the deserializing constructor reads. The file paths are
            // written in the relative form held in the fields.
            info.AddValue("depth", depth);
            info.AddValue("height", height);
            info.AddValue("type", (int)type);
            info.AddValue("shutterFile", shutterFile);
            info.AddValue("shutterFilePorch", shutterFilePorch);
            info.AddValue("leaveHeight", leaveHeight);
            info.AddValue("overlap", overlap);
            info.AddValue("overlapPorch", overlapPorch);
            info.AddValue("offsetDepth", offsetDepth);
            info.AddValue("lintelTextureTransform", lintelTextureTransform);
            info.AddValue("scaleShutterObject", scaleShutterObject);
            info.AddValue("foldProps", foldProps);
            info.AddValue("loadedShutterMaterialIds", loadedShutterMaterialIds);
        }

        /// <summary>
        /// Fires the events for adding dialog pages to the <see cref="CyDialog"/>.
        /// </summary>
        /// <param name="args">The <see cref="CyDialog"/> to add page to.</param>
        /// <returns>Always <c>true</c>.</returns>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            // The same event args object goes to the adding event and then the added event, so
            // pages added by handlers of the first are visible to the second.
            AddDialogPagesEventArgs ae = new AddDialogPagesEventArgs(args);
            FireAddingDialogPages(ae);
            FireAddedDialogPages(ae);
            return true;
        }

        /// <summary>
        /// Creates the default <see cref="AECMaterial"/> and adds it to its <see cref="materials"/> field.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            // Existing materials have their visualization materials disposed before the list is
            // cleared.
            if (materials.Count > 0)
            {
                materials.DisposeVisuMaterials();
                materials.Clear();
            }
            // create default shutter mat
            AECMaterial shutterMat = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatShutter"), false, true);
            if (shutterMat != null)
            {
                materials.Add(shutterMat);
            }

            // The fold material is always created and assigned, but it goes into slot 1 only when
            // the shutter material was created. A null shutter material leaves the list empty.
            foldProps.Material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatShutter"), false, true);
            if (shutterMat != null)
            {
                materials.Add(foldProps.Material);
            }
        }

        /// <summary>
        /// Creates a <see cref="Solid"/> to be used for the shutter lintel.
        /// </summary>
        /// <param name="opening">The opening the shutter belongs to.</param>
        /// <param name="matId">The material id used for all faces of the solid.</param>
        /// <param name="onlyDifferenceSolid">A value indicating whether only the solid for the difference is requested.</param>
        /// <returns>A new <see cref="Solid"/>, or <c>null</c> if the shutter is disabled.</returns>
        public Solid CreateShutterSolid(BaseOpening opening, int matId, bool onlyDifferenceSolid)
        {
            // A solid is built only for Lintel (either request) or for Support when only the
            // difference solid is wanted. Support with onlyDifferenceSolid false, and every other
            // type, return null.
            if (!(ShutterType == ShutterType.Lintel || ShutterType == ShutterType.Support) || (ShutterType == ShutterType.Support && !onlyDifferenceSolid))
                return null;

            Solid solid = new Solid();
            Poly3 poly = new Poly3();

            // Lintel uses its overlaps and full depth; Support uses no overlap and half the depth.
            Vector2 overlapTmp = (ShutterType == ShutterType.Lintel) ? Overlap : Vector2.zeroVector;
            double overlapDepth = (ShutterType == ShutterType.Lintel) ? Depth : Depth / 2.0;
            double openingWidth = opening.Width;

            // Example: opening width 1.0, Lintel, overlap (0.25, 0.25), Depth 0.2, offsetDepth 0
            // gives w1 = -0.75, w2 = 0.75 and d1 = -0.1, so the rectangle spans x -0.75..0.75 and
            // y -0.1..0.1. Support with the same depth spans x -0.5..0.5 and y -0.05..0.05.
            double w1 = -openingWidth / 2 - overlapTmp.y;
            double w2 = openingWidth / 2 + overlapTmp.x;
            double d1 = 0 - overlapDepth / 2.0 + offsetDepth;

            poly.Points.Add(new Vector3(w1, d1, 0));
            poly.Points.Add(new Vector3(w2, d1, 0));
            poly.Points.Add(new Vector3(w2, d1 + overlapDepth, 0));
            poly.Points.Add(new Vector3(w1, d1 + overlapDepth, 0));
            poly.Closed = true;
            // The footprint is swept up by Height, with matId on every face.
            solid.Sweep(poly, new Vector3(0, 0, Height), matId, matId, matId);

            // For a Lintel with opening depth 0.3 and Depth 0.2, shift = 0.15 - 0.1 - 0.0001 =
            // 0.0499. That moves the y range -0.1..0.1 to -0.0501..0.1499, keeping the far face
            // 0.0001 inside the opening's depth. Support stays centred.
            double shift = (opening.Depth / 2) - (Depth / 2) - 0.0001;
            if (ShutterType == ShutterType.Support)
                shift = 0;
            // The texture matrix is built from the first two corners of the footprint raised into
            // the XZ plane.
            Poly3 polyCorner = new Poly2(poly, AxisType.XY).Raise(AxisType.X, Plane.planeXZ);

            // texture matrix
            solid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(polyCorner.Points[0], polyCorner.Points[1]);

            // Faces in the z = 0 plane are taken before the translation below, so they lie at the
            // untranslated position.
            Poly3ExList faceList = solid.GetFacesPolysPlaneSpecific(new Plane(Vector3.unitZ, Vector3.zeroVector)); // to create own shutter rep

            // Lifts the solid to half the opening height and applies the depth shift.
            solid.Translate(0, shift, opening.Height / 2.0);

            // poly for representation
            Poly2ExList faceList2 = new Poly2ExList();

            foreach (Poly3Ex poly3 in faceList)
            {
                faceList2.Add(new Poly2Ex(poly3));
            }

            // Built from the untranslated footprint, so the shift and lift are not in it. It is
            // set only on calls that build a solid; calls that return null leave the previous
            // value.
            ShutterRep = new V2DPolygon(new Poly2(poly, AxisType.XY), HatchFillProperties.DefaultHatch, LineProperties.Default, V2DObjectBehaviorFlags.Visible);

            return solid;
        }

        /// <summary>
        /// Null until CreateShutterSolid has built a solid once.
        /// </summary>
        public V2DPolygon ShutterRep
        { get; private set; }

        /// <summary>
        /// Reads AdditionalElementProperties values from the provided <see cref="CyDialogDefaultsEventArgs"/> instance.
        /// </summary>
        /// <param name="eventArgs">The <see cref="CyDialogDefaultsEventArgs"/> object contaning all information about defaults.</param>
        /// <returns>A value indicating wether method was successful or not.</returns>
        public new bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Without a category the current values stay. The fallbacks here differ from the
            // constructor for some fields: overlaps default to a new Vector2() instead of 0.25
            // each, and scaleShutterObject defaults to false instead of true.
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category != null)
            {
                height = category.GetValue<double>("height", 0.2);
                depth = category.GetValue<double>("depth", 0.2);
                type = category.GetValue<ShutterType>("shutterType", ShutterType.None);
                shutterFile = category.GetValue<string>("shutterFile", defaultShutter);
                shutterFilePorch = category.GetValue<string>("shutterFilePorch", defaultShutterPorch);
                leaveHeight = category.GetValue<bool>("leaveHeight", false);
                overlap = category.GetValue<Vector2>("overlap", new Vector2());
                overlapPorch = category.GetValue<Vector2>("overlapPorch", new Vector2());
                offsetDepth = category.GetValue<double>("offsetDepth", 0);
                lintelTextureTransform.Matrix = category.GetValue<Matrix4>("lintelTextureTransform", Matrix4.identityMatrix);
                scaleShutterObject = category.GetValue<bool>("scaleShutterObject", false);
            }
            // User materials are looked up only when the list is empty. If only the second is
            // found, it ends up at index 0.
            if (materials.Count == 0)
            {
                AECMaterial material = AECManager.UserMaterials[this.UniqueTypeDescription, 0, 0];

                if (material != null)
                {
                    materials.Add(material);
                }

                material = AECManager.UserMaterials[this.UniqueTypeDescription, 0, 1];

                if (material != null)
                {
                    materials.Add(material);
                }
            }

            // When neither user material exists, both default slots are created.
            if (materials.Count == 0)
            {
                CreateDefaultMaterials();
            }

            return true;
        }

        /// <summary>
        /// Writes all values of this <see cref="AdditionalElementsProperties"/> to the provided <see cref="CyDialogDefaultsEventArgs"/> instance.
        /// </summary>
        /// <param name="eventArgs">The <see cref="CyDialogDefaultsEventArgs"/> object contaning all information about defaults.</param>
        /// <returns>A value indicating wether operation was successful or not.</returns>
        public new bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            // Writes the same keys ReadDefaults reads. Fold settings, materials and the loaded
            // material ids are not written.
            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
                return false;

            category.SetValue("height", height);
            category.SetValue("depth", depth);
            category.SetValue("shutterType", type);
            category.SetValue("shutterFile", shutterFile);
            category.SetValue("shutterFilePorch", shutterFilePorch);
            category.SetValue("leaveHeight", leaveHeight);
            category.SetValue("overlap", overlap);
            category.SetValue("overlapPorch", overlapPorch);
            category.SetValue("offsetDepth", offsetDepth);
            category.SetValue("lintelTextureTransform", lintelTextureTransform.Matrix);
            category.SetValue("scaleShutterObject", scaleShutterObject);
            return true;
        }

        #endregion

        #region ICyDialogPreviewUpdater Member

        public ICyDialogPreviewProvider PreviewProvider
        {
            get { return preview; }
            set { preview = value; }
        }

        public List<int> LoadedShutterMaterialIds
        {
            get { return loadedShutterMaterialIds; }
        }

        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            // Needs a provider, its 3D preview and a preview object that is an AECElement;
            // otherwise nothing happens.
            if (preview == null || preview.Preview3D == null || preview.PreviewObject == null)
                return;
            AECElement window = preview.PreviewObject as AECElement;
            if (window == null)
                return;

            // apply all changed data to clone
            ((BaseObject)window).ApplyDataToObject(this, eventArgs);
            
            // The scene is cleared and rebuilt from the updated object, and the preview control is
            // repainted through its WinForms Control.
            preview.Preview3D.Scene.ClearScene();
            preview.Preview3D.Scene.AddObject(window.GetVisualizationObject());
            ((System.Windows.Forms.Control)preview.Preview3D).Refresh();
        }

        #endregion

        #region helping methods

        /// <summary>
        /// Method is called when reference ids were reconstructed by <see cref="ProjectMan"/>. Default materials from <see cref="AECManager"/> are then set 
        /// to the referenced objects.
        /// </summary>
        /// <remarks>
        /// Please note, that only a few fields (referenced field) of <see cref="BaseObject"/> are modified by the corresponding method to make this
        /// method as safe as possible. Please do not use fields of other objects (database objects...).
        /// </remarks>
        public override void OnReconstructReferences()
        {
            // Runs the base reconstruction first, then ensures slot 0 exists before the fold
            // material is resolved.
            base.OnReconstructReferences();

            if (materials.Count == 0)
            {
                CreateDefaultMaterials();
            }

            // A missing fold material is taken from slot 1 when present. Otherwise a new default
            // shutter material is created and appended, which makes it slot 1 when the list held
            // one entry.
            if (foldProps.Material == null)
            {
                if (materials.Count > 1)
                {
                    foldProps.Material = (AECMaterial)materials[1];
                    return;
                }
                foldProps.Material = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatShutter"), false, true);
                materials.Add(foldProps.Material);
            }
        }

        public bool IsElementVisible(ViewMan viewMan, ShutterType elementType)
        {
            // Looks for the excluded subtype entry registered for
            // AdditionalElementVisibilityHelper in this view.
            VisibilitySubType type = viewMan.ViewVisibilities.ExcludedSubTypes.Find(v => v.BaseObjectType == typeof(AdditionalElementVisibilityHelper));

            // Lintel reads Flags[1], Porch and Support read Flags[0], and every other type, None
            // included, reads Flags[2]. The element is visible when there is no entry or its flag
            // is false; an entry with Flags[1] set hides lintels.
            if (elementType == ShutterType.Lintel)
            {
                // if visibility is not existing or existing but not excluded than return earlier
                if (type == null || type?.Flags[1] == false)
                    return true;
            }
            else if(elementType == ShutterType.Porch || elementType == ShutterType.Support)
            {
                if (type == null || type.Flags[0] == false)
                    return true;
            }
            else
            {
                if (type == null || type?.Flags[2] == false)
                    return true;
            }

            return false;
        }
        #endregion
    }
}
