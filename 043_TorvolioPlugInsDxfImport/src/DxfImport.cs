/*
 * Adds a drawing import to the host's File > Import menu and turns the chosen file into a symbol
 * that the user then places in the active 2D view. Initialize checks the host, adds the menu
 * entries, creates the TeighaX host object through its ProgId, and registers one shared
 * AcadDrawingLoader in several IO registers. For that loader, ImportFile runs an options dialog on
 * AcadImportData, hands the result to the loader and wraps the loaded objects in a BAcadDrawing;
 * any other IGraphics2DLoader yields a plain BSymbol. The TeighaX objects are static, exposed
 * through AcadApp and shut down in Dispose. ImportOptions keeps import settings across
 * serialization and stored defaults, and ScaleDrawingTool rescales an imported drawing from a
 * measured two-point distance.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Licensing;
using Torvolio.PlugIns.DxfImport.Entities;
using TeighaX;
using Application = Torvolio.CyCore.Application;
namespace Torvolio.PlugIns.DxfImport
{
    /// <summary>
    /// Plug-in entry point; it also answers the host's license queries through ILicenseComponent.
    /// </summary>
    public class DxfImport : IPlugIn, ILicenseComponent
    {
        /// <summary>
        /// Key passed to LicenseHelper for the trial-day and expiry queries below.
        /// </summary>
        private static readonly Guid licenseGuid = new Guid("{FE6274AE-781F-47ED-9826-30A54CC02FD1}");
        private const string AppId = "CACAD|DxfImport";
        private const int PlugInRevision = 5;
        private readonly string description;
        private readonly string author;
        private readonly string version;
        private readonly string name;
        private string helpFilePath;
        /// <summary>
        /// Static, so every instance shares one TeighaX host; both fields stay null until
        /// Initialize has passed the host check.
        /// </summary>
        private static OdaHostApp odaHostApp;
        private static AcadApplication acadApplication;
        /// <summary>
        /// Gives the rest of this assembly the TeighaX application object; it is null before
        /// Initialize has run.
        /// </summary>
        internal static AcadApplication AcadApp
        {
            get { return acadApplication; }
        }

        /// <summary>
        /// Display texts come from the embedded string resources; the version is the version of
        /// this assembly.
        /// </summary>
        public DxfImport()
        {
            name = ResourceHelper.GetString("strPlugInName");
            description = ResourceHelper.GetString("strPlugInDescription");
            author = ResourceHelper.GetString("strPluginAuthor");
            version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        }

        /// <summary>
        /// Throws InvalidHostAppException for a foreign host before any menu entry, COM object or
        /// loader is registered, so a rejected host is left unchanged.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            if (!Application.AppGuid.Equals(new Guid(" {4A5A6443-4888-43d7-8048-A78984EE9D7D}")))
                throw new InvalidHostAppException();

            // The entry is always enabled; OnImportMenu rejects views that are not 2D itself.
            PlugInMenuEntry menu1 = new PlugInMenuEntry(this, ResourceHelper.GetString("mnuFileImport"),
                    MenuCategories.File, SubMenuCategories.Import,
                    OnImportMenu, 0, null)
            {
                Activate = MenuEntryActivation.Always
            };
            plugInHost.MenuAddEntry(menu1);
            helpFilePath = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
            // The help entry is added only when the host finds the help file, so OnHelpMenu can
            // only run with a non-null helpFilePath.
            if (helpFilePath != null)
            {
                PlugInMenuEntry menu2 = new PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"),
                        MenuCategories.PlugIn, SubMenuCategories.PlugIn,
                        OnHelpMenu, 1, null);
                plugInHost.MenuAddEntry(menu2);
            }
            odaHostApp = (OdaHostApp)ProgIdActivator.CreateInstance("TeighaX.OdaHostApp");
            // The application object is reached through the IOdaHostApp3 interface of the host
            // object.
            acadApplication = ((IOdaHostApp3)odaHostApp).Application;
            // A single loader instance is added to the Graphics2D, Import and Script registers, so
            // the ImportData that ImportFile sets on it belongs to that one shared object.
            AcadDrawingLoader acadDrawingLoader = new AcadDrawingLoader();
            IOManager.IORegistry[CyFileType.Graphics2D].Loaders.Add(acadDrawingLoader);
            // a drawing read back from a document hands its import data to the loader of the Import register; the
            // thermal bridge calculation reads its modules with the loaders of Script
            foreach (CyFileType drawingFileType in new[] { CyFileType.Import, CyFileType.Script })
                IOManager.IORegistry[drawingFileType].Loaders.Add(acadDrawingLoader);
            // Makes BAcadDrawing known to the host as an object type in the Graphics2D category,
            // under the plural name from the resources.
            Application.RegisterBaseObjectType(Torvolio.CyCore.ResourceHelper.GetString("strCatGraphics2D"), typeof(BAcadDrawing),
                ResourceHelper.GetString("strDrawingPlural"), true);
        }

        /// <summary>
        /// Closes all TeighaX documents and quits the application if Initialize created it; the
        /// static fields are not cleared afterwards.
        /// </summary>
        public void Dispose()
        {
            if (acadApplication != null)
            {
                ((IAcadApplication)acadApplication).Documents.Close();
                ((IAcadApplication)acadApplication).Quit();
            }
        }

        public string Description { get { return description; } }

        public string Author { get { return author; } }

        public string Name { get { return name; } }

        public string Version { get { return version; } }

        public string ApplicationID {
            get { return "CACAD|DxfImport"; }
        }

        public bool IsLicensed { get { return true; } }
        /// <summary>
        /// Both trial values are delegated to LicenseHelper with this plug-in's license key.
        /// </summary>
        public int TrialDaysLeft { get { return LicenseHelper.TrialDaysLeft(licenseGuid); } }
        public bool TrialExpired { get { return LicenseHelper.HasExpired(licenseGuid); } }

        /// <summary>
        /// Returns 1 when LicenseHelper accepts the file at path for this application id, otherwise
        /// 0.
        /// </summary>
        public int ReadLicenseFile(string path)
        {
            if (!LicenseHelper.AddLicense(path, "CACAD|DxfImport"))
                return 0;
            return 1;
        }

        private void OnImportMenu(IView view, string parameter)
        {
            // Only 2D view maps are accepted; any other view gets a warning and nothing is
            // imported.
            if (!(view.ViewMap is ViewMap2D))
            {
                MessageBox.Show(ResourceHelper.GetString("msg2DOnly"), this.name, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
            // Finds the Graphics2D loader that handles the .dxf extension; if none exists or it is
            // not an IGraphics2DLoader, the command ends without a message.
            ILoader loader = IOManager.IORegistry[CyFileType.Graphics2D].FindLoaderByExtension("x.dxf");
            if (loader == null || !(loader is Torvolio.CyCore.Graphics2D.IGraphics2DLoader))
                return;
            // The loader found above only preselects the file type; the user may pick another, so
            // ImportFile gets dialog.ChosenLoader.
            CyOpenFileDialog dialog = new CyOpenFileDialog(CyFileType.Graphics2D, loader);
            if (dialog.ShowDialog() != DialogResult.OK)
                return;
            if (dialog.ChosenLoader == null)
            {
                MessageBox.Show(ResourceHelper.GetString("msgNoLoader"), this.name, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else
            {
                this.ImportFile(view, dialog.ChosenFile, dialog.ChosenLoader);
            }
        }

        private void OnHelpMenu(IView view, string parameter)
        {
            // Opens the help file at its table of contents, with the main MDI form as parent.
            Help.ShowHelp((Control) Application.MDIForm, helpFilePath, HelpNavigator.TableOfContents);
        }

        /// <summary>
        /// Document and foil are read once at the start, and the symbol is placed into them. Any
        /// failure while reading or loading is logged, and then nothing is placed.
        /// </summary>
        public void ImportFile(IView view, string file, ILoader loader)
        {
            BSymbol symbol = null;
            Document document = Application.ActiveDocument;
            BFoil foil = Application.ActiveFoil;
            // Drawings handled by the shared AcadDrawingLoader take the options-dialog path; every
            // other loader takes the generic path below.
            AcadDrawingLoader acadDrawingLoader = loader as AcadDrawingLoader;
            if (acadDrawingLoader != null)
            {
                AcadImportData acadImportData = null;
                try
                {
                    // An exception from the constructor leaves acadImportData null, while one from
                    // Initialize leaves a partly set-up object; both are logged, and the IsEmpty
                    // check below decides.
                    acadImportData = new AcadImportData(file, view);
                    acadImportData.Initialize();
                }
                catch (Exception ex)
                {
                    Logging.Log(this, "ImportFile", ex.Message, LoggingType.Error);
                }
                if (acadImportData == null || acadImportData.IsEmpty)
                {
                    MessageBox.Show(ResourceHelper.GetString("msgNoContent"), this.name, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
                // If the dialog is cancelled, symbol stays null and the method returns at the null
                // check without placing anything.
                if (acadImportData.ShowDialog(Application.MDIWindow, DialogCreateFlags.Resizable | DialogCreateFlags.Center | DialogCreateFlags.Title | DialogCreateFlags.NoMaximize) == DialogResult.OK)
                {
                    try
                    {
                        // The block list restores its references against this import's layer list
                        // before the data is handed to the loader.
                        acadImportData.BlockList.RestoreReferences(acadImportData.LayerList);
                        // ImportData is set on the shared loader before Load is called for this
                        // file.
                        acadDrawingLoader.ImportData = acadImportData;
                        V2DObjectList v2DObjectList = acadDrawingLoader.Load(file);
                        if (v2DObjectList != null)
                        {
                            symbol = new BAcadDrawing(document, v2DObjectList, file);
                            // The drawing keeps its import settings as an AcadDrawingProperties
                            // entry in its property list.
                            AcadDrawingProperties props = new AcadDrawingProperties(acadImportData);
                            symbol.Properties.Add(props);
                        }
                    }
                    catch (Exception ex2)
                    {
                        Logging.Log(this, "ImportFile", ex2.Message, LoggingType.Error);
                    }
                }
            }
            else
            {
                try
                {
                    V2DObjectList v2DObjectList = null;
                    // Only IGraphics2DLoader implementations can load here; any other loader
                    // leaves the list null, and the import ends silently.
                    IGraphics2DLoader graphics2DLoader = (loader as IGraphics2DLoader);
                    if (graphics2DLoader != null)
                        v2DObjectList = graphics2DLoader.Load(file);
                    if (v2DObjectList != null)
                        symbol = new BSymbol(document, v2DObjectList, file, null);
                }
                catch (Exception ex)
                {
                    Logging.Log(this, "ImportFile", ex.Message, LoggingType.Error);
                }
            }
            if (symbol == null)
                return;
            // The symbol is not inserted directly: a placement tool named after the symbol's type
            // is pushed onto the document's tool stack, and the user places it from there.
            Tool tool = new ToolPlaceSymbol(symbol, document, foil, symbol.GetTypeName(TypeNameCase.FirstUpper), Tool.ExclusiveMode.DialogsOnly);
            document.ToolStack.Push(tool, true);
        }
    }

    /// <summary>
    /// Serializable import settings for the dialog; the class version matches CurrentDataVersion.
    /// </summary>
    [Serializable, ClassVersion(10)]
    public class ImportOptions : CyDialogData, ICyDialogDefaultsProvider
    {
        private bool ignoreColors;
        private double scaling;
        private bool swapBlackWhite;
        /// <summary>
        /// Streams written with DataVersion 10 or higher contain SwapBlackWhite; older ones lack
        /// it.
        /// </summary>
        private const int CurrentDataVersion = 10;
        public bool IgnoreColors
        {
            get { return ignoreColors; }
            set { ignoreColors = value; }
        }
        public double Scaling
        {
            get { return scaling; }
            set { scaling = value; }
        }
        public bool SwapBlackWhite
        {
            get
            {
                return swapBlackWhite;
            }
            set
            {
                swapBlackWhite = value;
            }
        }

        /// <summary>
        /// Throws for null or for a destination of another type, does nothing when copying onto
        /// itself, and otherwise copies only the three option fields.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }
            ImportOptions importOptions = destination as ImportOptions;
            if (importOptions == null)
            {
                throw new BaseArgumentException("Parameter has not type 'ImportOptions'.", "destination");
            }
            CopyFieldsTo(importOptions);
        }

        /// <summary>
        /// Defaults: colors ignored, scaling 1.0, black and white not swapped.
        /// </summary>
        public ImportOptions()
        {
            base.DataVersion = CurrentDataVersion;
            ignoreColors = true;
            scaling = 1.0;
            swapBlackWhite = false;
        }

        /// <summary>
        /// Copies the base data first, then the three option fields through CopyFieldsTo.
        /// </summary>
        public ImportOptions(ImportOptions options) : base(options)
        {
            if (options == null)
            {
                throw new BaseArgumentNullException("options");
            }
            options.CopyFieldsTo(this);
        }

        /// <summary>
        /// IgnoreColors and Scaling are always read. SwapBlackWhite is read only when DataVersion
        /// is 10 or higher; for example, a stream at version 9 yields false. A failed read is
        /// logged and also leaves false.
        /// </summary>
        protected ImportOptions(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
            ignoreColors = info.GetBoolean("IgnoreColors");
            scaling = info.GetDouble("Scaling");
            swapBlackWhite = false;
            try
            {
                if (base.DataVersion >= 10)
                {
                    swapBlackWhite = info.GetBoolean("SwapBlackWhite");
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, "Deserialization constructor.", ex, LoggingType.Error);
            }
        }

        /// <summary>
        /// An embedded category is first replaced by this object's subcategory for the given prefix
        /// index, and false is returned when no category is left. Each option overrides its field
        /// only when it exists with a non-null value, so missing entries keep the current values;
        /// the values are cast to bool or double.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (GlobalConfig.IsEmbeddedCategory(configCategory, this))
            {
                configCategory = GlobalConfig.CreateSubCategory(configCategory, this, eventArgs.PrefixIndex);
            }
            if (configCategory == null)
            {
                return false;
            }
            CyConfigOption cyConfigOption = configCategory.Options["IgnoreColors"];
            if (cyConfigOption != null && cyConfigOption.Value != null)
            {
                ignoreColors = (bool)cyConfigOption.Value;
            }
            cyConfigOption = configCategory.Options["Scaling"];
            if (cyConfigOption != null && cyConfigOption.Value != null)
            {
                scaling = (double)cyConfigOption.Value;
            }
            cyConfigOption = configCategory.Options["SwapBlackWhite"];
            if (cyConfigOption != null && cyConfigOption.Value != null)
            {
                swapBlackWhite = (bool)cyConfigOption.Value;
            }
            return true;
        }

        /// <summary>
        /// Resolves the category the same way as ReadDefaults, writes the three values under the
        /// same keys, and returns whether the configuration persisted the changes.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory configCategory = eventArgs.ConfigCategory;
            if (GlobalConfig.IsEmbeddedCategory(configCategory, this))
            {
                configCategory = GlobalConfig.CreateSubCategory(configCategory, this, eventArgs.PrefixIndex);
            }
            if (configCategory == null)
            {
                return false;
            }
            CyConfigOption cyConfigOption = configCategory.Options["IgnoreColors", true];
            if (cyConfigOption != null)
            {
                cyConfigOption.Value = ignoreColors;
            }
            cyConfigOption = configCategory.Options["Scaling", true];
            if (cyConfigOption != null)
            {
                cyConfigOption.Value = scaling;
            }
            cyConfigOption = configCategory.Options["SwapBlackWhite", true];
            if (cyConfigOption != null)
            {
                cyConfigOption.Value = swapBlackWhite;
            }
            return configCategory.Configuration.PersistChanges();
        }

        public override object Clone()
        {
            return new ImportOptions(this);
        }

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // The current version is set before the base writes its data, so readers see that
            // SwapBlackWhite is present.
            DataVersion = CurrentDataVersion;
            base.GetObjectData(info, context);
            info.AddValue("IgnoreColors", ignoreColors);
            info.AddValue("Scaling", scaling);
            info.AddValue("SwapBlackWhite", swapBlackWhite);
        }

        /// <summary>
        /// Shared by the copy constructor and CopyValuesTo, so both copy the same set of fields.
        /// </summary>
        private void CopyFieldsTo(ImportOptions target)
        {
            target.ignoreColors = ignoreColors;
            target.scaling = scaling;
            target.swapBlackWhite = swapBlackWhite;
        }
    }

    /// <summary>
    /// Static access to the string and image resources embedded in this assembly;
    /// ResourceManager.GetString returns null for an unknown name.
    /// </summary>
    public sealed class ResourceHelper
    {
        private static readonly System.Resources.ResourceManager stringResources = new System.Resources.ResourceManager("Torvolio.PlugIns.DxfImport.Resources.Strings", typeof(ResourceHelper).Assembly);
        private static readonly System.Resources.ResourceManager imageResources = new System.Resources.ResourceManager("Torvolio.PlugIns.DxfImport.Resources.Images", typeof(ResourceHelper).Assembly);
        public static string GetString(string name)
        {
            return ResourceHelper.stringResources.GetString(name);
        }

        public static Bitmap LoadBitmap(string name)
        {
            // The resource image is copied into a new Bitmap, and the loaded image is disposed by
            // the using block; the caller owns the copy.
            using (Image image = (Image)ResourceHelper.imageResources.GetObject(name))
            {
                return new Bitmap(image);
            }
        }
    }

    /// <summary>
    /// Two-point tool: the user picks two points on an imported drawing and enters the real length
    /// of that distance, and the drawing is rescaled by the ratio.
    /// </summary>
    public class ScaleDrawingTool : ToolTwoPoints
    {
        private readonly BaseObject objectToScale;
        public ScaleDrawingTool(BaseObject objectToScale, string undoText) :
        base(objectToScale.Document, objectToScale.Foil, undoText, null, ExclusiveMode.DialogsOnly, false)
        {
            // Picked points are not restricted to the working plane.
            restrictToWorkingPlane = false;
            this.objectToScale = objectToScale;
            cursor = new CursorStandard(this, CursorStandard.CursorType.Scale);
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            Tool.Result result = base.TransferPoint(point);
            // Acts only when the base tool reports Done, which means both points have been taken.
            if (result == Result.Done)
            {
                double measuredLength = (this.CurrentPoint - StartPoint).Length;
                EditValueDialog editValueDialog = new EditValueDialog(measuredLength);
                string lengthText = measuredLength.ToString();
                // If the unit at index 1 exists, the measured length in the dialog title is
                // formatted with it; otherwise the plain number is shown.
                Unit lengthUnit = Application.Settings.Unit.Units[1];
                if (lengthUnit != null)
                {
                    lengthText = lengthUnit.FormatValue(measuredLength, true);
                }
                editValueDialog.Text = string.Format("{0} {1}", ResourceHelper.GetString("strScaleTitle"), lengthText);
                editValueDialog.Description = ResourceHelper.GetString("strScaleDescription");
                if (editValueDialog.ShowDialog(Application.MDIWindow) == DialogResult.OK)
                {
                    BAcadDrawing bAcadDrawing = this.objectToScale as BAcadDrawing;
                    // Objects other than BAcadDrawing are left unchanged, even when the dialog was
                    // confirmed.
                    if (bAcadDrawing == null)
                    {
                        return result;
                    }
                    // InitializeUpdate and FinalizeUpdate bracket the change, and the flag from
                    // the first call is passed to the second.
                    bool updateStarted = this.objectToScale.InitializeUpdate();
                    SymbolProperties spsymbol = bAcadDrawing.Props;
                    AcadDrawingProperties acadDrawingProperties = bAcadDrawing.DrawingProps;
                    if (spsymbol != null && acadDrawingProperties != null)
                    {
                        // Entered length divided by measured length; for example, a measured 2.5
                        // with 5.0 entered gives 2.0. The factor multiplies the existing ScaleX
                        // and ScaleY, so repeated scaling accumulates: 1.5 becomes 3.0.
                        double scaleFactor = editValueDialog.CurrentValue / measuredLength;
                        acadDrawingProperties.ScaleX *= scaleFactor;
                        acadDrawingProperties.ScaleY *= scaleFactor;
                        // Both accumulated factors are applied to the symbol properties, and then
                        // listeners are told that data was applied.
                        spsymbol.ApplyScaling(acadDrawingProperties.ScaleX, acadDrawingProperties.ScaleY);
                        this.objectToScale.FireAppliedData(null);
                    }
                    this.objectToScale.FinalizeUpdate(updateStarted);
                }
            }
            return result;
        }
    }
}
