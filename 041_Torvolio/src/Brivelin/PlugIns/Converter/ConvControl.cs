using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Controls;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Threading;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Files;
using Brivelin.CyVisu.Public;
using Brivelin.Preview;
using Infragistics.Win.UltraWinProgressBar;

namespace Brivelin.PlugIns.Converter
{
  /// <summary>
  /// Contains the main GUI for the Object Converter PlugIn.
  /// The main GUI handles all events that occur.
  /// </summary>
  public class ConvControl : UserControl
  {
    /// <summary>
    /// Contains possible Button for the Action ToolBar
    /// </summary>
    private enum Action : int
    {
      Refresh  = 0,
      Back     = 1,
      Forward  = 2,
      Details  = 3,
      List     = 4,
      LargeIcon= 5,
      Filter   = 6,
      Catalog  = 7
    }
    /// <summary>
    /// Contains possible Button identifiers for the Preview ToolBar
    /// </summary>
    private enum PreviewButton : int
    {
      GouroudTextured      = 0,
      FlatTextured         = 1,
      FlatShaded           = 2,
      DisplayModeWire      = 3,
      DisplayModeHiddenWire= 4,
      Seperator1           = 5,
      ShowVertexNormals    = 6,
      ShowFaceNormals      = 7,
      ConvertFile          = 9,
      SaveObject           = 10,
      SaveObjectAs         = 11,
      ChangeMaterial       = 13,
      LoadDefaults         = 15,
      AddLightSource       = 17,
      RevertFaces          = 18,
      RecalcNormals        = 19,
      RecalcTexcoords      = 20,
      ApplyTransform       = 21,
      CombineMaterials     = 22,
      CombineObjects       = 23
    }
    /// <summary>
    /// Contains the Type of AsyncLoader
    /// </summary>
    private enum LoaderType : int
    {
      None         = 0,
      Asynchrone   = 1,
      NotAsynchrone= 2,
      Error        = 3
    }
    /// <summary>
    /// Is needed since a DriveInfo Control is not provided in the .NET Framework.
    /// </summary>
    private TreeView                        treeDrives_Files;
    /// <summary>
    /// Is needed for the Splitters to resize Areas in the Control (Tree and ListView)
    /// </summary>
    private Splitter                        splitter1;
    /// <summary>
    /// Is needed for the Splitters to resize Areas in the Control (Left and Right Width)
    /// </summary>
    private Splitter splitter2;
    /// <summary>
    /// Shows the content of the selected directory
    /// </summary>
    private ListView                        listDetails;
    private System.Windows.Forms.ToolBarButton btnRefresh;
    private System.Windows.Forms.ToolBarButton btnback;
    private System.Windows.Forms.ToolBarButton btnForward;
    private System.Windows.Forms.ToolBarButton btnDetails;
    private System.Windows.Forms.ToolBarButton btnList;
    private System.Windows.Forms.ToolBarButton btnLarge;
    /// <summary>
    /// Contains the Handle Button for the conversion of a file
    /// </summary>
    private System.Windows.Forms.ToolBarButton btnConvertFile;
    /// <summary>
    /// Contains the Button for saving the current object
    /// </summary>
    private System.Windows.Forms.ToolBarButton btnSaveObject;
    /// <summary>
    /// Contains the Handler Button for Saving converted Objects under a chosen name
    /// </summary>
    private System.Windows.Forms.ToolBarButton btnSaveObjectAs;
    /// <summary>
    /// Contains all Images for the Display Modes, the Create and Save Button of
    /// current read File
    /// </summary>
    private ImageList                       btnImages;
    /// <summary>
    /// Contains the Button for ChangeMaterial Handler
    /// </summary>
    private System.Windows.Forms.ToolBarButton btnChangeMaterial;
    /// <summary>
    /// Contains the Button for LoadDefaults Handler
    /// </summary>
    private System.Windows.Forms.ToolBarButton btnLoadDefaults;
    /// <summary>
    /// commmand Button for opening the filter dialog.
    /// </summary>
    private System.Windows.Forms.ToolBarButton btnFilter;
    /// <summary>
    /// commmand Button for conversion of all objects of a catalog.
    /// </summary>
    private System.Windows.Forms.ToolBarButton btnCatalog;
    /// <summary>
    /// Contains the Column File of the File Window
    /// </summary>
    private ColumnHeader                    columnFile;
    /// <summary>
    /// Contains the Column Size of the File Window
    /// </summary>
    private ColumnHeader                    columnSize;
    /// <summary>
    /// Contains the Column Lastwritetime of the File Window
    /// </summary>
    private ColumnHeader                    columntime;
    /// <summary>
    /// Contains the ColumnHeader for the attributes of a file
    /// </summary>
    private ColumnHeader columnAttributes;

    private System.Windows.Forms.ToolBarButton btnGouroudTextured;
    private System.Windows.Forms.ToolBarButton btnFlatTextured;
    private System.Windows.Forms.ToolBarButton btnFlatShaded;
    private System.Windows.Forms.ToolBarButton btnWire;
    private System.Windows.Forms.ToolBarButton btnHiddenWire;
    private System.Windows.Forms.ToolBarButton tbSeperator1;
    private System.Windows.Forms.ToolBarButton btnShowVertexNormals;
    private System.Windows.Forms.ToolBarButton btnShowFaceNormals;
    private System.Windows.Forms.ToolBarButton btnSeperator5;
    private System.Windows.Forms.ToolBarButton tbSeperator2;
    private System.Windows.Forms.ToolBarButton btnSeperator3;
    private System.Windows.Forms.ToolBarButton btnSeperator4;
    private System.Windows.Forms.ToolBar cyToolBarPreview;
    private System.Windows.Forms.ToolBarButton btnLightSource;
    private System.Windows.Forms.ToolBarButton btnInvertSurface;
    private System.Windows.Forms.ToolBarButton btnRecalcTexcoords;
    private System.Windows.Forms.ToolBarButton btnRecalcNormals;
    private System.Windows.Forms.ToolBarButton btnApplyTransform;
    private System.Windows.Forms.ToolBarButton btnCombineMaterials;
    private System.Windows.Forms.ToolBarButton btnCombineObjects;

    /// <summary>
    /// IContainer for Component Handling.
    /// </summary>
    private IContainer components;

    /// <summary>
    /// Reference to the FileHandler for FileInformation.
    /// </summary>
    private FileHandler fileHandler;
    /// <summary>
    /// Contains the root identifier for the Treeview
    /// </summary>
    private string rootString;
    /// <summary>
    /// Used for size saving of a processed subdirectory to prevent
    /// a double processing.
    /// </summary>
    private int lastSubDir = -1;
    /// <summary>
    /// Filter for filtering the Treeview and the ListView
    /// </summary>
    private string strWildcards = "*.*";
    private UltraProgressBar                loadingProgressBarOverall;
    private ContextMenu mnuFileExplorerContext;
    private MenuItem                        mnuContextFileViewDelete;
    private MenuItem                        mnuContextFileViewRename;
    private MenuItem                        mnuContextFileViewConvertObject;
    private MenuItem                        mnuContextFileViewSaveAs;
    private MenuItem                        mnuContextFileViewConvertDir;
    private MenuItem                        menuItem3;
    private ContextMenu                     mnuContextTree;
    private MenuItem                        contextMenuTreeViewConvert;
    private MenuItem                        menuItem2;
    private MenuItem                        contextMenuTreeViewConvertTexToMat;
    private MenuItem                        contextMenuTreeViewDelete;
    private MenuItem                        contextMenuTreeViewRename;
    private ToolTip                         tipResize;
    private ContextMenu                     mnuContextTexturing;
    private MenuItem                        menuItem_TexPlanar;
    private MenuItem                        menuItem_TexCylinder;
    private MenuItem                        menuItem_TexSphere;
    private ToolBar                         exploreToolBar;
    private Panel                           panelExplorer;
    private ImageList                       treeFileImages;
    private MenuItem                        mnuContextFileViewConvertTexToMat;
    private ContextMenu                     mnuLightSources;
    private MenuItem                        contextMenuItemAmbientLight;
    private MenuItem                        contextMenuItemDirectionalLight;
    private MenuItem                        contextMenuItemPointLight;
    private MenuItem                        contextMenuItemSpotLight;
    private Label                           lblDirectoryError;
    private Label                           lblLoadingResult;
    private Panel                           PanelInnerPreview;
    private UltraProgressBar                loadingProgressBar;
    private Panel                           panel1;
    private Panel                           panelSelectors;
    private Panel                           panelButtons;
    private Panel                           panelPreview;
    private Panel                           panelTreeAndProp;
    private Splitter                        splitter3;
    private SceneGraphTree                  sceneGraphTree;
    private BrivelinPreview                 brivelinPreview;
    private MenuExtender                    menuExtender;
    private TextureTransformSelector        textureTransformSelector;
    private Infragistics.Win.Misc.UltraButton btnCancelPreviewLoading;
    /// <summary>
    /// Used as Background processor in the case of Aso.Load and Aso.Save
    /// </summary>
    private ThreadBase loadThread = null;
    /// <summary>
    /// Controls the Data from the loadThread.
    /// </summary>
    private ThreadSink loadSink = null;
    /// <summary>
    /// Controls the asynchronous saving of an object.
    /// </summary>
    private ThreadSink saveSink = null;
    /// <summary>
    /// Contains the file selected in the ListView
    /// </summary>
    private string curFile = string.Empty;
    /// <summary>
    /// Current position in the view stack.
    /// </summary>
    private int iCurrentView;
    /// <summary>
    /// Saves the views for going back and forward.
    /// </summary>
    private ArrayList viewStack = new ArrayList();
    /// <summary>
    /// Holds the settings for the directory conversion and the loading.
    /// </summary>
    private ArrayList baseTextures = new ArrayList();
    /// <summary>
    /// Prevents a double processing of the ListView selection.
    /// </summary>
    private bool disableEvents;
    /// <summary>
    /// Enables the handling of the TreeView selection.
    /// </summary>
    private bool treeEventsEnabled = true;
    /// <summary>
    /// Contains the directory whose content is listed
    /// </summary>
    private string currentDir;
    /// <summary>
    /// Used to Set Preview Size if clicked on Drag
    /// </summary>
    private int heightTree;
    /// <summary>
    /// Detects Mouse Moving if Spitter Moved
    /// </summary>
    private bool bMoving;
    /// <summary>
    /// Contains the path of the directory selected in the tree
    /// </summary>
    private string curDir = string.Empty;
    /// <summary>
    /// Settings for the conversion of a directory.
    /// </summary>
    private ConvertOptions callConvert = new ConvertOptions();
    /// <summary>
    /// Used in LoadDefaults. Contains values of Advanced settings.
    /// </summary>
    private LoadProperties loadProperties = new LoadProperties(true);
    /// <summary>
    /// For saving of converted Objects
    /// </summary>
    private string SaveObjectPath = string.Empty;
    /// <summary>
    /// Drive types shown in the tree (local, removable, remote).
    /// </summary>
    private bool[] drives = new bool[3];

    private ISceneNodeList selSceneNodes;
    /// <summary>
    /// Set while an object is saved asynchronously.
    /// </summary>
    private bool savingObject;

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="parent">Parent object for localization.</param>
    public ConvControl(Converter parent)
    {
      InitializeComponent();

      selSceneNodes = new SceneNodeList();

      this.rootString = ResourceHelper.GetString("strRootNode");

      fileHandler = new FileHandler();

      drives[0] = (bool)Converter.Settings["Drives", "Local", true];
      drives[1] = (bool)Converter.Settings["Drives", "Removable", true];
      drives[2] = (bool)Converter.Settings["Drives", "Remote", true];

      TreeNode root = treeDrives_Files.Nodes.Add(rootString);
      root.ImageIndex = 10;
      root.SelectedImageIndex = root.ImageIndex = 10;

      treeDrives_Files.Height = (int) ((this.panelTreeAndProp.Height / 3.0) * 2);

      // check for filter-settings
      if ((bool)Converter.Settings["Filter", "Enabled", false])
        strWildcards = (string)Converter.Settings["Filter", "Wildcards", "*.*"];

      fileHandler.FindDrives(root, strWildcards, drives);

      try
      {
        SaveObjectPath = (string) Converter.Settings["LastPathes", "SaveAs", ""];
      } catch {}

      baseTextures.Add(callConvert);
      baseTextures.Add(loadProperties);

      panelButtons.Enabled = false;
    }

    protected override void Dispose ( bool disposing )
    {
      StopPreviewLoading();

      if (disposing && (components != null))
        components.Dispose();

      base.Dispose(disposing);
    }

    #region Designer Code
		/// <summary>
		/// Needed method for Designer Support - Do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent ()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConvControl));
			this.treeDrives_Files = new System.Windows.Forms.TreeView();
			this.mnuContextTree = new System.Windows.Forms.ContextMenu();
			this.contextMenuTreeViewConvert = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.contextMenuTreeViewConvertTexToMat = new System.Windows.Forms.MenuItem();
			this.contextMenuTreeViewDelete = new System.Windows.Forms.MenuItem();
			this.contextMenuTreeViewRename = new System.Windows.Forms.MenuItem();
			this.treeFileImages = new System.Windows.Forms.ImageList(this.components);
			this.panelTreeAndProp = new System.Windows.Forms.Panel();
			this.sceneGraphTree = new Brivelin.PlugIns.Converter.SceneGraphTree();
			this.splitter3 = new System.Windows.Forms.Splitter();
			this.panelExplorer = new System.Windows.Forms.Panel();
			this.exploreToolBar = new System.Windows.Forms.ToolBar();
			this.btnRefresh = new System.Windows.Forms.ToolBarButton();
			this.btnback = new System.Windows.Forms.ToolBarButton();
			this.btnForward = new System.Windows.Forms.ToolBarButton();
			this.btnDetails = new System.Windows.Forms.ToolBarButton();
			this.btnList = new System.Windows.Forms.ToolBarButton();
			this.btnLarge = new System.Windows.Forms.ToolBarButton();
			this.btnFilter = new System.Windows.Forms.ToolBarButton();
			this.btnCatalog = new System.Windows.Forms.ToolBarButton();
			this.btnImages = new System.Windows.Forms.ImageList(this.components);
			this.panel1 = new System.Windows.Forms.Panel();
			this.lblDirectoryError = new System.Windows.Forms.Label();
			this.panelPreview = new System.Windows.Forms.Panel();
			this.PanelInnerPreview = new System.Windows.Forms.Panel();
			this.lblLoadingResult = new System.Windows.Forms.Label();
			this.loadingProgressBarOverall = new Infragistics.Win.UltraWinProgressBar.UltraProgressBar();
			this.loadingProgressBar = new Infragistics.Win.UltraWinProgressBar.UltraProgressBar();
			this.btnCancelPreviewLoading = new Infragistics.Win.Misc.UltraButton();
			this.brivelinPreview = new Brivelin.Preview.BrivelinPreview();
			this.panelButtons = new System.Windows.Forms.Panel();
			this.panelSelectors = new System.Windows.Forms.Panel();
			this.textureTransformSelector = new Brivelin.CyCore.Graphics3D.TextureTransformSelector();
			this.cyToolBarPreview = new System.Windows.Forms.ToolBar();
			this.btnGouroudTextured = new System.Windows.Forms.ToolBarButton();
			this.btnFlatTextured = new System.Windows.Forms.ToolBarButton();
			this.btnFlatShaded = new System.Windows.Forms.ToolBarButton();
			this.btnWire = new System.Windows.Forms.ToolBarButton();
			this.btnHiddenWire = new System.Windows.Forms.ToolBarButton();
			this.tbSeperator1 = new System.Windows.Forms.ToolBarButton();
			this.btnShowVertexNormals = new System.Windows.Forms.ToolBarButton();
			this.btnShowFaceNormals = new System.Windows.Forms.ToolBarButton();
			this.btnSeperator5 = new System.Windows.Forms.ToolBarButton();
			this.btnConvertFile = new System.Windows.Forms.ToolBarButton();
			this.btnSaveObject = new System.Windows.Forms.ToolBarButton();
			this.btnSaveObjectAs = new System.Windows.Forms.ToolBarButton();
			this.tbSeperator2 = new System.Windows.Forms.ToolBarButton();
			this.btnChangeMaterial = new System.Windows.Forms.ToolBarButton();
			this.btnSeperator3 = new System.Windows.Forms.ToolBarButton();
			this.btnLoadDefaults = new System.Windows.Forms.ToolBarButton();
			this.btnSeperator4 = new System.Windows.Forms.ToolBarButton();
			this.btnLightSource = new System.Windows.Forms.ToolBarButton();
			this.mnuLightSources = new System.Windows.Forms.ContextMenu();
			this.contextMenuItemAmbientLight = new System.Windows.Forms.MenuItem();
			this.contextMenuItemDirectionalLight = new System.Windows.Forms.MenuItem();
			this.contextMenuItemPointLight = new System.Windows.Forms.MenuItem();
			this.contextMenuItemSpotLight = new System.Windows.Forms.MenuItem();
			this.btnInvertSurface = new System.Windows.Forms.ToolBarButton();
			this.btnRecalcNormals = new System.Windows.Forms.ToolBarButton();
			this.btnRecalcTexcoords = new System.Windows.Forms.ToolBarButton();
			this.btnApplyTransform = new System.Windows.Forms.ToolBarButton();
			this.btnCombineMaterials = new System.Windows.Forms.ToolBarButton();
			this.btnCombineObjects = new System.Windows.Forms.ToolBarButton();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.listDetails = new System.Windows.Forms.ListView();
			this.columnFile = new System.Windows.Forms.ColumnHeader();
			this.columnSize = new System.Windows.Forms.ColumnHeader();
			this.columntime = new System.Windows.Forms.ColumnHeader();
			this.columnAttributes = new System.Windows.Forms.ColumnHeader();
			this.mnuFileExplorerContext = new System.Windows.Forms.ContextMenu();
			this.mnuContextFileViewConvertDir = new System.Windows.Forms.MenuItem();
			this.mnuContextFileViewConvertTexToMat = new System.Windows.Forms.MenuItem();
			this.mnuContextFileViewConvertObject = new System.Windows.Forms.MenuItem();
			this.mnuContextFileViewSaveAs = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuContextFileViewDelete = new System.Windows.Forms.MenuItem();
			this.mnuContextFileViewRename = new System.Windows.Forms.MenuItem();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.menuItem_TexPlanar = new System.Windows.Forms.MenuItem();
			this.menuItem_TexCylinder = new System.Windows.Forms.MenuItem();
			this.menuItem_TexSphere = new System.Windows.Forms.MenuItem();
			this.tipResize = new System.Windows.Forms.ToolTip(this.components);
			this.mnuContextTexturing = new System.Windows.Forms.ContextMenu();
			this.menuExtender = new Brivelin.CyGUI.Controls.MenuExtender(this.components);
			this.panelTreeAndProp.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.sceneGraphTree)).BeginInit();
			this.panelExplorer.SuspendLayout();
			this.panel1.SuspendLayout();
			this.panelPreview.SuspendLayout();
			this.PanelInnerPreview.SuspendLayout();
			this.panelButtons.SuspendLayout();
			this.panelSelectors.SuspendLayout();
			this.SuspendLayout();
			// 
			// treeDrives_Files
			// 
			this.treeDrives_Files.ContextMenu = this.mnuContextTree;
			resources.ApplyResources(this.treeDrives_Files, "treeFiles");
			this.treeDrives_Files.HideSelection = false;
			this.treeDrives_Files.ImageList = this.treeFileImages;
			this.treeDrives_Files.ItemHeight = 16;
			this.treeDrives_Files.LabelEdit = true;
			this.treeDrives_Files.Name = "treeFiles";
			this.treeDrives_Files.Sorted = true;
			this.treeDrives_Files.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.renameDirectory);
			this.treeDrives_Files.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.onAfterFileDriveSelect);
			this.treeDrives_Files.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.onAfterNodeExpand);
			// 
			// mnuContextTree
			// 
			this.mnuContextTree.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.contextMenuTreeViewConvert,
            this.menuItem2,
            this.contextMenuTreeViewConvertTexToMat,
            this.contextMenuTreeViewDelete,
            this.contextMenuTreeViewRename});
			// 
			// contextMenuTreeViewConvert
			// 
			this.menuExtender.SetExtenderEnabled(this.contextMenuTreeViewConvert, true);
			this.menuExtender.SetImageIndex(this.contextMenuTreeViewConvert, 15);
			this.contextMenuTreeViewConvert.Index = 0;
			this.contextMenuTreeViewConvert.OwnerDraw = true;
			resources.ApplyResources(this.contextMenuTreeViewConvert, "mnuContextTreeViewConvert");
			this.contextMenuTreeViewConvert.Click += new System.EventHandler(this.convertDir);
			// 
			// menuItem2
			// 
			this.menuExtender.SetImageIndex(this.menuItem2, -1);
			this.menuItem2.Index = 1;
			resources.ApplyResources(this.menuItem2, "menuItem2");
			// 
			// contextMenuTreeViewConvertTexToMat
			// 
			this.menuExtender.SetExtenderEnabled(this.contextMenuTreeViewConvertTexToMat, true);
			this.menuExtender.SetImageIndex(this.contextMenuTreeViewConvertTexToMat, 15);
			this.contextMenuTreeViewConvertTexToMat.Index = 2;
			this.contextMenuTreeViewConvertTexToMat.OwnerDraw = true;
			resources.ApplyResources(this.contextMenuTreeViewConvertTexToMat, "mnuContextConvertTexToMat");
			this.contextMenuTreeViewConvertTexToMat.Click += new System.EventHandler(this.menuItemConvTex2Mat);
			// 
			// contextMenuTreeViewDelete
			// 
			this.menuExtender.SetImageIndex(this.contextMenuTreeViewDelete, -1);
			this.contextMenuTreeViewDelete.Index = 3;
			resources.ApplyResources(this.contextMenuTreeViewDelete, "mnuContextTreeViewDelete");
			this.contextMenuTreeViewDelete.Click += new System.EventHandler(this.DeleteDirectory);
			// 
			// contextMenuTreeViewRename
			// 
			this.menuExtender.SetImageIndex(this.contextMenuTreeViewRename, -1);
			this.contextMenuTreeViewRename.Index = 4;
			resources.ApplyResources(this.contextMenuTreeViewRename, "mnuContextTreeViewRename");
			this.contextMenuTreeViewRename.Click += new System.EventHandler(this.contextMenuTreeViewRename_Click);
			// 
			// treeFileImages
			// 
			this.treeFileImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("treeFileImages.ImageStream")));
			this.treeFileImages.TransparentColor = System.Drawing.Color.Transparent;
			this.treeFileImages.Images.SetKeyName(0, "");
			this.treeFileImages.Images.SetKeyName(1, "");
			this.treeFileImages.Images.SetKeyName(2, "");
			this.treeFileImages.Images.SetKeyName(3, "");
			this.treeFileImages.Images.SetKeyName(4, "");
			this.treeFileImages.Images.SetKeyName(5, "");
			this.treeFileImages.Images.SetKeyName(6, "");
			this.treeFileImages.Images.SetKeyName(7, "");
			this.treeFileImages.Images.SetKeyName(8, "");
			this.treeFileImages.Images.SetKeyName(9, "");
			this.treeFileImages.Images.SetKeyName(10, "");
			// 
			// panelTreeAndProp
			// 
			this.panelTreeAndProp.Controls.Add(this.sceneGraphTree);
			this.panelTreeAndProp.Controls.Add(this.splitter3);
			this.panelTreeAndProp.Controls.Add(this.treeDrives_Files);
			this.panelTreeAndProp.Controls.Add(this.panelExplorer);
			resources.ApplyResources(this.panelTreeAndProp, "panelTreeAndProp");
			this.panelTreeAndProp.Name = "panelTreeAndProp";
			this.panelTreeAndProp.SizeChanged += new System.EventHandler(this.onResize);
			// 
			// sceneGraphTree
			// 
			resources.ApplyResources(this.sceneGraphTree, "sceneGraphTree");
			this.sceneGraphTree.Filename = null;
			this.sceneGraphTree.Name = "sceneGraphTree";
			this.sceneGraphTree.VisuPreview = null;
			this.sceneGraphTree.SelectionChanged += new Brivelin.PlugIns.Converter.SceneGraphTree.SelectionChangedFunc(this.onAfterSceneNodeSelect);
			this.sceneGraphTree.ObjectChanged += new Brivelin.PlugIns.Converter.SceneGraphTree.ObjectChangedEvent(this.onRebuildSceneTree);
			// 
			// splitter3
			// 
			resources.ApplyResources(this.splitter3, "splitter3");
			this.splitter3.Name = "splitter3";
			this.splitter3.TabStop = false;
			// 
			// panelExplorer
			// 
			this.panelExplorer.Controls.Add(this.exploreToolBar);
			resources.ApplyResources(this.panelExplorer, "panelExplorer");
			this.panelExplorer.Name = "panelExplorer";
			// 
			// exploreToolBar
			// 
			resources.ApplyResources(this.exploreToolBar, "tbExplorer");
			this.exploreToolBar.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
							this.btnRefresh,
							this.btnback,
							this.btnForward,
							this.btnDetails,
							this.btnList,
							this.btnLarge,
							this.btnFilter,
							this.btnCatalog
			});
			this.exploreToolBar.ImageList = this.btnImages;
			this.exploreToolBar.Name = "tbExplorer";
			this.exploreToolBar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.onClick_Explorebutton);
			// 
			// btnRefresh
			// 
			resources.ApplyResources(this.btnRefresh, "tb_BtnRefresh");
			// 
			// btnback
			// 
			resources.ApplyResources(this.btnback, "tb_btnback");
			// 
			// btnForward
			// 
			resources.ApplyResources(this.btnForward, "tb_btnForward");
			// 
			// btnDetails
			// 
			resources.ApplyResources(this.btnDetails, "tb_btnDetails");
			// 
			// btnList
			// 
			resources.ApplyResources(this.btnList, "tb_btnList");
			// 
			// btnLarge
			// 
			resources.ApplyResources(this.btnLarge, "tb_btnLarge");
			// 
			// btnFilter
			// 
			resources.ApplyResources(this.btnFilter, "tb_btnFilter");
			// 
			// btnCatalog
			// 
			resources.ApplyResources(this.btnCatalog, "tb_btnCatalog");
			// 
			// btnImages
			// 
			this.btnImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("btnImages.ImageStream")));
			this.btnImages.TransparentColor = System.Drawing.Color.Magenta;
			this.btnImages.Images.SetKeyName(0, "");
			this.btnImages.Images.SetKeyName(1, "");
			this.btnImages.Images.SetKeyName(2, "");
			this.btnImages.Images.SetKeyName(3, "");
			this.btnImages.Images.SetKeyName(4, "");
			this.btnImages.Images.SetKeyName(5, "");
			this.btnImages.Images.SetKeyName(6, "");
			this.btnImages.Images.SetKeyName(7, "");
			this.btnImages.Images.SetKeyName(8, "");
			this.btnImages.Images.SetKeyName(9, "");
			this.btnImages.Images.SetKeyName(10, "");
			this.btnImages.Images.SetKeyName(11, "");
			this.btnImages.Images.SetKeyName(12, "");
			this.btnImages.Images.SetKeyName(13, "");
			this.btnImages.Images.SetKeyName(14, "");
			this.btnImages.Images.SetKeyName(15, "");
			this.btnImages.Images.SetKeyName(16, "");
			this.btnImages.Images.SetKeyName(17, "");
			this.btnImages.Images.SetKeyName(18, "");
			this.btnImages.Images.SetKeyName(19, "");
			this.btnImages.Images.SetKeyName(20, "");
			this.btnImages.Images.SetKeyName(21, "");
			this.btnImages.Images.SetKeyName(22, "");
			this.btnImages.Images.SetKeyName(23, "");
			this.btnImages.Images.SetKeyName(24, "");
			this.btnImages.Images.SetKeyName(25, "CatalogDir.png");
			this.btnImages.Images.SetKeyName(26, "FaceNormals16.png");
			this.btnImages.Images.SetKeyName(27, "VertexNormals16.png");
			this.btnImages.Images.SetKeyName(28, "CalcNormals.png");
			this.btnImages.Images.SetKeyName(29, "CalcTexcoords.png");
			this.btnImages.Images.SetKeyName(30, "applyTransform.png");
			this.btnImages.Images.SetKeyName(31, "combineMaterials.png");
			this.btnImages.Images.SetKeyName(32, "combineObjects.png");
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.lblDirectoryError);
			this.panel1.Controls.Add(this.panelPreview);
			this.panel1.Controls.Add(this.splitter2);
			this.panel1.Controls.Add(this.listDetails);
			this.panel1.Controls.Add(this.splitter1);
			this.panel1.Controls.Add(this.panelTreeAndProp);
			this.panel1.Cursor = System.Windows.Forms.Cursors.Default;
			resources.ApplyResources(this.panel1, "convControlFillPanel");
			this.panel1.Name = "convControlFillPanel";
			// 
			// lblDirectoryError
			// 
			resources.ApplyResources(this.lblDirectoryError, "lblDirectoryError");
			this.lblDirectoryError.BackColor = System.Drawing.SystemColors.ActiveCaptionText;
			this.lblDirectoryError.Name = "lblDirectoryError";
			this.lblDirectoryError.TextChanged += new System.EventHandler(this.lblDirectoryError_onTextChanged);
			// 
			// panelPreview
			// 
			this.panelPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panelPreview.Controls.Add(this.PanelInnerPreview);
			this.panelPreview.Controls.Add(this.panelButtons);
			resources.ApplyResources(this.panelPreview, "panelPreview");
			this.panelPreview.Name = "panelPreview";
			this.panelPreview.SizeChanged += new System.EventHandler(this.onSizeChange);
			// 
			// PanelInnerPreview
			// 
			this.PanelInnerPreview.Controls.Add(this.lblLoadingResult);
			this.PanelInnerPreview.Controls.Add(this.loadingProgressBarOverall);
			this.PanelInnerPreview.Controls.Add(this.loadingProgressBar);
			this.PanelInnerPreview.Controls.Add(this.btnCancelPreviewLoading);
			this.PanelInnerPreview.Controls.Add(this.brivelinPreview);
			resources.ApplyResources(this.PanelInnerPreview, "PanelInnerPreview");
			this.PanelInnerPreview.Name = "PanelInnerPreview";
			// 
			// lblLoadingResult
			// 
			resources.ApplyResources(this.lblLoadingResult, "lblLoadingResult");
			this.lblLoadingResult.Name = "lblLoadingResult";
			this.lblLoadingResult.Resize += new System.EventHandler(this.lblLoadingResult_onResize);
			// 
			// loadingProgressBarOverall
			// 
			this.loadingProgressBarOverall.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
			resources.ApplyResources(this.loadingProgressBarOverall, "loadingProgressBarOverall");
			this.loadingProgressBarOverall.Name = "loadingProgressBarOverall";
			this.loadingProgressBarOverall.Style = Infragistics.Win.UltraWinProgressBar.ProgressBarStyle.Continuous;
			this.tipResize.SetToolTip(this.loadingProgressBarOverall, resources.GetString("loadingProgressBarOverall.ToolTip"));
			// 
			// loadingProgressBar
			// 
			this.loadingProgressBar.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
			resources.ApplyResources(this.loadingProgressBar, "loadingProgressBar");
			this.loadingProgressBar.Name = "loadingProgressBar";
			this.loadingProgressBar.Style = Infragistics.Win.UltraWinProgressBar.ProgressBarStyle.Continuous;
			this.tipResize.SetToolTip(this.loadingProgressBar, resources.GetString("loadingProgressBar.ToolTip"));
			this.loadingProgressBar.Click += new System.EventHandler(this.onProgress_Moved);
			// 
			// btnCancelPreviewLoading
			// 
			this.btnCancelPreviewLoading.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista;
			resources.ApplyResources(this.btnCancelPreviewLoading, "btnCancelPreviewLoading");
			this.btnCancelPreviewLoading.Name = "btnCancelPreviewLoading";
			this.btnCancelPreviewLoading.Click += new System.EventHandler(this.ButtonCancel_Click);
			// 
			// brivelinPreview
			// 
			this.brivelinPreview.AllowBrivelinTransfer = false;
			this.brivelinPreview.AllowDrop = true;
			this.brivelinPreview.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(140)))), ((int)(((byte)(140)))));
			this.brivelinPreview.BackgroundBottomColor = System.Drawing.Color.FromArgb(0, 127, 255, 127);
			this.brivelinPreview.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(140)))), ((int)(((byte)(140)))));
			this.brivelinPreview.BackgroundHighColor = System.Drawing.Color.FromArgb(127, 127, 127, 255);
			this.brivelinPreview.BackgroundLowColor = System.Drawing.Color.FromArgb(0, 0, 102, 0);
			this.brivelinPreview.BackgroundMode = Brivelin.CyVisu.Public.BackgroundMode.Color;
			this.brivelinPreview.BackgroundTopColor = System.Drawing.Color.FromArgb(0, 0, 0, 102);
			this.brivelinPreview.BackpicURL = "";
			this.brivelinPreview.CurrentObject = null;
			this.brivelinPreview.DisplayMode = Brivelin.CyVisu.Public.DisplayMode.GouraudTextured;
			resources.ApplyResources(this.brivelinPreview, "brivelinPreview");
			this.brivelinPreview.DrawSnapGhost = true;
			this.brivelinPreview.FixedLineColor = System.Drawing.Color.Black;
			this.brivelinPreview.FixedLines = false;
			this.brivelinPreview.InternalLightsOn = true;
			this.brivelinPreview.MaterialBasePath = "";
			this.brivelinPreview.MeasurementFactor = 1d;
			this.brivelinPreview.MeasurementLabel = "m";
			this.brivelinPreview.MeasurementsVisible = true;
			this.brivelinPreview.MenuEnabled = true;
			this.brivelinPreview.Name = "brivelinPreview";
			this.brivelinPreview.ObjectBasePath = "";
			this.brivelinPreview.ObjectsLightsOn = false;
			this.brivelinPreview.ObjectURL = "";
			this.brivelinPreview.Ortho = false;
			this.brivelinPreview.PhiPsiLocked = false;
			this.brivelinPreview.PickRadius = 7.5;
			this.brivelinPreview.RayAntialias = Brivelin.Preview.AntialiasMode.Default;
			this.brivelinPreview.ShowFaceNormals = false;
			this.brivelinPreview.ShowVertexNormals = false;
			this.brivelinPreview.SnapEditing = false;
			this.brivelinPreview.SnapEnabled = true;
			this.brivelinPreview.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
			this.brivelinPreview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
			this.brivelinPreview.SnapPointRadius = 16;
			this.brivelinPreview.SnapPointsVisible = false;
			this.brivelinPreview.SnapPointTransparency = 0.25;
			this.brivelinPreview.SnapRadius = 0.3;
			this.brivelinPreview.SnapsOn = ((Brivelin.CyVisu.Public.SnapFlags)(((((Brivelin.CyVisu.Public.SnapFlags.Vertices | Brivelin.CyVisu.Public.SnapFlags.Faces) 
            | Brivelin.CyVisu.Public.SnapFlags.Edges) 
            | Brivelin.CyVisu.Public.SnapFlags.Axes))));
			this.brivelinPreview.TextureBasePath = "";
			this.brivelinPreview.UIEnabled = true;
			this.brivelinPreview.Zoom = 100d;
			this.brivelinPreview.ObjectClicked += new Brivelin.Preview.PickedEventFunc(this.onPreviewObjectClicked);
			this.brivelinPreview.DragDrop += new System.Windows.Forms.DragEventHandler(this.onObjectDrag);
			// 
			// panelButtons
			// 
			this.panelButtons.Controls.Add(this.panelSelectors);
			this.panelButtons.Controls.Add(this.cyToolBarPreview);
			resources.ApplyResources(this.panelButtons, "panelButtons");
			this.panelButtons.Name = "panelButtons";
			// 
			// panelSelectors
			// 
			this.panelSelectors.Controls.Add(this.textureTransformSelector);
			resources.ApplyResources(this.panelSelectors, "panelSelectors");
			this.panelSelectors.Name = "panelSelectors";
			// 
			// textureTransformSelector
			// 
			resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
			this.textureTransformSelector.Name = "textureTransformSelector";
			this.textureTransformSelector.TextureTransform = null;
			this.textureTransformSelector.PopupClosed += new System.EventHandler(this.onTextureTransformClosed);
			this.textureTransformSelector.TextureTransformed += new System.EventHandler(this.selectorButton_T_Transformed);
			this.textureTransformSelector.PopupOpening += new System.EventHandler(this.selectorButton_TexDown);
			// 
			// cyToolBarPreview
			// 
			resources.ApplyResources(this.cyToolBarPreview, "tbAppearenceStyle");
			this.cyToolBarPreview.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
							this.btnGouroudTextured,
							this.btnFlatTextured,
							this.btnFlatShaded,
							this.btnWire,
							this.btnHiddenWire,
							this.tbSeperator1,
							this.btnShowVertexNormals,
							this.btnShowFaceNormals,
							this.btnSeperator5,
							this.btnConvertFile,
							this.btnSaveObject,
							this.btnSaveObjectAs,
							this.tbSeperator2,
							this.btnChangeMaterial,
							this.btnSeperator3,
							this.btnLoadDefaults,
							this.btnSeperator4,
							this.btnLightSource,
							this.btnInvertSurface,
							this.btnRecalcNormals,
							this.btnRecalcTexcoords,
							this.btnApplyTransform,
							this.btnCombineMaterials,
							this.btnCombineObjects});
			this.cyToolBarPreview.ImageList = this.btnImages;
			this.cyToolBarPreview.Name = "tbAppearenceStyle";
			this.cyToolBarPreview.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.onPreview_Button_click);
			// 
			// btnGouroudTextured
			// 
			resources.ApplyResources(this.btnGouroudTextured, "btnAppearenceGouroudTextured");
			// 
			// btnFlatTextured
			// 
			resources.ApplyResources(this.btnFlatTextured, "btnAppearenceFlatTextured");
			// 
			// btnFlatShaded
			// 
			resources.ApplyResources(this.btnFlatShaded, "btnAppearenceFlatShaded");
			// 
			// btnWire
			// 
			resources.ApplyResources(this.btnWire, "btnAppearenceWire");
			// 
			// btnHiddenWire
			// 
			resources.ApplyResources(this.btnHiddenWire, "btnAppearenceHiddenWire");
			// 
			// tbSeperator1
			// 
			resources.ApplyResources(this.tbSeperator1, "tbSeperator");
			// 
			// btnShowVertexNormals
			// 
			resources.ApplyResources(this.btnShowVertexNormals, "btnShowVertexNormals");
			// 
			// btnShowFaceNormals
			// 
			resources.ApplyResources(this.btnShowFaceNormals, "btnShowFaceNormals");
			// 
			// btnSeperator5
			// 
			resources.ApplyResources(this.btnSeperator5, "btnSperator5");
			// 
			// btnConvertFile
			// 
			resources.ApplyResources(this.btnConvertFile, "tbConvertFile");
			// 
			// btnSaveObject
			// 
			resources.ApplyResources(this.btnSaveObject, "btnSaveObject");
			// 
			// btnSaveObjectAs
			// 
			resources.ApplyResources(this.btnSaveObjectAs, "tbConvertFileAndSaveUnder");
			// 
			// tbSeperator2
			// 
			resources.ApplyResources(this.tbSeperator2, "tbSeperator2");
			// 
			// btnChangeMaterial
			// 
			resources.ApplyResources(this.btnChangeMaterial, "btnChangeMaterial");
			// 
			// btnSeperator3
			// 
			resources.ApplyResources(this.btnSeperator3, "btnSeperator3");
			// 
			// btnLoadDefaults
			// 
			resources.ApplyResources(this.btnLoadDefaults, "btnLoadDefaults");
			// 
			// btnSeperator4
			// 
			resources.ApplyResources(this.btnSeperator4, "btnSeperator4");
			// 
			// btnLightSource
			// 
			this.btnLightSource.DropDownMenu = this.mnuLightSources;
			resources.ApplyResources(this.btnLightSource, "btnLightSource");
			// 
			// mnuLightSources
			// 
			this.mnuLightSources.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
							this.contextMenuItemAmbientLight,
							this.contextMenuItemDirectionalLight,
							this.contextMenuItemPointLight,
							this.contextMenuItemSpotLight});
			// 
			// contextMenuItemAmbientLight
			// 
			this.menuExtender.SetImageIndex(this.contextMenuItemAmbientLight, ((int)(resources.GetObject("menuItemAmbientLight.ImageIndex"))));
			resources.ApplyResources(this.contextMenuItemAmbientLight, "menuItemAmbientLight");
			this.contextMenuItemAmbientLight.Click += new System.EventHandler(this.OnAddLightClicked);
			// 
			// contextMenuItemDirectionalLight
			// 
			this.menuExtender.SetImageIndex(this.contextMenuItemDirectionalLight, ((int)(resources.GetObject("menuItemDirectionalLight.ImageIndex"))));
			resources.ApplyResources(this.contextMenuItemDirectionalLight, "menuItemDirectionalLight");
			this.contextMenuItemDirectionalLight.Click += new System.EventHandler(this.OnAddLightClicked);
			// 
			// contextMenuItemPointLight
			// 
			this.menuExtender.SetImageIndex(this.contextMenuItemPointLight, ((int)(resources.GetObject("menuItemPointLight.ImageIndex"))));
			resources.ApplyResources(this.contextMenuItemPointLight, "menuItemPointLight");
			this.contextMenuItemPointLight.Click += new System.EventHandler(this.OnAddLightClicked);
			// 
			// contextMenuItemSpotLight
			// 
			this.menuExtender.SetImageIndex(this.contextMenuItemSpotLight, ((int)(resources.GetObject("menuItemSpotLight.ImageIndex"))));
			resources.ApplyResources(this.contextMenuItemSpotLight, "menuItemSpotLight");
			this.contextMenuItemSpotLight.Click += new System.EventHandler(this.OnAddLightClicked);
			// 
			// btnInvertSurface
			// 
			resources.ApplyResources(this.btnInvertSurface, "btnInvertSurface");
			// 
			// btnRecalcNormals
			// 
			resources.ApplyResources(this.btnRecalcNormals, "btnRecalcNormals");
			// 
			// btnRecalcTexcoords
			// 
			resources.ApplyResources(this.btnRecalcTexcoords, "btnRecalcTexcoords");
			// 
			// btnApplyTransform
			// 
			resources.ApplyResources(this.btnApplyTransform, "btnApplyTransform");
			// 
			// btnCombineMaterials
			// 
			resources.ApplyResources(this.btnCombineMaterials, "btnCombineMaterials");
			// 
			// btnCombineObjects
			// 
			resources.ApplyResources(this.btnCombineObjects, "btnCombineObjects");
			// 
			// splitter2
			// 
			resources.ApplyResources(this.splitter2, "splitter2");
			this.splitter2.Name = "splitter2";
			this.splitter2.TabStop = false;
			// 
			// listDetails
			// 
			this.listDetails.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
							this.columnFile,
							this.columnSize,
							this.columntime,
							this.columnAttributes});
			this.listDetails.ContextMenu = this.mnuFileExplorerContext;
			resources.ApplyResources(this.listDetails, "listFiles");
			this.listDetails.HideSelection = false;
			this.listDetails.Name = "listFiles";
			this.listDetails.UseCompatibleStateImageBehavior = false;
			this.listDetails.View = System.Windows.Forms.View.Details;
			this.listDetails.DoubleClick += new System.EventHandler(this.onListSelectionHandle);
			this.listDetails.SelectedIndexChanged += new System.EventHandler(this.onSelList);
			this.listDetails.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listDetails_KeyDown);
			this.listDetails.AfterLabelEdit += new System.Windows.Forms.LabelEditEventHandler(this.listDetails_AfterLabelEdit);
			// 
			// columnFile
			// 
			resources.ApplyResources(this.columnFile, "columnHeaderFile");
			// 
			// columnSize
			// 
			resources.ApplyResources(this.columnSize, "columnHeaderSize");
			// 
			// columntime
			// 
			resources.ApplyResources(this.columntime, "columnHeadertime");
			// 
			// columnAttributes
			// 
			resources.ApplyResources(this.columnAttributes, "columnHeaderAttr");
			// 
			// mnuFileExplorerContext
			// 
			this.mnuFileExplorerContext.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
											   this.mnuContextFileViewConvertDir,
											   this.mnuContextFileViewConvertTexToMat,
											   this.mnuContextFileViewConvertObject,
											   this.mnuContextFileViewSaveAs,
											   this.menuItem3,
											   this.mnuContextFileViewDelete,
											   this.mnuContextFileViewRename});
			// 
			// mnuContextFileViewConvertDir
			// 
			this.menuExtender.SetExtenderEnabled(this.mnuContextFileViewConvertDir, true);
			this.menuExtender.SetImageIndex(this.mnuContextFileViewConvertDir, 15);
			this.mnuContextFileViewConvertDir.Index = 0;
			this.mnuContextFileViewConvertDir.OwnerDraw = true;
			resources.ApplyResources(this.mnuContextFileViewConvertDir, "mnuContextFileViewConvertDir");
			this.mnuContextFileViewConvertDir.Click += new System.EventHandler(this.convertDir);
			// 
			// mnuContextFileViewConvertTexToMat
			// 
			this.menuExtender.SetImageIndex(this.mnuContextFileViewConvertTexToMat, -1);
			this.mnuContextFileViewConvertTexToMat.Index = 1;
			resources.ApplyResources(this.mnuContextFileViewConvertTexToMat, "mnuFileViewContextConvTexToMat");
			this.mnuContextFileViewConvertTexToMat.Click += new System.EventHandler(this.menuItemConvTex2Mat);
			// 
			// mnuContextFileViewConvertObject
			// 
			this.menuExtender.SetExtenderEnabled(this.mnuContextFileViewConvertObject, true);
			this.menuExtender.SetImageIndex(this.mnuContextFileViewConvertObject, 12);
			this.mnuContextFileViewConvertObject.Index = 2;
			this.mnuContextFileViewConvertObject.OwnerDraw = true;
			resources.ApplyResources(this.mnuContextFileViewConvertObject, "mnuContextFileViewConvertObject");
			this.mnuContextFileViewConvertObject.Click += new System.EventHandler(this.menuItem_SaveObject_click);
			// 
			// mnuContextFileViewSaveAs
			// 
			this.menuExtender.SetExtenderEnabled(this.mnuContextFileViewSaveAs, true);
			this.menuExtender.SetImageIndex(this.mnuContextFileViewSaveAs, 14);
			this.mnuContextFileViewSaveAs.Index = 3;
			this.mnuContextFileViewSaveAs.OwnerDraw = true;
			resources.ApplyResources(this.mnuContextFileViewSaveAs, "mnuContextFileViewSaveAs");
			this.mnuContextFileViewSaveAs.Click += new System.EventHandler(this.menuItem_SaveObjectAs_click);
			// 
			// menuItem3
			// 
			this.menuExtender.SetImageIndex(this.menuItem3, -1);
			this.menuItem3.Index = 4;
			resources.ApplyResources(this.menuItem3, "menuItem3");
			// 
			// mnuContextFileViewDelete
			// 
			this.menuExtender.SetImageIndex(this.mnuContextFileViewDelete, -1);
			this.mnuContextFileViewDelete.Index = 5;
			resources.ApplyResources(this.mnuContextFileViewDelete, "mnuContextFileViewDelete");
			this.mnuContextFileViewDelete.Click += new System.EventHandler(this.menuItemDelete2);
			// 
			// mnuContextFileViewRename
			// 
			this.menuExtender.SetImageIndex(this.mnuContextFileViewRename, -1);
			this.mnuContextFileViewRename.Index = 6;
			resources.ApplyResources(this.mnuContextFileViewRename, "mnuContextFileViewRename");
			this.mnuContextFileViewRename.Click += new System.EventHandler(this.menuItemRename2);
			// 
			// splitter1
			// 
			resources.ApplyResources(this.splitter1, "splitter1");
			this.splitter1.Name = "splitter1";
			this.splitter1.TabStop = false;
			this.splitter1.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.onSplitter_moved);
			this.splitter1.SplitterMoving += new System.Windows.Forms.SplitterEventHandler(this.onSplitter_moving);
			// 
			// menuItem_TexPlanar
			// 
			this.menuExtender.SetImageIndex(this.menuItem_TexPlanar, -1);
			this.menuItem_TexPlanar.Index = 0;
			resources.ApplyResources(this.menuItem_TexPlanar, "mnuItem_TexPlanar");
			this.menuItem_TexPlanar.Click += new System.EventHandler(this.menuItem30_Click);
			// 
			// menuItem_TexCylinder
			// 
			this.menuExtender.SetImageIndex(this.menuItem_TexCylinder, -1);
			this.menuItem_TexCylinder.Index = 1;
			resources.ApplyResources(this.menuItem_TexCylinder, "mnuItem_TexCylinder");
			this.menuItem_TexCylinder.Click += new System.EventHandler(this.menuItem29_Click);
			// 
			// menuItem_TexSphere
			// 
			this.menuExtender.SetImageIndex(this.menuItem_TexSphere, -1);
			this.menuItem_TexSphere.Index = 2;
			resources.ApplyResources(this.menuItem_TexSphere, "mnuItem_TexSphere");
			this.menuItem_TexSphere.Click += new System.EventHandler(this.menuItem31_Click);
			// 
			// mnuContextTexturing
			// 
			this.mnuContextTexturing.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
							    this.menuItem_TexPlanar,
							    this.menuItem_TexCylinder,
							    this.menuItem_TexSphere});
			// 
			// menuExtender
			// 
			this.menuExtender.ImageList = this.btnImages;
			// 
			// ConvControl
			// 
			this.Controls.Add(this.panel1);
			this.Name = "ConvControl";
			resources.ApplyResources(this, "$this");
			this.Click += new System.EventHandler(this.ButtonCancel_Click);
			this.ParentChanged += new System.EventHandler(this.FormChanged);
			this.panelTreeAndProp.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.sceneGraphTree)).EndInit();
			this.panelExplorer.ResumeLayout(false);
			this.panelExplorer.PerformLayout();
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.panelPreview.ResumeLayout(false);
			this.PanelInnerPreview.ResumeLayout(false);
			this.PanelInnerPreview.PerformLayout();
			this.panelButtons.ResumeLayout(false);
			this.panelButtons.PerformLayout();
			this.panelSelectors.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
    #region Properties
    /// <summary>
    /// Provides Access to the Filename Filter. Is needed for Converter.Shutdown.
    /// </summary>
    public string Wildcards
    {
      get { return strWildcards; }
    }
    /// <summary>
    /// Provides Information if no Preview is being loaded.
    /// </summary>
    public bool PreviewLoading
    {
      get
      {
        if (loadSink == null)
          return true;
        else
          return false;
      }
    }

    public BrivelinPreview BrivelinPreview => brivelinPreview;

    public string CurrentDir
    {
      get { return currentDir; }
    }

    #endregion

    #region Events

		/// <summary>
		/// Needed for ProgressBar update.
		/// </summary>
		/// <param name="status">contains the current Position of the Progress</param>
		private void step ( StatusTickEventArgs status )
		{
			if (status.State == ThreadBaseState.Running)
			{
				ThreadSink sink = loadSink;
				if (sink != null)
				{
					AsyncIoBase loader = (AsyncIoBase)sink.BaseThread;
					lock (loadingProgressBar)
					{
						setProgressValue(loader.Data.CurrentProgress, loadingProgressBar);
						setProgressValue(loader.Data.OverallProgress, loadingProgressBarOverall);
					}
				}
				return;
			}

		  // Loading of Object finished, show Preview
		  if (this.InvokeRequired)
		    this.Invoke(new Converter.VoidDelegate(objectLoaded));
		  else 
		    objectLoaded();
		}

    /// <summary>
    /// Sets Value of current progress
    /// </summary>
    /// <param name="value">Current Value</param>
    /// <param name="bar">Contains the ProgressBar to set</param>
    private void setProgressValue(int value, UltraProgressBar bar)
    {
      if (bar.InvokeRequired)
      {
        VoidProgressDelegate del = new VoidProgressDelegate(setProgressValue);
        this.Invoke(del, new object[] { value, bar });
      }
      else
        if (value < 100) bar.Value = value;
    }

    /// <summary>
    /// Sets Controls anchored for Size in Preview.
    /// </summary>
    private void onResize ( Object sender, EventArgs eventArgs )
    {
      if (brivelinPreview == null) return;

      // if Preview is not visible, set Size of treeview to new Size of panel
      if (!brivelinPreview.Visible)
        treeDrives_Files.Height = this.panelTreeAndProp.Height;

      // if treeview is bigger than panel or is completely hidden, change it
      if (treeDrives_Files.Height >= this.Height || treeDrives_Files.Height == 0)
        treeDrives_Files.Height = this.Height / 3 * 2;
    }
		/// <summary>
		/// Cancels the Asyncronous Loading of an Object.
		/// </summary>
		private void ButtonCancel_Click ( Object sender, EventArgs eventArgs )
		{
			StopPreviewLoading();
		}
		/// <summary>
		/// Handles the buttons of the preview toolbar.
		/// </summary>
		/// <param name="sender">Object where Event was thrown.</param>
		/// <param name="eventArgs">Object where Event was thrown.</param>
		private void onPreview_Button_click ( Object sender, System.Windows.Forms.ToolBarButtonClickEventArgs eventArgs )
		{
      // Starts as an out-of-range value, so a button not found in the toolbar matches no case in
      // the switch below.
      PreviewButton btn = (PreviewButton)(-1);

      // The PreviewButton values must stay equal to the button positions in cyToolBarPreview,
      // separators included. The gaps in the enum (8, 12, 14, 16) are the separator slots, so
      // adding or moving a toolbar button means renumbering the enum.
      for(int i = 0; i < cyToolBarPreview.Buttons.Count; i++)
        if (eventArgs.Button == cyToolBarPreview.Buttons[i])
          btn = (PreviewButton)i;

      // sets the Modes
      if (btn < PreviewButton.Seperator1)
      {
        for(int i = 0; i < cyToolBarPreview.Buttons.Count; i++)
          cyToolBarPreview.Buttons[i].Pushed = false;
      }

      switch ( btn )
      {
        case PreviewButton.GouroudTextured:
          brivelinPreview.DisplayMode = DisplayMode.GouraudTextured;
          eventArgs.Button.Pushed = true;
          break;
        case PreviewButton.FlatTextured:
          brivelinPreview.DisplayMode = DisplayMode.FlatTextured;
          eventArgs.Button.Pushed = true;
          break;
        case PreviewButton.FlatShaded:
          brivelinPreview.DisplayMode = DisplayMode.FlatShaded;
          eventArgs.Button.Pushed = true;
          break;
        case PreviewButton.DisplayModeWire:
          brivelinPreview.DisplayMode = DisplayMode.Wire;
          eventArgs.Button.Pushed = true;
          break;
        case PreviewButton.DisplayModeHiddenWire:
          brivelinPreview.DisplayMode = DisplayMode.HiddenWire;
          eventArgs.Button.Pushed = true;
          break;
        // The normals buttons toggle independently, and their pressed state mirrors the preview
        // flag rather than the click.
        case PreviewButton.ShowFaceNormals:
          brivelinPreview.ShowFaceNormals = !brivelinPreview.ShowFaceNormals;
          eventArgs.Button.Pushed = brivelinPreview.ShowFaceNormals;
          break;
        case PreviewButton.ShowVertexNormals:
          brivelinPreview.ShowVertexNormals = !brivelinPreview.ShowVertexNormals;
          eventArgs.Button.Pushed = brivelinPreview.ShowVertexNormals;
          break;

        // Save Object in the native format
        case PreviewButton.SaveObject:
        case PreviewButton.ConvertFile:
          onPreview_ButtonConvert_click();
          break;

          // Save Object with Filedialog
        case PreviewButton.SaveObjectAs:
          select_SaveFile();
          break;


        case PreviewButton.ChangeMaterial:
          onSceneNodeMaterial_click();
          break;
        case PreviewButton.LoadDefaults:
          // The defaults only take effect when an object is being edited. The form receives a
          // copy, so later edits to loadProperties do not reach it.
          if (sceneGraphTree.SceneNodePropertiesForm != null)
            if (loadProperties.ShowDialog(this) == DialogResult.OK)
              sceneGraphTree.SceneNodePropertiesForm.LoadProperties =
                new LoadProperties(loadProperties);
          break;
        case PreviewButton.AddLightSource:
          // Opens the menu just below the clicked button, in the toolbar's coordinates.
          mnuLightSources.Show(eventArgs.Button.Parent, new Point(
            eventArgs.Button.Rectangle.X,
            eventArgs.Button.Rectangle.Y + eventArgs.Button.Rectangle.Height));
          break;

        case PreviewButton.RevertFaces:
          onSceneNodeRevertFaces_click();
          break;
        case PreviewButton.RecalcNormals:
          onSceneNodeRecalcNormals_click();
          break;
        case PreviewButton.RecalcTexcoords:
          mnuContextTexturing.Show(eventArgs.Button.Parent,
            new Point(eventArgs.Button.Rectangle.X,
            eventArgs.Button.Rectangle.Y +
            eventArgs.Button.Rectangle.Height));
          break;
        case PreviewButton.ApplyTransform:
          onApplyTransform();
          break;

          // Material Welding
        case PreviewButton.CombineMaterials:
          onWeldMaterials();
          break;

          // Geometry Welding
        case PreviewButton.CombineObjects:
          onWeldGeometry();
          break;
      }
		}

		private void onClick_Explorebutton ( Object sender, System.Windows.Forms.ToolBarButtonClickEventArgs eventArgs )
		{
			// The Action values must match the button order in exploreToolBar.
			switch ( exploreToolBar.Buttons.IndexOf(eventArgs.Button) )
			{
        // refresh
				case (int)Action.Refresh:
					// A refresh keeps the current directory and reselects the current file by name
					// only.
					convertFile(false, Path.GetFileName(curFile));
					break;
        // Backwards History
				case (int)Action.Back:
					BackwardThroughViews();
					break;
        // Forward History
				case (int)Action.Forward:
					ForwardThroughViews();
					break;
        // Details of View
				case (int)Action.Details:
					listDetails.View = View.Details;
					break;
        // List of View
				case (int)Action.List:
					listDetails.View = View.List;
					break;
        // Large Icons
				case (int)Action.LargeIcon:
					listDetails.View = View.LargeIcon;
					break;
        // Filter restriction
				case (int)Action.Filter:
					filterSettings_Click();
					break;
				case (int)Action.Catalog:
					// Select the catalog root folder and show its content
					TreeNode newNode = fileHandler.FindDirectory(
            treeDrives_Files.Nodes[0],	
            IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetDefaultPath()
          );

					if ( newNode != null )
					{
            treeDrives_Files.SelectedNode = newNode;
            // Counts as a new directory, so the catalog view is pushed onto the view history.
            convertFile(true, string.Empty);
					}
					break;
			}
		}

		/// <summary>
		/// Handles the TreeView clicks by showing all the associated TreeNode's
		/// SubNode's and filesystem objects in the ListView
		/// </summary>
		/// <param name="sender">Object where Event was thrown.</param>
		/// <param name="eventArgs">Object where Event was thrown.</param>
		private void onAfterFileDriveSelect ( Object sender, 
      TreeViewEventArgs eventArgs )
		{
      if (treeEventsEnabled && eventArgs.Node != null)
      {
        lblDirectoryError.Visible = false;
        
        // Selecting the root node has no file-system directory. In that case currentDir becomes
        // null, which turns label editing off in convertFile and blocks directory conversion.
        // curDir keeps its previous value.
        if (FileHandler.LogPath(eventArgs.Node.FullPath + Path.DirectorySeparatorChar) == 
          rootString + Path.DirectorySeparatorChar) { currentDir = null; }
        else
        {
          curDir = FileHandler.LogPath(eventArgs.Node.FullPath
            ) + Path.DirectorySeparatorChar;
          currentDir = curDir;
        }

        convertFile(true, string.Empty);
      }
    }
		/// <summary>
		/// Centers the loading result label in the preview panel.
		/// </summary>
		private void lblLoadingResult_onResize ( Object sender, EventArgs eventArgs )
		{
			lblLoadingResult.Left = panelPreview.Width / 2 - 
        lblLoadingResult.Width / 2;
			lblLoadingResult.Top = panelPreview.Height / 2 - 
        lblLoadingResult.Height / 2;
		}
		/// <summary>
		/// Arranges the progress bars, the cancel button and the loading result
		/// label in the middle of the preview panel.
		/// </summary>
		private void onSizeChange ( Object sender, EventArgs eventArgs )
		{
      int center = panelPreview.Width / 2;

      loadingProgressBarOverall.Width = panelPreview.Width / 2;
      if (loadingProgressBarOverall.Width < 20)
        loadingProgressBarOverall.Width = 20;

      loadingProgressBarOverall.Left = center - loadingProgressBarOverall.Width / 2;
      if (loadingProgressBarOverall.Left < 0)
        loadingProgressBarOverall.Left = 0;

      loadingProgressBar.Width = loadingProgressBarOverall.Width;
      loadingProgressBar.Left = loadingProgressBarOverall.Left;

      btnCancelPreviewLoading.Left = center - btnCancelPreviewLoading.Width / 2;
      if (btnCancelPreviewLoading.Left < 0)
        btnCancelPreviewLoading.Left = 0;

      loadingProgressBarOverall.Top = panelPreview.Height / 2 - 20;
      if (loadingProgressBarOverall.Top < 0)
        loadingProgressBarOverall.Top = 0;

      loadingProgressBar.Top = loadingProgressBarOverall.Top + 24;
      btnCancelPreviewLoading.Top = loadingProgressBar.Top + 40;

			lblLoadingResult.Left = center - lblLoadingResult.Width / 2;
			lblLoadingResult.Top = panelPreview.Height / 2 - 
        lblLoadingResult.Height / 2;
		}
		/// <summary>
		/// Changes Directory description if Label Size changes.
		/// </summary>
		private void lblDirectoryError_onTextChanged ( Object sender, 
      EventArgs eventArgs )
		{
			// Center both items
			lblDirectoryError.Left = listDetails.Left + 
        listDetails.Width / 2 - lblDirectoryError.Width / 2;
			lblDirectoryError.Top = listDetails.Top + 
        listDetails.Height / 2 - lblDirectoryError.Height / 2;
		}
		/// <summary>
		/// Handles the selection of scene nodes by clicking into the preview.
		/// Shift adds a node, Control toggles a node.
		/// </summary>
		private void onPreviewObjectClicked ( Object sender, IObjectPickedEventArgs eventArgs)
		{
			// Modifiers are compared for equality, so Shift+Control together takes this
			// plain-click branch and replaces the selection.
			if (Control.ModifierKeys != Keys.Shift &&
				Control.ModifierKeys != Keys.Control)
			{
        // Unselect all selected objects
        for(int j = 0; j < selSceneNodes.Count; j++)
          selSceneNodes[j].Selected = false;

				selSceneNodes.Clear();

        if (eventArgs.SubNode != null)
				{
					selSceneNodes.Add(eventArgs.SubNode);
					eventArgs.SubNode.Selected = true;	
				}
			}
			else
			{
        if (Control.ModifierKeys == Keys.Shift && 
          eventArgs.SubNode != null && !eventArgs.SubNode.Selected)
				{
					eventArgs.SubNode.Selected = true;
					selSceneNodes.Add(eventArgs.SubNode);
				}
				if (Control.ModifierKeys == Keys.Control && eventArgs.SubNode != null)
				{
          // The list is updated from the old Selected state before the flag is flipped. This keeps
          // selSceneNodes and the node flags in step.
          if (eventArgs.SubNode.Selected)
            selSceneNodes.Remove(eventArgs.SubNode);
          else
            selSceneNodes.Add(eventArgs.SubNode);
            
          eventArgs.SubNode.Selected = !eventArgs.SubNode.Selected;
				}
			}

      // The scene tree is synced first, then the toolbar and texture selector are updated for the
      // new selection.
      sceneGraphTree.SetSelectedNodes(selSceneNodes);

      onAfterSceneNodeSelect();
			brivelinPreview.Redraw();
		}
		/// <summary>
		/// Used for Splitter moving. Needed to hide the Treeview from previous size.
		/// </summary>
		private void onSplitter_moving ( Object sender, SplitterEventArgs eventArgs )
		{
			// Records the tree height only once per drag. SplitterMoving fires repeatedly while
			// the drag is in progress.
			if (!bMoving)
			{
				heightTree = treeDrives_Files.Height;
				bMoving = true;
			}
		}

		/// <summary>
		/// Used for Splitter moved. Needed to show the Treeview in different size.
		/// </summary>
		private void onSplitter_moved ( Object sender, SplitterEventArgs eventArgs )
		{
			bMoving = false;
			// Restores the height recorded at the start of the drag, so moving splitter1 does not
			// resize the drive tree.
			treeDrives_Files.Height = heightTree;
		}
		/// <summary>
		/// Preview summary of selection of a directory content in the Listview
		/// </summary>
		private void onSelList ( Object sender, EventArgs eventArgs )
		{
            // Set while this handler clears the selection itself; the SelectedIndexChanged raised
            // by that clearing is ignored here.
            if (disableEvents) return;
			// clear label for loading results
			lblLoadingResult.Visible = false;
            if (listDetails.SelectedItems.Count == 0)
            {
                loadingProgressBar.Visible = false;
                loadingProgressBarOverall.Visible = false;
                btnCancelPreviewLoading.Visible = false;
                return;
            }
			// if something is being editet, check and save changes
			DialogResult result;
			// Unsaved edits must be resolved before another item replaces the preview. Cancel
			// keeps the current object and drops the new selection.
			if (sceneGraphTree.SceneNodePropertiesForm != null &&
				sceneGraphTree.SceneNodePropertiesForm.FileModified)
			{
				// User asking
				result = MessageBox.Show(ResourceHelper.GetString("msgSaveObject"),
					ResourceHelper.GetString("strSaveObjectTitle"),
					MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

				// User said yes to save this modified file
				if (result == DialogResult.Yes)
					sceneGraphTree.SceneNodePropertiesForm.SaveObjectAsJson();

				// User said no to save this modified file
				if (result == DialogResult.No)
					sceneGraphTree.SceneNodePropertiesForm.FileModified = false;

				// User cancelled selection, skip!
				if (result == DialogResult.Cancel)
				{
					// stop infinitive handling of event via SelClear()
					disableEvents = true;
					if (listDetails.SelectedItems.Count > 0)
						listDetails.SelectedItems.Clear();
					disableEvents = false;

					return;
				}
				else
					ResetPreview();
			}

			// Array selection is no more valid for this object preview
			selSceneNodes.Clear();
      
			// get file description
			curFile = string.Copy(listDetails.SelectedItems[0].Text);

      // Drive entries are listed as their full root. Those replace the path, while other entries
      // are appended to the selected tree directory.
      string path = curDir;
      if (!FileHandler.IsDrive(new DirectoryInfo(FileHandler.AddPathSeperator(curFile))))
        path +=  curFile;
      else
        path = curFile;

			DirectoryInfo di = new DirectoryInfo(path);
			bool isDirectory = di.Exists;

			if (!isDirectory)
			{
				currentDir = curDir;
				// Reloading is skipped when the selected file is already the one being edited, so
				// unsaved changes in the preview are kept.
				if (sceneGraphTree.SceneNodePropertiesForm == null || 
					currentDir + curFile != sceneGraphTree.SceneNodePropertiesForm.FileName)
					ShowPreview(currentDir + curFile);
				else
					brivelinPreview.Visible = true;
			}
			else
			{
				// A selected subfolder becomes the target of directory conversion and of the
				// context menu, and the preview is hidden.
				currentDir = path + Path.DirectorySeparatorChar;
				brivelinPreview.Visible = false;
				onAfterSceneNodeSelect();
			}
			// Object actions are offered for files only, and directory conversion for folders
			// only.
			mnuContextFileViewConvertObject.Visible = !isDirectory;
			mnuContextFileViewSaveAs.Visible = !isDirectory;
			mnuContextFileViewConvertDir.Visible = isDirectory;
        }
		/// <summary>
		/// This method controls all actions during double clicking at a different item.
		/// Is important for textual backwards selection and restoration of the first directory
		/// </summary>
		private void onListSelectionHandle ( Object sender, EventArgs eventArgs )
		{
			if ( listDetails.SelectedItems.Count == 0 ) return;

			int theItem = listDetails.SelectedItems[0].Index;

			// Is it a file? If so, launch it! Ensure its not the up ".." directory
			if ( treeDrives_Files.SelectedNode.Parent != null && 
				System.IO.File.Exists(this.currentDir + this.listDetails.SelectedItems[0].Text))
			{
        fileHandler.LaunchRegisteredFile(Path.Combine(currentDir, 
          listDetails.SelectedItems[0].Text));
        return;
			}

			// The ".." entry is always item 0 and moves the tree selection one level up.
			if (theItem == 0 && this.listDetails.SelectedItems[0].Text == "..")
				this.treeDrives_Files.SelectedNode = this.treeDrives_Files.SelectedNode.Parent;
			else
			{
        string index = this.listDetails.SelectedItems[0].Text;
        // Items with index up to lastSubDir are the subdirectory entries filled by AddFilesToView.
        // Only those are matched against child nodes of the tree.
        if ( theItem <= this.lastSubDir ) 
        {
          for( int i = 0; i < treeDrives_Files.SelectedNode.Nodes.Count; i++ )
          {
            if(treeDrives_Files.SelectedNode.Nodes[i].Text == index)
            {
              this.treeDrives_Files.SelectedNode = 
                this.treeDrives_Files.SelectedNode.Nodes[i];
              break;
            }
          }
        }
      }

			// Expand whatever node is selected in the tree to get 
      // proper view information
			this.onNodeSelect(treeDrives_Files.SelectedNode);
			treeDrives_Files.SelectedNode.Expand();
        }
		/// <summary>
		/// Is needed for Renaming an entry in the list.
		/// </summary>
		private void listDetails_AfterLabelEdit ( Object sender, LabelEditEventArgs eventArgs )
		{
      string oldName = listDetails.Items[eventArgs.Item].Text;
      string newName = eventArgs.Label;

			// A null label means the edit was cancelled or left unchanged.
			if ( newName == null ) 
			{
				eventArgs.CancelEdit = true;
				return;
			}
			
			// Ensure valid rename NOW and update File and ListDetails
			if (!fileHandler.RenameFile(currentDir + newName, currentDir + oldName))
				eventArgs.CancelEdit = true;

      convertFile(false, newName);
		}

    /// <summary>
    /// Provides Events for the ListView, e.g. Delete Key or Refresh on F5.
    /// </summary>
    private void listDetails_KeyDown ( Object sender, KeyEventArgs e )
    {
      if (e.KeyCode == Keys.Delete )
      {
        // Deletes every selected entry, not only the focused one. Paths are built from currentDir.
        string[] delFiles = new string[listDetails.SelectedItems.Count];
        for(int i = 0; i < listDetails.SelectedItems.Count; i ++)
          delFiles[i] = (string)(currentDir + listDetails.SelectedItems[i].Text);

        fileHandler.DeleteFiles(delFiles, true);
        convertFile(false, string.Empty);
      }

      if (e.KeyCode == Keys.F5)
      {
        convertFile(false, Path.GetFileName(curFile));
      }
    }
		/// <summary>
		/// Saves the previewed object in the native format next to the source file.
		/// </summary>
		private void onPreview_ButtonConvert_click ()
		{
			// VisuPreview is only set once an object has been loaded, so there is nothing to save
			// before that.
			if (this.sceneGraphTree.VisuPreview == null) return;

			try
			{
        this.Cursor = Cursors.WaitCursor;

        // Get the Filepath where to save  
				string curPath = sceneGraphTree.SceneNodePropertiesForm.FileName;
				// FileName is changed before the overwrite question and set back if the user
				// answers No.
				sceneGraphTree.SceneNodePropertiesForm.FileName = 
          curPath.Substring(0, curPath.Length - (curPath.Length - 
          curPath.LastIndexOf(".")));
				sceneGraphTree.SceneNodePropertiesForm.FileName += ".cyg";

				// asking for override
				if (File.Exists(sceneGraphTree.SceneNodePropertiesForm.FileName))
					if (MessageBox.Show(ResourceHelper.GetString("strObjectFileExists"), 
						ResourceHelper.GetString("strTitleObjectFileExists"), 
						MessageBoxButtons.YesNo) == DialogResult.No)
					{
						sceneGraphTree.SceneNodePropertiesForm.FileName = curPath;
						return;
					}

        bool	b;
        // Locks the same object as BuildBrivelinPreview, so saving and building a preview do not
        // overlap.
        lock (brivelinPreview)
        {
          // Save object
          b = sceneGraphTree.SceneNodePropertiesForm.SaveObjectAsJson();
          if (b)
          {
            // object was saved, set active used strings
            MessageBox.Show(ResourceHelper.GetString("strConvertedObjectHasBeenSaved1") + 
              sceneGraphTree.SceneNodePropertiesForm.FileName + 
              ResourceHelper.GetString("strConvertedObjectHasBeenSaved2"),
              ResourceHelper.GetString("strConvertTitle"), 
              MessageBoxButtons.OK, MessageBoxIcon.Information);

						// Points the current file at the new ".cyg" file so the refresh selects it
						// in the list.
						curFile = sceneGraphTree.SceneNodePropertiesForm.FileName;
            onAfterSceneNodeSelect();
            convertFile(false, Path.GetFileName(curFile));

          } else
          {
            // Sends a failed save to the same warning as any other error.
            throw new BaseException("Saving of object failed!");
          }
        }
			}
			catch
			{
				MessageBox.Show(ResourceHelper.GetString("strConversionFailed"), 
          ResourceHelper.GetString("strConvertTitle"), 
          MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			finally
			{
				this.Cursor = Cursors.Default;
			}
		}
        /// <summary>
        /// Reads the subdirectories of an expanded node.
        /// </summary>
        private void onAfterNodeExpand ( Object sender, TreeViewEventArgs e )
        {
			if (e.Node == null) return;

			// The root node's children are drives, which FindDrives already filled, so expanding
			// the root reads nothing.
			if ( e.Node.Parent != null )
            {
				onNodeSelect(e.Node);
			}
		}
		/// <summary>
		/// Reads the subdirectories of all child nodes of a node.
		/// </summary>
		private void onNodeSelect ( TreeNode NodeClicked )
		{
            this.Cursor = Cursors.WaitCursor;

            // get all subdirs
            for (int j = 0; j < NodeClicked.Nodes.Count; j++)
                fileHandler.GetSubDirs(NodeClicked.Nodes[j], false, strWildcards);

            this.Cursor = Cursors.Default;
        }
		/// <summary>
		/// Enables the save button if a native object was changed.
		/// </summary>
		private void onRebuildSceneTree(object sender)
		{
			// Index 10 is SaveObject. It is only enabled for objects already in the native format.
			if (Path.GetExtension(sceneGraphTree.SceneNodePropertiesForm.FileName).ToLower() == ".cyg")
				cyToolBarPreview.Buttons[10].Enabled = true;
		}
    /// <summary>
    /// Refreshes and fills the listview after new information about filename 
    /// or filepath is ready
    /// </summary>
    /// <param name="newDir">true = a new directory is shown and added to the
    /// view history, else only do a refresh.</param>
    /// <param name="newFile">Used for selecting a specific item after converting.</param>
    private void convertFile ( bool newDir, string newFile )
    {
      // Reset before every fill. AddFilesToView sets it through the ref parameter to the index of
      // the last subdirectory entry.
      lastSubDir = -1;
      if (newDir)
      {
        // A null view means the directory could not be read; the error label is shown instead and
        // nothing is pushed onto the history.
        FileView curView = fileHandler.AddFilesToView(treeDrives_Files.SelectedNode, 
          listDetails, ref lastSubDir, strWildcards, newFile);
        if (curView != null)
        {
          curView.CurrentNode = treeDrives_Files.SelectedNode;
          // The view is inserted at the current position and the position moves past it.
          // iCurrentView therefore counts the views up to and including the current one, which is
          // at iCurrentView - 1. Older forward entries stay in the list behind it.
          viewStack.Insert(iCurrentView++, curView);
        } else
        {
          lblDirectoryError.Visible = true;
          lblDirectoryError.Text = String.Format(
            ResourceHelper.GetString("msgDirectoryError"),
            treeDrives_Files.SelectedNode.Text);
        }
      } else
      {
        if (treeDrives_Files.SelectedNode == null) return;

        // A refresh rereads the subdirectories too, so created, renamed or deleted folders show up
        // in the tree.
        fileHandler.GetSubDirs(treeDrives_Files.SelectedNode, 
          false, strWildcards);

        fileHandler.AddFilesToView(treeDrives_Files.SelectedNode, 
          listDetails, ref lastSubDir, strWildcards, newFile);
      }

      // Label editing needs a real directory to rename in, so it is off at the root node.
      if (currentDir == null)
        listDetails.LabelEdit = false;
      else
        listDetails.LabelEdit = true;
        }
    /// <summary>
    /// Shows a file in the preview. Objects of the native format are added directly,
    /// all others are loaded by a matching loader.
    /// </summary>
    /// <param name="fileName">Filename of Object to show.</param>
    private void ShowPreview ( string fileName )
    {
      // Any running load is dropped first, so its completion is not shown over the new file.
      StopPreviewLoading();
      brivelinPreview.CurrentObject = null;
      onAfterSceneNodeSelect();
      this.Cursor = Cursors.AppStarting;

      // ".aco" files are added to the preview directly without looking up a loader, and they never
      // show progress bars.
      if (string.Compare(Path.GetExtension(fileName), ".aco", true) == 0)
      {
        brivelinPreview.ClearScene();
        brivelinPreview.CurrentObject = brivelinPreview.AddObject(fileName);
        brivelinPreview.ShowAll();
        onAfterSceneNodeSelect();
        sceneGraphTree.Filename = fileName;
        sceneGraphTree.VisuPreview = brivelinPreview;
        return;
      }

      brivelinPreview.ClearScene();
      LoaderType loaderType = BuildBrivelinPreview(fileName);
      // Lets the UI repaint and process pending messages before the progress controls are changed.
      // An asynchronous loader may already be ticking at this point.
      System.Windows.Forms.Application.DoEvents();

      // On error, objectLoaded runs with loadThread null, which clears the scene tree's file name
      // and hides the progress controls.
      if (loaderType == LoaderType.Error)
        objectLoaded();

      // Only an asynchronous load shows progress.
      if (loaderType == LoaderType.Asynchrone)
      {
        brivelinPreview.Visible = false;
        loadingProgressBar.Visible = true;
        loadingProgressBarOverall.Visible = true;
        btnCancelPreviewLoading.Visible = true;
      }

      // No loader for the extension, so no preview is shown.
      if (loaderType == LoaderType.None)
        brivelinPreview.Visible = false;

      // A synchronous load has finished here, so its object is shown at once.
      if (loaderType == LoaderType.NotAsynchrone)
      {
        brivelinPreview.ShowAll();
        onAfterSceneNodeSelect();
      }
    }
		/// <summary>
		/// Loads an Object for preview into the brivelinPreview. This is a multithreaded operation.
		/// </summary>
		/// <param name="fileName">Filename of Object to convert.</param>
		private LoaderType BuildBrivelinPreview ( string fileName )
		{
			// Locks on the preview control, shared with the save in onPreview_ButtonConvert_click.
			lock (brivelinPreview)
			{

				// Get Extension
				string extension = Path.GetExtension(fileName);

				// Prefer an asynchrone loader for the extension
				ISceneNodeLoader curLoader = null;
				// Two passes: the first takes an asynchronous loader for the extension, and the
				// second takes any loader in registry order.
				foreach (ILoader anyLoader in IOManager.IORegistry[CyFileType.Object].Loaders)
				{
					ISceneNodeLoader loaders = (ISceneNodeLoader) anyLoader;

					if (loaders.SupportedFileTypes.IncludesExtension(extension) && 
						loaders.AsynchronousSupport)
					{
						curLoader = loaders;
						break;
          }
        }

        // Load other Loader
        if (curLoader == null)
        {
          foreach (ILoader anyLoader in IOManager.IORegistry[CyFileType.Object].Loaders)
          {
            ISceneNodeLoader loaders = (ISceneNodeLoader) anyLoader;
            if (loaders.SupportedFileTypes.IncludesExtension(extension))
            {
              curLoader = loaders; break;
            }
          }
        }

        if (curLoader == null)
          return LoaderType.None;

        try
        {
          // Asynchrone, Loading in separate Thread
          if (curLoader.AsynchronousSupport)
          {
            AsyncIoData data = new AsyncIoData();
            data.FileName = fileName;
            // The loader instance itself is the worker. Its status ticks drive step, which finally
            // calls objectLoaded.
            loadThread = curLoader as AsyncIoBase;
            loadThread.eventStatusTick += new StatusTickHandler(step);
            // loadSink is set before Start, so the first tick in step finds the sink to read
            // progress from.
            loadSink = curLoader.AsyncLoad(data);

            loadSink.Start();
            return LoaderType.Asynchrone;
          }

          // normal loading in current thread
          brivelinPreview.Scene.AddObject(curLoader.Load(fileName));

          // The loaded object is taken to be the last one added to the scene.
          brivelinPreview.CurrentObject = 
            brivelinPreview.Scene.Objects[brivelinPreview.Scene.Objects.Count - 1];
          return LoaderType.NotAsynchrone;
        }
        catch
        {
          MessageBox.Show(ResourceHelper.GetString("strObjectInvalid"));
          return LoaderType.Error;
        }
      }
    }

    /// <summary>
    /// Stops loading process.
    /// </summary>
    private void StopPreviewLoading()
    {
      try
      {
        // The status handler is removed and the references are dropped, so the stopped load
        // reports no further progress or completion here.
        if (loadThread != null)
        {
          loadThread.eventStatusTick -= new StatusTickHandler(step);
          loadThread = null;
          loadSink = null;
        }
        GC.Collect();
    
        // While an asynchronous save is running, the scene tree keeps its preview. Otherwise it is
        // detached, and the save and convert actions return early until the next load.
        if (!savingObject && brivelinPreview != null)
        {
          sceneGraphTree.VisuPreview = null;
        }

        loadingProgressBar.Visible = false;
        loadingProgressBarOverall.Visible = false;
        btnCancelPreviewLoading.Visible = false;
        // Cancelling also ends the saving state, so the next completion is treated as a load.
        savingObject = false;
      } catch (Exception e)
      {
        Logging.Log(this, "StopPreviewLoading", e.Message, LoggingType.Error);
      }
    }

    /// <summary>
    /// Goes forward through the view stack.
    /// </summary>
    private void ForwardThroughViews ()
    {
      // Nothing lies ahead when the current position is already at the end of the history.
      if ( this.viewStack.Count <= this.iCurrentView ) return;

      FileView curView = ((FileView) this.viewStack[this.iCurrentView]);
      // Tree events are off so that selecting the stored node does not push a new view onto the
      // history.
      this.treeEventsEnabled = false;

      this.treeDrives_Files.SelectedNode = curView.CurrentNode;
      this.lastSubDir = curView.SubDirIndex;

      this.convertFile(false, string.Empty );
      this.listDetails.SelectedIndices.Clear();

      if ( curView.SelectedIndex >= 0 )
        this.listDetails.SelectedIndices.Add(curView.SelectedIndex);

      // The view at iCurrentView becomes the current one. Forward is disabled when it was the last
      // entry. Example: 3 views, position 2 becomes 3, and Forward is switched off.
      if (this.iCurrentView++ == this.viewStack.Count - 1)
        exploreToolBar.Buttons[(int)Action.Forward].Enabled = false;

      exploreToolBar.Buttons[(int)Action.Back].Enabled = true;
      this.treeEventsEnabled = true;
    }
		/// <summary>
		/// This actions occurs at the FilterDialog. The Settings is from the
		/// filter-settings window.
		/// </summary>
		private void filterSettings_Click ()
		{
			// Getting true drive states
			bool[] olddrive = (bool[]) drives.Clone();

			// instance FilterDialog
			FilterDialog fd = new FilterDialog();
			
			// Showing dialog
			DialogResult res = fd.ShowDialog();
			// if cancel is pressed, there won't be made any changes
			if (res == DialogResult.Cancel) return;

			// Getting values where a user is allowed to select a drive
			drives = fd.Drives;

			// Set Configuration settings for plugin, so the new values for local, 
      // remote und removable drives
			// come into action while showing a new "MyComputer" setting in the tree.
			Converter.Settings["Drives", "Local"] = drives[0];
			Converter.Settings["Drives", "Removable"] = drives[1];
			Converter.Settings["Drives", "Remote"] = drives[2];

			// Get the new Wildcards from the filterdlg
			strWildcards = fd.Wildcards;

			// check if a filter should be used or not
			if (!fd.FilterActive)
			{
				Converter.Settings["Filter", "Enabled"] = false;
				Converter.Settings.Configuration.PersistChanges();
			}
			// Writing filter settings into Configuration.
			else
			{
				Converter.Settings["Filter", "Enabled"] = true;
				Converter.Settings["Filter", "Name"] = fd.FilterName;
				Converter.Settings["Filter", "Wildcards"] = strWildcards;
				Converter.Settings.Configuration.PersistChanges();
			}

			// Check if a drive was newly added, enables refreshing of view
			bool add = false;
			bool rem = false;

			// Added drive types need a new drive search, while removed ones only need the tree
			// hidden. Both can happen in one change.
			for (int i = 0; i < olddrive.Length; i++) 
				if (!olddrive[i] && drives[i]) { add = true; break; }

			for (int i = 0; i < olddrive.Length; i++) 
				if (olddrive[i] && !drives[i]) { rem = true; break; }
			

			if (add) fileHandler.FindDrives(treeDrives_Files.Nodes[0], strWildcards, drives);

			if (rem) fileHandler.UpdateVisibleDrives(treeDrives_Files.Nodes[0], drives);

			convertFile(false, Path.GetFileName(curFile));
		}
		/// <summary>
		/// Goes backwards through the view stack.
		/// </summary>
		private void BackwardThroughViews ()
		{
			// At least two views are needed to go back, because the current view is at
			// iCurrentView - 1.
			if ( 1 >= this.iCurrentView ) return;

      // Example: with 3 views at position 3, the position becomes 2 and view index 1 is shown.
      // Back is disabled when the position reaches 1, since only the first view remains before it.
      if (--this.iCurrentView == 1)
        exploreToolBar.Buttons[(int)Action.Back].Enabled = false;
      exploreToolBar.Buttons[(int)Action.Forward].Enabled = true;

			FileView curView = (FileView) this.viewStack[this.iCurrentView - 1];
			treeEventsEnabled = false;

			this.treeDrives_Files.SelectedNode = curView.CurrentNode;
			this.lastSubDir = curView.SubDirIndex;

			this.convertFile (false, string.Empty );

			this.listDetails.SelectedIndices.Clear();

			if ( curView.SelectedIndex >= 0 )
				this.listDetails.SelectedIndices.Add(curView.SelectedIndex);
 
			treeEventsEnabled = true;
		}
		/// <summary>
		/// Used when new converting of a directory is asked.
		/// </summary>
		private void convertDir ( Object sender, EventArgs eventArgs )
		{
            LaunchConvertProgressWindow();
        }
    /// <summary>
    /// Creates a Filelist and passes it with the given information to the Progress Dialog.
    /// </summary>
    /// <returns></returns>
    private string[] createFileList()
    {
      string wildcards = Wildcards;

      // With the subdirectory option, all matching files below CurrentDir are collected. Otherwise
      // only the files directly in it are collected.
      if (callConvert.chkSubDir)
      {
        ArrayList files = new ArrayList();
        files = FileHandler.SubDirsAllFiles(files, wildcards, 
          CurrentDir);
        return (string[]) files.ToArray(typeof(string));
      }
      // CurrentDir always ends with a separator, and this removes it. Example: "C:\data\" becomes
      // "C:\data".
      return (string[]) FileHandler.GetTheFiles(wildcards, 
        CurrentDir.Remove
        (CurrentDir.Length - 1, 1)).ToArray(typeof(string));
    }
    /// <summary>
    /// Registers the closing handler at the parent form.
    /// </summary>
    private void FormChanged ( Object sender, EventArgs eventArgs )
    {
      Form theForm = this.Parent as Form;
      // The handler is added each time the parent changes to a form, so it can be registered more
      // than once.
      if (theForm != null) theForm.Closing += 
        new System.ComponentModel.CancelEventHandler(Closing);
    }
    /// <summary>
    /// Used for saving a modified file on closing of the program.
    /// </summary>
    private void Closing ( Object sender, 
      System.ComponentModel.CancelEventArgs eventArgs)
    {
      // if something is being editet, check and save changes
      if (sceneGraphTree.SceneNodePropertiesForm != null &&
        sceneGraphTree.SceneNodePropertiesForm.FileModified)
      {
        // User asking
        DialogResult result = MessageBox.Show(ResourceHelper.GetString("msgSaveObject"),
          ResourceHelper.GetString("strSaveObjectTitle"),
          MessageBoxButtons.YesNo, MessageBoxIcon.Question);

        // User said yes to save this modified file
        if (result == DialogResult.Yes)
          sceneGraphTree.SceneNodePropertiesForm.SaveObjectAsJson();

        // User said no to save this modified file
        if (result == DialogResult.No)
          sceneGraphTree.SceneNodePropertiesForm.FileModified = false;
      }
    }
    /// <summary>
    /// Handles texture transformation and sets all texture transforms to one
    /// texture transform
    /// </summary>
    private void selectorButton_T_Transformed(Object sender, EventArgs eventArgs)
    {
      // Node 0 holds the reference transform shown in the selector, and its values are copied to
      // all other selected nodes.
      for (int i = 1; i < selSceneNodes.Count; i++)
        selSceneNodes[0].TextureTransform.CopyValuesTo(selSceneNodes[i].TextureTransform);
      brivelinPreview.Refresh();
    }
    /// <summary>
    /// Selects the nodes again after the texture transform popup was closed.
    /// </summary>
    private void onTextureTransformClosed(Object sender, EventArgs eventArgs)
    {
      // Restores the selection that was hidden when the popup opened.
      foreach (ISceneNode node in selSceneNodes)
        node.Selected = true;
      
      brivelinPreview.Refresh();
    }
    /// <summary>
    /// Prevents displaying a bounding box while texture handling takes place.
    /// </summary>
    private void selectorButton_TexDown(Object sender, EventArgs eventArgs)
    {
      // Unselect all selected objects
      foreach (ISceneNode node in selSceneNodes)
        node.Selected = false;

      brivelinPreview.Refresh();
    }

    /// <summary>
    /// Creates a material file for every texture of a directory.
    /// </summary>
    private void menuItemConvTex2Mat(object sender, EventArgs eventArgs)
    {
      frmConvTexToMat convDialog = new frmConvTexToMat();
      convDialog.destinationPath = currentDir;
      convDialog.sourcePath = currentDir;

      // If dlg is quit by a user, stop convertion!
      if (convDialog.ShowDialog() != DialogResult.OK) return;

      // The chosen material acts as a template. Each texture is set as its base texture and it is
      // written once per file.
      Brivelin.CyVisu.Public.IMaterial mat = SceneManager.LoadMaterial(convDialog.matFileName);
      if (mat == null) return;

      // Load tex into material
      CyVisu.Public.ITextureLoader texLoader = (CyVisu.Public.ITextureLoader)
        CyUtil.IO.IOManager.IORegistry[CyUtil.IO.CyFileType.Image].Loaders.FindLoader("GDI+ Texture Loader");

      string theExtens = string.Empty;
      // The loop below runs once per file-type description. Each time it uses that
      // description's extensions, separated by ";" (for example "*.a;*.b"), and shows its own
      // progress dialog.
      foreach (IFileTypeDescription desc in ((ILoader)texLoader).SupportedFileTypes)
      {
        theExtens = string.Empty;
        // use all different extensions
        foreach (string extension in desc.Extensions)
        {
          if (theExtens != string.Empty) theExtens += ";";
          theExtens += "*" + extension;
        }

        ArrayList files = new System.Collections.ArrayList();
        if (convDialog.includeSubDir)
          FileHandler.SubDirsAllFiles(files, theExtens, convDialog.sourcePath);
        else
          files = FileHandler.GetTheFiles(theExtens, convDialog.sourcePath);

        CyProgressDialog pg = new CyProgressDialog();

        pg.OverallMaximum = files.Count;
        pg.ShowBothBars = false;
        pg.Show((System.Windows.Forms.IWin32Window)CyCore.Application.MDIParent);

        try
        {
          // Loop through every file and save to destination path
          foreach (string textureFile in files)
          {
            // Set source file path
            string imageFile = textureFile;

            // Takes a given complete imageFile path and determines the new 
            // destination path
            if (!convDialog.destinationPath.StartsWith(Path.GetDirectoryName(textureFile)))
            {
              // Removing sourcePath leaves a relative name only when the file lies below
              // sourcePath.
              imageFile = textureFile.Replace(convDialog.sourcePath, "");
              imageFile = Path.Combine(convDialog.destinationPath, imageFile);
            }

            // Create Filename
            string newFileName = Path.ChangeExtension(imageFile, ".mat");
            if (File.Exists(newFileName))
            {
              if (convDialog.fileHandling == FileHandling.Ask)
              {
                DialogResult res = MessageBox.Show(
                  ResourceHelper.GetString("msgOverWriteFile").Replace("%s", newFileName),
                  ResourceHelper.GetString("strOverWriteFileTitle"),
                  MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                // No skips this file, Cancel ends the whole conversion, and Yes overwrites it.
                if (res == DialogResult.No) continue;
                if (res == DialogResult.Cancel) break;
              }
              else
              {
                // Any setting other than Ask or Skip overwrites the existing file.
                if (convDialog.fileHandling == FileHandling.Skip) continue;
              }
            }

            mat.BaseTexture = SceneManager.LoadTexture(textureFile);
            mat.Name = Path.GetFileNameWithoutExtension(textureFile);

            string writepath = Path.GetDirectoryName(newFileName);
            // Subfolders of the source are recreated below the destination when needed.
            if (!Directory.Exists(Path.GetFullPath(writepath)))
              Directory.CreateDirectory(writepath);

            SceneManager.WriteMaterial(mat, newFileName);
            pg.OverallText = ResourceHelper.GetString("strConvertTexture") + 
              textureFile.Replace(convDialog.sourcePath, "");
            pg.OverallValue++;
          }
        }
        catch (Exception x) {  Logging.Log(this, x.StackTrace, LoggingType.Error); }
        finally { pg.Close(); }
      }
      SceneManager.DisposeMaterial(mat);
    }
    /// <summary>
    /// Shows the loaded object in the preview after the loading finished.
    /// </summary>
    private void objectLoaded()
    {
      try
      {
        if (loadThread != null)
        {
          // The handler is removed before the references are dropped so the finished loader raises
          // no further ticks here.
          loadThread.eventStatusTick -= new StatusTickHandler(step);

          // A save completion reuses this path; it only clears the saving state and does not touch
          // the scene.
          if (!savingObject)
          {
            ISceneNode scene = ((AsyncIoBase)loadSink.BaseThread).Data.Scene;
            if (scene != null)
            {
              brivelinPreview.Scene.AddObject(scene);
              brivelinPreview.CurrentObject =
                brivelinPreview.Scene.Objects[brivelinPreview.Scene.Objects.Count - 1];
              // The file name is assigned again after VisuPreview is set.
              sceneGraphTree.Filename = currentDir + curFile;
              sceneGraphTree.VisuPreview = brivelinPreview;
              sceneGraphTree.Filename = currentDir + curFile;
            }
            else
            {
              // A load that finished without a scene shows the error text and detaches the scene
              // tree from any file.
              lblLoadingResult.Visible = true;
              lblLoadingResult.Text = ResourceHelper.GetString("strErrorLoadingObject");
              sceneGraphTree.Filename = null;
              sceneGraphTree.SceneNodePropertiesForm = null;
            }
            onAfterSceneNodeSelect();
          }
          else
          {
            savingObject = false;
          }

          loadThread = null;
          loadSink = null;
          GC.Collect();
        }
        else
        {
          // No load was running, for example after a load error or a cancel.
          sceneGraphTree.Filename = null;
        }

        // Runs for both loads and saves, so the progress controls are always hidden at the end.
        brivelinPreview.ShowAll();
        brivelinPreview.Refresh();
        this.Cursor = Cursors.Default;

        loadingProgressBar.Visible = false;
        loadingProgressBarOverall.Visible = false;
        btnCancelPreviewLoading.Visible = false;
      }
      catch (Exception e)
      {
        Logging.Log(this, "ObjectLoaded", e.Message, LoggingType.Error);
      }
    }

    /// <summary>
    /// Selects all files in current directory and launches progress dialog with them
    /// </summary>
    private void LaunchConvertProgressWindow()
    {
      // CurrentDir is null when the root node is selected, where there is no directory to convert.
      if (CurrentDir == null)
      {
        MessageBox.Show(ResourceHelper.GetString("strPleaseChooseDir"),
          ResourceHelper.GetString("strCategoryName"),
          MessageBoxButtons.OK, MessageBoxIcon.Information);
        return;
      }

      // The directory is stored in the options before the dialog so the dialog shows it.
      callConvert.directory = currentDir;

      CyListDialog cv = new CyListDialog();
      ArrayList input = new ArrayList();
      input.Add(callConvert);
      input.Add(loadProperties);

      if (cv.ShowDialog(this, input) != DialogResult.OK) return;

      this.Cursor = Cursors.WaitCursor;
      // The control is disabled while the file list is built, since collecting subdirectories can
      // take a while.
      this.Enabled = false;

      string[] path = createFileList();

      this.Enabled = true;
      this.Cursor = Cursors.Default;

      // The progress dialog receives the same option objects the user just edited.
      ProgressDialog pg = new ProgressDialog(path, true, loadProperties, callConvert);
      pg.ShowDialog(this);
    }
    /// <summary>
    /// Shows the material of the last selected node and applies it to all selected nodes.
    /// </summary>
    private void onSceneNodeMaterial_click()
    {
      if (selSceneNodes.Count == 0) return;
      // The most recently selected node is the material source. The dialog edits that material in
      // place.
      MaterialHandler snm = new MaterialHandler(selSceneNodes[selSceneNodes.Count - 1].Material);
      CyListDialog sceneNodeMaterialDialog = 
        new CyListDialog(DialogCreateFlags.OKButton | DialogCreateFlags.CancelButton | DialogCreateFlags.HelpButton);

      if (sceneNodeMaterialDialog.ShowDialog(this, snm) == DialogResult.OK)
      {
        // The other nodes each get their own clone, so later edits do not affect them together.
        // The last node keeps the original.
        for (int i = 0; i < selSceneNodes.Count - 1; i++)
        {
          selSceneNodes[i].Material = 
            (IMaterial)((ICloneable)selSceneNodes[selSceneNodes.Count - 1].Material).Clone();
        }
        // Index 10 is SaveObject; a material change makes the object saveable.
        cyToolBarPreview.Buttons[10].Enabled = true;
      }
    }
    /// <summary>
    /// Applies a material or texture file dropped on an object of the preview.
    /// </summary>
    private void onObjectDrag(object sender, DragEventArgs eventArgs)
    {
      object data = eventArgs.Data.GetData(DataFormats.StringFormat);
      if (data == null) return;

      Vector3 hitPoint = default(Vector3);
      ISceneNode hitObject = null;
      ISceneNode hitNode = null;
      System.Drawing.Point position = brivelinPreview.PointToClient(Control.MousePosition);
      // The drop point is converted from screen coordinates to preview coordinates for picking. A
      // drop that misses every node is ignored.
      brivelinPreview.PickObject(position.X, position.Y, ref hitPoint, ref hitObject, ref hitNode);
      if (hitNode == null) return;

      string fileName = data as string;
      if (fileName == null || fileName == string.Empty) return;

      CyFileType fileType = IOManager.GetTypeOfFile(fileName);

      // Dropping on a selected node applies the file to the whole selection. Dropping elsewhere
      // applies it to the hit node only. Other file types are ignored.
      if (hitNode.Selected)
      {
        foreach (ISceneNode node in selSceneNodes)
        {
          if (fileType == CyFileType.Material)
            node.Material = SceneManager.LoadMaterial(fileName);
          if (fileType == CyFileType.Image)
            node.Material.BaseTexture = SceneManager.LoadTexture(fileName);
        }
      }
      else
      {
        if (fileType == CyFileType.Material)
          hitNode.Material = SceneManager.LoadMaterial(fileName);
        if (fileType == CyFileType.Image)
          hitNode.Material.BaseTexture = SceneManager.LoadTexture(fileName);
      }

      brivelinPreview.Redraw();
    }
    /// <summary>
    /// Handles the Adding of a Lightsource as a child of the object, because there
    /// is no sceneNode for light in object allowed.
    /// </summary>
    private void OnAddLightClicked(object sender, EventArgs eventArgs)
    {
      if (brivelinPreview.CurrentObject == null) return;

      ILightNode newLight;
      // The Index of the menu item must follow the item order in mnuLightSources: ambient,
      // directional, point, spot.
      switch (((MenuItem) sender).Index)
      {
        case 0:
          newLight = SceneManager.CreateAmbientLight(); break;
        case 1:
          newLight = SceneManager.CreateDirectionalLight(); break;
        case 2:
          newLight = SceneManager.CreatePositionalLight(); break;
        case 3:
          newLight = SceneManager.CreateSpotLight(); break;
        default:
          return;
      }

      newLight.Enabled = true;
      newLight.Name = ResourceHelper.GetString("strDefaultLightName");

			// Create Properties for the new Lightsource.

      LightSourceProperties lsp = new LightSourceProperties();
      lsp.CopyValuesFrom(newLight);
			// Get an instanz of the loaded preview.
			lsp.ExternalPreviewNode = brivelinPreview.CurrentObject.Clone(false, false);
			lsp.PreviewNode = lsp.ExternalPreviewNode;

			// Create Dummy Lightsource in Preview
      ILightNode newPreviewLight = (ILightNode) newLight.Clone(false, false);

      newPreviewLight.Parent = lsp.PreviewNode;
    
      SceneNodeList objLights = new SceneNodeList();
      lsp.ExternalPreviewNode.ExtractLights(objLights);

      // This locates the preview light among the lights extracted from the clone so the dialog can
      // address it.
      lsp.PreviewIndex = objLights.IndexOf(newPreviewLight);

      CyListDialog Dialog = new CyListDialog(
        DialogCreateFlags.OKButton | DialogCreateFlags.HelpButton);

      if (Dialog.ShowDialog(this, lsp) == DialogResult.OK)
      {
        // Add all Properties to light source definition
        lsp.CopyValuesTo(newLight);     

        newLight.Parent = brivelinPreview.CurrentObject;

        // Removing and re-adding the object makes the scene pick up the newly attached light.
        brivelinPreview.Scene.RemoveObject(brivelinPreview.CurrentObject);
        brivelinPreview.Scene.AddObject(brivelinPreview.CurrentObject);

        brivelinPreview.Redraw();

        sceneGraphTree.BuildSceneTree();

      }
      else
      {
        // On cancel the light was never attached and is released here.
        SceneManager.DisposeSceneNode(newLight);
      }
    }
    /// <summary>
    /// The selection is copied so later changes to the caller's list do not alter selSceneNodes.
    /// </summary>
    private void onAfterSceneNodeSelect(ISceneNodeList selSceneNode)
    {
      ISceneNodeList selItems = new SceneNodeList();
      foreach(ISceneNode node in selSceneNode)
        selItems.Add(node);

      selSceneNodes = selItems;

      onAfterSceneNodeSelect();
    }
    /// <summary>
    /// Updates the preview and the preview buttons for the current selection.
    /// </summary>
    private void onAfterSceneNodeSelect()
    {
      // disables any action if no object is shown
      if (brivelinPreview.CurrentObject == null)
      {
        // Without a current object, the whole button panel is disabled and the preview hidden.
        panelButtons.Enabled = false;
        brivelinPreview.Visible = false;
        return;
      }

      bool hasSelection = selSceneNodes.Count > 0;

      panelButtons.Enabled = true;
      brivelinPreview.Visible = true;

      // sets the texture transformation of the first item in list as reference
      textureTransformSelector.TextureTransform = hasSelection ? selSceneNodes[0].TextureTransform : null;
      textureTransformSelector.Enabled = hasSelection;

      // Indices follow PreviewButton. Material (13), revert faces (18), normals (19) and texture
      // coordinates (20) need a selection. Transform (21) and the welding buttons (22, 23) work on
      // the whole current object.
      cyToolBarPreview.Buttons[13].Enabled = hasSelection;
      cyToolBarPreview.Buttons[18].Enabled = hasSelection;
      cyToolBarPreview.Buttons[19].Enabled = hasSelection;
      cyToolBarPreview.Buttons[20].Enabled = hasSelection;
      cyToolBarPreview.Buttons[21].Enabled = true;
      cyToolBarPreview.Buttons[22].Enabled = true;
      cyToolBarPreview.Buttons[23].Enabled = true;
      // Index 10 is SaveObject. It is enabled only while the edited file has unsaved changes.
      cyToolBarPreview.Buttons[10].Pushed = false;
        
      if (sceneGraphTree.SceneNodePropertiesForm != null)
        cyToolBarPreview.Buttons[10].Enabled = 
          sceneGraphTree.SceneNodePropertiesForm.FileModified;
    }

    /// <summary>
    /// Updates the preview controls after the edited object was handled.
    /// </summary>
    private void ResetPreview()
    {
      onAfterSceneNodeSelect();
    }

    /// <summary>
    /// Revert Faces.
    /// </summary>
    private void onSceneNodeRevertFaces_click()
    {
      foreach (ISceneNode node in selSceneNodes)
        node.RevertFaces();
      
      brivelinPreview.InvalidateCaches();
      // Geometry edits mark the file modified, which prompts to save on a change of selection or
      // on closing.
      this.sceneGraphTree.SceneNodePropertiesForm.FileModified = true;
    }

    /// <summary>
    /// Recalc normals.
    /// </summary>
    private void onSceneNodeRecalcNormals_click()
    {
      foreach (ISceneNode node in selSceneNodes)
        node.RecalcNormals();

      brivelinPreview.InvalidateCaches();
      this.sceneGraphTree.SceneNodePropertiesForm.FileModified = true;
    }

    /// <summary>
    /// Apply Transform.
    /// </summary>
    private void onApplyTransform()
    {
      if (brivelinPreview.CurrentObject != null)
      {
        brivelinPreview.CurrentObject.ApplyTransformToGeometry();

        this.sceneGraphTree.SceneNodePropertiesForm.FileModified = true;

        sceneGraphTree.BuildSceneTree();
        brivelinPreview.InvalidateCaches();
      }
    }

    /// <summary>
    /// Combine Materials.
    /// </summary>
    private void onWeldMaterials()
    {
      if (brivelinPreview.CurrentObject != null)
      {
        brivelinPreview.CurrentObject.WeldMaterials();

        this.sceneGraphTree.SceneNodePropertiesForm.FileModified = true;

        sceneGraphTree.BuildSceneTree();
        brivelinPreview.InvalidateCaches();
      }
    }
    /// <summary>
    /// Welding geometry.
    /// </summary>
    private void onWeldGeometry()
    {
      if (brivelinPreview.CurrentObject != null)
      {
        brivelinPreview.CurrentObject.WeldGeometry();

        this.sceneGraphTree.SceneNodePropertiesForm.FileModified = true;

        sceneGraphTree.BuildSceneTree();
        brivelinPreview.InvalidateCaches();
      }
    }
    /// <summary>
    /// Recalculates planar texture coordinates.
    /// </summary>
    private void menuItem30_Click(object sender, EventArgs e)
    {
      foreach (ISceneNode sceneNode in selSceneNodes)
      {
        sceneNode.RecalcTexcoords(TextureMode.Planar);
      }
      brivelinPreview.InvalidateCaches();
    }

    /// <summary>
    /// Recalculates cylindrical texture coordinates.
    /// </summary>
    private void menuItem29_Click(object sender, EventArgs e)
    {
      foreach (ISceneNode sceneNode in selSceneNodes)
      {
        sceneNode.RecalcTexcoords(TextureMode.Cylindrical);
      }
      brivelinPreview.InvalidateCaches();
    }

    /// <summary>
    /// Recalculates spherical texture coordinates.
    /// </summary>
    private void menuItem31_Click(object sender, EventArgs e)
    {
      foreach (ISceneNode sceneNode in selSceneNodes)
      {
        sceneNode.RecalcTexcoords(TextureMode.Spherical);
      }
      brivelinPreview.InvalidateCaches();
    }

    private void onProgress_Moved(object sender, EventArgs e)
    {
      StopPreviewLoading();
    }

    private void contextMenuTreeViewRename_Click(object sender, EventArgs e)
    {
			// Renaming uses the tree's label editing, which ends in renameDirectory.
			if (treeDrives_Files.LabelEdit)
        treeDrives_Files.SelectedNode.BeginEdit();
    }

    private void renameDirectory ( Object sender, NodeLabelEditEventArgs eventArgs )
    {
      string nodename = eventArgs.Node.Text;
      string newName = eventArgs.Label;

      if ( newName == null ) 
      {
        eventArgs.CancelEdit = true;
        return;
      }

      // Ensure valid rename NOW and update File and ListDetails
      try
      {
				// Builds the new path by replacing the last occurrence of the old name in
				// currentDir. Example: "C:\data\old\" with "old" renamed to "new" gives
				// "C:\data\new". If the name is not found, LastIndexOf returns -1, Substring
				// throws, and the edit is rejected.
				newName = currentDir.Substring(0,currentDir.LastIndexOf(nodename)) + newName;
      }
      catch
      {
        eventArgs.CancelEdit = true;
        return;
      }

      // The new path comes first and the old path second, the same order as in
      // listDetails_AfterLabelEdit.
      if (!fileHandler.RenameFile(newName, currentDir))
        eventArgs.CancelEdit = true;

			convertFile(false, newName);
    }
		/// <summary>
		/// Called from Context Menu in File Explorer.
		/// </summary>
		private void menuItemDelete2(Object sender, EventArgs e)
		{
      string[] delFiles = new string[listDetails.SelectedItems.Count];
      for(int i = 0; i < listDetails.SelectedItems.Count; i ++)
        delFiles[i] = (string)(currentDir + listDetails.SelectedItems[i].Text);

      fileHandler.DeleteFiles(delFiles, true);
      convertFile(false, string.Empty);
		}
		/// <summary>
		/// Called from Context Menu in File Explorer.
		/// </summary>
		private void menuItemRename2(Object sender, EventArgs e)
		{
      if (listDetails.SelectedItems.Count == 0) return;
      if (listDetails.LabelEdit)
        listDetails.SelectedItems[0].BeginEdit();
    }
    /// <summary>
    /// Called from Context menu "Delete Directory".
    /// </summary>
    private void DeleteDirectory(Object sender, EventArgs e)
    {
      string[] delFiles = new string[1];

      // The node text is appended to CurrentDir only when CurrentDir does not already contain it.
      // Otherwise the full path of the selected node is passed.
      if (CurrentDir.IndexOf(treeDrives_Files.SelectedNode.Text) == -1)
        delFiles[0] = CurrentDir + treeDrives_Files.SelectedNode.Text;
      else
        delFiles[0] = FileHandler.LogPath(treeDrives_Files.SelectedNode.FullPath);

      fileHandler.DeleteFiles(delFiles, true);
      convertFile(false, string.Empty);
    }
		/// <summary>
		/// Called from Context Menu in File Explorer.
		/// </summary>
		private void menuItem_SaveObject_click(Object sender, EventArgs e)
		{
      onPreview_ButtonConvert_click();
		}
		/// <summary>
		/// Called from Context Menu in File Explorer.
		/// </summary>
		private void menuItem_SaveObjectAs_click(Object sender, EventArgs e)
		{
      select_SaveFile();
		}
		/// <summary>
		/// Getting current File, select save path.
		/// </summary>
		private void select_SaveFile ()
		{
			if (sceneGraphTree.VisuPreview == null) return;

			CySaveFileDialog saveDialog = new CySaveFileDialog(CyFileType.Object,
				IOManager.IORegistry[CyFileType.Object].Writers);

			// Falls back to the directory being browsed when the last save folder is unset or no
			// longer exists.
			if (SaveObjectPath == string.Empty || !Directory.Exists(SaveObjectPath))
				SaveObjectPath = CurrentDir;

			saveDialog.InitialFolder = new FileSystemFolder(SaveObjectPath);

			if (saveDialog.ShowDialog(this.ParentForm) == DialogResult.OK)
			{
				// Get File description
				sceneGraphTree.SceneNodePropertiesForm.FileName = saveDialog.ChosenFile;
				string extension = Path.GetExtension(saveDialog.ChosenFile);

        SaveObjectPath = Path.GetDirectoryName(saveDialog.ChosenFile);
        // The folder is remembered for the next "save as" and is read back in the constructor.
        Converter.Settings["LastPathes", "SaveAs"] = SaveObjectPath;
        
				// Prefer an asynchrone writer for the extension
				ISceneNodeWriter curWriter = null;
				// The first asynchronous writer for the extension wins. Without one, the last
				// matching synchronous writer is used.
				foreach (IWriter anyWriter in IOManager.IORegistry[CyFileType.Object].Writers)
				{
					ISceneNodeWriter writers = (ISceneNodeWriter) anyWriter;

					if (writers.SupportedFileTypes.IncludesExtension(extension))
					{
						if (!writers.AsynchronousSupport) curWriter = writers;
						else { curWriter = writers; break; }
					}
				}

        if (curWriter == null)
          return;

        // Native ".cyg" files and synchronous writers are written in this thread. With a current
        // object this becomes the native save next to the source, which ignores the chosen name.
        if (!curWriter.AsynchronousSupport || extension == ".cyg")
        {
          if (brivelinPreview.CurrentObject == null)
          {
            // FileModified stays true when the write fails.
            sceneGraphTree.SceneNodePropertiesForm.FileModified = !brivelinPreview.Scene.SaveAsObject(saveDialog.ChosenFile);
            sceneGraphTree.SceneNodePropertiesForm.RefreshProperties();
          }
          else
          {
            onPreview_ButtonConvert_click();
            return;
          }
        } else
        {          
          AsyncIoData saveData = new AsyncIoData();
          saveData.FileName = saveDialog.ChosenFile;
          // All scene objects are collected under one group, because the writer receives a single
          // scene node.
          saveData.Scene = (ISceneNode) brivelinPreview.CreateGroup();
          for ( int i = 0; i < brivelinPreview.Scene.Objects.Count; i++)
            saveData.Scene.AddChild(brivelinPreview.Scene.Objects[i]);
          
          // Completion of the writer runs objectLoaded through step, which hides the progress.
          loadThread = curWriter as AsyncIoBase;
          loadThread.eventStatusTick += new StatusTickHandler(step);
          // Create Sink for the writer, then start it
          saveSink = curWriter.AsyncWrite(saveData);
          saveSink.Start();
          // Marks the next completion as a save, so objectLoaded does not add a scene for it.
          savingObject = true;

          // Show progress since writing needs time
          loadingProgressBar.Visible = true;
          loadingProgressBarOverall.Visible = true;
          btnCancelPreviewLoading.Visible = true;
        }

        // Refreshes the list and selects the new file's name. An asynchronous save may still be
        // writing it at this point.
        convertFile(false, Path.GetFileName(saveDialog.ChosenFile));
      }
		}

    #endregion Events
  }
}
