/*
 * Starts the application and hosts its main MDI window. Main first deletes any files listed in a
 * registry value. It then initializes configuration, versioning, IO, the application core,
 * updates, plug-ins and the scene manager, in an order where later steps depend on earlier ones.
 * Only after that does it build the MDIParent form and run the message loop; a startup failure
 * shows a fatal message instead, and a failure while running triggers an emergency save of open
 * documents. The constructor binds toolbar fields to designer toolbars by key and adjusts tools.
 * WndProc tracks window closing, forwards display and DWM changes, and handles a registered
 * interop message that loads a file and pushes a placement tool for it.
 */
namespace Brivelin.ZenlaFen {
	using System;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.IO;
	using System.Threading;
	using System.Windows.Forms;
	using System.Collections;
	using System.Collections.Generic;
	using Infragistics.Shared;
	using Infragistics.Win;
	using Infragistics.Win.Misc;
	using Infragistics.Win.UltraWinToolbars;
	using Infragistics.Win.UltraWinStatusBar;
	using Infragistics.Win.UltraWinDock;
	using Infragistics.Win.UltraWinTabbedMdi;

	using Brivelin.PrilaZo;
	using Brivelin.PrilaZo.IO;
	using Brivelin.CyAEC;
	using Brivelin.ZenlaFen.WizardWindows;
	using Brivelin.PrilaZo.Win32;
	using Brivelin.CyCore;
	using Brivelin.CyCore.PlugIn;
	using Brivelin.CyVisu.Public;
	using Brivelin.CyVisu.Files;
	using Brivelin.CyGUI.Base;
	using Brivelin.CyCore.Collections;
	using Brivelin.CyCore.Graphics3D;
	using Brivelin.CyCore.Tools;
	using Brivelin.CyCatalog;
	using Brivelin.BrasaVelLibrary;

	using Brivelin.CyCore.Serialization;
	using Brivelin.CyCore.Printing;
	using System.Timers;
	using receipte = Brivelin.CyGUI.Tools.AeroDesigner.ReceiptEditor;
	using Brivelin.CyCatalog.Bases;
	using Brivelin.CyCore.Theme;
	using Brivelin.DalbeNia;
	using System.Diagnostics.CodeAnalysis;
	using Brivelin.CyCore.Update.CloudUsageReportUpdate;
	using Brivelin.CyCore.Update;
	using Brivelin.PrilaZo.ComponentModel;
	using Brivelin.PrilaZo.Update;
	using Infragistics.Win.UltraWinEditors;
	using Brivelin.CyGUI.Tools.CamberTab;
	using Infragistics.Win.UltraWinDock;
	using Infragistics.Win.UltraWinTabbedMdi;

	/// <summary>
	/// Main MDI parent window class
	/// </summary>
	public partial class MDIParent : Form, IMDIParent {
		#region Nested classes

		#endregion

		#region Fields

		#region Collections and Lists
		private const int DefaultMaxNumberOfOpenDocuments = 10;

		/// <summary>
		/// These lists and the hashtables below are created empty in the constructor; being
		/// readonly, their references are never replaced afterwards.
		/// </summary>
		private readonly ArrayList m_enabledAppContextMenus;
		private readonly ArrayList m_disabledAppContextMenus;
		private readonly ArrayList m_disabledEditingContextMenus;

		// collection of last used products to be open
		private readonly Hashtable m_productsHashtable;
		private readonly Hashtable m_foilTemplatesHashtable;
		private readonly ArrayList m_foilTemplatesSortedList;
	    private ICyPersistFormProps persistFormProps;

		/// <summary>
		/// Filled in Main by RegisterWindowMessage with a fixed name, so every process registering
		/// that same string gets the same message id; WndProc compares incoming messages against
		/// it, and it stays zero until Main registers it.
		/// </summary>
		private static int cyViewerInteropMessage;
		private ManagedPipe pipe = null;
		private Thread fileInteropThread;
		/// <summary>
		/// File path read by WndProc when the interop message arrives; WndProc does nothing unless
		/// this names an existing file.
		/// </summary>
		private string strLocalFilePathInterop;

		#region Data Objects
		private StringObjectDictionary m_catalogNodesDictionary;
		private StringObjectDictionary m_productTemplatesDictionary;
		private StringObjectDictionary styleDictionary;
		private StringObjectDictionary projectDictionary;
		private StringObjectDictionary m_productDictionary;

		private ImageList functionButtonsImages;
		#endregion // Data Objects
		#endregion // Collections and Lists

		#region Other Fields
		/// <summary>
		/// The three state trackers are created in the constructor and never reassigned.
		/// </summary>
		private readonly MouseStateTracker mouseStateTracker;
		private readonly MenuStateTracker menuStateTracker;
		private readonly ToolStateTracker toolStateTracker;
		private bool isFormLoaded = false;

		private string uuid = string.Empty;
		bool toolTipsEnabled = true;

		/// <summary>
		/// The document being printed.
		/// </summary>
		private readonly PrintDocument printDocument = new PrintDocument();

		public readonly string MDIParentPath = "MDIParent";

		string ribbonCurrentView = "RibbonFile";
		
		System.Collections.Generic.List<ToolBase> tbToolsToReposition = new List<ToolBase>();

		/// <summary>
		/// Static because Main creates it before any form exists; with no SynchronizingObject set,
		/// Elapsed is raised on a thread-pool thread, not the UI thread.
		/// </summary>
		private static System.Timers.Timer timer;
		private bool isDisplayModeChanged;
        private bool isClosing;
        /// <summary>
        /// True only while WndProc is handling WM_CLOSE, including any messages pumped during that
        /// handling; exposed through IsApplicationClosing.
        /// </summary>
        private bool isApplicationClosing;
        private string extensionUrl;
        private bool isClosed;
	    /// <summary>
	    /// Created in the constructor with a single entry.
	    /// </summary>
	    private readonly List<RibbonGroupData> ribbonGroupData;
        private bool needsToUpdateWhatButtons;
	    private string lastOpenedPath;
		#endregion

		#region Designer Fields
		private IContainer components;
		internal UltraStatusBar ultraStatusBar1;
		private UltraToolbar mmbMDIParentMainMenu;
		private UltraToolbar mmbMDIParentToolbar;
		private UltraToolbar mmbMDIParentWindow;
		private UltraToolbar mmbMDIParent3D;
		private UltraToolbar mmbMDIParentWhat;
		private UltraToolbar mmbMDIParentHow;
		private UltraToolbar mmbMDIParentPlugIn;
		private UltraToolbar mmbMDIParentModification;
		private UltraToolbar mmbMDIParentPlugInMenubar;
		private StateButtonTool selectButton;
		private PopupMenuTool toolsPopup;
		private PopupMenuTool modificationCategories;
		private UltraStatusPanel panelStatus;
		private UltraStatusPanel panelCoordinateX;
		private UltraStatusPanel panelCoordinateY;
		private UltraStatusPanel panelCoordinateZ;
		private ComboBoxTool viewPointCombo;
		private ImageList toolbarImages;
		private UltraTabbedMdiManager ultraTabbedMdiManager1;
		private ListView catalogListView;
		private Catalog catalog;
		private DocumentViewer documentViewer;
		private ImageList largeImages;
		private ListBox listBox1;
		private TextBox textBox1;
		private UltraGroupBox ultraGroupBox1;
		private UltraGroupBox ultraGroupBox2;
		private ListBox listBox2;
		private TextBox textBox2;
		private AutoHideControl autoHideControl;
		private UltraDockManager ultraDockManager1;
		private WindowDockingArea windowDockingArea1;
		private DockableWindow dockableWindow1;
		private DockableWindow dockableWindow2;
		private UnpinnedTabArea unpinnedTabAreaLeft;
		private UnpinnedTabArea unpinnedTabAreaRight;
		private UnpinnedTabArea unpinnedTabAreaTop;
		private UnpinnedTabArea unpinnedTabAreaBottom;
		private UltraToolbarsDockArea toolbarsDockAreaLeft;
		private UltraToolbarsManager ultraToolbarsManager1;
		private UltraToolbarsDockArea toolbarsDockAreaRight;
		private UltraToolbarsDockArea toolbarsDockAreaTop;
		private UltraToolbarsDockArea toolbarsDockAreaBottom;
		private ImageList smallImages;
		#endregion

		#endregion

		#region Construction and Destruction

		[STAThread]
		public static void Main(string[] args)
		{
			#region Timer Interval Elapse Handling
			// Started before the initialization try block, so it keeps firing every 2000 ms even
			// if startup later fails.
			timer = new System.Timers.Timer();
			timer.Interval = 2000;
			timer.Elapsed += OnTimerElapsed;
			timer.Start();
			#endregion

			try {
				// The value is a semicolon-separated list of file paths, for example
				// "a.dll;b.dll", and each path is deleted before the key is removed. If any delete
				// throws, the remaining paths are skipped and the key stays, so the whole list is
				// retried on the next start.
				string settingToRemove = RegistryAccess.GetStringRegistryValue("RemoveExpiredPlugIns", string.Empty);
				if (!string.IsNullOrEmpty(settingToRemove)) {
					try {
						foreach (string path in settingToRemove.Split(';')) {
							File.Delete(path);
						}
						RegistryAccess.RemoveRegistryKey("RemoveExpiredPlugIns");

					}
					catch (Exception ex) {
						CyUtil.Logging.Log(null, ex);
					}
				}

				// the multithreading with Win XP causes troubles. Plan B: STA thread
				Thread.CurrentThread.TrySetApartmentState(ApartmentState.STA);
                // Its handler is attached to Application.ThreadException so exceptions thrown on
                // the UI thread during the message loop go to the process manager.
                ProcessManager processManager = new ProcessManager();
				// Add the event handler for handling UI thread exceptions to the event.
				System.Windows.Forms.Application.ThreadException += processManager.OnThreadException;

				//The GlobalConfig has to be initialized before the Logger can be initialized.
				GlobalConfig.Initialize();

				//I've got to initialize Versioning Information fairly early in the sequence.
				//It would be nice to initialize before the "CyUtil.Logging.Initialize" call.
				VersionResources.Initialize();

				//Must initialize the IOManager because we have to support crash logging at
				//this point and this class is required by CyUtil.Logging.Initialize to determine
				//the appropriate directory into which to write logged information.
				IOManager.Initialize();
				// The exe config file is read only after IOManager is initialized.
				GlobalConfig.ReadExeConfigFile();

				CyCore.Application.Initialize();
                UpdateManager.Initialize();

                // Update handling runs before the splash screen. If the update manager asks for
                // shutdown, Main returns before plug-ins are collected or any form is created.
                if (UpdateManager.IsAvailable)
                {
                    CyCore.Application.Settings.AppendUpdateSettings();

                    if (UpdateManager.Options.ShouldCheckForUpdates)
                    {
                        UpdateManager.CheckForUpdates(true);
                        Updater.ShowUpdatesOnStartup();
                    }
                    else
                    {
                        UpdateManager.CheckLocally(true);
                    }

                    if (UpdateManager.ShutDownApp)
                    {
                        System.Windows.Forms.Application.Exit();
                        return;
                    }
                }

                SplashScreen.ShowSplashScreen();

				// Registered before the form exists so WndProc can recognize the message from the
				// first message onward.
				cyViewerInteropMessage = User32Api.RegisterWindowMessage("BriveLinCyViewerInterop");
				CyCore.Application.CollectPlugIns();
				CyCore.Application.RegisterCoreBaseObjectTypes();
				CyCore.Application.RegisterCoreBaseProperties();

				//Crash logging will need fonts.  Let's start the font manager
				//right now to make sure that we have them available.
				SceneManager.StartupInitialize();

				CyCore.Application.OnAppInitialized();
			}
			catch (Exception ex) {
				Logging.Log(null, "Main", ex, LoggingType.Fatal);
				string strFatalErrorDefaultMessage;
				if (ex is BaseUserException) {
					strFatalErrorDefaultMessage = ((BaseUserException) ex).LocalizedUserMessage;
				}
				else {
					strFatalErrorDefaultMessage = ResourceHelper.GetString("strFatalErrorApplicationExit");
				}

				string strFatalErrorTitle = ResourceHelper.GetString("strFatalErrorTitle");

				MessageBox.Show(strFatalErrorDefaultMessage, strFatalErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
				System.Windows.Forms.Application.Exit();
				return;
			}

			// The second phase starts only when initialization succeeded, because the catch above
			// returns.
			try {
				System.Windows.Forms.Application.EnableVisualStyles();
				// Processes pending messages so the visual style change takes effect before the
				// main form is built.
				System.Windows.Forms.Application.DoEvents();

				// Create the startup form.
				ZenlaFen.MDIParent mdiDlg = new ZenlaFen.MDIParent();
				mdiDlg.PrepareForStartup();

				// Start the application.
				System.Windows.Forms.Application.Run(mdiDlg);
			}
			catch (Exception ex) {
				Logging.Log(null, ex.Message + ex.StackTrace, LoggingType.Fatal);
				Logging.Log(null, "MDIParent.Main", "Fatal Error - Closing Application", LoggingType.Debug);
				// Offers an emergency save of open documents and tells the user what was saved.
				MainExceptionCallback(ex);
			}
			finally {
				// Plug-ins are finalized whether Run ends normally or by exception, but not after
				// a failed initialization, which returns before this try.
				CyCore.Application.FinalizePlugIns();
			}
		}

        /// <summary>
        /// Runs only when a document manager exists; otherwise no message is shown. Non-empty saved
        /// paths are joined with newlines: a result of "x", "", "y" gives "x\ny\n". If every path
        /// is empty, tempSaveMessage stays null and the save section is left out of the message.
        /// </summary>
        private static void MainExceptionCallback(Exception ex) {
            IDocumentManager docManager = CyCore.Application.DocManager;
            if (docManager != null) {
                List<String> savePaths = docManager.EmergencySaveAllDocuments();
                string tempSaveMessage = null;
                foreach (string item in savePaths) {
                    if (!String.IsNullOrEmpty(item)) {
                        tempSaveMessage = tempSaveMessage + item + "\n";
                    }
                }

                string strPMErrorTitle = ResourceHelper.GetString("strFatalErrorTitle");
                string strPMErrorMessage = ResourceHelper.GetString("strPostMortemMessage");
                strPMErrorMessage += "\n\n";
                if (!String.IsNullOrEmpty(tempSaveMessage)) {
                    strPMErrorMessage += ResourceHelper.GetString("strPostMortemSaveMessage");
                    strPMErrorMessage += tempSaveMessage;
                }
                strPMErrorMessage += "\n" + ResourceHelper.GetString("strPostMortemExceptionMessage");
                MessageBox.Show(
                    strPMErrorMessage,
                    strPMErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

		/// <summary>
		/// Constructor procedure for MDIParent <see cref="Form"/> class.
		/// </summary>
		/// <remarks>
		/// Creates state tracker instance.
		/// Sets printDocument <see cref="PrintDocument"/>.
		/// </remarks>
		public MDIParent() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			//The project tree had to be removed.  Because the ribbon interface doesn't use mdichildren
			//for tabbing purposes, we need to remove the project tree to avoid a crash.
			int projectTreeToolIndex = this.ultraToolbarsManager1.Tools.IndexOf("NewSectionView");
			// IndexOf returns -1 when no tool has this key, so the removal only happens if the
			// designer created the tool.
			if (projectTreeToolIndex >= 0) {
				this.ultraToolbarsManager1.Tools.RemoveAt(projectTreeToolIndex);
			}


			SetUpDockingWindows();
			SetUpTabbing();

			#region Persist changes
			//persist view

			this.persistFormProps = new CyPersistFormProps(this, CyPersistFormProps.PersistType.Location,
				null, SystemInformation.VirtualScreen, true, "MainMDIParent");

			#endregion

			#region Initialize Member Variables
			// The tracker and collection fields are readonly, so they can only be assigned here in
			// the constructor.
			this.m_enabledAppContextMenus = new ArrayList();
			this.m_disabledAppContextMenus = new ArrayList();
			this.m_disabledEditingContextMenus = new ArrayList();
			this.m_productsHashtable = new Hashtable();
			this.m_foilTemplatesSortedList = new ArrayList();
			this.m_foilTemplatesHashtable = new Hashtable();
			this.mouseStateTracker = new MouseStateTracker();
			//Creates an instance of MouseStateTracker class
			//which tracks state of a mouse
			this.menuStateTracker = new MenuStateTracker();
			this.toolStateTracker = new ToolStateTracker();

			#endregion // Initialize Member Variables

			this.ribbonGroupData = new List<RibbonGroupData>();
            this.ribbonGroupData.Add(new RibbonGroupData(dx.ToString()));

			// loop through all toolbars and get references to the ones we used
			UltraToolbar toolbar;
			UltraToolbarsManager toolbarsManager = this.ultraToolbarsManager1;
			ToolsCollectionBase settingsTool;
			// Toolbars are matched by key. Toolbars with any other key are ignored, and a key that
			// is not present leaves its field null.
			foreach (var item in toolbarsManager.Toolbars) {
				toolbar = item;
				if (toolbar.Key == "MainMenubar") {
					this.mmbMDIParentMainMenu = toolbar;
				}
				else if (toolbar.Key == "Standard") {
					this.mmbMDIParentToolbar = toolbar;
				}
				else if (toolbar.Key == "Window") {
					this.mmbMDIParentWindow = toolbar;
				}
				else if (toolbar.Key == "What") {
					this.mmbMDIParentWhat = toolbar;
					//Getting references to the buttons need to update select and tools tools remember to update
					//if the naming of the buttons is changed significantly.
					this.selectButton = this.mmbMDIParentWhat.Tools["Select"] as StateButtonTool;
					this.toolsPopup = this.mmbMDIParentWhat.Tools["Tools"] as PopupMenuTool;
				}
				else if (toolbar.Key == "How") {
					this.mmbMDIParentHow = toolbar;
				}
				else if (toolbar.Key == "View3D") {
					this.mmbMDIParent3D = toolbar;
					settingsTool = this.mmbMDIParent3D.Tools;
					// Every tool in View3D up to and including ViewPointCombo is disabled. The
					// loop breaks at that tool, so tools after it keep their designer enabled
					// state.
					foreach (ToolBase selectedTool in settingsTool) {
						selectedTool.SharedProps.Enabled = false;
						if (selectedTool.Key == "ViewPointCombo") {
							this.viewPointCombo = (ComboBoxTool) selectedTool;
							if (this.viewPointCombo == null) {
								break;
							}
							// Each start gives the combo a fresh, empty value list.
							this.viewPointCombo.ValueList = new ValueList();
							break;
						}
					}
				}
				else if (toolbar.Key == "PlugIn") {
					this.mmbMDIParentPlugIn = toolbar;
				}
				else if (toolbar.Key == "Modification") {
					this.mmbMDIParentModification = toolbar;
					this.modificationCategories = this.mmbMDIParentModification.Tools["ModificationCategories"] as PopupMenuTool;
				}
				else if (toolbar.Key == "PlugInMenubar") {
					this.mmbMDIParentPlugInMenubar = toolbar;
				}
			}
			// The check uses the manager's tool collection, but the hiding goes through the How
			// toolbar. It therefore requires that toolbar to have been found above and to contain
			// all three keys.
			if (this.ultraToolbarsManager1.Tools.IndexOf("MeasuringAngle") >= 0) {
				this.mmbMDIParentHow.Tools["MeasuringDistancePolygon"].InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
				this.mmbMDIParentHow.Tools["MeasuringAngle"].InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
				this.mmbMDIParentHow.Tools["AngleMeasurementHow1"].InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
			}

			SetWhatTools();

			#region Training Videos And Learning
			// With no training URL the tool is removed. Otherwise its caption comes from version
			// resources, using the current designer caption as the default, between ReadOpen and
			// ReadClose.
			if (VersionResources.TrainingVideosUrl == null) {
				int trainingVideosToolIndex = this.ultraToolbarsManager1.Tools.IndexOf("TrainingVideos");
				if (trainingVideosToolIndex >= 0) {
					this.ultraToolbarsManager1.Tools.RemoveAt(trainingVideosToolIndex);
				}
			}
			else {
				VersionResources.ReadOpen();
				string tvVer = VersionResources.ReadValue<string>("strWizardMenuBarVideos", this.ultraToolbarsManager1.Tools["TrainingVideos"].SharedProps.Caption);
				this.ultraToolbarsManager1.Tools["TrainingVideos"].SharedProps.Caption = tvVer;
				VersionResources.ReadClose();
			}
            #endregion
		}

		#endregion // Construction and Destruction


		#region Overidden Methods
		//***********************************************************
		// Method: Dispose
		//
		// Synopsis: Overidden from the System.Windows.Forms.Form class. The dispose method of the
		//        form is overridden to dispose of the internal list of components.
		//***********************************************************
		protected override void Dispose(bool disposing) {
			// The designer container is only disposed on an explicit dispose, not from a
			// finalizer.
			if (disposing)
				this.components?.Dispose();

			base.Dispose(disposing);
		}

		/// <summary>
		/// Custom Window Procedure
		/// </summary>
		/// <remarks>
		/// It overrides the <see cref="Form.WndProc(ref Message)"/> procedure
		/// to handle display changes, DWM composition changes and viewer interop messages.
		/// </remarks>
		/// <param name="m"><see cref="Message"/> to process.</param>
		protected override void WndProc(ref Message m) {
			// The previous value is saved because WndProc can be re-entered for messages pumped
			// while an outer message is still being handled.
			bool wasApplicationClosing = this.isApplicationClosing;
			try {
				// WM_CLOSE; messages pumped while it is handled keep the flag set
				this.isApplicationClosing = wasApplicationClosing || (m.Msg == 0x0010);
				base.WndProc(ref m);

				#region Message Handling
				// Display and DWM notifications are forwarded only after the base form has
				// processed the message.
				switch (m.Msg) {
					// WM_DISPLAYCHANGE
					case 0x007e:
						SystemConfig.OnDisplayChanged(this);
						break;
					// WM_DWMCOMPOSITIONCHANGED
					case 0x031E:
						SystemConfig.OnDwmCompositionChanged();
						break;
				}
				#endregion
				// Only a WParam of 1 is acted on; any other value of the interop message is
				// ignored after base processing.
				if (m.Msg == cyViewerInteropMessage) {
					if (m.WParam.ToInt32() == 1) {
						IView view = CyCore.Application.ActiveView;
						// Without an active view, document and foil there is nowhere to place the
						// object, so the message is dropped.
						if (view == null || view.Document == null || view.ActiveFoil == null) {
							return;
						}

						if (!File.Exists(this.strLocalFilePathInterop)) {
							return;
						}

                        try {
                            // Running tools are aborted before the new placement tool is pushed,
                            // so the two don't both stay active.
                            view.Document.ToolStack.AbortAllTools();

                            // The default tool type stays in effect unless an info chunk maps the
                            // file to a specialized tool.
                            Type toolType = typeof(ToolPlaceObject);

							ISceneNode objectNode = SceneManager.LoadSceneNode(this.strLocalFilePathInterop);
							if (objectNode == null) {
								throw new BaseInvalidOperationException(string.Format("Failed to load {0}!", this.strLocalFilePathInterop));
							}

							// All non-visual chunks are scanned; if several are info chunks, the
							// last one decides the tool type. An object type not listed in the
							// switch keeps the Unspecified category and is still looked up in
							// SpecializedToolTypes.
							foreach (FileChunk objectChunk in objectNode.NonVisualChunks) {
								if (objectChunk.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_INFO) {
									CygFileInfo fileInfo = CygFile.DecodeInfoChunk(objectChunk);
									if (fileInfo != null) {
										IFileTypeCategory fileTypeCategory = FileTypeCategory.Unspecified;
										switch (fileInfo.ObjectType) {
											case CygObjectType.AirFoil:
												fileTypeCategory = IOManager.IOCategories[AECCategoryType.Foil];
												break;
											case CygObjectType.Custom:
												fileTypeCategory = IOManager.IOCategories[AECCategoryType.FoilTemplate];
												break;
											case CygObjectType.PartialWing:
												fileTypeCategory = IOManager.IOCategories[AECCategoryType.Master];
												break;
											case CygObjectType.Model:
												fileTypeCategory = IOManager.IOCategories[AECCategoryType.StoryPart];
												break;
										}

										toolType = ToolPlaceObject.SpecializedToolTypes[fileTypeCategory];
									}
								}
							}

							// The generic mesh placement is used when no specialized tool was
							// found. Holding Ctrl also forces it, even for a recognized file.
							if (toolType == typeof(ToolPlaceObject) || ((Control.ModifierKeys & Keys.Control) != Keys.None)) {

								BMeshObject meshObject = new BMeshObject(view.Document, this.strLocalFilePathInterop);

								ToolPlaceObject tool = new ToolPlaceObject(
									meshObject,
									view.Document,
									view.ActiveFoil,
									ResourceHelper.GetString("strMeshObjectSingular"),
									CyCore.Tools.Tool.ExclusiveMode.None);
								view.Document.ToolStack.Push(tool, true);
							}
							else {
								// The specialized type is built through its (document, foil)
								// constructor. If the result is not a Tool, it is null and nothing
								// is pushed.
								Tool newTool = Activator.CreateInstance(
									toolType,
									view.Document,
									view.ActiveFoil) as Tool;
								IFileBasedTool fileBasedTool = newTool as IFileBasedTool;
								if (fileBasedTool != null) {
									fileBasedTool.Initialize(this.strLocalFilePathInterop);
								}

								if (newTool != null) {
									view.Document.ToolStack.Push(newTool, true);
								}
							}

							// Set the TopMost property to set the form to the foreground for the following Bring To Front.
							this.TopMost = true;
							this.BringToFront();
							this.TopMost = false;
						}
						catch (Exception ex) {
							Logging.Log(this, "WndProc - cyViewerInteropMessage", ex.Message, LoggingType.Fatal);
						}
					}
				}
			}
			finally {
				// Restored on every exit path, including the early returns in the interop branch,
				// so the closing flag never outlives the WM_CLOSE message that set it.
				this.isApplicationClosing = wasApplicationClosing;
			}
		}
		#endregion

		#region Properties
		public string StatusText
		{
			get
			{
				return this.panelStatus.Text;
			}
			set
			{
				this.panelStatus.Text = value;
			}
		}

		public string StatusCoord
		{
			get
			{
				// Joins the three panels with tabs, the same format the setter splits.
				return string.Format("{0}\t{1}\t{2}", this.panelCoordinateX.Text, this.panelCoordinateY.Text, this.panelCoordinateZ.Text);
			}
			set
			{
				// Null or empty clears all three panels. A value with exactly three tab-separated
				// fields, such as "1.0\t2.0\t3.0", fills X, Y and Z. Any other value, such as
				// "12.5", is written whole into X, and Y and Z keep their old text.
				if (string.IsNullOrEmpty(value)) {
					this.panelCoordinateX.Text = String.Empty;
					this.panelCoordinateY.Text = String.Empty;
					this.panelCoordinateZ.Text = String.Empty;
				}
				else {
					string[] splitText = value.Split('\t');
					if (splitText.Length == 3) {
						this.panelCoordinateX.Text = splitText[0];
						this.panelCoordinateY.Text = splitText[1];
						this.panelCoordinateZ.Text = splitText[2];
					}
					else {
						this.panelCoordinateX.Text = value;
					}
				}
			}
		}
		#endregion

		#region IMDIParent Members

		public PrintDocument PrintDocument {
			get {
				// The same instance, created once at field initialization, is returned on every
				// call.
				return this.printDocument;
			}
		}

		#endregion

		#region Implementation
		internal bool ToolTipsEnabled
		{
			get
			{
				// Starts as true.
				return this.toolTipsEnabled;
			}
		}

        #endregion

        public bool IsApplicationClosing
        {
            get
            {
                // True only while WndProc is processing WM_CLOSE or a message nested inside it;
                // the finally block in WndProc restores the earlier value.
                return this.isApplicationClosing;
            }
        }
}
}
