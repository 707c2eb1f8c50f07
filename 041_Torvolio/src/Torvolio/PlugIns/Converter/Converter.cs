/*
 * Registers the object-converter tools with the host: an explorer tool, replacement create/remove
 * tools, one tool per stored online 3D-object link, and a link-settings tool. Initialize builds
 * this tool tree, reads the links from a configuration file, registers a settings category, adds a
 * help entry when a help file exists, and initializes CefSharp. All tools share one static image
 * list, and the constructor records its indexes in static fields. Clicking a tool opens the
 * converter view, the replacement dialog or the link editor. The per-link tools open a
 * CancelDialog whose resulting file is placed into the active document as a mesh object.
 */
using System;
using System.IO;
using System.Runtime.Remoting;
using Torvolio.CyCore;
using Torvolio.CyCore.BRep;
using Torvolio.CyCore.CAMSupport;
using Torvolio.CyCore.Globals;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Infragistics.Win.UltraWinToolbars;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyPlugIn;
using Torvolio.CyGUI.Dialogs;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Extensions;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Licensing;
using Torvolio.CyCore.CAMSupport.XML;
using Torvolio.PlugIns.Converter.Online3DObjects;
using CefSharp;
using CefSharp.WinForms;
using System.Drawing;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Converter
{
    public class Converter : IPlugIn, ILicenseComponent
    {

        /// <summary>
        /// Clears the shared static image list and re-adds all seven bitmaps. Every new instance
        /// therefore resets the list and reassigns the stored indexes, 0 through 6, in insertion
        /// order.
        /// </summary>
        public Converter()
        {
            imageList.TransparentColor = System.Drawing.Color.Transparent;
            imageList.Images.Clear();
            imageList.ColorDepth = ColorDepth.Depth32Bit;
            converterImgListIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("ObjConverter.bmp"), imageList.TransparentColor);
            browserImgIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("Folder.bmp"), imageList.TransparentColor);
            replacementImgIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("imgReplacement"), imageList.TransparentColor);
            replacementRemoveImgIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("imgReplacementRemove"), imageList.TransparentColor);
            object3dOnlineImgIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("imgWeb3d16"), imageList.TransparentColor);
            object3dLinkImgIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("imgEditLinks16"), imageList.TransparentColor);
            object3dAdd16ImgIndex = imageList.Images.Add(ResourceHelper.LoadBitmap("imgWeb16"), imageList.TransparentColor);
        }

        /// <summary>
        /// Must run inside the expected host application. Otherwise it throws
        /// InvalidHostAppException before anything is registered.
        /// </summary>
        public void Initialize(IPlugInHost plugInHost)
        {
            if (!Application.AppGuid.Equals(new Guid(" {4A5A6443-4888-43d7-8048-A78984EE9D7D}")))
            {
                throw new InvalidHostAppException();
            }
            CategoryToolsData objectConverterCategory = new CategoryToolsData(ResourceHelper.GetGuid("ObjConverter"))
            {
                CategoryPlugIn = this,
                CategoryAndToolsImageList = imageList,
                CategoryImageIndex = converterImgListIndex,
                CategoryName = ResourceHelper.GetString("strCategoryName")
            };
            objectConverterCategory.CategoryToolTipText = objectConverterCategory.CategoryName;
            objectConverterCategory.DocumentRelated = false;
            // The explorer, replacement, per-link and link-settings tools all go into this list.
            // The online 3D-objects entry does not; it is added to the ribbon separately.
            objectConverterCategory.CategoryTools = new ToolsDataList();
            ToolsData objectConverterBrowser = new ToolsData(ResourceHelper.GetGuid("Folder"))
            {
                ToolName = ResourceHelper.GetString("strExplore"),
                ToolType = ToolsData.TypeOfTool.DoOnClick,
                ToolImageIndex = browserImgIndex
            };
            objectConverterBrowser.ToolTipText = objectConverterBrowser.ToolName;
            objectConverterBrowser.RibbonToolType = ToolsData.TypeOfTool.RibbonOnly;
            // No click handler is set on this tool itself. OnConverterStart is attached to its
            // sub-tool below.
            objectConverterBrowser.SubOrHowTools = new ToolsDataList();
            objectConverterCategory.CategoryTools.Add(objectConverterBrowser);
            ToolsData objectConverterBrowserHow = new ToolsData(ResourceHelper.GetGuid("FolderHow"))
            {
                ToolType = ToolsData.TypeOfTool.AssignedToMenu,
                ToolName = ResourceHelper.GetString("strExplore"),
                ToolImageIndex = browserImgIndex,
                RibbonToolType = ToolsData.TypeOfTool.AssignedToMenu
            };
            objectConverterBrowserHow.ToolTipText = objectConverterBrowserHow.ToolName;
            objectConverterBrowserHow.ToolClickHandler += OnConverterStart;
            objectConverterBrowser.SubOrHowTools.Add(objectConverterBrowserHow);
            ToolsData objectConverterReplacement = new ToolsData(ResourceHelper.GetGuid("Replacement"))
            {
                ToolName = ResourceHelper.GetString("strReplacement"),
                ToolType = ToolsData.TypeOfTool.DoOnClick,
                ToolImageIndex = replacementImgIndex
            };
            objectConverterReplacement.ToolTipText = objectConverterReplacement.ToolName;
            objectConverterReplacement.RibbonToolType = ToolsData.TypeOfTool.RibbonOnly;
            objectConverterReplacement.SubOrHowTools = new ToolsDataList();
            objectConverterCategory.CategoryTools.Add(objectConverterReplacement);
            ToolsData objectConverterReplacementHow = new ToolsData(ResourceHelper.GetGuid("ReplacementHowCreate"))
            {
                ToolType = ToolsData.TypeOfTool.AssignedToMenu,
                ToolName = ResourceHelper.GetString("strReplacementCreate"),
                ToolImageIndex = replacementImgIndex,
                RibbonToolType = ToolsData.TypeOfTool.AssignedToMenu
            };
            objectConverterReplacementHow.ToolTipText = objectConverterReplacementHow.ToolName;
            objectConverterReplacementHow.ToolClickHandler += OnReplacementCreate;
            objectConverterReplacement.SubOrHowTools.Add(objectConverterReplacementHow);
            // The create and remove sub-tools share the replacement parent. Their handlers differ
            // only in the working mode they pass to ReplacementHandler.
            ToolsData objectConverterReplacementRemoveHow = new ToolsData(ResourceHelper.GetGuid("ReplacementHowRemove"))
            {
                ToolType = ToolsData.TypeOfTool.AssignedToMenu,
                ToolName = ResourceHelper.GetString("strReplacementRemove"),
                RibbonToolType = ToolsData.TypeOfTool.AssignedToMenu,
                ToolImageIndex = replacementRemoveImgIndex
            };
            objectConverterReplacementRemoveHow.ToolTipText = objectConverterReplacementRemoveHow.ToolName;
            objectConverterReplacementRemoveHow.ToolClickHandler += OnReplacementRemove;
            objectConverterReplacement.SubOrHowTools.Add(objectConverterReplacementRemoveHow);
            // Acts as a menu container with no tool type and no handler. It holds the Explore
            // submenu, which receives one entry per stored link.
            ToolsData object3DOnlineFile = new ToolsData(ResourceHelper.GetGuid("Online3DObjects"))
            {
                ToolType = ToolsData.TypeOfTool.None,
                ToolName = ResourceHelper.GetString("str3DOnlineObjects"),
                RibbonToolType = ToolsData.TypeOfTool.None,
                ToolImageIndex = object3dLinkImgIndex,
                SubOrHowTools = new ToolsDataList()
            };
            object3DOnlineFile.ToolTipText = object3DOnlineFile.ToolName;
            ToolsData objectConverterObject3DOnlineMenu = new ToolsData(ResourceHelper.GetGuid("OnlineMenu"))
            {
                ToolName = ResourceHelper.GetString("strExplore"),
                ToolType = ToolsData.TypeOfTool.None,
                RibbonToolType = ToolsData.TypeOfTool.None,
                ToolImageIndex = object3dOnlineImgIndex,
                ToolTipText = objectConverterBrowser.ToolName,
                SubOrHowTools = new ToolsDataList()
            };
            object3DOnlineFile.SubOrHowTools.Add(objectConverterObject3DOnlineMenu);
            // A links file in the user's local storage takes precedence. If that file does not
            // exist, the configuration of the same name is loaded from application-data storage
            // instead.
            var fixupFile = Path.Combine(GlobalConfig.GetLocalStoragePath(CyConfigStorageType.User, true), ResourceHelper.GetString("strLinkFilename") + CyConfig.DefaultConfigExtension);
            CyConfig object3DOnlineLinksConfig;
            if (File.Exists(fixupFile))
            {
                object3DOnlineLinksConfig = new CyConfig(fixupFile);
            }
            else
            {
                object3DOnlineLinksConfig = new CyConfig(ResourceHelper.GetString("strLinkFilename"), false, CyConfigStorageType.ApplicationData);
            }


            PathList object3DLinkPathList = new PathList();
            // Each category describes one link. Its item name is the link's Guid, and Link and
            // Name default to empty strings when missing.
            foreach (CyConfigCategory category in object3DOnlineLinksConfig.Categories)
            {
                string guidStr = category.ItemName;
                // A category name that is not a valid Guid makes the constructor throw
                // FormatException, which aborts Initialize.
                Guid id = new Guid(guidStr);
                string link = category.GetValue<string>("Link", string.Empty);
                string name = category.GetValue<string>("Name", string.Empty);
                PathListItem pathItem = new PathListItem(link, name, id);
                object3DLinkPathList.Add(pathItem);

                // The link's Guid is also the tool id. This is how OnObject3DOnlineStart later
                // learns which link was clicked.
                ToolsData objectConverterObjectOnline = CyPlugInHost.SetBasicToolsData(id, name, browserImgIndex, ToolsData.TypeOfTool.AssignedToMenu);
                objectConverterObjectOnline.ToolClickHandler = OnObject3DOnlineStart;
                objectConverterObjectOnline.SubOrHowTools = new ToolsDataList();
                objectConverterObjectOnline.IgnoreRibbonOnAddingTool = true;
                objectConverterObjectOnline.UseIdAsParentId = true;
                // The same ToolsData object goes both into the category tools and into the Explore
                // submenu of the online entry.
                objectConverterCategory.CategoryTools.Add(objectConverterObjectOnline);
                objectConverterObject3DOnlineMenu.SubOrHowTools.Add(objectConverterObjectOnline);
            }

            ToolsData object3DOnlineLink = new ToolsData(ResourceHelper.GetGuid("OnlineLinkTool"))
            {
                ToolType = ToolsData.TypeOfTool.AssignedToMenu,
                ToolName = ResourceHelper.GetString("strSettings3DOnline"),
                RibbonToolType = ToolsData.TypeOfTool.AssignedToMenu,
                ToolImageIndex = object3dLinkImgIndex,
                ToolClickHandler = OnEditObject3DLinks,
                IgnoreRibbonOnAddingTool = true
            };
            object3DOnlineLink.ToolTipText = object3DOnlineLink.ToolName;

            objectConverterCategory.CategoryTools.Add(object3DOnlineLink);

            // Built after the loop, so it receives every link read above. Its own stored defaults
            // are then loaded on top.
            Web3DSettings = new Object3DWebSettings(object3DLinkPathList, null);
            Web3DSettings.ReadDefaults(new CyDialogDefaultsEventArgs(Web3DSettings, true));

            // The category goes to the View tab in the Milling group. The two online-object tools
            // below go to the Misc group with an empty caption.
            plugInHost.CategoryAddTools(objectConverterCategory, ApplicationRibbonTabs.View, ThreeDRibbonGroups.Milling.ToString());
            // Stored statically so that the Settings property can expose it without a plug-in
            // instance.
            settingsCategory = (CyConfigCategory)plugInHost.RegisterConfigCategory(this);

            plugInHost.RibbonTabAddTool("", object3dAdd16ImgIndex, imageList, object3DOnlineFile, ApplicationRibbonTabs.View, ThreeDRibbonGroups.Misc.ToString());
            plugInHost.RibbonTabAddTool("", object3dLinkImgIndex, imageList, object3DOnlineLink, ApplicationRibbonTabs.View, ThreeDRibbonGroups.Misc.ToString());

            helpFile = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
            // The help menu entry is added only when the host returns a path, so ShowHelp is
            // reachable only with a non-null file.
            if (helpFile != null)
            {
                PlugInMenuEntry objectConverterPlugInMenu = new PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"), MenuCategories.Help, SubMenuCategories.HelpTopics, ShowHelp);
                plugInHost.MenuAddEntry(objectConverterPlugInMenu);
            }

            // Cef.Initialize sets up the browser runtime for the whole process, so these settings
            // apply to every CefSharp browser it creates.
            var settings = new CefSettings();
            settings.CachePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CygBrowser64\\Cache");
            // Making the root cache path equal to the cache path keeps the cache inside the root,
            // which CefSharp requires.
            settings.RootCachePath = settings.CachePath;
            // These switches enable camera/microphone access and screen capture. The fake-UI
            // switch grants media permission without showing a prompt.
            settings.CefCommandLineArgs.Add("enable-media-stream");
            settings.CefCommandLineArgs.Add("use-fake-ui-for-media-stream");
            settings.CefCommandLineArgs.Add("enable-usermedia-screen-capturing");
            settings.LogSeverity = LogSeverity.Disable;
            Cef.Initialize(settings);
        }

        /// <summary>
        /// Static, so every instance and the static index fields share this one list.
        /// </summary>
        private static readonly ImageList imageList = new System.Windows.Forms.ImageList();

        /// <summary>
        /// The same string is also passed literally in ReadLicenseFile.
        /// </summary>
        private const string LicenseApplicationID = "CACAD|Converter";

        public const string CygObjWriterExtension = ".cyg";

        private ConvBrowser _convBrowser;

        private ConvControl _convControl;

        private string helpFile;

        private CancelDialog cancelDlg;

        private readonly string _Name = ResourceHelper.GetString("strPlugInName");

        private readonly string _Description = ResourceHelper.GetString("strPlugInDescription");

        private readonly string _Author = ResourceHelper.GetString("strPlugInAuthor");

        /// <summary>
        /// The version of this plug-in's assembly, read when the instance is constructed.
        /// </summary>
        private readonly string _Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        private static int converterImgListIndex;

        private static int browserImgIndex;

        private static int replacementImgIndex;

        private static int replacementRemoveImgIndex;

        private static int object3dOnlineImgIndex;

        private static int object3dLinkImgIndex;

        private static int object3dAdd16ImgIndex;

        private static CyConfigCategory settingsCategory;

        /// <summary>
        /// Created in Initialize. OnEditObject3DLinks uses it, so that handler depends on
        /// Initialize having run.
        /// </summary>
        internal static Object3DWebSettings Web3DSettings;

        private void OnEditObject3DLinks(IView activeView, Guid toolId)
        {

            // Links are saved to the configuration only when the dialog closes with OK.
            if (Web3DSettings.ShowDialog() == DialogResult.OK)
            {
                Web3DSettings.SaveLinksToConfig();
            }
        }

        /// <summary>
        /// Each click creates a fresh CancelDialog and overwrites the cancelDlg field that
        /// onDownlaodFile reads. The Guid of the clicked link tool becomes its StartId.
        /// </summary>
        private void OnObject3DOnlineStart(IView activeView, Guid toolId)
        {
            cancelDlg = new CancelDialog
            {
                StartId = toolId
            };
            // Closing the dialog and completing its action both lead to the same import check.
            cancelDlg.CloseRequested += onDownlaodFile;
            cancelDlg.ActionCompleted += onDownlaodFile;
            cancelDlg.Run();
        }
        private void onDownlaodFile(object sender, EventArgs e)
        {
            // An empty or null Filename means there is nothing to import, so nothing happens.
            if (!string.IsNullOrEmpty(cancelDlg.Filename))
            {
                // Wraps the file in a BMeshObject on the active document and foil, then pushes a
                // ToolPlaceObject onto the document's tool stack to place it.
                var importTool = new ToolPlaceObject(new BMeshObject(Application.ActiveDocument, cancelDlg.Filename), Application.ActiveDocument, Application.ActiveFoil, ResourceHelper.GetString("strMeshObjectSingular"));
                Application.ActiveDocument.ToolStack.Push(importTool);
            }
        }

        public delegate void VoidDelegate();

        private static readonly Guid License = new Guid("{525BAD88-DEDC-4076-99EC-991C4F2F5730}");

        public void Dispose()
        {
        }

        public string Description
        {
            get
            {
                return _Description;
            }
        }

        public string Author
        {
            get
            {
                return _Author;
            }
        }

        public string Name
        {
            get
            {
                return _Name;
            }
        }

        public string Version
        {
            get
            {
                return _Version;
            }
        }

        public string ApplicationID
        {
            get
            {
                return LicenseApplicationID;
            }
        }

        /// <summary>
        /// Returns true regardless of the license state. The trial properties below query
        /// LicenseHelper separately.
        /// </summary>
        public bool IsLicensed
        {
            get
            {
                return true;
            }
        }
        /// <summary>
        /// Both trial properties look up the same fixed License Guid in LicenseHelper.
        /// </summary>
        public int TrialDaysLeft
        {
            get
            {
                return LicenseHelper.TrialDaysLeft(License);
            }
        }

        public bool TrialExpired
        {
            get
            {
                return LicenseHelper.HasExpired(License);
            }
        }

        /// <summary>
        /// Maps the bool result of LicenseHelper.AddLicense to 1 on success and 0 on failure.
        /// </summary>
        public int ReadLicenseFile(string path)
        {
            if (!LicenseHelper.AddLicense(path, "CACAD|Converter"))
            {
                return 0;
            }
            return 1;
        }

        public static CyConfigCategory Settings
        {
            get
            {
                return settingsCategory;
            }
        }

        /// <summary>
        /// The browser and its docked ConvControl are created only on the first call, when both
        /// fields are still null, and reused afterwards. The browser is passed to AddCustomView on
        /// every call.
        /// </summary>
        private void OnConverterStart(IView b, Guid e)
        {
            try
            {
                if (_convBrowser == null && _convControl == null)
                {
                    this._convBrowser = new ConvBrowser(Application.MDIForm);
                    this._convControl = new ConvControl(this)
                    {
                        Dock = System.Windows.Forms.DockStyle.Fill,
                    };
                    this._convBrowser.Controls.Add(this._convControl);
                }
                Application.MDIParent.AddCustomView(this._convBrowser);
            }
            catch (Exception ex)
            {
                // Any failure is logged, and its message is also shown to the user in a message
                // box.
                Torvolio.PrilaZo.Logging.Log(this, "OnConverterStart", ex, LoggingType.Error);
                MessageBox.Show(ex.Message);
            }
        }
        /// <summary>
        /// Only an OK result runs HandleReplacementChunks. The using block disposes the dialog
        /// either way. Exceptions are logged without showing a message box.
        /// </summary>
        private void OnReplacementCreate(IView b, Guid e)
        {
            try
            {
                var replacementHandler = new ReplacementHandler(ReplacementHandler.WorkingMode.Create);
                using (var replacementDialog = new ReplacementDialog(replacementHandler))
                if (replacementDialog.ShowDialog(Application.MDIWindow) == DialogResult.OK)
                {
                    replacementHandler.HandleReplacementChunks();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }
        /// <summary>
        /// Same flow as OnReplacementCreate, but with the handler in Remove mode.
        /// </summary>
        private void OnReplacementRemove(IView b, Guid e)
        {
            try
            {
                var replacementHandler = new ReplacementHandler(ReplacementHandler.WorkingMode.Remove);
                using (var replacementDialog = new ReplacementDialog(replacementHandler))

                if (replacementDialog.ShowDialog(Application.MDIWindow) == DialogResult.OK)
                {
                    replacementHandler.HandleReplacementChunks();
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// This callback method is called by the plug-in host when the menu entry, 
        /// provided by the plug-in via the MenuAddEntry method, is selected by the 
        /// user.
        /// </summary>
        /// <param name="stringArg">
        /// String argument, content depends on the plug-in.
        /// </param>
        private void ShowHelp(IView b, String stringArg)
        {
            // Opens the table of contents of the help file whose path Initialize obtained from the
            // host.
            Help.ShowHelp(Application.MDIForm, helpFile, HelpNavigator.TableOfContents);
        }
    }

}
