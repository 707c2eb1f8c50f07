/*
 * Hosts the application's main MDI window and its static entry point. Main starts a repeating
 * timer and deletes plug-in files listed in a registry value. It then runs the framework
 * initializers in a fixed order, may stop early for an update, and shows the splash screen. After
 * that it creates the window, initializes a native API with the window handle, starts the pipe
 * listener and runs the message loop; a fatal error in that phase leads to an emergency save of
 * all documents. The constructor finds the named toolbars by key, loads settings and fills menus
 * built at run time. WndProc tracks WM_CLOSE for IsApplicationClosing and turns a registered
 * viewer interop message into a placement tool on the active view's document.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
using System.Security.Permissions;
using System.IO;
using System.Drawing.Printing;
using System.Text;
using System.Threading;
using UltraWinToolbars = Infragistics.Win.UltraWinToolbars;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : System.Windows.Forms.Form, Torvolio.CyCore.IMDIParent
    {
        /// <summary>
        /// These readonly collections get no initializer and are assigned in the constructor after
        /// InitializeComponent, so they are still null while InitializeComponent runs.
        /// </summary>
        private readonly ArrayList m_documentArray;
        private readonly ArrayList m_viewArray;
        private readonly ArrayList m_viewerArray;
        private readonly Hashtable m_ToolBarTable;
        private readonly Hashtable m_ToolMenuTable;
        private readonly ArrayList m_defaultExcludedCommandLabelsList;
        private Torvolio.CyGUI.Base.ICyPersistFormProps m_cyPersistFormProps;
        private Torvolio.CyCore.Collections.StringObjectDictionary m_RecentFileList;
        private Torvolio.CyCore.Collections.StringObjectDictionary m_RecentDefinitionFileList;
        private Torvolio.CyCore.Collections.StringObjectDictionary m_RecentSystemFileList;
        private Torvolio.CyCore.Collections.StringObjectDictionary m_MRUCatalogItemsList;
        private Torvolio.CyCore.Collections.StringObjectDictionary m_MRUCatalogSupplierList;
        private System.Windows.Forms.ImageList m_ToolStatusIconsList;
        private readonly ManagedPipeServer m_ManagedPipeServer;
        /// <summary>
        /// Static because Main registers it before any window exists; WndProc compares every
        /// incoming message number with it.
        /// </summary>
        private static int m_viewerInteropMessage;
        private readonly InMemoryMeshCache m_InMemoryMeshCache;
        private readonly AppConfigInfos m_AppConfigInfos;
        /// <summary>
        /// Static timer created and started by Main before anything else. System.Timers.Timer
        /// raises Elapsed on a thread-pool thread, not the UI thread, and with AutoReset at its
        /// default it repeats every 2000 ms.
        /// </summary>
        private static System.Timers.Timer m_ShowBuildDateProblemTimer;
        private string m_startupFile;
        private bool m_isInitialized;
        private bool m_isRibbonLoaded;
        private string m_ribbonFilePath;
        private const int MaxRecentFiles = 10;

        private System.ComponentModel.IContainer components;
        internal Infragistics.Win.UltraWinStatusBar.UltraStatusBar statusBar;
        private UltraWinToolbars.UltraToolbar mainToolbar;
        private UltraWinToolbars.UltraToolbar snapToolbar;
        private UltraWinToolbars.UltraToolbar viewToolbar;
        private UltraWinToolbars.UltraToolbar displayToolbar;
        private UltraWinToolbars.UltraToolbar mainToolbar2;
        private UltraWinToolbars.UltraToolbar secondaryToolbar;
        private UltraWinToolbars.UltraToolbar categoryToolbar;
        private UltraWinToolbars.UltraToolbar documentToolbar;
        private UltraWinToolbars.UltraToolbar mainMenubar;
        private UltraWinToolbars.StateButtonTool selectionModeButton;
        private UltraWinToolbars.PopupMenuTool firstViewMenu;
        private UltraWinToolbars.PopupMenuTool categoryMenu;
        private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel m_statusBarPaneMessage;
        private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel m_statusBarCoordX;
        private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel m_statusBarCoordY;
        private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel m_statusBarCoordZ;
        private UltraWinToolbars.ComboBoxTool viewPointCombo;
        private System.Windows.Forms.ImageList m_documentImageList;
        private Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager tabbedMdiManager;
        private System.Windows.Forms.ListView m_listView;
        private Torvolio.CyCatalog.Catalog catalog;
        private Torvolio.DalbeNia.DocumentViewer documentViewer;
        private System.Windows.Forms.ImageList m_imageList;
        private System.Windows.Forms.ListBox undoList;
        private System.Windows.Forms.TextBox undoStatusText;
        private Infragistics.Win.Misc.UltraGroupBox m_groupBox1;
        private Infragistics.Win.Misc.UltraGroupBox m_groupBox2;
        private System.Windows.Forms.ListBox redoList;
        private System.Windows.Forms.TextBox redoStatusText;
        private Infragistics.Win.UltraWinDock.AutoHideControl m_autoHideControl;
        private Infragistics.Win.UltraWinDock.UltraDockManager dockManager;
        private Infragistics.Win.UltraWinDock.WindowDockingArea m_windowDockingArea;
        private Infragistics.Win.UltraWinDock.DockableWindow m_dockableWindow1;
        private Infragistics.Win.UltraWinDock.DockableWindow m_dockableWindow2;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea m_unpinnedTabAreaLeft;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea m_unpinnedTabAreaRight;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea m_unpinnedTabAreaTop;
        private Infragistics.Win.UltraWinDock.UnpinnedTabArea m_unpinnedTabAreaBottom;
        private UltraWinToolbars.UltraToolbarsDockArea m_toolbarsDockAreaLeft;
        private UltraWinToolbars.UltraToolbarsManager toolbarsManager;
        private UltraWinToolbars.UltraToolbarsDockArea m_toolbarsDockAreaRight;
        private UltraWinToolbars.UltraToolbarsDockArea m_toolbarsDockAreaTop;
        private UltraWinToolbars.UltraToolbarsDockArea m_toolbarsDockAreaBottom;
        private System.Windows.Forms.ImageList m_toolbarImageList;
        // State of the toolbars, menus and views (read by the other pieces of this class)
        private readonly List<Infragistics.Win.UltraWinToolbars.ToolBase> hiddenTools = new List<Infragistics.Win.UltraWinToolbars.ToolBase>();
        private readonly ArrayList categoryToolbarTools = new ArrayList();
        private readonly ArrayList buttonDescriptors = new ArrayList();
        private readonly ArrayList customViews = new ArrayList();
        private readonly Hashtable categoriesById = new Hashtable();
        private readonly Hashtable savedFormProps = new Hashtable();
        private readonly NamedToolsDataList toolDataByKey = new NamedToolsDataList();
        private readonly CategoryToolMap toolCategoryMap = new CategoryToolMap();
        private readonly MenuNodeList menuBindings = new MenuNodeList();
        private Torvolio.CyCore.Collections.StringObjectDictionary fileMenuEntries;
        private Torvolio.CyCore.Collections.StringObjectDictionary viewMenuEntries;
        private Torvolio.CyCore.Collections.StringObjectDictionary settingsMenuEntries;
        private Torvolio.CyCore.Collections.StringObjectDictionary outputMenuEntries;
        private Torvolio.CyCore.Collections.StringObjectDictionary helpMenuEntries;
        private Torvolio.CyCore.Collections.StringObjectDictionary toolsMenuEntries;
        private System.Windows.Forms.ImageList menuImages;
        private string lastClickedGuid = string.Empty;
        private string previousRibbonTabKey;
        private string droppedFilePath;
        private bool ribbonEnabled;
        private bool isInitializing;
        private bool isUpdatingToolbars;
        private bool recentMenuEnabled;
        // Key of the main window's own ribbon group, the first entry of ribbonGroups
        private readonly Guid mainRibbonGroupGuid = Guid.NewGuid();
        // Guide family of the last guide click ("GuideLine", "GuideRange", ...), passed on to the guide how tools
        private string _GuideLineOrRange;

        #region ctor and dtor
        /// <summary>
        /// static main
        /// </summary>
        [STAThread]
        public static void Main(string[] args)
        {
            m_ShowBuildDateProblemTimer = new System.Timers.Timer();
            m_ShowBuildDateProblemTimer.Interval = 2000;
            m_ShowBuildDateProblemTimer.Elapsed += new System.Timers.ElapsedEventHandler(CollectGarbage);
            m_ShowBuildDateProblemTimer.Start();

            try
            {
                /// Remove expired plug-ins
                string removeExpiredPlugins = Torvolio.PrilaZo.Win32.RegistryAccess.GetStringRegistryValue("RemoveExpiredPlugIns", string.Empty);
                // Only a non-empty value is split on ';' and processed; each part is taken as a
                // full file path.
                if (!string.IsNullOrEmpty(removeExpiredPlugins))
                {
                    try
                    {
                        //<PlugInPath>;<PlugInPath>
                        string[] paths = removeExpiredPlugins.Split(';');
                        foreach (string path in paths)
                        {
                            // If any delete throws, the loop stops and the catch only logs it, so
                            // RemoveRegistryKey is skipped and the value stays for the next start,
                            // while files deleted before the failure are already gone.
                            System.IO.File.Delete(path);
                        }
                        Torvolio.PrilaZo.Win32.RegistryAccess.RemoveRegistryKey("RemoveExpiredPlugIns");
                    }
                    catch (System.Exception e)
                    {
                        Torvolio.PrilaZo.Logging.Log(null, e);
                    }
                    
                }
                
                // Main runs as STA already ([STAThread]); Mono throws for any started thread, even when
                // the state would not change.
                if (Thread.CurrentThread.GetApartmentState() != ApartmentState.STA)
                    Thread.CurrentThread.TrySetApartmentState(ApartmentState.STA);

                // Installed before any initializer runs, so unhandled exceptions on the Windows
                // Forms thread, including those raised later inside Application.Run, reach this
                // handler.
                ErrorHandling.ErrorHandler exceptionHandler = new ErrorHandling.ErrorHandler();
                Application.ThreadException += new ThreadExceptionEventHandler(exceptionHandler.OnThreadException);

                // The initializers run in this order: global config, version resources, I/O
                // manager, the exe config file, the core application, then the update manager.
                Torvolio.PrilaZo.GlobalConfig.Initialize();

                Torvolio.PrilaZo.VersionResources.Initialize();
                Torvolio.PrilaZo.IO.IOManager.Initialize();

                Torvolio.PrilaZo.GlobalConfig.ReadExeConfigFile();

                Torvolio.CyCore.Application.Initialize();

                Torvolio.PrilaZo.Update.UpdateManager.Initialize();

                // The update block runs only when the update manager is available; with checking
                // disabled, only a local check is made.
                if (Torvolio.PrilaZo.Update.UpdateManager.IsAvailable)
                {
                    /// Apply update settings configured by vendor
                    Torvolio.CyCore.Application.Settings.AppendUpdateSettings();

                    if (Torvolio.PrilaZo.Update.UpdateManager.Options.ShouldCheckForUpdates)
                    {
                        Torvolio.PrilaZo.Update.UpdateManager.CheckForUpdates(true);
                        
                        Torvolio.CyCore.Update.Updater.ShowUpdatesOnStartup();
                    }
                    else
                        Torvolio.PrilaZo.Update.UpdateManager.CheckLocally(true);

                    // When ShutDownApp is set, Main returns before the splash screen and window
                    // exist. This return lies outside the second try, so its finally and
                    // FinalizePlugIns are not reached.
                    if (Torvolio.PrilaZo.Update.UpdateManager.ShutDownApp)
                    {
                        
                        Application.Exit();
                        return;
                    }
                }

                
                SplashScreen.ShowSplashScreen();

                // RegisterWindowMessage hands the same message number to every process that
                // registers the same string, so another process can send this window a message it
                // recognizes.
                m_viewerInteropMessage = Torvolio.PrilaZo.Win32.User32Api.RegisterWindowMessage("BrimezaCyViewerInterop");

                // Plug-ins are collected before core object types and properties are registered
                // and before SceneManager startup; OnAppInitialized comes last.
                Torvolio.CyCore.Application.CollectPlugIns();

                Torvolio.CyCore.Application.RegisterCoreBaseObjectTypes();
                Torvolio.CyCore.Application.RegisterCoreBaseProperties();

                Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
                Torvolio.CyCore.Application.OnAppInitialized();
                
            }
            catch (System.Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(null, "Main", e, Torvolio.PrilaZo.LoggingType.Error);

                // A BaseUserException supplies its own localized user message; any other exception
                // shows the generic fatal-error text. In both cases Main exits without creating
                // the main window.
                String errortext;
                var se = (e as Torvolio.PrilaZo.BaseUserException);
                if (se != null)
                    errortext = se.LocalizedUserMessage;
                else
                    errortext = Torvolio.ZenlaFen.ResourceHelper.GetString("strFatalErrorApplicationExit");

                MessageBox.Show(errortext, Torvolio.ZenlaFen.ResourceHelper.GetString("strFatalErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                Application.Exit();
                return;
            }

            try
            {
                Application.EnableVisualStyles();

                // Pumps the messages already queued before the main window's constructor runs.
                Application.DoEvents();

                MDIParent mainWindow = new MDIParent();
                mainWindow.StartPosition = FormStartPosition.CenterScreen;

                // Reading Handle creates the native window here, before Application.Run shows it.
                // If AshInet2Api64.Initialize returns false, the app exits; this return is inside
                // the try, so the finally still calls FinalizePlugIns.
                if (!Torvolio.PrilaZo.Win64.AshInet2Api64.Initialize(mainWindow.Handle))
                {
                    Application.Exit();
                    return;
                }

                // Started before Application.Run, which blocks until the main window closes.
                mainWindow.StartPipeListener();

                Application.Run(mainWindow);
            }
            catch (System.Exception ex)
            {
                // The message and stack trace are logged as an error, then a fatal entry, before
                // the emergency save and dialog.
                Torvolio.PrilaZo.Logging.Log(null, ex.Message + ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
                Torvolio.PrilaZo.Logging.Log(null, "MDIParent.Main", "Fatal Error - Closing Application", Torvolio.PrilaZo.LoggingType.Fatal);

                PrePostMortemHandling(ex);
            }
            finally
            {
                // Runs on every way out of the second try: a normal end of Application.Run, an
                // exception, or the early return when native initialization fails.
                Torvolio.CyCore.Application.FinalizePlugIns();
            }
        }

        /// <summary>
        /// Asks the document manager to emergency-save every open document and shows one dialog
        /// with the outcome. Each non-empty string in the returned list becomes one line of
        /// saveMessage. Example: ["", "msg A", "msg B"] gives "msg A\nmsg B\n", which is appended
        /// after strPostMortemSaveMessage. If every string is empty, or the list is empty,
        /// saveMessage stays null and the save paragraph is left out.
        /// </summary>
        private static void PrePostMortemHandling(Exception e)
        {
            Torvolio.CyCore.IDocumentManager docMan = Torvolio.CyCore.Application.DocManager;
            // Without a document manager nothing is saved and no dialog is shown.
            if (docMan != null)
            {
                List<string> errorMessages = docMan.EmergencySaveAllDocuments();
                string saveMessage = null;
                foreach (string currString in errorMessages)
                {
                    if (!string.IsNullOrEmpty(currString))
                    {
                        // Concatenating onto null yields just the new text, so the first message
                        // needs no special case.
                        saveMessage += currString + "\n";
                    }
                }

                string caption = Torvolio.ZenlaFen.ResourceHelper.GetString("strFatalErrorTitle");
                string text = Torvolio.ZenlaFen.ResourceHelper.GetString("strPostMortemMessage");
                text += "\n\n";
                if (!string.IsNullOrEmpty(saveMessage))
                {
                    text += Torvolio.ZenlaFen.ResourceHelper.GetString("strPostMortemSaveMessage");
                    text += saveMessage;
                }
                // The exception paragraph is always appended, whether or not any save messages
                // were collected.
                text += "\n" + Torvolio.ZenlaFen.ResourceHelper.GetString("strPostMortemExceptionMessage");

                Torvolio.PrilaZo.IO.MessageAndLinkDialog dlg = new Torvolio.PrilaZo.IO.MessageAndLinkDialog();
                dlg.Initialize(caption, text, "strUpdateMenuSupportURL");
                dlg.ShowDialog();

            }
        }


        private Torvolio.PrilaZo.IO.ManagedPipe viewerPipe = null;
        private Thread pipeThread = null;
        /// <summary>
        /// Path of the object file used by the viewer interop branch of WndProc; that branch does
        /// nothing unless a file exists at this path.
        /// </summary>
        private string m_draggedObjectBitmapFilename = null;
        /// <summary>
        /// Starts true and is exposed through ToolTipsEnabled.
        /// </summary>
        private bool m_ButtonToolTipsMode = true;
        /// <summary>
        /// Closing flag behind IsApplicationClosing; WndProc sets it and restores it for each
        /// message.
        /// </summary>
        private bool m_PreFilterMessage = false;
        private bool m_PrintPreviewVisible = false;
        private bool m_b3DPrintPreviewVisible = false;

        private string m_updateFile = string.Empty;
        // Used to intercept WM_CLOSE
        protected override void WndProc(ref Message m)
        {
            // Because each call restores the value it found, nested calls unwind correctly.
            // Example: WM_CLOSE sets the flag true; a paint message pumped during a save prompt
            // starts with closingBefore true, leaves the flag true and restores true; only the
            // outer WM_CLOSE's finally sets it back to false.
            bool closingBefore = m_PreFilterMessage;
            try
            {
                /// flag that the window is being closed
                m_PreFilterMessage = closingBefore || m.Msg == 0x0010;

                // The closing flag is set before base.WndProc so that handlers running while
                // WM_CLOSE is dispatched see IsApplicationClosing as true. The finally block
                // gives it back the value it had before this message, so messages pumped while
                // WM_CLOSE is handled (a save prompt) leave it true.
                base.WndProc(ref m);

                // Display and DWM composition changes are forwarded after the base processing,
                // whether or not a close is under way.
                switch (m.Msg)
                {
                    case 0x007e: // WM_DISPLAYCHANGE
                        Torvolio.PrilaZo.SystemConfig.OnDisplayChanged(this);
                        break;
                    case 0x031E: // WM_DWMCOMPOSITIONCHANGED
                        Torvolio.PrilaZo.SystemConfig.OnDwmCompositionChanged();
                        break;
                }

                /// 
                /// Interoperability message from MyViewerCtl!
                /// It signals that the current mouse environment has something to do with PlaceObject. Feed it to the tool!
                if (m.Msg == m_viewerInteropMessage)
                {

                    // Only WParam 1 is handled; other values of the interop message get the base
                    // processing alone.
                    if (m.WParam.ToInt32() == 1)
                    {
                        /// get the active view
                        Torvolio.CyCore.IView activeView = Torvolio.CyCore.Application.ActiveView;
                        // Each early return here still runs the finally block, so the closing flag
                        // is restored. The message is dropped without logging when there is no
                        // active view, document or foil.
                        if (null == activeView || null == activeView.Document)
                            return;
                        if (null == activeView.ActiveFoil)
                            return;

                        if (!System.IO.File.Exists(m_draggedObjectBitmapFilename))
                            return;

                        try
                        {

                            // Running tools are aborted before the new placement tool is pushed.
                            activeView.Document.ToolStack.AbortAllTools();

                            /// The tool type is selected from the object type stored in the file

                            Type toolType = typeof(Torvolio.CyCore.Tools.ToolPlaceObject);

                            // Load object
                            Torvolio.CyVisu.Public.ISceneNode sceneNode = Torvolio.CyVisu.Public.SceneManager.LoadSceneNode(m_draggedObjectBitmapFilename);
                            // A failed load throws, and the catch below only logs it, so the user
                            // sees no message.
                            if (sceneNode == null)
                                throw new Torvolio.PrilaZo.BaseInvalidOperationException(string.Format("Failed to load {0}!", m_draggedObjectBitmapFilename));

                            // Iterate attributes
                            foreach (Torvolio.PrilaZo.IO.FileChunk chunk in sceneNode.NonVisualChunks)
                            {
                                // Only info chunks choose the tool. If several info chunks decode,
                                // the last one sets toolType. Object types outside the switch
                                // leave ioCat Unspecified, and that category is still looked up in
                                // SpecializedToolTypes.
                                if (chunk.ChunkID == Torvolio.PrilaZo.IO.TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
                                {
                                    Torvolio.CyVisu.Files.CygFileInfo fileInfo = Torvolio.CyVisu.Files.CygFile.DecodeInfoChunk(chunk);
                                    if (null != fileInfo)
                                    {
                                        Torvolio.PrilaZo.IO.IFileTypeCategory ioCat = Torvolio.PrilaZo.IO.FileTypeCategory.Unspecified;
                                        switch (fileInfo.ObjectType)
                                        {
                                            case Torvolio.CyVisu.Files.CygObjectType.LightBulb:
                                                {
                                                    ioCat = Torvolio.PrilaZo.IO.IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.LightBulbllComponent];
                                                    break;
                                                }
                                            case Torvolio.CyVisu.Files.CygObjectType.Radiator:
                                                {
                                                    ioCat = Torvolio.PrilaZo.IO.IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.RadiatorComponent];
                                                    break;
                                                }
                                            case Torvolio.CyVisu.Files.CygObjectType.LightStrip:
                                                {
                                                    ioCat = Torvolio.PrilaZo.IO.IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.LightStripComponent];
                                                    break;
                                                }
                                            case Torvolio.CyVisu.Files.CygObjectType.PLUDocument:
                                                {
                                                    ioCat = Torvolio.PrilaZo.IO.IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.PLUFile];
                                                    break;
                                                }
                                        }

                                        // Example: a Radiator info chunk selects the I/O category
                                        // for RadiatorComponent, and the tool type stored for that
                                        // category replaces ToolPlaceObject.
                                        toolType = Torvolio.CyCore.Tools.ToolPlaceObject.SpecializedToolTypes[ioCat];
                                    }
                                }
                            }
                            // Plain mesh placement is used when toolType is still ToolPlaceObject,
                            // as with a file that has no decodable info chunk, or whenever Ctrl is
                            // held, even if a specialized type was found.
                            if (toolType == typeof(Torvolio.CyCore.Tools.ToolPlaceObject) || (Control.ModifierKeys & Keys.Control) != 0)
                            {
                                /// Mesh object. First create the object ...
                                Torvolio.CyCore.BaseObject meshObject = new Torvolio.CyCore.Graphics3D.BMeshObject(activeView.Document, m_draggedObjectBitmapFilename);
                                /// ... then create the tool
                                Torvolio.CyCore.Tools.Tool tool = new Torvolio.CyCore.Tools.ToolPlaceObject(meshObject, activeView.Document,
                                    activeView.ActiveFoil, Torvolio.ZenlaFen.ResourceHelper.GetString("strMeshObjectSingular"),
                                    Torvolio.CyCore.Tools.Tool.ExclusiveMode.Both);

                                /// then push the tool onto the object's tool stack
                                activeView.Document.ToolStack.Push(tool, true);
                            }
                            else
                            {
                                /// Any other object type
                                Torvolio.CyCore.Tools.Tool tool = System.Activator.CreateInstance(toolType,
                                    new object[] { activeView.Document, activeView.ActiveFoil }) as Torvolio.CyCore.Tools.Tool;

                                // CreateInstance needs a constructor on the specialized type that
                                // takes the document and foil, otherwise it throws and the catch
                                // logs it. A file-based tool receives the path before it is
                                // pushed. An instance that is not a Tool becomes null through the
                                // as cast, and nothing is pushed.
                                Torvolio.CyCore.Tools.IFileBasedTool fileTool = tool as Torvolio.CyCore.Tools.IFileBasedTool;
                                if (null != fileTool)
                                    fileTool.Initialize(m_draggedObjectBitmapFilename);

                                if (null != tool)
                                    activeView.Document.ToolStack.Push(tool, true);
                            }

                            /// Let our application snap foreground
                            TopMost = true;
                            // Setting TopMost to true around BringToFront and then back to false
                            // raises the window above other windows without leaving it always on
                            // top.
                            this.BringToFront();
                            TopMost = false;


                        }
                        catch (System.Exception e)
                        {
                            Torvolio.PrilaZo.Logging.Log(this, "WndProc - cyViewerInteropMessage", e.Message, Torvolio.PrilaZo.LoggingType.Error);
                        }
                    }
                }

            }
            finally
            {

                m_PreFilterMessage = closingBefore;
            }
        }

        #endregion

        #region Torvolio.CyCore.IMDIParent Members

        public string StatusText
        {
            get 
            {
                return m_statusBarPaneMessage.Text;
            }
            set
            {
                m_statusBarPaneMessage.Text = value;
            }
        }

        /// <summary>
        /// Coordinates travel as one tab-separated string. The getter joins X, Y and Z with tabs.
        /// The setter clears all three on null or empty, fills them when the split gives exactly
        /// three parts, and otherwise writes the whole string into X and leaves Y and Z as they
        /// were. Example: "1.5\t2\t0" fills all three panels, while "1.5\t2" lands in X only.
        /// </summary>
        public string StatusCoord
        {
            get
            {
                return string.Format("{0}\t{1}\t{2}", m_statusBarCoordX.Text, m_statusBarCoordY.Text, m_statusBarCoordZ.Text); 
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    m_statusBarCoordX.Text = string.Empty;
                    m_statusBarCoordY.Text = string.Empty;
                    m_statusBarCoordZ.Text = string.Empty;
                }
                else
                {
                    string[] strings = value.Split('\t');
                    if (strings.Length == 3)
                    {
                        m_statusBarCoordX.Text = strings[0];
                        m_statusBarCoordY.Text = strings[1];
                        m_statusBarCoordZ.Text = strings[2];
                    }
                    else
                        m_statusBarCoordX.Text = value;
                }
            }
        }


        
        /// <summary>
        /// Created with the form and never reassigned, so every read of PrintDocument returns the
        /// same instance.
        /// </summary>
        private readonly Torvolio.CyCore.Printing.PrintDocument m_printDocument = new Torvolio.CyCore.Printing.PrintDocument();

        public Torvolio.CyCore.Printing.PrintDocument PrintDocument
        {
            get
            {
                return m_printDocument;
            }
        }



        public bool IsApplicationClosing
        {
            get
            {
                // This is true only while a WM_CLOSE message is being dispatched in WndProc,
                // including the messages pumped during that dispatch.
                return m_PreFilterMessage;
            }
        }

        /// <summary>
        /// Reports m_ButtonToolTipsMode, which starts true.
        /// </summary>
        internal bool ToolTipsEnabled
        {
            get
            {
                return m_ButtonToolTipsMode;
            }
        }

        #endregion
        /// <summary>
        /// Initialization of the main window.
        /// </summary>
        public MDIParent()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            m_imageList.Images.Add("imgHtmlHelp", ResourceHelper.LoadBitmap("imgHtmlHelp"));
            RegisterIoHandlers();
            CreateStatusPanels();

            m_cyPersistFormProps = new Torvolio.CyGUI.Base.CyPersistFormProps(
                this,
                Torvolio.CyGUI.Base.CyPersistFormProps.PersistType.Extended,
                null,
                System.Windows.Forms.SystemInformation.VirtualScreen,				/// virtual screen used to check if form is visible
                true,					/// load if is there
                "MainMDIParent");		/// existing persisted props with the key <MainMDIParent>


            /// Register the collections that are managed by the main window
            m_documentArray = new ArrayList();
            m_viewArray = new ArrayList();
            m_viewerArray = new ArrayList();

            m_ToolBarTable = new Hashtable();
            m_ToolMenuTable = new Hashtable();
            m_defaultExcludedCommandLabelsList = new ArrayList();

            m_ManagedPipeServer = new ManagedPipeServer();

            m_InMemoryMeshCache = new InMemoryMeshCache();

            m_AppConfigInfos = new AppConfigInfos();

            // The main window's own group is added first, so it sits at index 0 when construction
            // ends.
            ribbonGroups = new List<Torvolio.CyCore.PlugIn.RibbonGroupData>();
            ribbonGroups.Add(new Torvolio.CyCore.PlugIn.RibbonGroupData(mainRibbonGroupGuid.ToString()));

            // Each toolbar is matched by key. A key that is absent leaves its field null, and a
            // toolbar with any other key is ignored. The MainMenubar key fills mainToolbar, while
            // PlugInMenubar fills mainMenubar.
            foreach (UltraWinToolbars.UltraToolbar u in toolbarsManager.Toolbars)
            {
                if (u.Key == "MainMenubar")
                {
                    mainToolbar = u;
                }
                else if (u.Key == "Standard")
                {                    
                    snapToolbar = u;
                }
                else if (u.Key == "Window")
                {
                    viewToolbar = u;
                }
                else if (u.Key == "What")
                {
                    mainToolbar2 = u;
                    // The as casts give null if these tools exist with a different type.
                    selectionModeButton = mainToolbar2.Tools["Select"] as UltraWinToolbars.StateButtonTool;
                    firstViewMenu = mainToolbar2.Tools["Tools"] as UltraWinToolbars.PopupMenuTool;

                }
                else if (u.Key == "How")
                {
                    secondaryToolbar = u;
                }
                else if (u.Key == "View3D")
                {
                    displayToolbar = u;
                    foreach (UltraWinToolbars.ToolBase tool in displayToolbar.Tools)
                    {
                        tool.SharedProps.Enabled = false; // enabled when there is a 3D document
                        if (tool.Key == "ViewPointCombo")
                        {
                            // The direct cast throws if the tool is not a combo box. The combo
                            // then gets a fresh, empty ValueList, and the loop ends at this tool.
                            viewPointCombo = (UltraWinToolbars.ComboBoxTool)tool;
                            if(null != viewPointCombo)
                            {
                                viewPointCombo.ValueList = new Infragistics.Win.ValueList();
                            }
                            break;
                        }
                    }
                }
                else if (u.Key == "PlugIn")
                    categoryToolbar = u;
                else if (u.Key == "Modification")
                {
                    documentToolbar = u;
                    categoryMenu = documentToolbar.Tools["ModificationCategories"] as UltraWinToolbars.PopupMenuTool;
                }
                else if (u.Key == "PlugInMenubar")
                {
                    mainMenubar = u;
                }
            }

            /// Hide the measuring tools of the How toolbar if the angle measurement tool is available
            if (toolbarsManager.Tools.IndexOf("MeasuringAngle") >= 0)
            {
                // These four How tools are hidden only when the manager contains MeasuringAngle.
                // secondaryToolbar must have been found in the loop above.
                secondaryToolbar.Tools["MeasuringDistancePolygon"].InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
                secondaryToolbar.Tools["MeasuringAngle"].InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
                secondaryToolbar.Tools["AngleMeasurementHow1"].InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
                secondaryToolbar.Tools["MeasuringDistancePolygonText"].InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            }

            // Settings are loaded before InitializeToolbars builds the menus made at run time.
            LoadSettings();
            InitializeToolbars();

            // With no training-videos URL, the TrainingVideos tool is removed from the manager if
            // it is present. Otherwise its caption is replaced by the strWizardMenuBarVideos
            // version resource, with the current caption passed as the second argument to
            // ReadValue. That branch indexes the tool directly, so it must exist there. ReadOpen
            // and ReadClose bracket the read.
            if (Torvolio.PrilaZo.VersionResources.TrainingVideosUrl == null)
            {
                int index = toolbarsManager.Tools.IndexOf("TrainingVideos");
                if (index >= 0)
                    toolbarsManager.Tools.RemoveAt(index);
            }
            else
            {
                /// Read version resource overruled value
                Torvolio.PrilaZo.VersionResources.ReadOpen();
                string trainingVideosMenuTitle = Torvolio.PrilaZo.VersionResources.ReadValue<string>("strWizardMenuBarVideos", toolbarsManager.Tools["TrainingVideos"].SharedProps.Caption);
                toolbarsManager.Tools["TrainingVideos"].SharedProps.Caption = trainingVideosMenuTitle;

                Torvolio.PrilaZo.VersionResources.ReadClose();
            }

            // The document viewer is initialized last, after settings and toolbars are in place.
            documentViewer.Initialize();
        }
        /// <summary>
        /// Fills the menus built at run time (the languages found beside the executable, the
        /// plug-in manuals) and applies the version's caption, icon and ribbon menu image.
        /// </summary>
        private void InitializeToolbars()
        {
            InitializeLanguagesMenu();
            AddPluginHelpButtons();
            ApplyVersionResources();
        }

        /// <summary>
        /// Cleanup all resources used.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose( bool disposing )
        {
            // Only a managed dispose releases the container components; the base call runs in both
            // cases.
            if ( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        public readonly string MDIParentPath = "MDIParent";

        
        string m_ribbonFileRelativePath = "RibbonFile";

        /// <summary>
        /// Assigned once in the constructor, starting with the group keyed by mainRibbonGroupGuid.
        /// </summary>
        private readonly List<Torvolio.CyCore.PlugIn.RibbonGroupData> ribbonGroups;

        

    }
}
