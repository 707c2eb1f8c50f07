/*
 * Holds the settings of one flat solar area and supplies the two dialog pages that edit them and
 * show results. SolarAreaProperties keeps a contour polygon, a module grid, a module type, three
 * line styles, a text style and a direction flag, and derives a font from the text style whenever
 * that style changes. Instances are cloned through the copy constructor, stored through
 * GetObjectData and the serialization constructor under version 10, and copied into another
 * instance by CopyValuesTo and Set. AddDialogPages binds a properties page and a results page to
 * the same instance. The results page prices a cloned parts list against a rebuilt copy of the
 * area that carries the other pages' pending edits, and copies that list back to the area when the
 * dialog closes with OK.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Text;
using System.Resources;
using System.Runtime.Serialization;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat
{
    #region SolarAreaProperties

    /// <summary>
    /// The base constructor gets BaseSolarArea as the element type. The keys written in
    /// GetObjectData must match the keys read in the serialization constructor, or loading fails
    /// into the logged catch.
    /// </summary>
    [Serializable]
    [Torvolio.PrilaZo.Attributes.ClassVersion(10)]
    public class SolarAreaProperties : AECProperties, Torvolio.CyGUI.Base.ICyDialogPageProvider, Torvolio.CyGUI.Base.ICyDialogDefaultsProvider, Torvolio.PrilaZo.IAssignableObject
    {
        #region Members

        /// <summary>
        /// Readonly, so Set changes the polygon's values in place rather than replacing it, and a
        /// reference taken from Contour stays current.
        /// </summary>
        readonly Poly3Ex ePoly;
        /// <summary>
        /// The grid keeps a back reference to its owner, so every path that clones, copies or loads
        /// it resets that owner (Set, OnReconstructReferences).
        /// </summary>
        Torvolio.PlugIns.SolarPlants.Flat.Internals.Grid eGrid;
        /// <summary>
        /// Null after the default constructor until ReadDefaults or Set assigns it. ReadDefaults
        /// stores an empty string when the key is missing.
        /// </summary>
        string eModuleType;
        /// <summary>
        /// This style and the next two are readonly and are updated in place through CopyValuesFrom
        /// and ReadDefaults.
        /// </summary>
        readonly Torvolio.CyGUI.Drawing.LineProperties eAreaLineProps;
        readonly Torvolio.CyGUI.Drawing.LineProperties eModuleLineProps;
        readonly Torvolio.CyGUI.Drawing.LineProperties eSystemLineProps;
        /// <summary>
        /// Source of eFont, so any change to it has to be followed by CreateFont.
        /// </summary>
        readonly Torvolio.CyGUI.Drawing.TextData eTextData;
        bool eDefaultDirY;
        /// <summary>
        /// Owned by this instance. It is disposed before each replacement in CreateFont and in
        /// Dispose.
        /// </summary>
        System.Drawing.Font eFont;
        bool disposed;
        /// <summary>
        /// Not serialized. Set copies it and the properties page reads it to enable or disable its
        /// common group. It defaults to true.
        /// </summary>
        bool eEnableBoxCommon = true;
        /// <summary>
        /// Stamped into DataVersion on construction and before each write. It matches the
        /// ClassVersion attribute value of 10.
        /// </summary>
        const int serialVersion = 10;

        #endregion

        #region Constructor

        /// <summary>
        /// Default values are a black 0.25 area line, an orange-red 0.18 module line, a blue-violet
        /// 0.18 system line, the text style from CreateTextData and DefaultDirY false. The grid is
        /// created with this instance as its owner.
        /// </summary>
        public SolarAreaProperties()
            : base(typeof(BaseSolarArea), 0)
        {
            this.DataVersion = SolarAreaProperties.serialVersion;

            this.ePoly = new Poly3Ex();
            this.eGrid = new Torvolio.PlugIns.SolarPlants.Flat.Internals.Grid(this);

            this.eAreaLineProps = new Torvolio.CyGUI.Drawing.LineProperties(0.25F, System.Drawing.Color.Black);
            this.eModuleLineProps = new Torvolio.CyGUI.Drawing.LineProperties(0.18F, System.Drawing.Color.OrangeRed);
            this.eSystemLineProps = new Torvolio.CyGUI.Drawing.LineProperties(0.18F, System.Drawing.Color.BlueViolet);

            this.eTextData = CreateTextData();

            this.eDefaultDirY = false;

            // Must come after eTextData is assigned, because the font is built from it.
            this.CreateFont();
        }

        /// <summary>
        /// Deep-copies the contour, grid, line styles and text style, then props.Set(this, true)
        /// copies the scalar fields. Passing true skips the object copies already done here and
        /// still reparents the cloned grid to the new instance.
        /// </summary>
        protected SolarAreaProperties(SolarAreaProperties props)
            : base(props)
        {
            this.DataVersion = SolarAreaProperties.serialVersion;

            this.ePoly = new Poly3Ex(props.ePoly);
            // The clone's owner is corrected to this instance by the Set call below.
            this.eGrid = ((props.eGrid != null) ? props.eGrid.Clone() as Torvolio.PlugIns.SolarPlants.Flat.Internals.Grid : null);

            this.eAreaLineProps = new Torvolio.CyGUI.Drawing.LineProperties(props.eAreaLineProps);
            this.eModuleLineProps = new Torvolio.CyGUI.Drawing.LineProperties(props.eModuleLineProps);
            this.eSystemLineProps = new Torvolio.CyGUI.Drawing.LineProperties(props.eSystemLineProps);

            this.eTextData = new Torvolio.CyGUI.Drawing.TextData(props.eTextData);

            // Runs before CreateFont, so the font is built from the text data copied above.
            props.Set(this, true);
            this.CreateFont();
        }

        /// <summary>
        /// Reads back the keys written by GetObjectData. If any read throws, the exception is
        /// logged and swallowed, and the fields after the failing read keep their default values.
        /// The grid's owner is restored later in OnReconstructReferences.
        /// </summary>
        protected SolarAreaProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            try
            {
                this.ePoly = (Poly3Ex)info.GetValue("Contour", typeof(Poly3Ex));
                this.eGrid = (Torvolio.PlugIns.SolarPlants.Flat.Internals.Grid)info.GetValue("Grid", typeof(Torvolio.PlugIns.SolarPlants.Flat.Internals.Grid));
                this.eModuleType = info.GetString("moduleType");

                this.eAreaLineProps = (Torvolio.CyGUI.Drawing.LineProperties)info.GetValue("AreaLineProps", typeof(Torvolio.CyGUI.Drawing.LineProperties));
                this.eModuleLineProps = (Torvolio.CyGUI.Drawing.LineProperties)info.GetValue("ModuleLineProps", typeof(Torvolio.CyGUI.Drawing.LineProperties));
                this.eSystemLineProps = (Torvolio.CyGUI.Drawing.LineProperties)info.GetValue("SystemLineProps", typeof(Torvolio.CyGUI.Drawing.LineProperties));

                this.eTextData = (Torvolio.CyGUI.Drawing.TextData)info.GetValue("TextData", typeof(Torvolio.CyGUI.Drawing.TextData));

                this.eDefaultDirY = info.GetBoolean("defaultDirY");
            }
            catch (Exception e) { Torvolio.PrilaZo.Logging.Log(this, e); }

            // Outside the try, so the font is rebuilt even after a logged read failure.
            this.CreateFont();
        }

        #endregion

        #region Dispose

        /// <summary>
        /// The font is released only when disposing is true. The finally block makes sure the base
        /// Dispose runs even if releasing the font throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (!this.disposed)
                {
                    if (disposing)
                    {
                        if (this.eFont != null) { this.eFont.Dispose(); this.eFont = null; }
                    }
                }
                this.disposed = true;
            }
            finally { base.Dispose(disposing); }
        }

        #endregion

        #region Clone

        /// <summary>
        /// A deep copy through the copy constructor, so the clone shares no contour, grid or style
        /// objects with this instance.
        /// </summary>
        public override object Clone()
        {
            return new SolarAreaProperties(this);
        }

        #endregion

        #region GetObjectData

        /// <summary>
        /// The enable flag and the font are not stored. The font is rebuilt from TextData when the
        /// object is loaded.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            this.DataVersion = SolarAreaProperties.serialVersion;

            base.GetObjectData(info, context);

            info.AddValue("Contour", this.ePoly);
            info.AddValue("Grid", this.eGrid);
            info.AddValue("moduleType", this.eModuleType);

            info.AddValue("AreaLineProps", this.eAreaLineProps);
            info.AddValue("ModuleLineProps", this.eModuleLineProps);
            info.AddValue("SystemLineProps", this.eSystemLineProps);

            info.AddValue("TextData", this.eTextData);
            info.AddValue("defaultDirY", this.eDefaultDirY);
        }

        #endregion

        #region CopyValuesTo

        /// <summary>
        /// Throws on a null destination and does nothing when copying onto itself. The base copies
        /// its own values first, then Set(o, false) copies every field of this class into the
        /// destination's existing objects.
        /// </summary>
        public override void CopyValuesTo(Torvolio.CyGUI.Base.CyDialogData destination)
        {
            if (ReferenceEquals(destination, null))
                throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");

            if (ReferenceEquals(destination, this)) return;

            SolarAreaProperties o = (SolarAreaProperties)destination;
            if (ReferenceEquals(o, null))
                throw new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'SolarAreaProperties'.", "destination");

            base.CopyValuesTo(o);

            this.Set(o, false);
        }

        #endregion

        #region OnReconstructReferences

        /// <summary>
        /// After deserialization the grid still lacks its owner. It is reattached to this instance
        /// and then reconstructed with true.
        /// </summary>
        public override void OnReconstructReferences()
        {
            base.OnReconstructReferences();

            if (this.eGrid != null)
            {
                this.eGrid.SetParent(this);
                this.eGrid.Reconstruct(true);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Returns the live polygon and not a copy, so changes made through it alter this instance.
        /// </summary>
        public Torvolio.CyMath.Geo3D.Poly3Ex Contour { get { return this.ePoly; } }

        /// <summary>
        /// The setter stores the grid as given and does not call SetParent, so the grid keeps
        /// whatever owner it already had.
        /// </summary>
        public Torvolio.PlugIns.SolarPlants.Flat.Internals.Grid Grid
        {
            get { return this.eGrid; }
            set { this.eGrid = value; }
        }

        public string ModuleType
        {
            get { return this.eModuleType; }
            set { this.eModuleType = value; }
        }

        /// <summary>
        /// Marked as assignable, so an external property assignment can change it.
        /// OnAssignedProperties then runs afterwards.
        /// </summary>
        [Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute(typeof(Torvolio.CaltaRa.ResourceHelper), "strContourLineProps", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Default)]
        public Torvolio.CyGUI.Drawing.LineProperties AreaLineProps { get { return this.eAreaLineProps; } }

        public Torvolio.CyGUI.Drawing.LineProperties ModuleLineProps { get { return this.eModuleLineProps; } }

        public Torvolio.CyGUI.Drawing.LineProperties SystemLineProps { get { return this.eSystemLineProps; } }

        [Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute(typeof(Torvolio.CyCore.ResourceHelper), "strTextData", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Data)]
        public Torvolio.CyGUI.Drawing.TextData TextData { get { return this.eTextData; } }

        internal bool EnableBoxCommon { get { return this.eEnableBoxCommon; } set { this.eEnableBoxCommon = value; } }

        public bool DefaultDirY { get { return this.eDefaultDirY; } set { this.eDefaultDirY = value; } }

        /// <summary>
        /// Owned and replaced by this instance, so a caller that holds it past a CreateFont call
        /// holds a disposed font.
        /// </summary>
        internal System.Drawing.Font Font { get { return this.eFont; } }

        #endregion

        #region Torvolio.CyGUI.Base.ICyDialogPageProvider

        /// <summary>
        /// Returns false for null args. Otherwise both pages are bound to this same instance and
        /// added under ParentPageNode when one is given, else at the container root. The properties
        /// page is added before the results page, so it comes first in the page order.
        /// </summary>
        public bool AddDialogPages(Torvolio.CyGUI.Base.CyDialogPageArgs args)
        {
            if (ReferenceEquals(args, null)) return false;

            SolarAreaPropertiesPage page = new SolarAreaPropertiesPage();
            page.SetDataReference(this);
            page.ListImage = Torvolio.PlugIns.SolarPlants.Resources.Images.imgSolar32;
            page.TreeImage = Torvolio.PlugIns.SolarPlants.Resources.Images.imgSolar16;

            if (!ReferenceEquals(args.ParentPageNode, null))
            {
                args.ParentPageNode.PageNodes.Add(page);
            }
            else
            {
                args.PageContainer.PageNodes.Add(page);
            }

            SolarAreaResultsPage pageResults = new SolarAreaResultsPage();
            pageResults.SetDataReference(this);
            pageResults.ListImage = Torvolio.PlugIns.SolarPlants.Resources.Images.imgCalc32;
            pageResults.TreeImage = Torvolio.PlugIns.SolarPlants.Resources.Images.imgCalc16;

            if (!ReferenceEquals(args.ParentPageNode, null))
            {
                args.ParentPageNode.PageNodes.Add(pageResults);
            }
            else
            {
                args.PageContainer.PageNodes.Add(pageResults);
            }

            return true;
        }

        #endregion

        #region Torvolio.CyGUI.Base.ICyDialogDefaultsProvider

        /// <summary>
        /// Returns false without changing anything when the category is null. Missing keys fall
        /// back to an empty module type and false. Each style reads its own defaults from the same
        /// event args. The contour and grid are not part of the defaults.
        /// </summary>
        public bool ReadDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs)
        {
            Torvolio.PrilaZo.Configuration.CyConfigCategory category = eventArgs.ConfigCategory;
            if (ReferenceEquals(category, null)) return false;

            this.eModuleType = category.GetValue<string>("moduleType", string.Empty);

            this.eAreaLineProps.ReadDefaults(eventArgs);
            this.eModuleLineProps.ReadDefaults(eventArgs);
            this.eSystemLineProps.ReadDefaults(eventArgs);
            this.eTextData.ReadDefaults(eventArgs);

            this.eDefaultDirY = category.GetValue<bool>("defaultDirY", false);

            return true;
        }

        /// <summary>
        /// Writes the same keys that ReadDefaults reads. The return value is the outcome of
        /// persisting the configuration, so a failed save is reported as false.
        /// </summary>
        public bool WriteDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs)
        {
            Torvolio.PrilaZo.Configuration.CyConfigCategory category = eventArgs.ConfigCategory;
            if (ReferenceEquals(category, null)) return false;

            category.SetValue("moduleType", this.eModuleType);

            this.eAreaLineProps.WriteDefaults(eventArgs);
            this.eModuleLineProps.WriteDefaults(eventArgs);
            this.eSystemLineProps.WriteDefaults(eventArgs);
            this.eTextData.WriteDefaults(eventArgs);

            category.SetValue("defaultDirY", this.eDefaultDirY);

            return category.Configuration.PersistChanges();
        }

        #endregion

        #region Torvolio.PrilaZo.IAssignableObject

        /// <summary>
        /// Called after assignable properties are applied. The text style may have changed, so the
        /// font is rebuilt.
        /// </summary>
        public void OnAssignedProperties(params object[] parameters)
        {
            this.CreateFont();
        }

        #endregion

        #region Set

        /// <summary>
        /// Copies from this instance into o. With setCat false, every value is copied into o's
        /// existing objects. With setCat true, only the scalar fields are copied, for the copy
        /// constructor whose objects are already cloned. In both modes o's grid is pointed back at
        /// o.
        /// </summary>
        void Set(SolarAreaProperties o, bool setCat)
        {
            if (!setCat)
            {
                // Compared before the copy, because the two are equal afterwards. The font is
                // rebuilt only when the text style actually differs.
                bool changeTextData = !this.eTextData.Equals(o.eTextData);

                o.ePoly.CopyValuesFrom(this.ePoly);
                o.eGrid.CopyValuesFrom(this.eGrid);

                o.eAreaLineProps.CopyValuesFrom(this.eAreaLineProps);
                o.eModuleLineProps.CopyValuesFrom(this.eModuleLineProps);
                o.eSystemLineProps.CopyValuesFrom(this.eSystemLineProps);

                o.eTextData.CopyValuesFrom(this.eTextData);

                if (changeTextData) o.CreateFont();
            }

            // The name, module type, direction flag and enable flag are copied in both modes.
            o.objectName = this.objectName;

            o.eModuleType = this.eModuleType;

            o.eDefaultDirY = this.eDefaultDirY;

            o.eEnableBoxCommon = this.eEnableBoxCommon;

            // Makes o's grid refer to o as its owner, whether the grid was cloned in the copy
            // constructor or filled by CopyValuesFrom.
            o.eGrid.SetParent(o);
        }

        #endregion

        #region Helper

        /// <summary>
        /// Disposes the previous font before replacing it, so repeated calls do not leave fonts
        /// undisposed.
        /// </summary>
        void CreateFont()
        {
            if (this.eFont != null) this.eFont.Dispose();
            this.eFont = this.eTextData.CreateFont();
        }

        #endregion

        #region Static

        /// <summary>
        /// Default text style: 2.5 height, centered both ways, world height 0.15, scaled.
        /// </summary>
        static Torvolio.CyGUI.Drawing.TextData CreateTextData()
        {
            return new Torvolio.CyGUI.Drawing.TextData()
            {
                Height = 2.5F,
                HAlign = Torvolio.CyGUI.Drawing.HAlignment.Center,
                VAlign = Torvolio.CyGUI.Drawing.VAlignment.Center,
                WorldHeight = 0.15,
                Scaled = true
            };
        }

        #endregion
    }
    #endregion

    #region SolarAreaPropertiesPage

    public partial class SolarAreaPropertiesPage : Torvolio.CyGUI.Base.CyUserDialogPage
    {
        #region Members

        /// <summary>
        /// Reset to a zero vector each time the controls are built.
        /// </summary>
        Vector2 peLastLoc;

        private System.Windows.Forms.GroupBox grpArea;
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Label lblLevelAbs;
        private System.Windows.Forms.Label lblArea;
        private System.Windows.Forms.Label lblLevelRel;
        private NumericEditor numLevelAbs;
        private NumericEditor numArea;
        private NumericEditor numLevelRel;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvAreaLineProps;
        private System.Windows.Forms.Label lblAreaLineProps;
        private Torvolio.CyGUI.Controls.TextDataSelector textDataSelector;
        private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvModuleLineProps;
        private System.Windows.Forms.Label lblModuleLineProps;
        private System.Windows.Forms.Label lblTextData;
        private GroupBox grpDrawing;
        private GroupBox grpCommon;
        private Label lblModuleFieldSize;
        private Label lblModule;
        private Label label1;
        private TextBox edtSolarPlantName;
        private Label label2;
        #endregion

        #region Constructor

        public SolarAreaPropertiesPage() : this(false) { }

        /// <summary>
        /// With preInitialize true, only the size and caption are read from resources and the
        /// controls are built later in PostInitialize. Otherwise they are built at once.
        /// </summary>
        public SolarAreaPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                this.preInitialized = true;

                ResourceManager resources = new ResourceManager(typeof(SolarAreaPropertiesPage));

                this.preInitSize = (Size)resources.GetObject("$this.Size");
                this.preInitText = resources.GetString("$this.Text");
            }
            else this.InitControls();
        }

        #endregion

        #region Dispose

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region OnInitDialogPage

        /// <summary>
        /// Returns when Data is not a SolarAreaProperties. The common group is hidden when the
        /// parent area's row element type is not SolarModulRowElement. A null parent leaves the
        /// group visible.
        /// </summary>
        protected override void OnInitDialogPage(object sender, Torvolio.CyGUI.Base.CyInitDialogEventArgs e)
        {
            SolarAreaProperties props = this.Data as SolarAreaProperties;
            if (ReferenceEquals(props, null)) return;

            BaseSolarArea area = props.Parent as BaseSolarArea;
            if (!ReferenceEquals(area, null) && area.RowElementType != typeof(SolarModulRowElement))
            {
                this.grpCommon.Visible = false;

                // The groups below move up by the gap the hidden group leaves. Example:
                // grpCommon.Top 10 and grpArea.Top 80 give diffY 70, so grpArea moves to 10 and
                // grpDrawing moves up by 70.
                int diffY = this.grpArea.Top - this.grpCommon.Top;
                this.grpArea.Top -= diffY;
                this.grpDrawing.Top -= diffY;
            }

            this.EnableControls();

            // The same flag also disables the module label and the text selector, which sits in
            // the drawing group.
            this.grpCommon.Enabled = props.EnableBoxCommon;
            this.lblModule.Enabled = props.EnableBoxCommon;
            this.textDataSelector.Enabled = props.EnableBoxCommon;

            // The controls receive the properties' own text and line-style objects rather than
            // copies.
            this.textDataSelector.TextData = props.TextData;

            this.prvAreaLineProps.LineProperties = props.AreaLineProps;
            this.prvModuleLineProps.LineProperties = props.ModuleLineProps;

            base.OnInitDialogPage(sender, e);
        }

        #endregion

        #region UpdateDialogData

        /// <summary>
        /// The updatingDialogData flag blocks reentrant calls with NoResult. With updateDialogData
        /// true, the name moves from the text box into the data; with false, it moves the other
        /// way. The read-only level and area fields are refreshed in both cases. A logged exception
        /// leaves the result at the value set before the failure, or at OK.
        /// </summary>
        protected override Torvolio.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (this.updatingDialogData) return Torvolio.CyGUI.Base.UpdateDialogDataResult.NoResult;

            SolarAreaProperties props = this.Data as SolarAreaProperties;
            if (ReferenceEquals(props, null)) return Torvolio.CyGUI.Base.UpdateDialogDataResult.NotUpdated;

            Torvolio.CyGUI.Base.UpdateDialogDataResult result = Torvolio.CyGUI.Base.UpdateDialogDataResult.OK;

            this.updatingDialogData = true;
            try
            {
                if (updateDialogData)
                {
                    props.ObjectName = this.edtSolarPlantName.Text;

                    result = Torvolio.CyGUI.Base.UpdateDialogDataResult.DataUpdated;
                }
                else
                {
                    this.edtSolarPlantName.Text = props.ObjectName;

                    result = Torvolio.CyGUI.Base.UpdateDialogDataResult.ControlsUpdated;
                }

                this.EnableControls();
                // Data.Parent is the same area object as props.Parent.
                this.OnUpdateDialogData(this.Data.Parent as Torvolio.PlugIns.SolarPlants.Flat.BaseSolarArea);
            }
            catch (Exception e) { Torvolio.PrilaZo.Logging.Log(this, e); }
            finally { this.updatingDialogData = false; }

            return result;
        }

        /// <summary>
        /// The absolute level is the z of the area transformation's translation, and the relative
        /// level subtracts the z of the foil's working-plane point. Example: translation z 12.5 and
        /// plane z 10.0 give 12.5 and 2.5. Without an area or a foil, all three fields show 0.
        /// </summary>
        void OnUpdateDialogData(Torvolio.PlugIns.SolarPlants.Flat.BaseSolarArea area)
        {
            if (!ReferenceEquals(area, null) && !ReferenceEquals(area.Foil, null))
            {
                Torvolio.CyMath.Vector3 loc = area.Transformation.ExtractTranslate();
                this.numLevelAbs.Value = loc.z;
                this.numLevelRel.Value = loc.z - area.Foil.WorkingPlane.PlanePoint.z;
                this.numArea.Value = area.Props.Contour.Area;
            }
            else
            {
                this.numLevelAbs.Value = 0.0;
                this.numLevelRel.Value = 0.0;
                this.numArea.Value = 0.0;
            }
        }

        void EnableControls()
        {
        }

        #endregion

        #region PostInitialize

        /// <summary>
        /// Builds the controls that a pre-initialized constructor deferred.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            this.InitControls();
        }

        #endregion

        #region InitControls

        /// <summary>
        /// Runs after CreateControls, because the handlers attach to controls created there.
        /// Changes in the text selector and the area-line preview are reported through
        /// OnNonVisualParamChanged.
        /// </summary>
        void InitControls()
        {
            this.CreateControls();

            this.peLastLoc = new Vector2();

            this.textDataSelector.TextDataChanged+=new TextDataChangedEventHandler(this.OnNonVisualParamChanged);
            this.prvAreaLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnNonVisualParamChanged);

        }

        #endregion

        #region CreateControls

        /// <summary>
        /// Sizes, positions and texts come from the page's resources through ApplyResources. Layout
        /// and editor initialisation are suspended during setup and resumed at the end. The three
        /// numeric editors are read-only displays.
        /// </summary>
        void CreateControls()
        {

            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarAreaPropertiesPage));

            this.grpArea = new System.Windows.Forms.GroupBox();
            this.lblLevelAbs = new System.Windows.Forms.Label();
            this.lblArea = new System.Windows.Forms.Label();
            this.lblLevelRel = new System.Windows.Forms.Label();

            this.numLevelAbs = new NumericEditor();
            this.numLevelRel = new NumericEditor();
            this.numArea = new NumericEditor();

            this.lblModuleFieldSize = new System.Windows.Forms.Label();

            this.grpDrawing = new System.Windows.Forms.GroupBox();
            this.lblModuleLineProps = new System.Windows.Forms.Label();
            this.grpCommon = new System.Windows.Forms.GroupBox();

            this.prvModuleLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.textDataSelector = new Torvolio.CyGUI.Controls.TextDataSelector();
            this.lblAreaLineProps = new System.Windows.Forms.Label();
            this.prvAreaLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            this.lblTextData = new System.Windows.Forms.Label();

            this.lblModule = new Label();
            this.label1 = new Label();
            this.edtSolarPlantName = new TextBox();
            this.label2 = new Label();

            this.grpArea.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLevelAbs)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLevelRel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numArea)).BeginInit();
            this.grpDrawing.SuspendLayout();
            this.grpCommon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();

            // 
            // grpArea
            // 
            this.grpArea.Controls.Add(this.numLevelAbs);
            this.grpArea.Controls.Add(this.numLevelRel);
            this.grpArea.Controls.Add(this.numArea);
            this.grpArea.Controls.Add(this.lblLevelAbs);
            this.grpArea.Controls.Add(this.lblArea);
            this.grpArea.Controls.Add(this.lblLevelRel);
            resources.ApplyResources(this.grpArea, "grpArea");
            this.grpArea.Name = "grpArea";
            this.grpArea.TabStop = false;

            // 
            // numLevelAbs
            // 
            this.numLevelAbs.BackColor = Color.Transparent;
            this.numLevelAbs.Editable = false;
            resources.ApplyResources(this.numLevelAbs, "numLevelAbs");
            // Both level editors accept values down to -100 m. The area editor below is capped at
            // 1,000,000 m².
            this.numLevelAbs.MinValue = -100.0;
            this.numLevelAbs.Name = "numLevelAbs";
            this.numLevelAbs.ValueType = Torvolio.CyGUI.Controls.NumericValueType.wuUnit_m;

            // 
            // numLevelRel
            // 
            this.numLevelRel.BackColor = Color.Transparent;
            this.numLevelRel.Editable = false;
            resources.ApplyResources(this.numLevelRel, "numLevelRel");
            this.numLevelRel.MinValue = -100.0;
            this.numLevelRel.Name = "numLevelRel";
            this.numLevelRel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.wuUnit_m;

            // 
            // numArea
            // 
            this.numArea.BackColor = Color.Transparent;
            this.numArea.Editable = false;
            resources.ApplyResources(this.numArea, "numArea");
            this.numArea.MaxValue = 1000000.0;
            this.numArea.Name = "numArea";
            this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.wuUnit_m2;

            //
            // lblLevelAbs
            //
            resources.ApplyResources(this.lblLevelAbs, "lblLevelAbs");
            this.lblLevelAbs.Name = "lblLevelAbs";

            // 
            // lblArea
            // 
            resources.ApplyResources(this.lblArea, "lblArea");
            this.lblArea.Name = "lblArea";

            // 
            // lblLevelRel
            // 
            resources.ApplyResources(this.lblLevelRel, "lblLevelRel");
            this.lblLevelRel.Name = "lblLevelRel";

            // 
            // grpDrawing
            // 
            this.grpDrawing.Controls.Add(this.lblModuleLineProps);
            this.grpDrawing.Controls.Add(this.prvModuleLineProps);
            this.grpDrawing.Controls.Add(this.textDataSelector);
            this.grpDrawing.Controls.Add(this.lblAreaLineProps);
            this.grpDrawing.Controls.Add(this.prvAreaLineProps);
            this.grpDrawing.Controls.Add(this.lblTextData);
            resources.ApplyResources(this.grpDrawing, "grpDrawing");
            this.grpDrawing.Name = "grpDrawing";
            this.grpDrawing.TabStop = false;

            // 
            // lblModuleLineProps
            // 
            resources.ApplyResources(this.lblModuleLineProps, "lblModuleLineProps");
            this.lblModuleLineProps.Name = "lblModuleLineProps";

            // 
            // prvModuleLineProps
            // 
            this.prvModuleLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvModuleLineProps, "prvModuleLineProps");
            this.prvModuleLineProps.Name = "prvModuleLineProps";

            // 
            // textDataSelector
            // 
            resources.ApplyResources(this.textDataSelector, "textDataSelector");
            this.textDataSelector.Name = "textDataSelector";
            this.textDataSelector.TextPositionControlsEnabled = true;

            // 
            // lblAreaLineProps
            // 
            resources.ApplyResources(this.lblAreaLineProps, "lblAreaLineProps");
            this.lblAreaLineProps.Name = "lblAreaLineProps";

            // 
            // prvAreaLineProps
            // 
            this.prvAreaLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvAreaLineProps, "prvAreaLineProps");
            this.prvAreaLineProps.Name = "prvAreaLineProps";

            // 
            // lblTextData
            // 
            resources.ApplyResources(this.lblTextData, "lblTextData");
            this.lblTextData.Name = "lblTextData";

            // 
            // grpCommon
            // 
            this.grpCommon.Controls.Add(this.lblModuleFieldSize);
            this.grpCommon.Controls.Add(this.label1);
            this.grpCommon.Controls.Add(this.lblModule);
            resources.ApplyResources(this.grpCommon, "grpCommon");
            this.grpCommon.Name = "grpCommon";
            this.grpCommon.TabStop = false;

            // 
            // lblModuleFieldSize
            // 
            resources.ApplyResources(this.lblModuleFieldSize, "lblModuleFieldSize");
            this.lblModuleFieldSize.Name = "lblModuleFieldSize";

            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";

            // 
            // lblModule
            // 
            resources.ApplyResources(this.lblModule, "lblModule");
            this.lblModule.Name = "lblModule";

            // 
            // edtSolarPlantName
            // 
            resources.ApplyResources(this.edtSolarPlantName, "edtSolarPlantName");
            this.edtSolarPlantName.Name = "edtSolarPlantName";

            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";

            // The name box and its label sit directly on the page, outside the three groups.
            this.Controls.Add(this.edtSolarPlantName);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.grpCommon);
            this.Controls.Add(this.grpDrawing);
            this.Controls.Add(this.grpArea);
            this.Name = "SolarAreaPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.grpArea.ResumeLayout(false);
            this.grpArea.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLevelAbs)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLevelRel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numArea)).EndInit();
            this.grpDrawing.ResumeLayout(false);
            this.grpDrawing.PerformLayout();
            this.grpCommon.ResumeLayout(false);
            this.grpCommon.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
    #endregion

    public partial class SolarAreaResultsPage : Torvolio.CyGUI.Base.CyUserDialogPage
    {
        #region Members

        /// <summary>
        /// A scratch copy of the area rebuilt with the dialog's pending values. It stays null until
        /// UpdateAreaCalc succeeds, and UpdateLabelQty does nothing while it is null.
        /// </summary>
        BaseSolarArea areaCalc;
        /// <summary>
        /// The parent area of the edited properties. It is the source of the scratch copy and the
        /// target of the copy-back on OK.
        /// </summary>
        BaseSolarArea area;
        /// <summary>
        /// A clone of the area's parts list properties, so prices edited here reach the area only
        /// on OK. It stays null when the area has no such properties.
        /// </summary>
        Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties partsList;

        private System.ComponentModel.IContainer components;

        private GroupBox grpQuantity;
        private Label lblModulCnt;
        private Label lblAreaModule;
        private NumericEditor numModulePrice;
        private Label lblLineQuantity;
        private NumericEditor numModuleCnt;
        private Label lblStandCnt;
        private NumericEditor numLineQuantity;
        private Label lblAreaStand;
        private NumericEditor numLinePrice;
        private NumericEditor numStandCnt;
        private NumericEditor numStandPrice;
        private Button btnChange;
        private Label lblPartsListPriceHeading;
        private NumericEditor numPartsListPrice;
        #endregion

        #region Constructor

        public SolarAreaResultsPage()
            : this(false)
        {
        }

        /// <summary>
        /// Same deferred-initialisation pattern as the properties page.
        /// </summary>
        public SolarAreaResultsPage(bool preInitialize)
        {
            if (preInitialize)
            {
                this.preInitialized = true;

                ResourceManager resources = new ResourceManager(typeof(SolarAreaResultsPage));

                this.preInitSize = (Size)resources.GetObject("$this.Size");
                this.preInitText = resources.GetString("$this.Text");
            }
            else this.InitControls();
        }

        #endregion

        #region Dispose

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region OnInitDialogPage

        /// <summary>
        /// Stores the parent area and clones its parts list, so a cancelled dialog leaves the
        /// area's own list unchanged.
        /// </summary>
        protected override void OnInitDialogPage(object sender, Torvolio.CyGUI.Base.CyInitDialogEventArgs e)
        {

            SolarAreaProperties props = this.Data as SolarAreaProperties;
            if (ReferenceEquals(props, null)) return;

            this.area = props.Parent as BaseSolarArea;

            if (!ReferenceEquals(this.area, null))
            {
                Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties props2 = this.area.Properties.GetTypedObject(typeof(Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties)) as Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties;

                if(props2 != null)
                    this.partsList = (PartsList.SolarPlantPartsListProperties)props2.Clone();
            }

            base.OnInitDialogPage(sender, e);
        }

        #endregion

        #region OnPageActivating

        /// <summary>
        /// Recalculates every time the page is shown, so the counts reflect edits made on the other
        /// pages since the last visit.
        /// </summary>
        public override void OnPageActivating(Torvolio.CyGUI.Base.CyDialogPageContainer sender, Torvolio.CyGUI.Base.CyPageSelectionEventArgs psea)
        {
            this.UpdateAreaCalc();
            base.OnPageActivating(sender, psea);
        }

        #endregion

        #region UpdateDialogData

        /// <summary>
        /// Prices move between the editors and the cloned parts list in the requested direction.
        /// UpdateLabelQty then recomputes the quantities and the total price. Exceptions are logged
        /// as errors, and the guard flag is always cleared.
        /// </summary>
        protected override Torvolio.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (this.updatingDialogData) return Torvolio.CyGUI.Base.UpdateDialogDataResult.NoResult;

            SolarAreaProperties props = this.Data as SolarAreaProperties;
            if (ReferenceEquals(props, null)) return Torvolio.CyGUI.Base.UpdateDialogDataResult.NotUpdated;

            Torvolio.CyGUI.Base.UpdateDialogDataResult result = Torvolio.CyGUI.Base.UpdateDialogDataResult.OK;

            this.updatingDialogData = true;
            try
            {

                if (updateDialogData)
                {
                    this.partsList.ModulePrice = numModulePrice.Value;
                    this.partsList.FlatRoofProfileRmPrice = numLinePrice.Value;
                    this.partsList.StandPrice = numStandPrice.Value;

                    result = Torvolio.CyGUI.Base.UpdateDialogDataResult.DataUpdated;
                }
                else
                {
                    numModulePrice.Value = partsList.ModulePrice;
                    numLinePrice.Value = partsList.FlatRoofProfileRmPrice;
                    numStandPrice.Value = partsList.StandPrice;
                    result = Torvolio.CyGUI.Base.UpdateDialogDataResult.ControlsUpdated;
                }

                this.UpdateLabelQty();
            }
            catch (Exception e) { Torvolio.PrilaZo.Logging.Log(this, "UpdateDialogData", e, Torvolio.PrilaZo.LoggingType.Error); }
            finally { this.updatingDialogData = false; }

            return result;
        }

        #endregion

        #region UpdateAreaCalc

        /// <summary>
        /// Collects clones of the Data of every other page in the container that holds
        /// BaseProperties. The pages' objects are cloned, so the calculation cannot change them.
        /// When the area exists and the list is not empty, the area is cloned with its children,
        /// and each of its properties objects takes the values of the collected copy of the same
        /// type. When two copies share a type, the later one wins. Any exception ends the update
        /// silently.
        /// </summary>
        void UpdateAreaCalc()
        {
            try
            {
                Torvolio.CyCore.Collections.BasePropertiesCollList bpList = new Torvolio.CyCore.Collections.BasePropertiesCollList();

                foreach (Torvolio.CyGUI.Base.CyPageNode page in this.PageNode.DialogPageContainer.PageNodes)
                {
                    if (!ReferenceEquals(this, page.DialogPage))
                    {
                        Torvolio.CyCore.BaseProperties propsCopy = page.DialogPage.Data as Torvolio.CyCore.BaseProperties;
                        if (!ReferenceEquals(propsCopy, null))
                        {
                            bpList.Add(propsCopy.Clone() as Torvolio.CyCore.BaseProperties);
                        }
                    }
                }

                if (!ReferenceEquals(this.area, null) && bpList.Count > 0)
                {
                    this.areaCalc = (BaseSolarArea)this.area.CloneWithChildren(null, true, null, false);

                    foreach (Torvolio.CyCore.BaseProperties bpCopy in this.areaCalc.Properties)
                    {
                        foreach (Torvolio.CyCore.BaseProperties bp in bpList)
                        {
                            if (bpCopy.GetType() == bp.GetType())
                            {
                                bpCopy.CopyValuesFrom(bp);
                            }
                        }
                    }

                    // Binds the cloned grid to the cloned area before the rebuild, so the rebuild
                    // and the counts below use the cloned geometry.
                    this.areaCalc.Props.Grid.SetArea(this.areaCalc);

                    this.areaCalc.RebuildTree(null, null);

                    this.UpdateLabelQty();

                }
            }
            catch { }
        }

        /// <summary>
        /// The profile length sums the horizontal profile axes only. Example: axes of 12.0 and 8.5
        /// give 20.5. The method also fills partsList from the scratch area and shows its total, so
        /// it needs partsList to be set.
        /// </summary>
        void UpdateLabelQty()
        {
            if (!ReferenceEquals(this.areaCalc, null))
            {
                Torvolio.PlugIns.SolarPlants.Flat.ISolarAreaMountingInfo info = this.areaCalc.Props.Grid.IMountingInfo;
                double length = 0.0;

                // horizontal
                foreach (double langthHorz in info.GetProfileAxisLengths(Torvolio.PlugIns.SolarPlants.Flat.eProfileMountingType.horizontal))
                {
                    length += langthHorz;
                }

                this.numModuleCnt.Value = (double)info.ModuleCntCommon;

                this.numStandCnt.Value = (double)info.StandsCnt;

                this.numLineQuantity.Value = length;

                Torvolio.PlugIns.SolarPlants.PartsList.PartsListCreator.CreatePartsListFromArea(this.areaCalc, this.partsList);
                this.numPartsListPrice.Value = (double)(this.partsList.PartsList.Sum);
            }
        }

        #endregion

        #region PostInitialize

        public override void PostInitialize()
        {
            base.PostInitialize();

            this.InitControls();
        }

        #endregion

        #region InitControls

        /// <summary>
        /// Unlike the properties page, no handlers are attached here. The editable editors are
        /// wired in SetEditor instead.
        /// </summary>
        void InitControls()
        {
            this.CreateControls();
        }

        /// <summary>
        /// Builds the page: for modules, stands and profile metres the count (read only) and the
        /// unit price, the resulting parts list price and a button that stores the prices as
        /// defaults.
        /// </summary>
        void CreateControls()
        {
            this.components = new System.ComponentModel.Container();
            this.grpQuantity = new GroupBox();
            this.lblAreaModule = new Label();
            this.lblAreaStand = new Label();
            this.lblModulCnt = new Label();
            this.lblStandCnt = new Label();
            this.lblLineQuantity = new Label();
            this.lblPartsListPriceHeading = new Label();
            this.numModuleCnt = new NumericEditor();
            this.numStandCnt = new NumericEditor();
            this.numLineQuantity = new NumericEditor();
            this.numModulePrice = new NumericEditor();
            this.numStandPrice = new NumericEditor();
            this.numLinePrice = new NumericEditor();
            this.numPartsListPrice = new NumericEditor();
            this.btnChange = new Button();

            this.grpQuantity.SuspendLayout();
            this.SuspendLayout();

            // Column headers sit at y 20. Row labels are at y 48, 78, 108 and 148, three pixels
            // below their editors so the text lines up.
            SetLabel(this.lblAreaModule, Strings.strAmount, 150, 20);
            SetLabel(this.lblAreaStand, Strings.strPrice, 270, 20);
            SetLabel(this.lblModulCnt, Strings.strResultsModules, 10, 48);
            SetLabel(this.lblStandCnt, Strings.strResultsStands, 10, 78);
            SetLabel(this.lblLineQuantity, Strings.strResultsProfiles, 10, 108);
            SetLabel(this.lblPartsListPriceHeading, Strings.strResultsPartsListPrice, 10, 148);

            // Amounts are in the column at x 150 and prices in the column at x 270. The count and
            // total editors are read-only.
            SetEditor(this.numModuleCnt, NumericValueType.Common, false, 150, 45);
            SetEditor(this.numStandCnt, NumericValueType.Common, false, 150, 75);
            SetEditor(this.numLineQuantity, NumericValueType.Length, false, 150, 105);
            SetEditor(this.numModulePrice, NumericValueType.Currency, true, 270, 45);
            SetEditor(this.numStandPrice, NumericValueType.Currency, true, 270, 75);
            SetEditor(this.numLinePrice, NumericValueType.Currency, true, 270, 105);
            SetEditor(this.numPartsListPrice, NumericValueType.Currency, false, 270, 145);
            // Module and stand counts are whole numbers, so they show no decimals.
            this.numModuleCnt.DecimalPlaces = 0;
            this.numStandCnt.DecimalPlaces = 0;

            this.btnChange.Text = Strings.strResultsSaveAsDefault;
            this.btnChange.Location = new Point(10, 180);
            this.btnChange.Size = new Size(230, 24);
            // The button stores the prices currently held in the cloned parts list as
            // configuration defaults.
            this.btnChange.Click += this.OnChangePartsListPricing;

            this.grpQuantity.Text = Strings.strResultsQuantities;
            this.grpQuantity.Location = new Point(8, 8);
            this.grpQuantity.Size = new Size(390, 215);
            this.grpQuantity.Controls.AddRange(new Control[]
            {
                this.lblAreaModule, this.lblAreaStand, this.lblModulCnt, this.lblStandCnt, this.lblLineQuantity,
                this.lblPartsListPriceHeading, this.numModuleCnt, this.numStandCnt, this.numLineQuantity,
                this.numModulePrice, this.numStandPrice, this.numLinePrice, this.numPartsListPrice, this.btnChange
            });

            this.Controls.Add(this.grpQuantity);
            this.Size = new Size(410, 235);
            this.Text = Strings.strResultsDialog;

            this.grpQuantity.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        void SetLabel(Label label, string text, int x, int y)
        {
            label.AutoSize = true;
            label.Text = text;
            label.Location = new Point(x, y);
        }

        /// <summary>
        /// Editable editors report changes to the page, so the prices reach the data.
        /// </summary>
        void SetEditor(NumericEditor editor, NumericValueType valueType, bool editable, int x, int y)
        {
            // Each editor has a fixed size of 110 by 22.
            editor.ValueType = valueType;
            editor.Editable = editable;
            editor.Location = new Point(x, y);
            editor.Size = new Size(110, 22);
            if (editable)
                editor.ValueChanged += this.OnDialogPageChanged;
        }

        #endregion

        #region OnChangePartsListPricing

        /// <summary>
        /// Looks up the configuration category for the parts list type and writes the list's
        /// defaults into it. The prices written are those in partsList, which take the editor
        /// values only after UpdateDialogData(true) has run. The area itself is not changed.
        /// </summary>
        void OnChangePartsListPricing(object sender, EventArgs e)
        {
            Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs = new Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs();
            eventArgs.ConfigCategory = Torvolio.PrilaZo.GlobalConfig.Categories[
                Torvolio.PrilaZo.GlobalConfig.GetCategoryName(Torvolio.PrilaZo.Configuration.CyConfigCategoryType.InAppType, partsList), true];

            this.partsList.WriteDefaults(eventArgs);
        }

        #endregion

        #region OnDialogPageChanged

        /// <summary>
        /// Receives ValueChanged from the editable price editors and forwards it to the base.
        /// </summary>
        protected override void OnDialogPageChanged(object sender, EventArgs e)
        {
            base.OnDialogPageChanged(sender, e);
        }

        #endregion

        #region OnFinishedDialogPage

        /// <summary>
        /// Copies the edited parts list into the area's own parts list properties only when the
        /// dialog ends with OK. On any other result the clone is dropped.
        /// </summary>
        protected override void OnFinishedDialogPage(object sender, Torvolio.CyGUI.Base.CyFinishDialogEventArgs e)
        {
            base.OnFinishedDialogPage(sender, e);

            if (e.Result == System.Windows.Forms.DialogResult.OK && !ReferenceEquals(this.area, null))
            {
                Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties props = this.area.Properties.GetTypedObject(typeof(Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties)) as Torvolio.PlugIns.SolarPlants.PartsList.SolarPlantPartsListProperties;

                if (props != null)
                {
                    props.CopyValuesFrom(this.partsList);
                }
            }
        }

        #endregion
    }
}
