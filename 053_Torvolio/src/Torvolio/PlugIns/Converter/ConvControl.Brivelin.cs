/*
 * Declares the converter control's fields, enums, constructor, disposal, designer layout and
 * properties, plus the status callback of its background load. The constructor builds the folder
 * tree from three fixed catalog roots and a drive root. It reads the drive flags, filter wildcards
 * and last save folder from Converter.Settings, and leaves the preview buttons disabled until an
 * object is shown. The load thread reports through ioThread_eventStatusTick, which hands a
 * finished load to ObjectLoaded on the UI thread. The private fields hold the navigation history,
 * the selected directory and the running load, and the event handlers of the other part of the
 * class share them.
 */
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Dialogs;
using TorvolioObjectScaling;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Converter
{
	/// <summary>
	/// Control for converting asynchron graphic/textur-files in a user special controled file-list and preview-window.
	/// </summary>
	public partial class ConvControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TreeView treeFiles;
		private System.Windows.Forms.Splitter splitter3;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.ListView listFiles;
		private System.Windows.Forms.ToolStripButton tb_BtnRefresh;
		private System.Windows.Forms.ToolStripButton tb_btnback;
		private System.Windows.Forms.ToolStripButton tb_btnForward;
		private System.Windows.Forms.ToolStripButton tb_btnDetails;
		private System.Windows.Forms.ImageList btnImages;
		private System.Windows.Forms.ToolStripButton tb_btnList;
		private System.Windows.Forms.ToolStripButton tb_btnLarge;
		private System.Windows.Forms.ToolStripButton tb_btnFilter;
		private System.Windows.Forms.ColumnHeader columnHeaderFile;
		private System.Windows.Forms.ColumnHeader columnHeaderSize;
		private System.Windows.Forms.ColumnHeader columnHeaderAttr;
        private ColumnHeader columnHeadertime;
        private System.Windows.Forms.ToolStripButton tb_btnCatalog;
		private System.Windows.Forms.ToolStripButton btnAppearenceGouroudTextured;
		private System.Windows.Forms.ToolStripButton btnAppearenceFlatTextured;
		private System.Windows.Forms.ToolStripButton btnAppearenceFlatShaded;
		private System.Windows.Forms.ToolStripButton btnAppearenceWire;
		private System.Windows.Forms.ToolStripButton btnAppearenceHiddenWire;
		private System.Windows.Forms.ToolStrip tbAppearenceStyle;
		private System.Windows.Forms.ToolStripSeparator btnSperator5;
		private System.Windows.Forms.ToolStripButton btnShowVertexNormals;
		private System.Windows.Forms.ToolStripButton btnShowFaceNormals;
		private System.Windows.Forms.ToolStripSeparator btnSeperator4;
		private System.Windows.Forms.ToolStripDropDownButton btnLightSource;
		private System.Windows.Forms.ToolStripButton btnInvertSurface;
		private System.Windows.Forms.ToolStripButton btnRecalcNormals;
		private System.Windows.Forms.ToolStripSeparator btnSeperator3;
		private System.Windows.Forms.ToolStripSeparator tbSeperator;
		private System.Windows.Forms.ToolStripSeparator tbSeperator2;
		private System.Windows.Forms.ContextMenu mnuTreeViewContext;
		private System.Windows.Forms.MenuItem mnuContextTreeConvertObj;
		private System.Windows.Forms.MenuItem mnuContextConvertTexToMat;
		private System.Windows.Forms.MenuItem menuContextTreeConvertTexToObj;
		private System.Windows.Forms.MenuItem mnuContextTreeViewDelete;
		private System.Windows.Forms.MenuItem mnuContextTreeViewRename;
		private System.Windows.Forms.ContextMenu mnuFliesViewContext;
		private System.Windows.Forms.ToolStrip tbExplorer;
		private System.Windows.Forms.ToolStripButton btnChangeMaterial;
		private System.Windows.Forms.Panel panelTreeAndProp;
		private System.Windows.Forms.Panel panelExplorer;
		private System.Windows.Forms.ImageList treeFileImages;
		private System.Windows.Forms.MenuItem mnuContextFileViewConvertDir;
		private System.Windows.Forms.ContextMenu mnuSubControlOpenFile;
		private System.Windows.Forms.ToolStripMenuItem menuItemAmbientLight;
		private System.Windows.Forms.ToolStripMenuItem menuItemDirectionalLight;
		private System.Windows.Forms.ToolStripMenuItem menuItemPointLight;
		private System.Windows.Forms.ToolStripMenuItem menuItemSpotLight;
		private System.Windows.Forms.ToolStripButton btnSaveObject;
		private System.Windows.Forms.ToolStripButton btnCombineObjects;
		private System.Windows.Forms.ToolStripButton tbConvertFile;
        /// <summary>
        /// Shown over the file list when a folder can't be listed, and centred on the list each
        /// time its text changes.
        /// </summary>
        private Label lblDirectoryError;
        private Panel panelPreview;
        private Panel PanelInnerPreview;
        private Label lblLoadingResult;
        private Panel panelButtons;
        private Panel panelSelectors;
        private Panel convControlFillPanel;
        private MenuItem mnuFileViewContextConvTexToMat;
        private ToolStripButton tbConvertFileAndSaveUnder;
        private MenuItem menuItem3;
        private MenuItem mnuContextFileViewConvertObject;
        private MenuItem mnuContextFileViewSaveAs;
        private MenuItem mnuContextFileViewDelete;
        private MenuItem mnuContextFileViewRename;
        private Splitter splitter1;
        private System.ComponentModel.IContainer components;

		#region Private Fields

		/// <summary>File handling class tool for controling file-system, file-filter and file-content</summary>
		private FileHandler fileHandler = null;

		/// <summary>History of the treenode path</summary>
		private int subDirIndex = -1;

		/// <summary>Represents what ob- and img-files will be drawn in the listview</summary>
		private string wildcards = "*.*";
		/// <summary>
		/// Text of the list item last selected; after btnConvertObject_Click saves, it holds the
		/// full path of the written file. Refresh passes Path.GetFileName of it so the same entry
		/// is selected again.
		/// </summary>
		private string strPathSelected = string.Empty;

		/// <summary>Thread of the drawing execution</summary>
		private Torvolio.PrilaZo.Threading.ThreadBase ioThread = null;

		/// <summary>IContinueFromCurrentStatusIoSink instance to start, stop, abort or pause the thread</summary>
		private Torvolio.PrilaZo.Threading.ThreadSink asyncSink = null;

		/// <summary>Position in the back buffering list</summary>
		private int bufferingIndex = 0;

		/// <summary>A loaded object will be shown in the preview</summary>
		private bool readObjectFile = true;

		/// <summary>Suppresses the preview update while the list selection is cleared</summary>
		private bool previewSelectionIsCleared = false;

		/// <summary>A handling element to don't show the file structure during reading directories </summary>
		private bool addNodesmode = true;

        /// <summary>
        /// Last non-null directory taken from the tree selection, ending with a separator.
        /// listFiles_SelectedIndexChanged joins list item names to it, e.g. "D:\Models\" and
        /// "car.3ds".
        /// </summary>
        private string currentDir = string.Empty;

        /// <summary>Location to save the file changes</summary>
        private string lastSaveFileAsPath = "";

        /// <summary>saves the root-directory</summary>
        private string strRootNode;

		/// <summary>Saves that the treeview shows more than half of the space/class splitter</summary>
		private bool treeAboveHalfHeight;
		/// <summary>saves the last visible height of the treeview</summary>
		private int oldTreeHeight;
        //BACK BUFFERING - Vector on ColumnHeaders (saves every opened Folder with the infos files and index of subdir and
		//selected file), index on actual position, boolean if the back-buffering was used
		ArrayList buffering = new ArrayList();
        //bitmask of the drives to visualize
        bool[] bDrives;

		/// <summary>
		/// Directory the file actions work on. It is set from the tree node, or to a listed folder
		/// with a trailing separator when a folder item is selected. It is null while the computer
		/// root node is selected, which turns off renaming and directory conversion.
		/// </summary>
		string currentDirectory;

        /// <summary>
        /// Bound to the preview once an object loads; its Editor holds the unsaved-changes flag
        /// (IsDirty) and writes the object with ApplyAndSave.
        /// </summary>
        private SceneGraphTree sceneGraphTree;

        private Torvolio.Preview.TorvolioPreview torvolioPreview;
        private MenuExtender mnuOpenFile;
        /// <summary>
        /// Scene nodes picked in the preview or the scene tree; edit buttons, drag-drop and the
        /// texture selector act on them, and the first entry feeds textureTransformSelector.
        /// </summary>
        private Torvolio.CyVisu.Collections.ISceneNodeList selectedSceneNodes;
		/// <summary>
		/// Cloned node tree built by CreateSaveObject for an asynchronous write and disposed by
		/// ReleaseSaveObject.
		/// </summary>
		private Torvolio.CyVisu.Public.ISceneNode currentSaveObject;

		private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
		private ToolStripButton btnCombineMaterials;
        private ToolStripButton btnApplyTransform;
        private ToolStripButton btnRotateLeft;
        private ToolStripButton btnRotateRight;
        private MenuItem menuContextTexToObj;
        private Label lblWaitLoading;
        private ToolStripMenuItem mnuItem_TexPlanar;
        private ToolStripMenuItem mnuItem_TexCylinder;
        private ToolStripMenuItem mnuItem_TexSphere;
        private Label lblWaitWriting;
        private ToolStripDropDownButton btnRecalcTexcoords;
        private ToolStripButton btnLoadDefaults;
        /// <summary>
        /// Result of AsyncLoadAndShowObj: None when no registered loader takes the extension, Error
        /// when loading threw; LoadPreviewObject shows the object at once only for NotAsynchrone.
        /// </summary>
        private enum LoaderType
		{
			None = 0,
			Asynchrone = 1,
			NotAsynchrone = 2,
			Error = 3
		}

		/// <summary>
		/// Each value is the position of its item in tbAppearenceStyle, because
		/// tbConvert_ButtonClick casts the clicked index to this type. Positions 8, 12, 14 and 16
		/// are separators and have no value, so moving a tool strip item changes which action runs.
		/// </summary>
		private enum PreviewButton
		{
			GouroudTextured = 0,
			FlatTextured = 1,
			FlatShaded = 2,
			DisplayModeWire = 3,
			DisplayModeHiddenWire = 4,
			Seperator1 = 5,
			ShowVertexNormals = 6,
			ShowFaceNormals = 7,
			ConvertFile = 9,
            SaveObject = 10,
            SaveObjectAs = 11,
			ChangeMaterial = 13,
            LoadDefaults = 15,
			AddLightSource = 17,
			RevertFaces = 18,
			RecalcNormals = 19,
            RecalcTexcoords = 20,
			ApplyTransform = 21,
			CombineMaterials = 22,
			CombineObjects = 23,
			RotateLeft = 24,
			RotateRight = 25,
		}
		
		/// <summary>
		/// Values follow the order of the tbExplorer items, which toolbarFiles_ButtonClick matches
		/// as raw indexes 0 to 7.
		/// </summary>
		private enum Action
		{
			Refresh,
			Back,
			Forward,
			Details,
			List,
			LargeIcon,
			Filter,
			Catalog
		}

        /// <summary>
        /// Settings of the directory conversion
        /// </summary>
		private ConverterDialogData converterData = new ConverterDialogData();
		/// <summary>
		/// Conversion defaults edited by the Load Defaults button and handed to the directory
		/// conversion dialog and to ProgressDialog.
		/// </summary>
		private readonly ConverterSettings converterSettings = new ConverterSettings(true);
		private ArrayList Datasets = new ArrayList();
		#endregion

		#region Contructor

		/// <summary>
		/// Konstruktor for setting up the InitializeComponent and the shell tree view
		/// </summary>
		/// <param name="parent">Owning converter plug-in</param>
		public ConvControl(Converter parent)
		{
			InitializeComponent();

			selectedSceneNodes = new Torvolio.CyVisu.Collections.SceneNodeList();
			fileHandler = new FileHandler();

			// Sets up the roottree nodes for the preview-window
			AddRootNode(ResourceHelper.GetString("strDesktop"), RootNodes.Desktop,
				Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), ShellIcons.DefaultShellIcons.Desktop);

			// Sets up datapath
			AddRootNode( ResourceHelper.GetString("strObjectPath"), RootNodes.ObjectCatalog,
				Torvolio.PrilaZo.IO.IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.Scene].DefaultPaths.GetDefaultPath(),
				ShellIcons.DefaultShellIcons.ObjectPath);

			// Sets up userdata
			AddRootNode(ResourceHelper.GetString("strUserObjectPath"), RootNodes.UserObjects,
                Torvolio.PrilaZo.IO.IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.Scene].DefaultPaths.UserPath,
                ShellIcons.DefaultShellIcons.ObjectUserPath);

			//Roottrees are finished

			strRootNode = ResourceHelper.GetString("strRootNode");

            // Retrieve bitmask of the drives that should be displayed.
            bDrives = 
                new bool[] {
                    (bool)Converter.Settings["Drives", "Local", true],
                    (bool)Converter.Settings["Drives", "Removable", true],
                    (bool)Converter.Settings["Drives", "Remote", true]
                };

			// Sets up the root treenode and there subtrees:
			TreeNode rootNode = treeFiles.Nodes.Add(strRootNode);
			// Added after the three catalog roots, this drive root sits at index 3 of
			// treeFiles.Nodes, the index toolbarFiles_ButtonClick and btnFilter_Click address
			// directly. It has no Tag, so treeFiles_AfterSelect maps it to a null
			// currentDirectory.
			rootNode.ImageIndex = 10;
			// Both indexes use image 10 of treeFileImages so the icon stays the same while the
			// node is selected.
			rootNode.SelectedImageIndex = rootNode.ImageIndex = 10;

			// The folder tree gets two thirds of the panel height, e.g. a 600 pixel panel gives
			// 400.
			this.treeFiles.Height = (int)(panelTreeAndProp.Height / 3d * 2d);

            // Stored wildcards are used only when the stored filter is enabled; otherwise every
            // file (*.*) is listed.
            if( (bool)Converter.Settings["Filter", "Enabled", false] ) { // if Filter exists in the configurator
                wildcards = (string)Converter.Settings["Filter", "Wildcards", "*.*"]; // Set the Wildcars
            }
			// Filling the drive root needs wildcards and bDrives, so it runs after both are read;
			// bDrives selects local, removable and remote drives in that order.
			fileHandler.FindDrives(rootNode, wildcards, bDrives);
            // Any failure while reading the stored path is ignored and lastSaveFileAsPath stays
            // empty, which ConvertAndSaveObject replaces with CurrentDir.
            try {
                // Get last path of SaveFileAsObject
                lastSaveFileAsPath = (string)Converter.Settings["LastPathes", "SaveAs", ""];
            } catch{};
            //The settings are added to the datasets
            Datasets.Add(converterData);
			Datasets.Add(converterSettings);

			// Disables the preview-buttons as nothing is there
			panelButtons.Enabled = false;
		}

		#endregion


		#region CleanUp

		/// <summary>
		/// Stops any running preview loading and frees the components
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Stopping first detaches the status handler from the load thread, so a tick arriving
			// after disposal no longer reaches ObjectLoaded.
			ConvertControl_Stop();
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion
        #region Component Designer generated code

        /// <summary>
        /// set up the GUI of the plugin
        /// </summary>
        private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConvControl));
            this.treeFiles = new System.Windows.Forms.TreeView();
            this.mnuTreeViewContext = new System.Windows.Forms.ContextMenu();
            this.mnuContextTreeConvertObj = new System.Windows.Forms.MenuItem();
            this.mnuContextConvertTexToMat = new System.Windows.Forms.MenuItem();
            this.menuContextTreeConvertTexToObj = new System.Windows.Forms.MenuItem();
            this.mnuContextTreeViewDelete = new System.Windows.Forms.MenuItem();
            this.mnuContextTreeViewRename = new System.Windows.Forms.MenuItem();
            this.treeFileImages = new System.Windows.Forms.ImageList(this.components);
            this.panelTreeAndProp = new System.Windows.Forms.Panel();
            this.sceneGraphTree = new SceneGraphTree();
            this.splitter3 = new System.Windows.Forms.Splitter();
            this.panelExplorer = new System.Windows.Forms.Panel();
            this.tbExplorer = new System.Windows.Forms.ToolStrip();
            this.btnImages = new System.Windows.Forms.ImageList(this.components);
            this.tb_BtnRefresh = new System.Windows.Forms.ToolStripButton();
            this.tb_btnback = new System.Windows.Forms.ToolStripButton();
            this.tb_btnForward = new System.Windows.Forms.ToolStripButton();
            this.tb_btnDetails = new System.Windows.Forms.ToolStripButton();
            this.tb_btnList = new System.Windows.Forms.ToolStripButton();
            this.tb_btnLarge = new System.Windows.Forms.ToolStripButton();
            this.tb_btnFilter = new System.Windows.Forms.ToolStripButton();
            this.tb_btnCatalog = new System.Windows.Forms.ToolStripButton();
            this.convControlFillPanel = new System.Windows.Forms.Panel();
            this.lblDirectoryError = new System.Windows.Forms.Label();
            this.panelPreview = new System.Windows.Forms.Panel();
            this.PanelInnerPreview = new System.Windows.Forms.Panel();
            this.lblWaitLoading = new System.Windows.Forms.Label();
            this.lblLoadingResult = new System.Windows.Forms.Label();
            this.lblWaitWriting = new System.Windows.Forms.Label();
            this.torvolioPreview = new Torvolio.Preview.TorvolioPreview();
            this.panelButtons = new System.Windows.Forms.Panel();
            this.panelSelectors = new System.Windows.Forms.Panel();
            this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
            this.tbAppearenceStyle = new System.Windows.Forms.ToolStrip();
            this.btnAppearenceGouroudTextured = new System.Windows.Forms.ToolStripButton();
            this.btnAppearenceFlatTextured = new System.Windows.Forms.ToolStripButton();
            this.btnAppearenceFlatShaded = new System.Windows.Forms.ToolStripButton();
            this.btnAppearenceWire = new System.Windows.Forms.ToolStripButton();
            this.btnAppearenceHiddenWire = new System.Windows.Forms.ToolStripButton();
            this.tbSeperator = new System.Windows.Forms.ToolStripSeparator();
            this.btnShowVertexNormals = new System.Windows.Forms.ToolStripButton();
            this.btnShowFaceNormals = new System.Windows.Forms.ToolStripButton();
            this.btnSperator5 = new System.Windows.Forms.ToolStripSeparator();
            this.tbConvertFile = new System.Windows.Forms.ToolStripButton();
            this.btnSaveObject = new System.Windows.Forms.ToolStripButton();
            this.tbConvertFileAndSaveUnder = new System.Windows.Forms.ToolStripButton();
            this.tbSeperator2 = new System.Windows.Forms.ToolStripSeparator();
            this.btnChangeMaterial = new System.Windows.Forms.ToolStripButton();
            this.btnSeperator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btnLoadDefaults = new System.Windows.Forms.ToolStripButton();
            this.btnSeperator4 = new System.Windows.Forms.ToolStripSeparator();
            this.btnLightSource = new System.Windows.Forms.ToolStripDropDownButton();
            this.menuItemAmbientLight = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemDirectionalLight = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPointLight = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemSpotLight = new System.Windows.Forms.ToolStripMenuItem();
            this.btnInvertSurface = new System.Windows.Forms.ToolStripButton();
            this.btnRecalcNormals = new System.Windows.Forms.ToolStripButton();
            this.btnApplyTransform = new System.Windows.Forms.ToolStripButton();
            this.btnCombineMaterials = new System.Windows.Forms.ToolStripButton();
            this.btnCombineObjects = new System.Windows.Forms.ToolStripButton();
            this.btnRotateLeft = new System.Windows.Forms.ToolStripButton();
            this.btnRotateRight = new System.Windows.Forms.ToolStripButton();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.listFiles = new System.Windows.Forms.ListView();
            this.columnHeaderFile = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderSize = new System.Windows.Forms.ColumnHeader();
            this.columnHeadertime = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderAttr = new System.Windows.Forms.ColumnHeader();
            this.mnuFliesViewContext = new System.Windows.Forms.ContextMenu();
            this.mnuContextFileViewConvertDir = new System.Windows.Forms.MenuItem();
            this.mnuFileViewContextConvTexToMat = new System.Windows.Forms.MenuItem();
            this.menuContextTexToObj = new System.Windows.Forms.MenuItem();
            this.mnuContextFileViewConvertObject = new System.Windows.Forms.MenuItem();
            this.mnuContextFileViewSaveAs = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.mnuContextFileViewDelete = new System.Windows.Forms.MenuItem();
            this.mnuContextFileViewRename = new System.Windows.Forms.MenuItem();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.mnuSubControlOpenFile = new System.Windows.Forms.ContextMenu();
            this.mnuItem_TexPlanar = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuItem_TexCylinder = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuItem_TexSphere = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuOpenFile = new Torvolio.CyGUI.Controls.MenuExtender(this.components);
            this.btnRecalcTexcoords = new System.Windows.Forms.ToolStripDropDownButton();
            this.panelTreeAndProp.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.sceneGraphTree)).BeginInit();
            this.panelExplorer.SuspendLayout();
            this.tbExplorer.SuspendLayout();
            this.convControlFillPanel.SuspendLayout();
            this.panelPreview.SuspendLayout();
            this.PanelInnerPreview.SuspendLayout();
            this.panelButtons.SuspendLayout();
            this.panelSelectors.SuspendLayout();
            this.tbAppearenceStyle.SuspendLayout();
            this.SuspendLayout();
            // 
            // treeFiles
            // 
            this.treeFiles.ContextMenu = this.mnuTreeViewContext;
            resources.ApplyResources(this.treeFiles, "treeFiles");
            this.treeFiles.HideSelection = false;
            this.treeFiles.ImageList = this.treeFileImages;
            this.treeFiles.ItemHeight = 16;
            this.treeFiles.LabelEdit = true;
            this.treeFiles.Name = "treeFiles";
            this.treeFiles.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.treeFiles_AfterLabelEdit);
            this.treeFiles.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.treeFiles_AfterExpand);
            this.treeFiles.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeFiles_AfterSelect);
            // 
            // mnuTreeViewContext
            // 
            this.mnuTreeViewContext.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuContextTreeConvertObj,
            this.mnuContextConvertTexToMat,
            this.menuContextTreeConvertTexToObj,
            this.mnuContextTreeViewDelete,
            this.mnuContextTreeViewRename});
            // 
            // mnuContextTreeConvertObj
            // 
            this.mnuOpenFile.SetImageIndex(this.mnuContextTreeConvertObj, -1);
            this.mnuContextTreeConvertObj.Index = 0;
            resources.ApplyResources(this.mnuContextTreeConvertObj, "mnuContextTreeConvertObj");
            this.mnuContextTreeConvertObj.Click += new System.EventHandler(this.mnuContextTreeViewConvertObj_Click);
            // 
            // mnuContextConvertTexToMat
            // 
            this.mnuOpenFile.SetExtenderEnabled(this.mnuContextConvertTexToMat, true);
            this.mnuOpenFile.SetImageIndex(this.mnuContextConvertTexToMat, 15);
            this.mnuContextConvertTexToMat.Index = 1;
            this.mnuContextConvertTexToMat.OwnerDraw = true;
            resources.ApplyResources(this.mnuContextConvertTexToMat, "mnuContextConvertTexToMat");
            this.mnuContextConvertTexToMat.Click += new System.EventHandler(this.mnuContextConvTexToMat_Click);
            // 
            // menuContextTreeConvertTexToObj
            // 
            this.mnuOpenFile.SetImageIndex(this.menuContextTreeConvertTexToObj, 35);
            this.menuContextTreeConvertTexToObj.Index = 2;
            resources.ApplyResources(this.menuContextTreeConvertTexToObj, "mnuContextTreeConvertTexToObj");
            this.menuContextTreeConvertTexToObj.Click += new System.EventHandler(this.mnuContextConvTexToObj_Click);
            // 
            // mnuContextTreeViewDelete
            // 
            this.mnuOpenFile.SetImageIndex(this.mnuContextTreeViewDelete, -1);
            this.mnuContextTreeViewDelete.Index = 3;
            resources.ApplyResources(this.mnuContextTreeViewDelete, "mnuContextTreeViewDelete");
            this.mnuContextTreeViewDelete.Click += new System.EventHandler(this.mnuContextTreeViewDelete_Click);
            // 
            // mnuContextTreeViewRename
            // 
            this.mnuOpenFile.SetImageIndex(this.mnuContextTreeViewRename, -1);
            this.mnuContextTreeViewRename.Index = 4;
            resources.ApplyResources(this.mnuContextTreeViewRename, "mnuContextTreeViewRename");
            this.mnuContextTreeViewRename.Click += new System.EventHandler(this.mnuContextTreeViewRename_Click);
            // 
            // treeFileImages
            // 
            this.treeFileImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("treeFileImages.ImageStream")));
            this.treeFileImages.TransparentColor = System.Drawing.Color.Transparent;
            this.treeFileImages.Images.SetKeyName(0, "");
            this.treeFileImages.Images.SetKeyName(1, "");
            this.treeFileImages.Images.SetKeyName(2, "FolderClosed16.png");
            this.treeFileImages.Images.SetKeyName(3, "FolderAdd16.png");
            this.treeFileImages.Images.SetKeyName(4, "");
            this.treeFileImages.Images.SetKeyName(5, "hdd16.png");
            this.treeFileImages.Images.SetKeyName(6, "");
            this.treeFileImages.Images.SetKeyName(7, "");
            this.treeFileImages.Images.SetKeyName(8, "1457469423_drive_cd.png");
            this.treeFileImages.Images.SetKeyName(9, "");
            this.treeFileImages.Images.SetKeyName(10, "imgComputer");
            this.treeFileImages.Images.SetKeyName(11, "imgDesktop16.png");
            this.treeFileImages.Images.SetKeyName(12, "unknownDevice16.png");
            this.treeFileImages.Images.SetKeyName(13, "imgObjects3d16.png");
            this.treeFileImages.Images.SetKeyName(14, "imgObjects3d16User.png");
            // 
            // panelTreeAndProp
            // 
            this.panelTreeAndProp.Controls.Add(this.sceneGraphTree);
            this.panelTreeAndProp.Controls.Add(this.splitter3);
            this.panelTreeAndProp.Controls.Add(this.treeFiles);
            this.panelTreeAndProp.Controls.Add(this.panelExplorer);
            resources.ApplyResources(this.panelTreeAndProp, "panelTreeAndProp");
            this.panelTreeAndProp.Name = "panelTreeAndProp";
            this.panelTreeAndProp.SizeChanged += new System.EventHandler(this.panelTreeAndProp_SizeChanged);
            // 
            // sceneGraphTree
            // 
            this.sceneGraphTree.Filename = null;
            resources.ApplyResources(this.sceneGraphTree, "sceneGraphTree");
            this.sceneGraphTree.Name = "sceneGraphTree";
            this.sceneGraphTree.VisuPreview = null;
            this.sceneGraphTree.ObjectChanged += new SceneGraphTree.ObjectChangedEvent(this.sceneGraphTree_ObjectChanged);
            this.sceneGraphTree.SelectionChanged += new SceneGraphTree.SelectionChangedFunc(this.sceneGraphTree_SelectionChanged);
            // 
            // splitter3
            // 
            resources.ApplyResources(this.splitter3, "splitter3");
            this.splitter3.Name = "splitter3";
            this.splitter3.TabStop = false;
            // 
            // panelExplorer
            // 
            this.panelExplorer.Controls.Add(this.tbExplorer);
            resources.ApplyResources(this.panelExplorer, "panelExplorer");
            this.panelExplorer.Name = "panelExplorer";
            // 
            // tbExplorer
            // 
            resources.ApplyResources(this.tbExplorer, "tbExplorer");
            this.tbExplorer.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tbExplorer.ImageList = this.btnImages;
            this.tbExplorer.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tb_BtnRefresh,
            this.tb_btnback,
            this.tb_btnForward,
            this.tb_btnDetails,
            this.tb_btnList,
            this.tb_btnLarge,
            this.tb_btnFilter,
            this.tb_btnCatalog});
            this.tbExplorer.Name = "tbExplorer";
            this.tbExplorer.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.toolbarFiles_ButtonClick);
            // 
            // btnImages
            // 
            this.btnImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("btnImages.ImageStream")));
            this.btnImages.TransparentColor = System.Drawing.Color.Transparent;
            this.btnImages.Images.SetKeyName(0, "imgUndo16.png");
            this.btnImages.Images.SetKeyName(1, "imgRedo16.png");
            this.btnImages.Images.SetKeyName(2, "imgRefresh16.png");
            this.btnImages.Images.SetKeyName(3, "");
            this.btnImages.Images.SetKeyName(4, "");
            this.btnImages.Images.SetKeyName(5, "");
            this.btnImages.Images.SetKeyName(6, "imgFilter16.png");
            this.btnImages.Images.SetKeyName(7, "imgFlatShadow16.png");
            this.btnImages.Images.SetKeyName(8, "flat.png");
            this.btnImages.Images.SetKeyName(9, "");
            this.btnImages.Images.SetKeyName(10, "Hiddenwire.png");
            this.btnImages.Images.SetKeyName(11, "wire.png");
            this.btnImages.Images.SetKeyName(12, "");
            this.btnImages.Images.SetKeyName(13, "");
            this.btnImages.Images.SetKeyName(14, "SaveAs16.png");
            this.btnImages.Images.SetKeyName(15, "");
            this.btnImages.Images.SetKeyName(16, "1457483960_stock_draw-sphere.png");
            this.btnImages.Images.SetKeyName(17, "save16.png");
            this.btnImages.Images.SetKeyName(18, "default16.png");
            this.btnImages.Images.SetKeyName(19, "default16.png");
            this.btnImages.Images.SetKeyName(20, "");
            this.btnImages.Images.SetKeyName(21, "");
            this.btnImages.Images.SetKeyName(22, "");
            this.btnImages.Images.SetKeyName(23, "Lights16.png");
            this.btnImages.Images.SetKeyName(24, "");
            this.btnImages.Images.SetKeyName(25, "imgObjects3d16.png");
            this.btnImages.Images.SetKeyName(26, "FaceNormals16new.png");
            this.btnImages.Images.SetKeyName(27, "VertexNormals16new.png");
            this.btnImages.Images.SetKeyName(28, "CalcNormalsNew.png");
            this.btnImages.Images.SetKeyName(29, "CalcTexcoordsNew.png");
            this.btnImages.Images.SetKeyName(30, "applyTransformNew.png");
            this.btnImages.Images.SetKeyName(31, "combineMaterialsNew.png");
            this.btnImages.Images.SetKeyName(32, "combineMaterials16.png");
            this.btnImages.Images.SetKeyName(33, "rotateview_left.png");
            this.btnImages.Images.SetKeyName(34, "rotateview_right.png");
            this.btnImages.Images.SetKeyName(35, "ConvertPicture.png");
            this.btnImages.Images.SetKeyName(36, "FaceNormals16new.png");
            this.btnImages.Images.SetKeyName(37, "convertfile.png");
            this.btnImages.Images.SetKeyName(38, "filter16.bmp");
            this.btnImages.Images.SetKeyName(39, "filter16.gif");
            this.btnImages.Images.SetKeyName(40, "flat.png");
            this.btnImages.Images.SetKeyName(41, "flat16.bmp");
            this.btnImages.Images.SetKeyName(42, "Folder.bmp");
            this.btnImages.Images.SetKeyName(43, "folder32x32.png");
            this.btnImages.Images.SetKeyName(44, "ftex16.bmp");
            this.btnImages.Images.SetKeyName(45, "imgGouroudTex16.png");
            this.btnImages.Images.SetKeyName(46, "hdd16.png");
            this.btnImages.Images.SetKeyName(47, "Hiddenwire.png");
            this.btnImages.Images.SetKeyName(48, "hiddenwire16.bmp");
            this.btnImages.Images.SetKeyName(49, "imgFilter16.png");
            this.btnImages.Images.SetKeyName(50, "imgGouroudTex16 - Kopie.png");
            this.btnImages.Images.SetKeyName(51, "imgGouroudTex16.png");
            this.btnImages.Images.SetKeyName(52, "imgObjects3d16.png");
            this.btnImages.Images.SetKeyName(53, "imgObjects3d16User.png");
            this.btnImages.Images.SetKeyName(54, "imgRedo16.png");
            this.btnImages.Images.SetKeyName(55, "imgRefresh16.png");
            this.btnImages.Images.SetKeyName(56, "imgUndo16.png");
            this.btnImages.Images.SetKeyName(57, "List16.GIF");
            this.btnImages.Images.SetKeyName(58, "default16.png");
            this.btnImages.Images.SetKeyName(59, "newFolder16.png");
            this.btnImages.Images.SetKeyName(60, "ObjConverter.bmp");
            this.btnImages.Images.SetKeyName(61, "Replacement2D.bmp");
            this.btnImages.Images.SetKeyName(62, "Replacement2DRemove.bmp");
            this.btnImages.Images.SetKeyName(63, "rotateview_left.png");
            this.btnImages.Images.SetKeyName(64, "rotateview_right.png");
            this.btnImages.Images.SetKeyName(65, "save16.png");
            this.btnImages.Images.SetKeyName(66, "texture16x16.bmp");
            this.btnImages.Images.SetKeyName(67, "unknownDevice16.png");
            // 
            // tb_BtnRefresh
            // 
            resources.ApplyResources(this.tb_BtnRefresh, "tb_BtnRefresh");
            this.tb_BtnRefresh.Name = "tb_BtnRefresh";
            // 
            // tb_btnback
            // 
            resources.ApplyResources(this.tb_btnback, "tb_btnback");
            this.tb_btnback.Name = "tb_btnback";
            // 
            // tb_btnForward
            // 
            resources.ApplyResources(this.tb_btnForward, "tb_btnForward");
            this.tb_btnForward.Name = "tb_btnForward";
            // 
            // tb_btnDetails
            // 
            resources.ApplyResources(this.tb_btnDetails, "tb_btnDetails");
            this.tb_btnDetails.Name = "tb_btnDetails";
            // 
            // tb_btnList
            // 
            resources.ApplyResources(this.tb_btnList, "tb_btnList");
            this.tb_btnList.Name = "tb_btnList";
            // 
            // tb_btnLarge
            // 
            resources.ApplyResources(this.tb_btnLarge, "tb_btnLarge");
            this.tb_btnLarge.Name = "tb_btnLarge";
            // 
            // tb_btnFilter
            // 
            resources.ApplyResources(this.tb_btnFilter, "tb_btnFilter");
            this.tb_btnFilter.Name = "tb_btnFilter";
            // 
            // tb_btnCatalog
            // 
            resources.ApplyResources(this.tb_btnCatalog, "tb_btnCatalog");
            this.tb_btnCatalog.Name = "tb_btnCatalog";
            // 
            // convControlFillPanel
            // 
            this.convControlFillPanel.Controls.Add(this.lblDirectoryError);
            this.convControlFillPanel.Controls.Add(this.panelPreview);
            this.convControlFillPanel.Controls.Add(this.splitter2);
            this.convControlFillPanel.Controls.Add(this.listFiles);
            this.convControlFillPanel.Controls.Add(this.splitter1);
            this.convControlFillPanel.Controls.Add(this.panelTreeAndProp);
            this.convControlFillPanel.Cursor = System.Windows.Forms.Cursors.Default;
            resources.ApplyResources(this.convControlFillPanel, "convControlFillPanel");
            this.convControlFillPanel.Name = "convControlFillPanel";
            // 
            // lblDirectoryError
            // 
            resources.ApplyResources(this.lblDirectoryError, "lblDirectoryError");
            this.lblDirectoryError.BackColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.lblDirectoryError.Name = "lblDirectoryError";
            this.lblDirectoryError.TextChanged += new System.EventHandler(this.lblDirectoryError_TextChanged);
            // 
            // panelPreview
            // 
            this.panelPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panelPreview.Controls.Add(this.PanelInnerPreview);
            this.panelPreview.Controls.Add(this.panelButtons);
            resources.ApplyResources(this.panelPreview, "panelPreview");
            this.panelPreview.Name = "panelPreview";
            this.panelPreview.SizeChanged += new System.EventHandler(this.panelPreview_SizeChanged);
            // 
            // PanelInnerPreview
            // 
            this.PanelInnerPreview.Controls.Add(this.lblWaitLoading);
            this.PanelInnerPreview.Controls.Add(this.lblLoadingResult);
            this.PanelInnerPreview.Controls.Add(this.lblWaitWriting);
            this.PanelInnerPreview.Controls.Add(this.TorvolioPreview);
            resources.ApplyResources(this.PanelInnerPreview, "PanelInnerPreview");
            this.PanelInnerPreview.Name = "PanelInnerPreview";
            // 
            // lblWaitLoading
            // 
            resources.ApplyResources(this.lblWaitLoading, "lblWaitLoading");
            this.lblWaitLoading.Name = "lblWaitLoading";
            // 
            // lblLoadingResult
            // 
            resources.ApplyResources(this.lblLoadingResult, "lblLoadingResult");
            this.lblLoadingResult.Name = "lblLoadingResult";
            this.lblLoadingResult.Resize += new System.EventHandler(this.lblLoadingResult_Resize);
            // 
            // lblWaitWriting
            // 
            resources.ApplyResources(this.lblWaitWriting, "lblWaitWriting");
            this.lblWaitWriting.Name = "lblWaitWriting";
            // 
            // TorvolioPreview
            // 
            this.TorvolioPreview.AllowTorvolioTransfer = false;
            this.TorvolioPreview.AllowDrop = true;
            this.TorvolioPreview.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(140)))), ((int)(((byte)(140)))));
            this.TorvolioPreview.BackgroundBottomColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))), ((int)(((byte)(127)))));
            this.TorvolioPreview.BackgroundColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(140)))), ((int)(((byte)(140)))));
            this.TorvolioPreview.BackgroundHighColor = System.Drawing.Color.FromArgb(((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(127)))), ((int)(((byte)(255)))));
            this.TorvolioPreview.BackgroundLowColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))), ((int)(((byte)(0)))));
            this.TorvolioPreview.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Color;
            this.TorvolioPreview.BackgroundTopColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(102)))));
            this.TorvolioPreview.BackpicURL = "";
            this.TorvolioPreview.CurrentObject = null;
            this.TorvolioPreview.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.GouraudShaded;
            resources.ApplyResources(this.TorvolioPreview, "TorvolioPreview");
            this.TorvolioPreview.DrawSnapGhost = true;
            this.TorvolioPreview.FixedLineColor = System.Drawing.Color.Black;
            this.TorvolioPreview.FixedLines = false;
            this.TorvolioPreview.InternalLightsOn = true;
            this.TorvolioPreview.MaterialBasePath = "";
            this.TorvolioPreview.MeasurementFactor = 1D;
            this.TorvolioPreview.MeasurementLabel = "m";
            this.TorvolioPreview.MeasurementsVisible = true;
            this.TorvolioPreview.MenuEnabled = true;
            this.TorvolioPreview.Name = "TorvolioPreview";
            this.TorvolioPreview.ObjectBasePath = "";
            this.TorvolioPreview.ObjectsLightsOn = false;
            this.TorvolioPreview.ObjectURL = "";
            this.TorvolioPreview.Ortho = false;
            this.TorvolioPreview.PhiPsiLocked = false;
            this.TorvolioPreview.PickRadius = 7.5D;
            this.TorvolioPreview.RayAntialias = Torvolio.Preview.AntialiasMode.Medium;
            this.TorvolioPreview.ShowFaceNormals = false;
            this.TorvolioPreview.ShowVertexNormals = false;
            this.TorvolioPreview.SnapEditing = false;
            this.TorvolioPreview.SnapEnabled = true;
            this.TorvolioPreview.SnapPointColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(127)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.TorvolioPreview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(0)))));
            this.TorvolioPreview.SnapPointRadius = 16;
            this.TorvolioPreview.SnapPointsVisible = false;
            this.TorvolioPreview.SnapPointTransparency = 0.25D;
            this.TorvolioPreview.SnapRadius = 0.3D;
            this.TorvolioPreview.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.Geometry;
            this.TorvolioPreview.TextureBasePath = "";
            this.TorvolioPreview.UIEnabled = true;
            this.TorvolioPreview.ViewLocked = false;
            this.TorvolioPreview.Zoom = 100D;
            this.TorvolioPreview.ObjectClicked += new Torvolio.Preview.PickedEventFunc(this.TorvolioPreview_ObjectClicked);
            this.TorvolioPreview.DragDrop += new System.Windows.Forms.DragEventHandler(this.TorvolioPreview_DragDrop);
            // 
            // panelButtons
            // 
            this.panelButtons.Controls.Add(this.panelSelectors);
            this.panelButtons.Controls.Add(this.tbAppearenceStyle);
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
            this.textureTransformSelector.TextureTransformed += new System.EventHandler(this.textureTransformSelector_TextureTransformed);
            this.textureTransformSelector.PopupClosed += new System.EventHandler(this.textureTransformSelector_PopupClosed);
            this.textureTransformSelector.PopupOpening += new System.EventHandler(this.textureTransformSelector_PopupOpening);
            // 
            // tbAppearenceStyle
            // 
            resources.ApplyResources(this.tbAppearenceStyle, "tbAppearenceStyle");
            this.tbAppearenceStyle.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tbAppearenceStyle.ImageList = this.btnImages;
            this.tbAppearenceStyle.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAppearenceGouroudTextured,
            this.btnAppearenceFlatTextured,
            this.btnAppearenceFlatShaded,
            this.btnAppearenceWire,
            this.btnAppearenceHiddenWire,
            this.tbSeperator,
            this.btnShowVertexNormals,
            this.btnShowFaceNormals,
            this.btnSperator5,
            this.tbConvertFile,
            this.btnSaveObject,
            this.tbConvertFileAndSaveUnder,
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
            this.btnCombineObjects,
            this.btnRotateLeft,
            this.btnRotateRight});
            this.tbAppearenceStyle.Name = "tbAppearenceStyle";
            this.tbAppearenceStyle.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.tbConvert_ButtonClick);
            // Mono raises the click of a button shown in the overflow only on the overflow, Windows on the tool strip too
            if (Type.GetType("Mono.Runtime") != null)
                this.tbAppearenceStyle.OverflowButton.DropDown.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.tbConvert_ButtonClick);
            // 
            // btnAppearenceGouroudTextured
            // 
            resources.ApplyResources(this.btnAppearenceGouroudTextured, "btnAppearenceGouroudTextured");
            this.btnAppearenceGouroudTextured.Name = "btnAppearenceGouroudTextured";
            // 
            // btnAppearenceFlatTextured
            // 
            resources.ApplyResources(this.btnAppearenceFlatTextured, "btnAppearenceFlatTextured");
            this.btnAppearenceFlatTextured.Name = "btnAppearenceFlatTextured";
            // 
            // btnAppearenceFlatShaded
            // 
            resources.ApplyResources(this.btnAppearenceFlatShaded, "btnAppearenceFlatShaded");
            this.btnAppearenceFlatShaded.Name = "btnAppearenceFlatShaded";
            // 
            // btnAppearenceWire
            // 
            resources.ApplyResources(this.btnAppearenceWire, "btnAppearenceWire");
            this.btnAppearenceWire.Name = "btnAppearenceWire";
            // 
            // btnAppearenceHiddenWire
            // 
            resources.ApplyResources(this.btnAppearenceHiddenWire, "btnAppearenceHiddenWire");
            this.btnAppearenceHiddenWire.Name = "btnAppearenceHiddenWire";
            // 
            // tbSeperator
            // 
            this.tbSeperator.Name = "tbSeperator";
            resources.ApplyResources(this.tbSeperator, "tbSeperator");
            // 
            // btnShowVertexNormals
            // 
            resources.ApplyResources(this.btnShowVertexNormals, "btnShowVertexNormals");
            this.btnShowVertexNormals.Name = "btnShowVertexNormals";
            // 
            // btnShowFaceNormals
            // 
            resources.ApplyResources(this.btnShowFaceNormals, "btnShowFaceNormals");
            this.btnShowFaceNormals.Name = "btnShowFaceNormals";
            // 
            // btnSperator5
            // 
            this.btnSperator5.Name = "btnSperator5";
            resources.ApplyResources(this.btnSperator5, "btnSperator5");
            // 
            // tbConvertFile
            // 
            resources.ApplyResources(this.tbConvertFile, "tbConvertFile");
            this.tbConvertFile.Name = "tbConvertFile";
            // 
            // btnSaveObject
            // 
            resources.ApplyResources(this.btnSaveObject, "btnSaveObject");
            this.btnSaveObject.Name = "btnSaveObject";
            // 
            // tbConvertFileAndSaveUnder
            // 
            resources.ApplyResources(this.tbConvertFileAndSaveUnder, "tbConvertFileAndSaveUnder");
            this.tbConvertFileAndSaveUnder.Name = "tbConvertFileAndSaveUnder";
            // 
            // tbSeperator2
            // 
            this.tbSeperator2.Name = "tbSeperator2";
            resources.ApplyResources(this.tbSeperator2, "tbSeperator2");
            // 
            // btnChangeMaterial
            // 
            resources.ApplyResources(this.btnChangeMaterial, "btnChangeMaterial");
            this.btnChangeMaterial.Name = "btnChangeMaterial";
            this.btnChangeMaterial.Tag = "";
            // 
            // btnSeperator3
            // 
            this.btnSeperator3.Name = "btnSeperator3";
            resources.ApplyResources(this.btnSeperator3, "btnSeperator3");
            // 
            // btnLoadDefaults
            // 
            resources.ApplyResources(this.btnLoadDefaults, "btnLoadDefaults");
            this.btnLoadDefaults.Name = "btnLoadDefaults";
            // 
            // btnSeperator4
            // 
            this.btnSeperator4.Name = "btnSeperator4";
            resources.ApplyResources(this.btnSeperator4, "btnSeperator4");
            // 
            // btnLightSource
            // 
            this.btnLightSource.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemAmbientLight,
            this.menuItemDirectionalLight,
            this.menuItemPointLight,
            this.menuItemSpotLight});
            resources.ApplyResources(this.btnLightSource, "btnLightSource");
            this.btnLightSource.Name = "btnLightSource";
            // 
            // menuItemAmbientLight
            // 
            this.menuItemAmbientLight.Name = "menuItemAmbientLight";
            resources.ApplyResources(this.menuItemAmbientLight, "menuItemAmbientLight");
            this.menuItemAmbientLight.Click += new System.EventHandler(this.LightSource_Click);
            // 
            // menuItemDirectionalLight
            // 
            this.menuItemDirectionalLight.Name = "menuItemDirectionalLight";
            resources.ApplyResources(this.menuItemDirectionalLight, "menuItemDirectionalLight");
            this.menuItemDirectionalLight.Click += new System.EventHandler(this.LightSource_Click);
            // 
            // menuItemPointLight
            // 
            this.menuItemPointLight.Name = "menuItemPointLight";
            resources.ApplyResources(this.menuItemPointLight, "menuItemPointLight");
            this.menuItemPointLight.Click += new System.EventHandler(this.LightSource_Click);
            // 
            // menuItemSpotLight
            // 
            this.menuItemSpotLight.Name = "menuItemSpotLight";
            resources.ApplyResources(this.menuItemSpotLight, "menuItemSpotLight");
            this.menuItemSpotLight.Click += new System.EventHandler(this.LightSource_Click);
            // 
            // btnInvertSurface
            // 
            resources.ApplyResources(this.btnInvertSurface, "btnInvertSurface");
            this.btnInvertSurface.Name = "btnInvertSurface";
            // 
            // btnRecalcNormals
            // 
            resources.ApplyResources(this.btnRecalcNormals, "btnRecalcNormals");
            this.btnRecalcNormals.Name = "btnRecalcNormals";
            // 
            // btnApplyTransform
            // 
            resources.ApplyResources(this.btnApplyTransform, "btnApplyTransform");
            this.btnApplyTransform.Name = "btnApplyTransform";
            // 
            // btnCombineMaterials
            // 
            resources.ApplyResources(this.btnCombineMaterials, "btnCombineMaterials");
            this.btnCombineMaterials.Name = "btnCombineMaterials";
            // 
            // btnCombineObjects
            // 
            resources.ApplyResources(this.btnCombineObjects, "btnCombineObjects");
            this.btnCombineObjects.Name = "btnCombineObjects";
            // 
            // btnRotateLeft
            // 
            resources.ApplyResources(this.btnRotateLeft, "btnRotateLeft");
            this.btnRotateLeft.Name = "btnRotateLeft";
            // 
            // btnRotateRight
            // 
            resources.ApplyResources(this.btnRotateRight, "btnRotateRight");
            this.btnRotateRight.Name = "btnRotateRight";
            // 
            // splitter2
            // 
            resources.ApplyResources(this.splitter2, "splitter2");
            this.splitter2.Name = "splitter2";
            this.splitter2.TabStop = false;
            // 
            // listFiles
            // 
            this.listFiles.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderFile,
            this.columnHeaderSize,
            this.columnHeadertime,
            this.columnHeaderAttr});
            this.listFiles.ContextMenu = this.mnuFliesViewContext;
            resources.ApplyResources(this.listFiles, "listFiles");
            this.listFiles.HideSelection = false;
            this.listFiles.Name = "listFiles";
            this.listFiles.UseCompatibleStateImageBehavior = false;
            this.listFiles.View = System.Windows.Forms.View.Details;
            this.listFiles.AfterLabelEdit += new System.Windows.Forms.LabelEditEventHandler(this.listFiles_AfterLabelEdit);
            this.listFiles.SelectedIndexChanged += new System.EventHandler(this.listFiles_SelectedIndexChanged);
            this.listFiles.DoubleClick += new System.EventHandler(this.listFiles_DoubleClick);
            this.listFiles.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listFiles_KeyDown);
            // 
            // columnHeaderFile
            // 
            resources.ApplyResources(this.columnHeaderFile, "columnHeaderFile");
            // 
            // columnHeaderSize
            // 
            resources.ApplyResources(this.columnHeaderSize, "columnHeaderSize");
            // 
            // columnHeadertime
            // 
            resources.ApplyResources(this.columnHeadertime, "columnHeadertime");
            // 
            // columnHeaderAttr
            // 
            resources.ApplyResources(this.columnHeaderAttr, "columnHeaderAttr");
            // 
            // mnuFliesViewContext
            // 
            this.mnuFliesViewContext.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuContextFileViewConvertDir,
            this.mnuFileViewContextConvTexToMat,
            this.menuContextTexToObj,
            this.mnuContextFileViewConvertObject,
            this.mnuContextFileViewSaveAs,
            this.menuItem3,
            this.mnuContextFileViewDelete,
            this.mnuContextFileViewRename});
            // 
            // mnuContextFileViewConvertDir
            // 
            this.mnuOpenFile.SetExtenderEnabled(this.mnuContextFileViewConvertDir, true);
            this.mnuOpenFile.SetImageIndex(this.mnuContextFileViewConvertDir, 15);
            this.mnuContextFileViewConvertDir.Index = 0;
            this.mnuContextFileViewConvertDir.OwnerDraw = true;
            resources.ApplyResources(this.mnuContextFileViewConvertDir, "mnuContextFileViewConvertDir");
            this.mnuContextFileViewConvertDir.Click += new System.EventHandler(this.mnuContextTreeViewConvertObj_Click);
            // 
            // mnuFileViewContextConvTexToMat
            // 
            this.mnuOpenFile.SetImageIndex(this.mnuFileViewContextConvTexToMat, 15);
            this.mnuFileViewContextConvTexToMat.Index = 1;
            resources.ApplyResources(this.mnuFileViewContextConvTexToMat, "mnuFileViewContextConvTexToMat");
            this.mnuFileViewContextConvTexToMat.Click += new System.EventHandler(this.mnuContextConvTexToMat_Click);
            // 
            // menuContextTexToObj
            // 
            this.mnuOpenFile.SetImageIndex(this.menuContextTexToObj, 35);
            this.menuContextTexToObj.Index = 2;
            resources.ApplyResources(this.menuContextTexToObj, "menuContextTexToObj");
            this.menuContextTexToObj.Click += new System.EventHandler(this.mnuContextConvTexToObj_Click);
            // 
            // mnuContextFileViewConvertObject
            // 
            this.mnuOpenFile.SetExtenderEnabled(this.mnuContextFileViewConvertObject, true);
            this.mnuOpenFile.SetImageIndex(this.mnuContextFileViewConvertObject, 12);
            this.mnuContextFileViewConvertObject.Index = 3;
            this.mnuContextFileViewConvertObject.OwnerDraw = true;
            resources.ApplyResources(this.mnuContextFileViewConvertObject, "mnuContextFileViewConvertObject");
            this.mnuContextFileViewConvertObject.Click += new System.EventHandler(this.mnuContextFlieViewConvertObj_Click);
            // 
            // mnuContextFileViewSaveAs
            // 
            this.mnuOpenFile.SetExtenderEnabled(this.mnuContextFileViewSaveAs, true);
            this.mnuOpenFile.SetImageIndex(this.mnuContextFileViewSaveAs, 14);
            this.mnuContextFileViewSaveAs.Index = 4;
            this.mnuContextFileViewSaveAs.OwnerDraw = true;
            resources.ApplyResources(this.mnuContextFileViewSaveAs, "mnuContextFileViewSaveAs");
            this.mnuContextFileViewSaveAs.Click += new System.EventHandler(this.mnuContextFileViewSaveAs_Click);
            // 
            // menuItem3
            // 
            this.mnuOpenFile.SetImageIndex(this.menuItem3, -1);
            this.menuItem3.Index = 5;
            resources.ApplyResources(this.menuItem3, "menuItem3");
            // 
            // mnuContextFileViewDelete
            // 
            this.mnuOpenFile.SetImageIndex(this.mnuContextFileViewDelete, -1);
            this.mnuContextFileViewDelete.Index = 6;
            resources.ApplyResources(this.mnuContextFileViewDelete, "mnuContextFileViewDelete");
            this.mnuContextFileViewDelete.Click += new System.EventHandler(this.mnuContextFileViewDelete_Click);
            // 
            // mnuContextFileViewRename
            // 
            this.mnuOpenFile.SetImageIndex(this.mnuContextFileViewRename, -1);
            this.mnuContextFileViewRename.Index = 7;
            resources.ApplyResources(this.mnuContextFileViewRename, "mnuContextFileViewRename");
            this.mnuContextFileViewRename.Click += new System.EventHandler(this.mnuContextFileViewRename_Click);
            // 
            // splitter1
            // 
            resources.ApplyResources(this.splitter1, "splitter1");
            this.splitter1.Name = "splitter1";
            this.splitter1.TabStop = false;
            this.splitter1.SplitterMoving += new System.Windows.Forms.SplitterEventHandler(this.splitter1_SplitterMoving);
            this.splitter1.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitter1_SplitterMoved);
            // 
            // mnuSubControlOpenFile
            // 
            resources.ApplyResources(this.btnLightSource, "btnLightSource");
            // 
            // mnuItem_TexPlanar
            // 
            this.mnuItem_TexPlanar.Name = "mnuItem_TexPlanar";
            resources.ApplyResources(this.mnuItem_TexPlanar, "mnuItem_TexPlanar");
            this.mnuItem_TexPlanar.Click += new System.EventHandler(this.mnuItem_TexPlanar_Click);
            // 
            // mnuItem_TexCylinder
            // 
            this.mnuItem_TexCylinder.Name = "mnuItem_TexCylinder";
            resources.ApplyResources(this.mnuItem_TexCylinder, "mnuItem_TexCylinder");
            this.mnuItem_TexCylinder.Click += new System.EventHandler(this.mnuItem_TexCylinder_Click);
            // 
            // mnuItem_TexSphere
            // 
            this.mnuItem_TexSphere.Name = "mnuItem_TexSphere";
            resources.ApplyResources(this.mnuItem_TexSphere, "mnuItem_TexSphere");
            this.mnuItem_TexSphere.Click += new System.EventHandler(this.mnuItem_TexSphere_Click);
            // 
            // mnuOpenFile
            // 
            this.mnuOpenFile.ImageList = this.btnImages;
            // 
            // btnRecalcTexcoords
            // 
            this.btnRecalcTexcoords.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuItem_TexPlanar,
            this.mnuItem_TexCylinder,
            this.mnuItem_TexSphere});
            this.btnRecalcTexcoords.Name = "btnRecalcTexcoords";
            resources.ApplyResources(this.btnRecalcTexcoords, "btnRecalcTexcoords");
            this.btnRecalcTexcoords.Name = "btnRecalcTexcoords";
            // 
            // ConvControl
            // 
            this.Controls.Add(this.convControlFillPanel);
            this.Name = "ConvControl";
            resources.ApplyResources(this, "$this");
            this.Click += new System.EventHandler(this.ConvControl_Click);
            this.ParentChanged += new System.EventHandler(this.ConvControl_ParentChanged);
            this.panelTreeAndProp.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.sceneGraphTree)).EndInit();
            this.panelExplorer.ResumeLayout(false);
            this.panelExplorer.PerformLayout();
            this.tbExplorer.ResumeLayout(false);
            this.tbExplorer.PerformLayout();
            this.convControlFillPanel.ResumeLayout(false);
            this.convControlFillPanel.PerformLayout();
            this.panelPreview.ResumeLayout(false);
            this.PanelInnerPreview.ResumeLayout(false);
            this.PanelInnerPreview.PerformLayout();
            this.panelButtons.ResumeLayout(false);
            this.panelButtons.PerformLayout();
            this.panelSelectors.ResumeLayout(false);
            this.tbAppearenceStyle.ResumeLayout(false);
            this.tbAppearenceStyle.PerformLayout();
            this.ResumeLayout(false);
        }
		#endregion
		#region Properties
		/// <summary>
		/// Uriage of wildcards for filter
		/// </summary>
		public string Wildcards
		{
			get { return wildcards; }
		}

		/// <summary>
		/// Gets a value indicating whether no asynchronous load sink is active.
		/// </summary>
		/// <value><c>true</c> if no load sink exists; otherwise, <c>false</c>.</value>
		public bool PreviewLoading
		{
			get { return asyncSink == null; }
		}
		/// <summary>
		/// The 3D preview of the selected object
		/// </summary>
		public Torvolio.Preview.TorvolioPreview TorvolioPreview
		{
			get{ return torvolioPreview;}
			}
		public string CurrentDir
		{
			// Returns currentDirectory, not the currentDir field, so it is null while the computer
			// root node is selected; ConvertAndSaveDir checks for that.
			get { return currentDirectory; }
		}

		#endregion

		#region Events

		/// <summary>
		/// Raised by the load thread on each status tick, and any state other than Running counts
		/// as finished. Invoke runs ObjectLoaded on the UI thread and waits for it, because
		/// ObjectLoaded touches the preview and other controls.
		/// </summary>
		void ioThread_eventStatusTick(Torvolio.PrilaZo.Threading.StatusTickEventArgs el)
		{
			if (el.State != Torvolio.PrilaZo.Threading.ThreadBaseState.Running)
			{
				if ( this.InvokeRequired)
					 this.Invoke ( new Converter.VoidDelegate (ObjectLoaded)); 
				else
					ObjectLoaded();	
			}
		}

		#endregion
	}
}
