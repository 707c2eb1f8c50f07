using System;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;
using Torvolio.Preview;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Floor
{
    /// <summary>
    /// Class <see cref="BaseFloorProperties"/> stores all relevant data of a <see cref="BaseFloor"/> object.
    ///  This data includes:
    /// <list type=" |bullet | bullet |">
    /// <item>Plan2D polygon</item>
    /// <item>Level</item>
    /// <item>Floor attributes. The floor attributes consist of the materials assigned to each floor layer.</item>
    /// </list>
    /// </summary>
    [Serializable]
    [ClassVersion(11)]
    public class BaseFloorProperties: AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
    {
        /// <summary>
        /// This must match the ClassVersion attribute and the version checks in the deserialization
        /// constructor.
        /// </summary>
        private const int CurrentDataVersion = 11;

        private readonly Poly2 polygon;
        //ctor (Contour)
        public BaseFloorProperties() : this(null, false) { }
        private double level;
        // Defines the level of the basefloor, i.e. the elevation of the top surface.
        private double thickness;
        // line properties
        private readonly LineProperties lineProps;
        // texture transformation
        private readonly Transform3D textureTransform;
        private readonly Transform3DList textureTransformList = new Transform3DList(1);
        //use material fill proerties
        private bool useMaterialFillProps = false;

        private TorvolioPreview preview3D;
        private BaseFloor previewObject;

        /// <summary>
        /// Constructor<see cref="BaseFloorProperties"/>
        /// </summary>
        /// <param name="contour"></param>
        /// <param name="createDefaultMaterials"></param>
        public BaseFloorProperties(Poly2 contour, bool createDefaultMaterials): base(typeof(BaseFloor), 0)
        {
            base.DataVersion = CurrentDataVersion;

            if (contour == null)
            {
                // With no contour, a closed 4 by 4 square centred on the origin is used, running
                // from (-2,-2) to (2,2).
                double side = 2.0f;

                this.polygon = new Poly2();
                this.polygon.Closed = true;
                this.polygon.Points.Add(new Vector2(-side, -side));
                this.polygon.Points.Add(new Vector2(side, -side));
                this.polygon.Points.Add(new Vector2(side, side));
                this.polygon.Points.Add(new Vector2(-side, side));
                this.polygon.Winding = Torvolio.CyMath.Util.WindingRule.Positive;
            }
            else
            {
                // The contour is copied, so later edits to the caller's polygon do not affect this
                // floor.
                this.polygon = new Poly2(contour);
                this.polygon.Winding = Torvolio.CyMath.Util.WindingRule.Positive;
            }

            this.level = 0;
            this.thickness = 0.1;

            this.lineProps = new Torvolio.CyGUI.Drawing.LineProperties(Torvolio.CyGUI.Drawing.LineProperties.Default);

            this.textureTransform = new Transform3D();
            // Index 0 of the list corresponds to the first material. It holds the same Transform3D
            // as textureTransform.
            this.textureTransformList.Add(this.textureTransform);

            this.useMaterialFillProps = false;

            if (createDefaultMaterials)
                CreateDefaultMaterials();
        }
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="source"></param>
        public BaseFloorProperties(BaseFloorProperties source): base(source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source", "Trying to initialize a 'BaseFloorProperties' object using a null reference.");

            // The copy target fields are readonly, so empty instances are created first. DoCopy
            // then copies values into these existing objects instead of replacing them.
            this.polygon = new Poly2();

            this.lineProps = new Torvolio.CyGUI.Drawing.LineProperties();

            this.textureTransform = new Transform3D();
            // The same shared-instance rule as in deserialization: the list entry and
            // textureTransform are one object.
            this.textureTransformList.Add(this.textureTransform);

            source.DoCopy(this);
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="BaseFloorProperties"/> class.
        /// </summary>
        /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo"></see> object to be populated with serialization information.</param>
        /// <param name="context">The destination context of the serialization.</param>
        protected BaseFloorProperties(SerializationInfo info, StreamingContext context): base(info, context)
        {
            // Any failure here is swallowed. Fields read before the failing key keep their values,
            // and fields after it keep their defaults. A readonly field that has not been reached
            // by then stays null.
            try
            {
                polygon = (Poly2)info.GetValue("Polygon", typeof(Poly2));
                level = (double)info.GetValue("Level", typeof(double));
                thickness = (double)info.GetValue("Thickness", typeof(double));
                lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
                textureTransform = (Transform3D)info.GetValue("TexTransform", typeof(Transform3D));
                // The list must hold the same instance that was just deserialized. Edits through
                // TextureTransformList and through TextureTransform then act on one object.
                this.textureTransformList.Add(this.textureTransform);

                //data version 1 has been added
                if (base.DataVersion >= 1)
                    useMaterialFillProps = info.GetBoolean("UseMaterialFillProps");
                else
                    this.useMaterialFillProps = false;


                //data version 10 inserted material texture mapping data
                if (base.DataVersion >= 10)
                {
                    // Version 10 and later files always carry both keys, but either value may be
                    // null because GetObjectData writes null entries when texMat is unset. texMat
                    // is assigned only when both vectors exist; otherwise it keeps its field
                    // initializer, null.
                    Vector3 v0 = (Vector3)info.GetValue("texMat0", typeof(Vector3));

                    Vector3 v1 = (Vector3)info.GetValue("texMat1", typeof(Vector3));

                    if (v0 != null && v1 != null)
                        texMat = new Vector3[] { v0, v1 };
                }

                // BuildInternalCladding was added with version 11. If reading it throws, the value
                // falls back to true, which matches the field default. This keeps a bad entry from
                // reaching the outer catch and discarding the fields already read.
                try
                {
                    if (base.DataVersion >= 11)
                        buildInternalCladding = info.GetBoolean("BuildInternalCladding");
                }
                catch  // for old versions
                {
                    buildInternalCladding = true;
                }
            }
            catch 
            {
                // ignored
            }
        }
        /// <summary>
        /// Copies the values to a destination object. The parameter destination has to be of same type as the executing object.
        /// </summary>
        /// <param name="destination">The destination.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            // Copying onto itself is a no-op; it would otherwise copy each member onto itself.
            if (destination == this)
                return;

            BaseFloorProperties bfp = destination as BaseFloorProperties;
            if (bfp == null)
                throw new BaseArgumentException("Parameter has not type 'BaseFloorProperties'.", "destination");

            // Base values are copied before the floor-specific ones.
            base.CopyValuesTo(destination);
            DoCopy(bfp);
        }

        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);

            // No pages are added here. Listeners of these two events supply them, in
            // adding-then-added order.
            base.FireAddingDialogPages(e);
            base.FireAddedDialogPages(e);

            return true;
        }

        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cc = eventArgs.ConfigCategory;

            if (cc != null)
            {
                CyConfigOption co = cc.Options["Level"];
                // Level goes through its property, while thickness is set on the field directly,
                // so the parent layout is not adjusted here.
                if (co != null && co.Value != null)
                    this.Level = (double)co.Value;

                co = cc.Options["Thickness"];
                if (co != null && co.Value != null)
                    this.thickness = (double)co.Value;

                LineProps.ReadDefaults(eventArgs);

                co = cc.Options["TextureTransform"];
                if (co != null && co.Value != null)
                {
                    Matrix4 m = (Matrix4)co.Value;
                    TextureTransform.Matrix = m;
                }
                else
                    TextureTransform.Matrix = Matrix4.identityMatrix;

                co = cc.Options["UseMaterialFillProps"];
                if (co != null && co.Value != null)
                    this.UseMaterialFillProps = (bool)co.Value;
            }

            // Materials are filled in this order: user defaults for this type at index 0,0, then
            // the database default. Each step runs only while the collection is still empty.
            if (this.materials.Count == 0)
            {
                AECMaterial aecMaterial = AECManager.UserMaterials[this.UniqueTypeDescription, 0, 0];
                if (aecMaterial != null)
                    this.materials.Add(aecMaterial);
            }

            if (this.materials.Count == 0)
                CreateDefaultMaterials();

            // This reports only whether a config category existed. The material fallback runs
            // either way.
            return cc != null;
        }

        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cc = eventArgs.ConfigCategory;

            if (cc == null)
                return false;

            CyConfigOption co = cc.Options["Level", true];
            if (co != null)
                co.Value = this.level;

            co = cc.Options["Thickness", true];
            if (co != null)
                co.Value = this.thickness;

            LineProps.WriteDefaults(eventArgs);

            co = cc.Options["TextureTransform", true];
            if (co != null)
                co.Value = this.textureTransform.Matrix;

            co = cc.Options["UseMaterialFillProps", true];
            if (co != null)
                co.Value = this.useMaterialFillProps;


            // The first material is stored as this type's user default and written at once. This
            // happens independently of the config persistence below.
            AECManager.UserMaterials.Add(new AECMaterialContainerElement(this.UniqueTypeDescription, 0, 0, Material as AECMaterial));
            AECManager.UserMaterials.Write();


            // The result reflects only whether the configuration changes were persisted.
            return cc.Configuration.PersistChanges();
        }

        public TorvolioPreview Preview3D
        {
            get { return preview3D; }
            set { preview3D = value; }
        }

        public object PreviewObject
        {
            get { return previewObject; }
        }

        public void CreatePreviewObject()
        {
            if (preview3D == null)
                return;

            //create the object if not existent
            if (previewObject == null)
                previewObject = new BaseFloor(this.DialogDataObjects);

            preview3D.Scene.ClearScene();
            preview3D.Scene.AddObject(previewObject.CreateVisualizationObject());
            preview3D.ShowAll();
        }

        public void UpdatePreviewObject(Torvolio.CyGUI.Base.CyDialogChangeEventArgs eventArgs)
        {
            if (preview3D == null)
                return;

            //create the object if not existent
            if (previewObject == null)
            {
                // A freshly built object already reflects the current data, so ApplyDataToObject
                // is needed only for an existing one.
                previewObject = new BaseFloor(this.DialogDataObjects);
            }
            else
            {
                //copy current data to plan2DObject
                CyGUI.Base.CyDialogData data = this as CyGUI.Base.CyDialogData;
                previewObject.ApplyDataToObject(data, eventArgs);
            }

            preview3D.Scene.ClearScene();
            // Update reuses the existing visualization via GetVisualizationObject and calls
            // Refresh. Creation builds a new one and calls ShowAll.
            preview3D.Scene.AddObject(previewObject.GetVisualizationObject());

            preview3D.Refresh();
        }
        #region ICloneable Members

        /// <summary>
        /// Every class has to implement this interface and return a deep copy of the calling object.
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return new BaseFloorProperties(this);
        }
        #endregion


        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            //force the current serialization in any case.
            base.DataVersion = CurrentDataVersion;

            base.GetObjectData(info, context);

            info.AddValue("Polygon", polygon);
            info.AddValue("Level", level);
            info.AddValue("Thickness", thickness);
            info.AddValue("LineProps", lineProps);
            info.AddValue("TexTransform", textureTransform);
            info.AddValue("UseMaterialFillProps", useMaterialFillProps);

            // The null-conditional reads leave both entries null when texMat is null. A
            // two-element array is expected when it is set.
            info.AddValue("texMat0", texMat?[0]);
            info.AddValue("texMat1", texMat?[1]);

            info.AddValue("BuildInternalCladding", buildInternalCladding);
        }

        /// <summary>
        /// Method used to initialize the 'material' property of the object.
        /// </summary>
        public override void CreateDefaultMaterials()
        {
            // Visualization materials are disposed before the entries are cleared.
            if (this.materials.Count > 0)
            {
                this.materials.DisposeVisuMaterials();
                this.materials.Clear();
            }

            string mat = AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatFloorTop");

            AECMaterial aecMaterial = AECManager.MaterialDatabase.CreateMaterial(mat, false, true);

            // If the database returns no material, the collection stays empty and Material falls
            // back to AECMaterial.Default.
            if (aecMaterial != null)
                this.materials.Add(aecMaterial);
        }

        /// <summary>
        /// Gets the texture transformation. Every texture transformation object has an id which is the index of the coresponding material
        /// in the current material collection (Materials). If an appendex is added, the texture transformation object is added at the end.
        /// If not, the current transformation matrix is updated.
        /// </summary>
        /// <value>The texture transfo list.</value>
        public override Transform3DList TextureTransformList
        {
            get { return this.textureTransformList; }
        }

        public void OnThicknessChanged(ThicknessChangedEventArgs e)
        {
            Thickness = e.Thickness;

            // The dialog is refreshed so it shows the thickness as returned by the getter.
            this.FireUpdateDialog(null);
        }

        #region proeprties
        //*********************************************************************************
        /// <summary>
        /// Gets the 2D polygon.
        /// </summary>
        /// <value>The 2D polygon.</value>
        public Torvolio.CyMath.Geo2D.Poly2 Polygon
        {
            get { return this.polygon; }
        }

        /// <summary>
        /// Gets or sets the elevation of the top surface of the floor geometry.
        /// </summary>
        /// <value>The level.</value>
        [AssignableProperty(typeof(ResourceHelper), "strLevel", AssignablePropertyType.Field)]
        public double Level
        {
            get { return this.level; }
            set { this.level = value; }
        }

        /// <summary>
        /// Gets or sets the thickness.
        /// </summary>
        /// <value>The thickness.</value>
        [AssignableProperty(typeof(ResourceHelper), "strThickness", AssignablePropertyType.Field)]
        public double Thickness
        {
            // When the parent floor has a layout, the layout thickness wins and the stored field
            // is only a fallback. So after a read, Thickness can differ from the thickness field.
            get
            {
                BaseFloor b = this.Parent as BaseFloor;
                if (b != null && b.Layout != null)
                    return b.Layout.Thickness;

                return thickness;
            }
            set
            {
                // The layout is adjusted to the new value first. The local field is still updated,
                // so the value survives when the parent or layout is absent.
                BaseFloor b = this.Parent as BaseFloor;
                if (b != null && b.Layout != null)
                    b.Layout.AdjustLayout(value);

                this.thickness = value;
            }
        }


        /// <summary>
        /// Gets the contour line properties.
        /// </summary>
        /// <value>The contour line properties.</value>
        [AssignableProperty(typeof(ResourceHelper), "strContourLineProps", AssignablePropertyType.Collection)]
        public LineProperties LineProps
        {
            get { return this.lineProps; }
        }

        /// <summary>
        /// Gets the texture transform.
        /// </summary>
        /// <value>The texture transform.</value>
        [AssignableProperty(typeof(ResourceHelper), "strTextureTransform", AssignablePropertyType.Reference)]
        public Transform3D TextureTransform
        {
            get { return this.textureTransform; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [use material fill props].
        /// </summary>
        /// <value><c>true</c> if [use material fill props]; otherwise, <c>false</c>.</value>
        [AssignableProperty(typeof(ResourceHelper), "strUseMaterialFillProps", AssignablePropertyType.Field)]
        public bool UseMaterialFillProps
        {
            get { return this.useMaterialFillProps; }
            set { this.useMaterialFillProps = value; }
        }

        /// <summary>
        /// Gets the floor material.
        /// </summary>
        /// <value>The material.</value>
        [AssignableProperty(typeof(ResourceHelper), "strMaterial", AssignablePropertyType.Reference)]
        public IAECMaterial Material
        {
            get
            {
                // The floor material is always the first entry in Materials.
                if (this.Materials.Count > 0)
                    return this.Materials[0];

                return AECMaterial.Default;
            }
        }


        private Vector3[] texMat = null;
        public Vector3[] TexMat
        {
            get => texMat;
            set => texMat = value;
        }

        private bool buildInternalCladding = true;
        public bool BuildInternalCladding
        {
            get => buildInternalCladding;
            set => buildInternalCladding = value;
        }
        #endregion

        #region helper methods
        private void DoCopy(BaseFloorProperties destination)
        {
            // Values are copied into the destination's existing polygon, line properties and
            // transform. Those objects are never swapped, so the destination's shared list entry
            // stays valid.
            this.polygon.CopyValuesTo(destination.polygon);
            destination.level = this.level;
            destination.thickness = this.thickness;
            this.lineProps.CopyValuesTo(destination.lineProps);
            this.textureTransform.CopyValuesTo(destination.textureTransform);
            destination.useMaterialFillProps = this.useMaterialFillProps;

            // When the source has no texMat, the destination keeps whatever texMat it already had.
            // New vectors are created, so the two objects never share vector instances.
            if (this.texMat != null)
            {
                if (destination.texMat == null)
                    destination.texMat = new Vector3[2];

                destination.texMat[0] = new Vector3(this.texMat[0]);
                destination.texMat[1] = new Vector3(this.texMat[1]);
            }

            destination.buildInternalCladding = this.buildInternalCladding;
        }
        #endregion
    }

}
