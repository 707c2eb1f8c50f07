/*
 * Holds the settings of a grid facade element: a parts grid of fields, line and fill styles, a
 * texture path, size limits, an article and per-material texture transforms. The copy constructor
 * and CopyValuesTo duplicate these settings. GetObjectData and the deserialization constructor
 * persist them under matching string keys, and ReadDefaults and WriteDefaults store a subset as
 * user defaults. AddDialogPages supplies two dialog pages bound to this instance.
 * CreateFacadeElement2DDisplay turns the enabled fields of the parts grid into front-view items,
 * and GetVisualizationObject extrudes them into 3D solids; both pick each field's material through
 * its MaterialId, used as an index into Materials and TextureTransformList.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Grid;
using Brivelin.PlugIns.SurfaceEditor.GridElements.PartsList;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Properties;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.CygDocuments;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.References;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CaltaRa.Geometry;
using Brivelin.PlugIns.SurfaceEditor.GridElements.Elements.Parts;
using System.Linq;
using static Brivelin.PlugIns.SurfaceEditor.GridElements.Grid.GridUtilities;
namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Elements
{
    [Serializable]
    public partial class ElementSurfaceProperties : BaseSurfaceProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Whether the element sits on or in the host element; persisted as its int value under
        /// "usageType", so the numbers 0 and 1 must stay fixed.
        /// </summary>
        public enum ElementUsage
        {
            OnElement = 0,
            InElement = 1
        }

        /// <summary>
        /// The grid part chosen as material owner; persisted as an int under "materialOwner" and
        /// exposed as SelectedPart.
        /// </summary>
        private ParentGridPart _part;
        /// <summary>
        /// Rows of fields that are drawn and extruded; when it has no rows, the display code builds
        /// it with CreateFacadeElementCage first.
        /// </summary>
        private ElementPartsGrid partsGrid;
        /// <summary>
        /// File path of the texture image; the Texture setter loads it into the first material,
        /// while ReadDefaults and deserialization set only the path.
        /// </summary>
        private string texture;
        /// <summary>
        /// The 3D preview is held at run time only; GetObjectData does not write it.
        /// </summary>
        private TorvolioPreview _preview;
        private double _maxWidth;
        private double _maxHeight;

        /// <summary>
        /// Alpha is zero, so this color is fully transparent; ReadDefaults uses the same value as
        /// its fallback.
        /// </summary>
        private Color glassColor = Color.FromArgb(0, 222, 209, 215);
        /// <summary>
        /// Readonly: ReadDefaults and WriteDefaults work on this instance in place, and only the
        /// deserialization constructor replaces it.
        /// </summary>
        private readonly LineProperties _elementLineProps = new LineProperties(0, Color.Black);
        private readonly HatchFillProperties _elementFillProps = new HatchFillProperties(FillStyle.Transparent, Color.Transparent);
        private ElementUsage _usage;
        private TextData _infoText;
        private int _typeIndex;
        private int columnsCount = 1;
        private int rowsCount = 1;
        private bool _ignoreOpenings;
        private FacadeElementArticle _article;
        /// <summary>
        /// One transform per material slot, looked up with a field's MaterialId when texture fills
        /// are built for the 2D display.
        /// </summary>
        private Transform3DList _transforms;
        private bool _hideFields = false;
        /// <summary>
        /// Exposed through the TextData property; it is not written by GetObjectData.
        /// </summary>
        private TextData _weldText;
        
       
        
        /// <summary>
        /// Start size for new elements; ReadDefaults falls back to the same 2 and 3.675 when no
        /// default is stored.
        /// </summary>
        private const double INITIAL_WIDTH = 2.000;
        private const double INITIAL_HEIGHT = 3.675;
        private const double MIN_COLUMNS = 1;

        #region Constructors

        /// <summary>
        /// Copy constructor: the base part is copied by base(props), then CopyElementValuesTo fills
        /// this instance's element values from the source.
        /// </summary>
        internal ElementSurfaceProperties(ElementSurfaceProperties props)
            : base(props)
        {              
            // The grid is created before CopyElementValuesTo runs, so the field is not null while
            // values are copied into it.
            partsGrid = new ElementPartsGrid();

            props.CopyElementValuesTo(this);
        }

        /// <summary>
        /// Main constructor: sets the start values of a new element, and the base receives the
        /// default grid material name from the material database.
        /// </summary>
        internal ElementSurfaceProperties(Type editorType, int typeId, ElementUsage usage, bool hideFields = false)
            : base(editorType, typeId, AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatGridCommon"), hideFields)
        {               
            _usage = usage;
            _hideFields = hideFields;
            partsGrid = new ElementPartsGrid();
            _maxWidth = INITIAL_WIDTH;
            _maxHeight = INITIAL_HEIGHT;
            _infoText = new TextData();
            _infoText.WorldHeight = 0.2;
            // The field is assigned directly, so the ElementArticle setter does not copy the
            // article depth into Thickness; the thickness is set on the next line instead.
            _article = new FacadeElementArticle(ArticleType.Module);
            this.Thickness = 0.03;
            //> create NEW texture transform list, to prevent this object sharing the default transform from resource objects
            _transforms = new Transform3DList();
            _transforms.Add(new Transform3D());
        }

        /// <summary>
        /// Restores the fields written by GetObjectData. Any missing or mismatched entry throws
        /// partway through, so every field after it keeps its initializer value, and the info text
        /// plus any missing grid, article or transform list is recreated.
        /// </summary>
        public ElementSurfaceProperties(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // The values are read by key, so their order here only decides which fields are
            // already filled when a missing key throws.
            try
            {
                _elementFillProps = (HatchFillProperties)info.GetValue("elementFillProps", typeof(HatchFillProperties));
                // GetValue throws for a missing key, which leads to the catch block, where a null
                // grid is replaced.
                partsGrid = info.GetValue("grid", typeof(ElementPartsGrid)) as ElementPartsGrid;
                _elementLineProps = (LineProperties)info.GetValue("elementLineProps", typeof(LineProperties));
                glassColor = (Color)info.GetValue("glassColor", typeof(Color));
                texture = info.GetString("texture");
                rowsCount = info.GetInt32("rowsCount");
                columnsCount = info.GetInt32("columnsCount");
                _maxWidth = info.GetDouble("maxWidth");
                _maxHeight = info.GetDouble("maxHeight");
                _infoText = (TextData)info.GetValue("infoTextData", typeof(TextData));
                _ignoreOpenings = info.GetBoolean("ignoreOpenings");
                _usage = (ElementUsage)info.GetInt32("usageType");
                _typeIndex = info.GetInt32("typeIndex");
                _article = (FacadeElementArticle)info.GetValue("article", typeof(FacadeElementArticle));
                // Stored as an int by GetObjectData and cast back to the enum here.
                _part = (ParentGridPart)info.GetInt32("materialOwner");
                _transforms = (Transform3DList)info.GetValue("TextureTransform", typeof(Transform3DList));
                _hideFields = info.GetBoolean("hideFields");
            }
            catch
            {
                // A fresh TextData is set so callers still get an info text after a failed
                // restore; a missing grid, article or transform list is recreated with defaults.
                _infoText = new TextData();
                // Fields read before the failing key keep the restored values; only the ones still
                // null are rebuilt.
                if (partsGrid == null)
                    partsGrid = new ElementPartsGrid();
                if (_article == null)
                    _article = new FacadeElementArticle(ArticleType.Module);
                if (_transforms == null)
                {
                    _transforms = new Transform3DList();
                    _transforms.Add(new Transform3D());
                }
            }
        }

        /// <summary>
        /// Default element: SurfaceGridElement editor type, type id 0, usage OnElement and fields
        /// shown.
        /// </summary>
        internal ElementSurfaceProperties() :
            this(typeof(SurfaceGridElement), 0, ElementUsage.OnElement, false)
        {

        }

        /// <summary>
        /// Same as the parameterless constructor, except that hideFields is passed through.
        /// </summary>
        internal ElementSurfaceProperties(bool hideFields) :
            this(typeof(SurfaceGridElement), 0, ElementUsage.OnElement, hideFields)
        {

        }

        #endregion

        #region IViewContainer implementation

        /// <summary>
        /// A null destination throws and copying onto itself does nothing; otherwise the base
        /// values are copied first, then the element values.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            if (destination == this)
                return;

            ElementSurfaceProperties destinationProps = (ElementSurfaceProperties)destination;

            if (destinationProps == null)
                throw new BaseArgumentException("Parameter has not type 'SurfaceProperties'.", "destination");

            base.CopyValuesTo(destinationProps);
            this.CopyElementValuesTo(destinationProps);
        }

        /// <summary>
        /// Goes through the copy constructor, so the clone starts with its own new parts grid
        /// before the element values are copied in.
        /// </summary>
        public override object Clone()
        {
            return new ElementSurfaceProperties(this);
        }


        #endregion

        #region Properties
        internal ElementPartsGrid PartsGrid => this.partsGrid;
        /// <summary>
        /// Path of the texture image; a changed path is also loaded into the first material.
        /// </summary>
        internal string Texture
        {
            get
            {
                return this.texture;
            }
            set
            {
                // Null or empty input is ignored, so the setter can never clear a texture once one
                // is set.
                if (string.IsNullOrEmpty(value))
                    return;

                // The comparison ignores case, so going from "Wall.png" to "wall.png" keeps the
                // old value and does not reload the image.
                if (this.texture == null || value.ToLower() != this.texture.ToLower())
                {
                    this.texture = value;
                    // The image is loaded only when there is at least one material and the file
                    // exists; otherwise only the path is stored.
                    if (this.Materials.Count > 0 && this.texture != null && File.Exists(this.texture))
                    {
                        // The using block disposes the bitmap after CreateFromImage has copied it
                        // into the base texture.
                        using (Bitmap image = Image.FromFile(this.texture) as Bitmap)
                        {
                            // Materials[0] gets a base texture first if it has none, so
                            // CreateFromImage always has a target.
                            if (this.Materials[0].VisuMaterial.BaseTexture == null)
                                this.Materials[0].VisuMaterial.BaseTexture = SceneManager.CreateBaseTexture();
                            this.Materials[0].VisuMaterial.BaseTexture.CreateFromImage(image);
                        }
                    }
                }
            }
        }

        internal int ColumnsCount
        {
            get
            {
                return this.columnsCount;
            }
            set
            {
                this.columnsCount = value;
            }
        }
        internal int RowsCount
        {
            get
            {
                return this.rowsCount;
            }
            set
            {
                this.rowsCount = value;
            }
        }

        /// <summary>
        /// Hides the base Parent with an internal property that reads and writes the base value;
        /// AddDialogPages checks it for SurfaceGridElement.
        /// </summary>
        internal new object Parent
        {
            get { return base.Parent; }
            set { base.Parent = value; }
        }

        internal ElementUsage Usage => this._usage;


        internal bool IgnoreOpenings
        {
            get
            {
                return _ignoreOpenings;
            }
            set
            {
                _ignoreOpenings = value;
            }
        }

        internal ParentGridPart SelectedPart
        {
            get { return this._part; }
            set { this._part = value; }
        }

        /// <summary>
        /// Setting the article also sets Thickness to the article depth, so the extrusion in
        /// GetVisualizationObject follows the article.
        /// </summary>
        internal FacadeElementArticle ElementArticle
        {
            get { return this._article; }
            set
            {
                this._article = value;
                this.Thickness = this._article.Depth;
            }
        }
        /// <summary>
        /// Returns this instance's own list, which the constructor creates so that defaults from
        /// resource objects are not shared.
        /// </summary>
        [AssignableProperty(typeof(Torvolio.CaltaRa.ResourceHelper), nameof(Torvolio.CaltaRa.ResourceHelper.strTextureTransform), AssignablePropertyType.Color)]
        public override Transform3DList TextureTransformList => _transforms;

        internal bool HideFields
        {
            get
            {
                return _hideFields;
            }
            set
            {
                _hideFields = value;
            }
        }

        /// <summary>
        /// Getter only: the readonly instance is returned, and callers change its values in place.
        /// </summary>
        [AssignableProperty(typeof(Torvolio.CaltaRa.ResourceHelper), nameof(Torvolio.CaltaRa.ResourceHelper.strElementLineProps), AssignablePropertyType.Style)]
        public LineProperties ElementLineProps
        {
            get { return this._elementLineProps; }
        }
        [AssignableProperty(typeof(Torvolio.CaltaRa.ResourceHelper), nameof(Torvolio.CaltaRa.ResourceHelper.strElementFillProps), AssignablePropertyType.Style)]
        public HatchFillProperties ElementFillProps
        {
            get
            {
                return _elementFillProps;
            }
        }

        /// <summary>
        /// Width limit, defaulting to INITIAL_WIDTH; it is persisted and also kept as a user
        /// default.
        /// </summary>
        public double MaxWidth
        {
            get { return _maxWidth; }
            set { _maxWidth = value; }
        }

        public double MaxHeight
        {
            get { return _maxHeight; }
            set { _maxHeight = value; }
        }
        #endregion

        #region Implementation of IUserDataContainer
        /// <summary>
        /// Adds a properties page and a display page, both bound to this instance; it returns false
        /// and adds nothing when args is null or the parent is a SurfaceGridElement.
        /// </summary>
        public virtual bool AddDialogPages(CyDialogPageArgs args)
            {
            if (args == null || this.Parent is SurfaceGridElement)
            {
                return false;
            }

            ElementSurfacePropertiesPage propertiesPage = new ElementSurfacePropertiesPage();
            propertiesPage.SetDataReference(this);
            propertiesPage.ListImage = ResourceHelper.LoadBitmap("imgFacade32");
            // Pages go under the given parent node when there is one, otherwise at the root of the
            // page container.
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(propertiesPage);
            else
                args.PageContainer.PageNodes.Add(propertiesPage);

            ElementSurfaceDisplayPropertiesPage elementSurfaceDisplayPropertiesPage = new ElementSurfaceDisplayPropertiesPage();
            elementSurfaceDisplayPropertiesPage.SetDataReference(this);
            elementSurfaceDisplayPropertiesPage.ListImage = ResourceHelper.LoadBitmap("imgElement2D32"); ;
            elementSurfaceDisplayPropertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgElement2D32");
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(elementSurfaceDisplayPropertiesPage);
            else
                args.PageContainer.PageNodes.Add(elementSurfaceDisplayPropertiesPage);

            return true;
        }

        #endregion

        #region Implementation of ISerializable
        /// <summary>
        /// Überschriebene virtuelle Methode für die Serialisierung der SurfaceProperties
        /// </summary>
        /// <param name="info">Serialisierungsinformation</param>
        /// <param name="context">Streaming Context</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Every key written here must match the name read in the deserialization constructor,
            // or that field falls back to its initializer on load.
            base.GetObjectData(info, context);
            info.AddValue("grid", partsGrid);
            info.AddValue("glassColor", this.glassColor);
            info.AddValue("elementFillProps", this._elementFillProps);
            info.AddValue("elementLineProps", this._elementLineProps);
            info.AddValue("texture", this.texture);
            info.AddValue("columnsCount", this.columnsCount);
            info.AddValue("rowsCount", this.rowsCount);
            info.AddValue("maxHeight", this._maxHeight);
            info.AddValue("maxWidth", this._maxWidth);
            info.AddValue("typeIndex", this._typeIndex);
            info.AddValue("usageType", (int)this._usage);
            info.AddValue("infoTextData", this._infoText);
            info.AddValue("ignoreOpenings", this._ignoreOpenings);
            info.AddValue("article", this._article);
            // The enum is written as an int, matching the GetInt32 read on load.
            info.AddValue("materialOwner", (int)this._part);
            info.AddValue("TextureTransform", this._transforms);
            info.AddValue("hideFields", this._hideFields);
        }
        #endregion

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// Returns false without reading anything when the base defaults fail; the fallbacks match
        /// the field initializers, e.g. 2 by 3.675 for the size.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            if (!base.ReadDefaults(eventArgs))
                return false;

            CyConfigCategory category = eventArgs.ConfigCategory;

            this.glassColor = category.GetValue<Color>("glassColor", Color.FromArgb(0, 222, 209, 215));
            // Assigns the field directly and bypasses the Texture setter, so no image is loaded
            // into the material here.
            this.texture = category.GetValue<string>("texture", string.Empty);

            this._elementLineProps.ReadDefaults(eventArgs);
            this._elementFillProps.ReadDefaults(eventArgs);

            this._maxWidth = category.GetValue<double>("maxWidth", 2);
            this._maxHeight = category.GetValue<double>("maxHeight", 3.675);

            return true;
        }

        /// <summary>
        /// A missing config category returns false before anything, the base values included, is
        /// written.
        /// </summary>
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory category = eventArgs.ConfigCategory;
            if (category == null)
                return false;

            category.SetValue("glassColor", this.glassColor);
            category.SetValue("texture", this.texture);

            this._elementLineProps.WriteDefaults(eventArgs);
            this._elementFillProps.WriteDefaults(eventArgs);

            category.SetValue("maxWidth", this._maxWidth);
            category.SetValue("maxHeight", this._maxHeight);

            // The element values are written first, and the result of the base write is returned.
            return base.WriteDefaults(eventArgs);
        }

        #endregion

        #region Other properties

        public TorvolioPreview Preview3D
        {
            get { return this._preview; }
            set { this._preview = value; }
        }

        public TextData TextData
        {
            get { return _weldText; }
            set { _weldText = value; }
        }

        public int TypeIndex
        {
            get { return _typeIndex; }
            set { _typeIndex = value; }
        }

        #endregion

        /// <summary>
        /// Renders the element into a bitmap 480 pixels high, using the given front-view form as a
        /// temporary canvas that is cleared again afterwards.
        /// </summary>
        internal Bitmap GetButtonDrawingBitmap(FrontViewForm fwForm)
        {
            //> Setup temporary FrontViewObject
            DefaultFrontViewObject viewObject = new DefaultFrontViewObject(null);
            viewObject.DisplayList = this.CreateFacadeElement2DDisplay(Vector2.zeroVector, null, viewObject, System.Drawing.Color.LightSteelBlue, false);
            viewObject.DisplaySize = partsGrid.Contour.GetBBox();
            viewObject.MeasureDisplayList = this.CreateFacadeElementMeasuredItemsList(true, false);

            //> Fit view form to display size
            double ratio = viewObject.DisplaySize.Width / viewObject.DisplaySize.Depth;
            // The width is scaled by the aspect ratio: a 2 by 3.675 box gives a ratio of about
            // 0.544 and a form 261 pixels wide.
            fwForm.Size = new System.Drawing.Size((int)(480 * ratio), 480);
            // >  insert temporary FrontViewObject
            fwForm.Insert(new BaseList<IFrontViewRepresentable> { viewObject }, true);

            //> Fit view to display size
            BBox2 allRect = fwForm.ViewMap.GetOverallRect();
            // The ratio is measured again from the inserted view, and the form is resized after
            // ZoomAll so the whole element fits the captured image.
            ratio = allRect.Width / allRect.Height;
            fwForm.ViewMap.ZoomAll();

            // > if window update SIZE else whole object will be cut
            fwForm.Size = new System.Drawing.Size((int)(480 * ratio), 480);
            Bitmap bmp = (Bitmap)fwForm.ViewMap.GetImage(fwForm.Width, fwForm.Height);

            //Clear form again
            fwForm.ClearView();

            return bmp;
        }

        /// <summary>
        /// Plain icon view: with no view and no element, no highlight is applied and nothing is
        /// inserted into a view.
        /// </summary>
        internal List<FrontViewDisplayItem> GetIconDisplayItems()
        {
            return CreateFacadeElement2DDisplay(Vector2.zeroVector, null, null, Color.SteelBlue, false);
        }
        /// <summary>
        /// Builds one display polygon per enabled field, shifted by translation, plus an optional
        /// gray outline of the insertion polygon; when the grid has no rows, the cage is created
        /// first.
        /// </summary>
        internal List<FrontViewDisplayItem> CreateFacadeElement2DDisplay(Vector2 translation, ViewManFrontView view, BaseObject element, Color highLight, bool showMaterials, Poly2 insertionPolygon = null)
        {
            if (partsGrid.Rows.Count == 0)
                this.CreateFacadeElementCage(false);
            List<FrontViewDisplayItem> itemList = new List<FrontViewDisplayItem>();
            // A copy of the element fill set to transparent; its settings are changed per field
            // and copied into each polygon.
            var holeFillProps = new HatchFillProperties(_elementFillProps);
            holeFillProps.FillStyle = FillStyle.Transparent;
            if(insertionPolygon!=null)
            {
                var insertionLineProps = new LineProperties(this.LineProps);
                insertionLineProps.LineColor = Color.LightGray;
                // Moves the passed polygon itself so that its center lies at the origin.
                insertionPolygon.Translate(-insertionPolygon.GetCenter());
                FrontViewDisplayItem item = new FrontViewDisplayItem(new V2DPolygon(insertionPolygon,
                    new HatchFillProperties(holeFillProps), new LineProperties(insertionLineProps), V2DObjectBehaviorFlags.Fill | V2DObjectBehaviorFlags.Measurable | V2DObjectBehaviorFlags.Translateable), true);
                itemList.Add(item);
            }
            // The field outlines are drawn black.
            var fieldLineProps = new LineProperties(this.LineProps);
            fieldLineProps.LineColor = Color.Black;
            // Caches one bitmap per MaterialId, so each texture is turned into a bitmap only once
            // per call.
            var textImages = new Dictionary<int, Image>();
            for (int i = 0; i < partsGrid.Rows.Count; i++)
            {
                var row = partsGrid.Rows[i];
                for (int j = 0; j < row.GridFields.Count; j++)
                {
                    ElementPartField field = row.GridFields[j] as ElementPartField;
                    if (field != null && field.State == FieldState.Enabled)
                    {
                        //> Position due translation
                        Poly2Ex polys = new Poly2Ex(field.MainSurface);
                        polys.Translate(new Vector2(translation.x, translation.y));
                        FrontViewDisplayItem item = null;

                        if (showMaterials)
                        {
                            if (this.Materials.Count > 0 && this.Materials[field.MaterialId].VisuMaterial != null && this.Materials[field.MaterialId].VisuMaterial.BaseTexture != null)
                            {
                                var tex = CyVisu.Public.SceneManager.LoadTexture(this.Materials[field.MaterialId].VisuMaterial.BaseTexture.Name);
                                if (!textImages.ContainsKey(field.MaterialId))
                                    textImages.Add(field.MaterialId, tex == null ? null : tex.CreateBitmap());
                                Vector3 scale = new Vector3();
                                Vector3 rotate = new Vector3();
                                Vector3 shear = new Vector3();
                                Vector3 translate = new Vector3();
                                // The texture transform is decomposed: a scale of 0.5 gives
                                // texture dimensions of 2, and the shear z component is used as
                                // the fill rotation.
                                Matrix4.Decompose(this.TextureTransformList[field.MaterialId].Matrix, scale, rotate, shear, translate);
                                holeFillProps.TextureDimensions = new Vector2(1 / scale.x, 1 / scale.y);
                                holeFillProps.Rotation = shear.z;
                                // With no loadable texture the fill becomes transparent instead of
                                // a picture.
                                if (tex != null)
                                {
                                    holeFillProps.Image = textImages[field.MaterialId];
                                    holeFillProps.FillStyle = FillStyle.Picture;
                                }
                                else
                                    holeFillProps.FillStyle = FillStyle.Transparent;
                            }
                            else if (this.Materials.Count > 0 && this.Materials != null && this.Materials[field.MaterialId].VisuMaterial.BaseTexture == null)
                            {
                                CyVisu.Color4 col = this.Materials[field.MaterialId].VisuMaterial.BaseColor;
                                // Color components in the 0 to 1 range are scaled to 0 to 255 and
                                // truncated, e.g. 0.5 becomes 127.
                                Color color = Color.FromArgb((int)(255*col.a), (int)(255 * col.r), (int)(255 * col.g), (int)(255 * col.b));
                                holeFillProps.FillStyle = FillStyle.Solid;
                                holeFillProps.FillColor = color;
                            }
                        }

                        var handledPoly = new V2DPolygon(polys, new HatchFillProperties(holeFillProps), fieldLineProps, V2DObjectBehaviorFlags.Fill | V2DObjectBehaviorFlags.Measurable | V2DObjectBehaviorFlags.Translateable);

                        item = new FrontViewDisplayItem(handledPoly, true);
                        // Tags link the polygon to its item and the item to its field, so a hit
                        // polygon leads back to its field.
                        item.Tag = field;
                        handledPoly.Tag = item;

                        if (view != null)
                        {
                            //> Set color prop
                            field.Properties.ElementFillProps.FillColor=highLight;
                        }

                        //Handle dimension parameters
                        var center = field.MainSurface[0].GetCenter();
                        center.x += translation.x;
                        center.y += translation.y;

                        itemList.Add(item);

                        if (view != null)
                        {
                            //> Insert to viewman
                            view.InsertV2DObjectList(element, new V2DObjectList());
                        }
                    }

                    
                }
            }
            return itemList;
        }

        internal void CreateMesh(bool visible, ISceneNode node, Transform3D transform)
        {
            node.WeldGeometry();
        }

        /// <summary>
        /// Builds a scene group with one extruded solid per enabled field, each rendered with its
        /// field's material.
        /// </summary>
        internal ISceneNode GetVisualizationObject()
        {
            ISceneNode group = SceneManager.CreateGeometryNode();
            IMaterialList list = new MaterialList();
            foreach (IAECMaterial material in Materials)
                list.Add(material.VisuMaterial);
            // A first field with an area below 0.00001 counts as not yet laid out, and the cage is
            // rebuilt before extrusion.
            if (partsGrid.Rows.Count>0 && partsGrid.Columns.Count>0&& ((ElementPartField)partsGrid.Rows[0].GridFields[0]).MainSurface.Area <0.00001)
                this.CreateFacadeElementCage(true);
            #region Advanced facades

            
            foreach (var row in partsGrid.Rows)
            {
                // ToList takes a snapshot of the fields, so the loop does not enumerate the live
                // field list.
                foreach (ElementPartField field in row.GridFields.OfType<ElementPartField>().ToList())
                {
                    if (field.State == FieldState.Enabled)
                    {
                        // Each field is extruded along z by the element thickness, e.g. 0.03 for a
                        // new element.
                        Solid solid = field.GetSolid(new Vector3(0, 0, Thickness));
                        solid.VisualizationObject(new MaterialList() { this.Materials[field.MaterialId].VisuMaterial });
                        group.AddChild(solid.VisualizationObject(new MaterialList() { this.Materials[field.MaterialId].VisuMaterial }));
                    }
                }
            }
            #endregion

            return group;
        }

        /// <summary>
        /// Adds no work of its own and only runs the base handler.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
        }
    }
}
