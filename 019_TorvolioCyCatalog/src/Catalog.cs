/*
 * Implements a catalog browser control with three panes: a folder view of catalog libraries per
 * category, a producer database shown as a tree plus a mirrored list, and an address list. Toolbar
 * clicks all pass through _ToolbarsManager_ToolClick, which changes currentCategoryType or the
 * active pane, reloads the matching view, and ends with UpdateToolbarItems to re-sync tool
 * visibility and check marks. Navigation in the folder view calls back into CurrenPathChanging and
 * CurrenPathChanged, which set the file filter and remember the last folder per category in
 * relativePaths. Double-clicks, context menus and drags pick a dialog or drag payload from the
 * file or product type under the selection. BeginInit and EndInit put off toolbar updates by
 * setting _Loading while the designer sets properties.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using Infragistics.Win.UltraWinToolbars;

using Torvolio.CyCatalog.Addresses;
using Torvolio.CyCatalog.Design;
using Torvolio.CyCatalog.ProducerCatalog;
using ProducerCatalogDataHandler = Torvolio.CyCatalog.ProducerCatalogHandler;
using ProducerCatalogQueryHandler = Torvolio.CyCatalog.ProducerCatalog.PCCategoriesHandler;
using ProducerCatalogCategoryInformation = Torvolio.CyCatalog.ProducerCatalog.PCCategoryInformation;
using Unzip = Torvolio.CyCatalog.ProducerCatalog.PCZipFileHandler;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.CatalogTreeView;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Settings;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCatalog
{
	/// <summary>
	/// File browser control for the catalog libraries.
	/// </summary>
	[ToolboxItem(true)]
	[Designer(typeof (CatalogDesigner))]
	public class Catalog : UserControl, ISupportInitialize
	{
		/// <summary>
		/// Occurs when a file is double-clicked.
		/// </summary>
		[ Description( "Occurs when a file is double-clicked." ) ]
		[ Category( "Catalog" ) ]
    public event FileEventHandler FileExecuted;

		/// <summary>
		/// Passed to the material handler dialog by both ShowCatalogItem and ShowProductDetails, so
		/// the catalog view and the producer view open the material dialog with the same flags.
		/// </summary>
		private const DialogCreateFlags MaterialDialogCreateFlags = (DialogCreateFlags) 630;

		/// <summary>
		/// Dispose disposes this container only when it is non-null; InitializeComponent in this
		/// class does not assign it.
		/// </summary>
		System.ComponentModel.IContainer components;
		/// <summary>
		/// Owns every toolbar tool. The code fetches tools by string key ("DirUp", "ShowProducer",
		/// "cmbProducerOptions" and so on), so a key renamed in InitializeComponent must be renamed
		/// in every lookup.
		/// </summary>
		Infragistics.Win.UltraWinToolbars.UltraToolbarsManager _ToolbarsManager;
		/// <summary>
		/// The four dock areas only give the toolbars manager places to dock its two toolbars
		/// inside this control.
		/// </summary>
		Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _CatalogToolbarsDockAreaLeft;
		Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _CatalogToolbarsDockAreaRight;
		Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _CatalogToolbarsDockAreaTop;
		Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _CatalogToolbarsDockAreaBottom;
		/// <summary>
		/// Folder and file view for the Catalog pane. Its RootPath is the upper limit for DirUp
		/// navigation, and its CurrentPath changes raise the path events handled below.
		/// </summary>
		CatalogListView _CatalogListView;

		/// <summary>
		/// Base library folder. It starts as C:\, falls back to GlobalConfig.CatalogPath in
		/// UpdateListView when no usable remembered folder exists, and is replaced by the path of a
		/// user folder picked from a category popup menu.
		/// </summary>
		string directory;
		/// <summary>
		/// Last visited folder per category, indexed by (int)CatalogCategoryType.
		/// catListView_CurrenPathChanged fills it and InitializeRPaths empties it when
		/// RootDirectory changes.
		/// </summary>
		readonly string[] relativePaths;
		/// <summary>
		/// Sub-folder name per category, using the same indexing as relativePaths. The constructor
		/// fills slots 0, 1, 2, 6, 8 and 9, and the *Directory properties read and write those same
		/// slots.
		/// </summary>
		readonly string[] productPathsNames;
		/// <summary>
		/// Selects the slot in relativePaths and productPathsNames, the context menu chosen by
		/// SetContextMenu, and the file filter from GetFilterListDescriptions.
		/// </summary>
		CatalogCategoryType currentCategoryType;
		/// <summary>
		/// Category saved when ShowProducer switches to the database pane, and restored when the
		/// Catalog button brings the folder view back.
		/// </summary>
		CatalogCategoryType savedCategoryType;
		/// <summary>
		/// Which pane is visible; SwitchActiveCategoryTo is the method that changes it together
		/// with pane visibility and widths.
		/// </summary>
		ActiveCategory _ActiveCategory;
		/// <summary>
		/// When true, drags start on the inner list or tree control; when false, the DragStart
		/// event is raised. The control itself starts a drag in both cases.
		/// </summary>
		bool allowDragAndDrop;
		/// <summary>
		/// One context menu per kind of item. The Popup handlers rebuild their items each time the
		/// menu opens, so the entries always follow the current selection.
		/// </summary>
		readonly ContextMenu folderContextMenu = new ContextMenu();
		readonly ContextMenu objectContextMenu = new ContextMenu();
		readonly ContextMenu objectGroupContextMenu = new ContextMenu();
		readonly ContextMenu symbolContextMenu = new ContextMenu();
		readonly ContextMenu secondarySymbolContextMenu = new ContextMenu();
		readonly ContextMenu textureContextMenu = new ContextMenu();
		readonly ContextMenu materialContextMenu = new ContextMenu();
		readonly ContextMenu graphics2DContextMenu = new ContextMenu();

		/// <summary>
		/// Hide flags tested with FlagSet.AnyFlagsSet in UpdateToolbarItems and
		/// UpdateCategoryMenuTool.
		/// </summary>
		CatalogToolbarFlags catalogToolBarFlags;
		/// <summary>
		/// File types whose double-click is ignored by catListView_ItemDoubleClick, including the
		/// FileExecuted event.
		/// </summary>
		SuppressedDialogFlags suppressedDialogFlags;
		CatalogTreeView _ProducerCatalogTreeView;
		/// <summary>
		/// Producer database access. The tree double-click handlers and ShowProducerCatalog create
		/// it on first use from GlobalConfig.DatabasePath.
		/// </summary>
		ProducerCatalogDataHandler pcDataHandler;
		/// <summary>
		/// Created on first use by VicaboData and reused afterwards.
		/// </summary>
		ProducerCatalogQueryHandler pcCatalogQueryHandler;
		/// <summary>
		/// Filter passed to the database queries when tree nodes are expanded. It is replaced on
		/// ShowProducer, on a change in the sort combo, and by a product search result.
		/// </summary>
		ProducerCatalogFilterProduct pcCurrentFilter;
		/// <summary>
		/// Last product search filter; the "CategorySearch" combo entry replays it through
		/// ShowProductSearchResult.
		/// </summary>
		ProducerCatalogFilterProduct pcLastSelectedFilter;
		Splitter splitterProductTrees;
		ListView producerListView;
		ImageList productViewListImagesSmall;
		ImageList productViewListImagesLarge;
		/// <summary>
		/// Page opened from the unzipped producer presentation archive in
		/// treeView1_InfoFileDoubleClick.
		/// </summary>
		string productsIndexHtm = "index.htm";
		/// <summary>
		/// Resolved in the constructor from the "cmbProducerOptions" tool after InitializeComponent
		/// has registered it; being readonly, only the constructor can set it.
		/// </summary>
		private readonly Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxProducerSort;
		private AdressDataInfoControl addressDataInfo;
		/// <summary>
		/// True between BeginInit and EndInit; property setters skip UpdateToolbarItems during that
		/// time and EndInit performs it once.
		/// </summary>
		private bool _Loading;
		/// <summary>
		/// The pane widths below are saved when a pane is left and written back to the grandparent
		/// control when it is shown again by SwitchActiveCategoryTo.
		/// </summary>
		private int visibleWidthOfCatalogParent;
		private int visibleWidthOfAddressInfoControl;
		/// <summary>
		/// [0] is the producer tree width and [1] the producer list width; the constructor sets
		/// both to 200.
		/// </summary>
		readonly int[] visibleTreeViewSplitterWidth = new int[2];
		/// <summary>
		/// Set while UpdateToolbarItems changes tool state, so that ToolClick returns at once for
		/// any click event raised by those changes.
		/// </summary>
		private bool supressChangeEvent;
		/// <summary>
		/// Handed to a new AddressSearchForm so it opens with the criteria of the last address
		/// search.
		/// </summary>
		private AddressDataFilter _lastAddressFilter;
		/// <summary>
		/// Icons for category path entries, indexed by (int)PathLocation in BuildCategoryMenu; the
		/// designer keys them catalog, myDocuments and myComputer.
		/// </summary>
		private ImageList imageListCatalogPaths;
		/// <summary>
		/// One-shot flag: when set, UpdateListView opens directory itself instead of the remembered
		/// folder, and then clears the flag.
		/// </summary>
		private bool activateGotoUserDirMenuItem;
		/// <summary>
		/// Extra "CategorySearch" entry for the sort combo. Its Tag stays null until the first
		/// search result adds it, which keeps it from being added twice.
		/// </summary>
		Infragistics.Win.ValueListItem _ValueListItem = new Infragistics.Win.ValueListItem();
		/// <summary>
		/// Occurs when a file is dragged.
		/// </summary>
		[ Category( "Catalog" ) ]
		[ Description( "Occurs when a file is dragged." ) ]
    public event FileEventHandler DragStart;

		/// <summary>
		/// Occurs when the producer database visibility changes.
		/// </summary>
		[Category("Catalog")]
		[Description("Occurs when the producer database visibility changes.")]
		public event CatalogVisibilityEventHandler DatabaseVisibleChange;

		/// <summary>
		/// Static map from folder path prefix to file type category, shared by all Catalog
		/// instances. catListView_CurrenPathChanging uses the loadable types of the first key that
		/// prefixes the new folder, ignoring case.
		/// </summary>
		public static Dictionary<string, IFileTypeCategory> FileTypeCategoryFolders = new Dictionary<string, IFileTypeCategory>();

		public Catalog()
		{
			// Must run first: addressDataInfo, producerListView, the image lists and
			// _ToolbarsManager used below are created there.
			InitializeComponent();

			// Default widths for the producer tree and list, used the first time the database pane
			// is shown.
			visibleTreeViewSplitterWidth[0] = 200;
			visibleTreeViewSplitterWidth[1] = 200;

			// Starting width of the address pane, restored when the Addresses pane is first
			// opened.
			visibleWidthOfAddressInfoControl = addressDataInfo.Width;

			currentCategoryType = CatalogCategoryType.Objects;
			// Each menu gets a Popup handler that rebuilds its items when it opens.
			if (folderContextMenu != null)
			{
				folderContextMenu.Popup += folderContextMenu_Popup;
			}
			if (objectContextMenu != null)
			{
				objectContextMenu.Popup += objectContextMenu_Popup;
			}
			if (textureContextMenu != null)
			{
				textureContextMenu.Popup += textureContextMenu_Popup;
			}
			if (materialContextMenu != null)
			{
				materialContextMenu.Popup += materialContextMenu_Popup;
			}
			if (graphics2DContextMenu != null)
			{
				graphics2DContextMenu.Popup += graphics2DContextMenu_Popup;
			}
			if (objectGroupContextMenu != null)
			{
				objectGroupContextMenu.Popup += objectGroupContextMenu_Popup;
			}
			if (symbolContextMenu != null)
			{
				symbolContextMenu.Popup += symbolContextMenu_Popup;
			}
			if (objectGroupContextMenu != null)
			{
				objectGroupContextMenu.Popup += secondarySymbolContextMenu_Popup;
			}

			// Both arrays get one slot per CatalogCategoryType value, so any category cast to int
			// stays in range as long as the enum values run from zero upward.
			Array s = Enum.GetValues(typeof (CatalogCategoryType));
			productPathsNames = new string[s.Length];
			relativePaths = new string[s.Length];
			// Same value as the DefaultValue attribute of RootDirectory.
			directory = @"C:\";
			// Default sub-folder names; the *Directory properties can overwrite them.
			productPathsNames[0] = "Objects";
			productPathsNames[1] = "Textures";
			productPathsNames[2] = "Materials";
      productPathsNames[6] = "Graphics2D";
			productPathsNames[8] = "AEC";
			productPathsNames[9] = "ObjectGroups";

			//set default properties
			_ActiveCategory = ActiveCategory.Catalog;
			currentCategoryType = CatalogCategoryType.Objects;
			allowDragAndDrop = false;
			// Producer and architects buttons start hidden, matching the DefaultValue of
			// ToolbarFlags.
			catalogToolBarFlags |= CatalogToolbarFlags.NoProducer;
			catalogToolBarFlags |= CatalogToolbarFlags.NoArchitects;

			//add view mode to listboxes
			producerListView.SmallImageList = productViewListImagesSmall;
			// Both image lists are attached here so the smallIcons toggle only has to switch the
			// View.
			producerListView.LargeImageList = productViewListImagesLarge;

			//value list initialisation
      comboBoxProducerSort = _ToolbarsManager.Tools["cmbProducerOptions"] as ComboBoxTool;
			// Empty filter used by the first AddressSearchForm.
			_lastAddressFilter = new AddressDataFilter();
		}

		/// <summary>
		/// Designer-generated setup. Tools are registered once in _ToolbarsManager.Tools and the
		/// two toolbars refer to them by key; the list and tree events and the toolbar ToolClick
		/// and ToolValueChanged events are wired here.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Catalog));
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.OptionSet optionSetSelect = new Infragistics.Win.UltraWinToolbars.OptionSet("Select");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbarLibSelect = new Infragistics.Win.UltraWinToolbars.UltraToolbar("LibrarySelect");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonToolDirUp = new Infragistics.Win.UltraWinToolbars.ButtonTool("DirUp");
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonToolAEC = new Infragistics.Win.UltraWinToolbars.StateButtonTool("AECElements", "");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuToolObjects = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Objects");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuToolTextures = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Textures");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuToolMaterials = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Materials");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuToolGraphics2D = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Graphics2D");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuToolObjectGroups = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ObjectGroups");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonToolSearchProducer = new Infragistics.Win.UltraWinToolbars.ButtonTool("btnSearchProducer");
			Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool2 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool("cmbProducerOptions");
			Infragistics.Win.UltraWinToolbars.ButtonTool btnStartProducerSearch = new Infragistics.Win.UltraWinToolbars.ButtonTool("btnStartProducerSearch");
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonToolSearchPlaner = new Infragistics.Win.UltraWinToolbars.StateButtonTool("SearchPlaner", "");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonToolShowAllAddresses = new Infragistics.Win.UltraWinToolbars.ButtonTool("ShowAllAddresses");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonToolSortAddresses = new Infragistics.Win.UltraWinToolbars.ButtonTool("SortAddresses");
			Infragistics.Win.UltraWinToolbars.UltraToolbar ultraToolbarView1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("CatalogOptions");
			Infragistics.Win.UltraWinToolbars.StateButtonTool smallIcons = new Infragistics.Win.UltraWinToolbars.StateButtonTool("smallIcons", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool openFile = new Infragistics.Win.UltraWinToolbars.StateButtonTool("openFile", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonToolCatalog = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Catalog", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonToolShowProducer = new Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowProducer", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonToolArchitects = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Architects", "");
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonToolUserCatalog = new Infragistics.Win.UltraWinToolbars.StateButtonTool("UserCatalog", "");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("DirUp");
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool12 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("AECElements", "");
			Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool15 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("smallIcons", "");
			Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ComboBoxTool comboBoxTool3 = new Infragistics.Win.UltraWinToolbars.ComboBoxTool("cmbProducerOptions");
			Infragistics.Win.ValueList valueListCmbProducerOptions = new Infragistics.Win.ValueList(0);
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("btnStartProducerSearch");
			Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool("btnSearchProducer");
			Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool18 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("SearchPlaner", "");
			Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool19 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Catalog", "");
			Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool20 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowProducer", "");
			Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool21 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("Architects", "");
			Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.TextBoxTool textBoxTool1 = new Infragistics.Win.UltraWinToolbars.TextBoxTool("PLzMin");
			Infragistics.Win.UltraWinToolbars.TextBoxTool textBoxTool2 = new Infragistics.Win.UltraWinToolbars.TextBoxTool("PLZMax");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ShowAllAddresses");
			Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool22 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("openFile", "");
			Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SortAddresses");
			Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.StateButtonTool stateButtonTool26 = new Infragistics.Win.UltraWinToolbars.StateButtonTool("UserCatalog", "");
			Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool4 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Objects");
			Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool("UserObjects");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Eigene Dateien");
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool16 = new Infragistics.Win.UltraWinToolbars.ButtonTool("UserObjects");
			Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool18 = new Infragistics.Win.UltraWinToolbars.ButtonTool("EditDirs");
			Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Textures");
			Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool6 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Materials");
			Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool8 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Graphics2D");
			Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool10 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ObjectGroups");
			Infragistics.Win.Appearance appearance30 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool buttonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("AddCurrentDir");
			Infragistics.Win.Appearance appearance31 = new Infragistics.Win.Appearance();
			this.splitterProductTrees = new System.Windows.Forms.Splitter();
			this.producerListView = new System.Windows.Forms.ListView();
			this.productViewListImagesSmall = new System.Windows.Forms.ImageList();
			this.productViewListImagesLarge = new System.Windows.Forms.ImageList();
			this._CatalogToolbarsDockAreaLeft = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this._ToolbarsManager = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager();
			this._CatalogToolbarsDockAreaRight = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this._CatalogToolbarsDockAreaTop = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this._CatalogToolbarsDockAreaBottom = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this._ProducerCatalogTreeView = new Torvolio.CyGUI.Controls.CatalogTreeView.CatalogTreeView();
			this._CatalogListView = new Torvolio.CyGUI.Controls.CatalogListView();
			this.imageListCatalogPaths = new System.Windows.Forms.ImageList();
			this.addressDataInfo = new Torvolio.CyCatalog.Addresses.AdressDataInfoControl();
			((System.ComponentModel.ISupportInitialize)(this._ToolbarsManager)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this._CatalogListView)).BeginInit();
			this.SuspendLayout();
			// 
			// splitterProductTrees
			// 
			resources.ApplyResources(this.splitterProductTrees, "splitterProductTrees");
			this.splitterProductTrees.Name = "splitterProductTrees";
			this.splitterProductTrees.TabStop = false;
			// 
			// producerListView
			// 
			resources.ApplyResources(this.producerListView, "producerListView");
			this.producerListView.HideSelection = false;
			this.producerListView.Name = "producerListView";
			this.producerListView.UseCompatibleStateImageBehavior = false;
			this.producerListView.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.producerListView_ItemDrag);
			this.producerListView.SelectedIndexChanged += new System.EventHandler(this.producerListView_SelectedIndexChanged);
			this.producerListView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.producerListView_MouseDoubleClick);
			// 
			// productViewListImagesSmall
			// 
			this.productViewListImagesSmall.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("productViewListImagesSmall.ImageStream")));
			this.productViewListImagesSmall.TransparentColor = System.Drawing.Color.Transparent;
			this.productViewListImagesSmall.Images.SetKeyName(0, "category24.png");
			this.productViewListImagesSmall.Images.SetKeyName(1, "company24.png");
			this.productViewListImagesSmall.Images.SetKeyName(2, "inet24.png");
			this.productViewListImagesSmall.Images.SetKeyName(3, "info24.png");
			this.productViewListImagesSmall.Images.SetKeyName(4, "product24.png");
			// 
			// productViewListImagesLarge
			// 
			this.productViewListImagesLarge.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("productViewListImagesLarge.ImageStream")));
			this.productViewListImagesLarge.TransparentColor = System.Drawing.Color.Transparent;
			this.productViewListImagesLarge.Images.SetKeyName(0, "category48.png");
			this.productViewListImagesLarge.Images.SetKeyName(1, "company48.png");
			this.productViewListImagesLarge.Images.SetKeyName(2, "inet48.png");
			this.productViewListImagesLarge.Images.SetKeyName(3, "info48.png");
			this.productViewListImagesLarge.Images.SetKeyName(4, "product48.png");
			// 
			// _CatalogToolbarsDockAreaLeft
			// 
			this._CatalogToolbarsDockAreaLeft.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._CatalogToolbarsDockAreaLeft.BackColor = System.Drawing.Color.FromArgb(140, 170, 200);
			this._CatalogToolbarsDockAreaLeft.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
			this._CatalogToolbarsDockAreaLeft.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._CatalogToolbarsDockAreaLeft, "catalogToolbarsDockAreaLeft");
			this._CatalogToolbarsDockAreaLeft.Name = "catalogToolbarsDockAreaLeft";
			this._CatalogToolbarsDockAreaLeft.ToolbarsManager = this._ToolbarsManager;
			// 
			// _ToolbarsManager
			// 
			this._ToolbarsManager.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.True;
			appearance1.BackColor = System.Drawing.Color.FromArgb(140, 170, 200);
			appearance1.BackColor2 = System.Drawing.Color.FromArgb(228, 238, 248);
			appearance1.BackColorDisabled = System.Drawing.Color.FromArgb(227, 235, 242);
			appearance1.BackColorDisabled2 = System.Drawing.Color.FromArgb(249, 252, 254);
			appearance1.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
			appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
			this._ToolbarsManager.Appearance = appearance1;
			this._ToolbarsManager.DesignerFlags = 1;
			this._ToolbarsManager.DockWithinContainer = this;
			this._ToolbarsManager.ImageSizeLarge = new System.Drawing.Size(24, 24);
			this._ToolbarsManager.ImageSizeSmall = new System.Drawing.Size(24, 24);
			this._ToolbarsManager.LockToolbars = true;
			this._ToolbarsManager.MdiMergeable = false;
			optionSetSelect.AllowAllUp = false;
			this._ToolbarsManager.OptionSets.Add(optionSetSelect);
			this._ToolbarsManager.ShowFullMenusDelay = 0;
			ultraToolbarLibSelect.DockedColumn = 0;
			ultraToolbarLibSelect.DockedRow = 0;
			ultraToolbarLibSelect.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonToolDirUp,
            stateButtonToolAEC,
            popupMenuToolObjects,
            popupMenuToolTextures,
            popupMenuToolMaterials,
            popupMenuToolGraphics2D,
            popupMenuToolObjectGroups,
            buttonToolSearchProducer,
            comboBoxTool2,
            btnStartProducerSearch,
            stateButtonToolSearchPlaner,
            buttonToolShowAllAddresses,
            buttonToolSortAddresses});
			ultraToolbarLibSelect.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarLibSelect.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarLibSelect.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarLibSelect.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarLibSelect.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarLibSelect.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarLibSelect.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(ultraToolbarLibSelect, "ultraToolbar1");
			ultraToolbarView1.DockedColumn = 0;
			ultraToolbarView1.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
			ultraToolbarView1.DockedRow = 0;
			openFile.InstanceProps.IsFirstInGroup = true;
			stateButtonToolCatalog.InstanceProps.IsFirstInGroup = true;
			ultraToolbarView1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            smallIcons,
            openFile,
            stateButtonToolCatalog,
            stateButtonToolShowProducer,
            stateButtonToolArchitects,
            stateButtonToolUserCatalog});
			ultraToolbarView1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarView1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarView1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarView1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarView1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarView1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			ultraToolbarView1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(ultraToolbarView1, "ultraToolbar2");
			this._ToolbarsManager.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            ultraToolbarLibSelect,
            ultraToolbarView1});
			appearance2.Image = ((object)(resources.GetObject("appearance2.Image")));
			buttonTool6.SharedPropsInternal.AppearancesLarge.Appearance = appearance2;
			appearance3.Image = ((object)(resources.GetObject("appearance3.Image")));
			buttonTool6.SharedPropsInternal.AppearancesSmall.Appearance = appearance3;
			resources.ApplyResources(buttonTool6.SharedPropsInternal, "buttonTool6.SharedPropsInternal");
			buttonTool6.SharedPropsInternal.Enabled = false;
			buttonTool6.ForceApplyResources = "SharedPropsInternal";
			appearance4.Image = ((object)(resources.GetObject("appearance4.Image")));
			stateButtonTool12.SharedPropsInternal.AppearancesLarge.Appearance = appearance4;
			appearance5.Image = ((object)(resources.GetObject("appearance5.Image")));
			stateButtonTool12.SharedPropsInternal.AppearancesSmall.Appearance = appearance5;
			resources.ApplyResources(stateButtonTool12.SharedPropsInternal, "stateButtonTool12.SharedPropsInternal");
			stateButtonTool12.ForceApplyResources = "SharedPropsInternal";
			appearance6.Image = ((object)(resources.GetObject("appearance6.Image")));
			stateButtonTool15.SharedPropsInternal.AppearancesLarge.Appearance = appearance6;
			appearance7.Image = ((object)(resources.GetObject("appearance7.Image")));
			stateButtonTool15.SharedPropsInternal.AppearancesSmall.Appearance = appearance7;
			resources.ApplyResources(stateButtonTool15.SharedPropsInternal, "stateButtonTool15.SharedPropsInternal");
			stateButtonTool15.ForceApplyResources = "SharedPropsInternal";
			comboBoxTool3.MaxLength = 30;
			comboBoxTool3.SharedPropsInternal.MaxWidth = 30;
			comboBoxTool3.SharedPropsInternal.MinWidth = 20;
			comboBoxTool3.SharedPropsInternal.Width = 148;
			resources.ApplyResources(comboBoxTool3, "comboBoxTool2");
			valueListCmbProducerOptions.DropDownListWidth = 148;
			valueListCmbProducerOptions.MaxDropDownItems = 100;
			valueListCmbProducerOptions.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
			valueListItem1.DataValue = "ValueListItem0";
			resources.ApplyResources(valueListItem1, "valueListItem1");
			valueListItem1.Tag = "AllProducer";
			valueListItem1.ForceApplyResources = "";
			valueListItem3.DataValue = "ValueListItem2";
			resources.ApplyResources(valueListItem3, "valueListItem3");
			valueListItem3.Tag = "Categoriesascending";
			valueListItem3.ForceApplyResources = "";
			valueListItem2.DataValue = "ValueListItem1";
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem2.Tag = "CategoriesStructured";
			valueListItem2.ForceApplyResources = "";
			valueListCmbProducerOptions.ValueListItems.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem3,
            valueListItem2});
			comboBoxTool3.ValueList = valueListCmbProducerOptions;
			comboBoxTool3.ForceApplyResources = "";
			appearance8.Image = ((object)(resources.GetObject("appearance8.Image")));
			buttonTool7.SharedPropsInternal.AppearancesLarge.Appearance = appearance8;
			appearance9.Image = ((object)(resources.GetObject("appearance9.Image")));
			buttonTool7.SharedPropsInternal.AppearancesSmall.Appearance = appearance9;
			resources.ApplyResources(buttonTool7.SharedPropsInternal, "buttonTool7.SharedPropsInternal");
			buttonTool7.ForceApplyResources = "SharedPropsInternal";
			appearance10.Image = ((object)(resources.GetObject("appearance10.Image")));
			buttonTool8.SharedPropsInternal.AppearancesSmall.Appearance = appearance10;
			resources.ApplyResources(buttonTool8.SharedPropsInternal, "buttonTool8.SharedPropsInternal");
			buttonTool8.ForceApplyResources = "SharedPropsInternal";
			appearance11.Image = ((object)(resources.GetObject("appearance11.Image")));
			stateButtonTool18.SharedPropsInternal.AppearancesSmall.Appearance = appearance11;
			resources.ApplyResources(stateButtonTool18.SharedPropsInternal, "stateButtonTool18.SharedPropsInternal");
			stateButtonTool18.ForceApplyResources = "SharedPropsInternal";
			appearance12.Image = ((object)(resources.GetObject("appearance12.Image")));
			stateButtonTool19.SharedPropsInternal.AppearancesSmall.Appearance = appearance12;
			resources.ApplyResources(stateButtonTool19.SharedPropsInternal, "stateButtonTool19.SharedPropsInternal");
			stateButtonTool19.ForceApplyResources = "SharedPropsInternal";
			appearance13.Image = ((object)(resources.GetObject("appearance13.Image")));
			stateButtonTool20.SharedPropsInternal.AppearancesLarge.Appearance = appearance13;
			appearance14.Image = ((object)(resources.GetObject("appearance14.Image")));
			stateButtonTool20.SharedPropsInternal.AppearancesSmall.Appearance = appearance14;
			resources.ApplyResources(stateButtonTool20.SharedPropsInternal, "stateButtonTool20.SharedPropsInternal");
			stateButtonTool20.ForceApplyResources = "SharedPropsInternal";
			appearance15.Image = ((object)(resources.GetObject("appearance15.Image")));
			stateButtonTool21.SharedPropsInternal.AppearancesSmall.Appearance = appearance15;
			resources.ApplyResources(stateButtonTool21.SharedPropsInternal, "stateButtonTool21.SharedPropsInternal");
			stateButtonTool21.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources(textBoxTool1.SharedPropsInternal, "textBoxTool1.SharedPropsInternal");
			textBoxTool1.SharedPropsInternal.Width = 30;
			textBoxTool1.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources(textBoxTool2.SharedPropsInternal, "textBoxTool2.SharedPropsInternal");
			textBoxTool2.SharedPropsInternal.Width = 30;
			textBoxTool2.ForceApplyResources = "SharedPropsInternal";
			appearance16.Image = ((object)(resources.GetObject("appearance16.Image")));
			buttonTool9.SharedPropsInternal.AppearancesSmall.Appearance = appearance16;
			resources.ApplyResources(buttonTool9.SharedPropsInternal, "buttonTool9.SharedPropsInternal");
			buttonTool9.SharedPropsInternal.Enabled = false;
			buttonTool9.ForceApplyResources = "SharedPropsInternal";
			appearance17.Image = ((object)(resources.GetObject("appearance17.Image")));
			stateButtonTool22.SharedPropsInternal.AppearancesLarge.Appearance = appearance17;
			appearance18.Image = ((object)(resources.GetObject("appearance18.Image")));
			stateButtonTool22.SharedPropsInternal.AppearancesSmall.Appearance = appearance18;
			resources.ApplyResources(stateButtonTool22.SharedPropsInternal, "stateButtonTool22.SharedPropsInternal");
			stateButtonTool22.ForceApplyResources = "SharedPropsInternal";
			appearance19.Image = ((object)(resources.GetObject("appearance19.Image")));
			buttonTool10.SharedPropsInternal.AppearancesLarge.Appearance = appearance19;
			appearance20.Image = ((object)(resources.GetObject("appearance20.Image")));
			buttonTool10.SharedPropsInternal.AppearancesSmall.Appearance = appearance20;
			resources.ApplyResources(buttonTool10.SharedPropsInternal, "buttonTool10.SharedPropsInternal");
			buttonTool10.ForceApplyResources = "SharedPropsInternal";
			appearance21.Image = ((object)(resources.GetObject("appearance21.Image")));
			stateButtonTool26.SharedPropsInternal.AppearancesSmall.Appearance = appearance21;
			resources.ApplyResources(stateButtonTool26.SharedPropsInternal, "stateButtonTool26.SharedPropsInternal");
			stateButtonTool26.SharedPropsInternal.Enabled = false;
			stateButtonTool26.SharedPropsInternal.Visible = false;
			stateButtonTool26.ForceApplyResources = "SharedPropsInternal";
			popupMenuTool4.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton;
			popupMenuTool4.Settings.PopupStyle = Infragistics.Win.UltraWinToolbars.PopupStyle.Menu;
			appearance22.Image = ((object)(resources.GetObject("appearance22.Image")));
			popupMenuTool4.SharedPropsInternal.AppearancesLarge.Appearance = appearance22;
			appearance23.Image = ((object)(resources.GetObject("appearance23.Image")));
			popupMenuTool4.SharedPropsInternal.AppearancesSmall.Appearance = appearance23;
			popupMenuTool4.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText;
			popupMenuTool4.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool11});
			resources.ApplyResources(popupMenuTool4.SharedPropsInternal, "popupMenuTool4.SharedPropsInternal");
			popupMenuTool4.ForceApplyResources = "SharedPropsInternal";
			resources.ApplyResources(buttonTool12.SharedPropsInternal, "buttonTool12.SharedPropsInternal");
			buttonTool12.ForceApplyResources = "SharedPropsInternal";
			appearance24.Image = ((object)(resources.GetObject("appearance24.Image")));
			buttonTool16.SharedPropsInternal.AppearancesSmall.Appearance = appearance24;
			resources.ApplyResources(buttonTool16.SharedPropsInternal, "buttonTool16.SharedPropsInternal");
			buttonTool16.ForceApplyResources = "SharedPropsInternal";
			appearance25.Image = ((object)(resources.GetObject("appearance25.Image")));
			buttonTool18.SharedPropsInternal.AppearancesSmall.Appearance = appearance25;
			resources.ApplyResources(buttonTool18.SharedPropsInternal, "buttonTool18.SharedPropsInternal");
			buttonTool18.ForceApplyResources = "SharedPropsInternal";
			popupMenuTool2.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton;
			appearance26.Image = ((object)(resources.GetObject("appearance26.Image")));
			popupMenuTool2.SharedPropsInternal.AppearancesLarge.Appearance = appearance26;
			appearance27.Image = ((object)(resources.GetObject("appearance27.Image")));
			popupMenuTool2.SharedPropsInternal.AppearancesSmall.Appearance = appearance27;
			resources.ApplyResources(popupMenuTool2.SharedPropsInternal, "popupMenuTool2.SharedPropsInternal");
			popupMenuTool2.ForceApplyResources = "SharedPropsInternal";
			popupMenuTool6.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton;
			appearance28.Image = ((object)(resources.GetObject("appearance28.Image")));
			popupMenuTool6.SharedPropsInternal.AppearancesSmall.Appearance = appearance28;
			resources.ApplyResources(popupMenuTool6.SharedPropsInternal, "popupMenuTool6.SharedPropsInternal");
			popupMenuTool6.ForceApplyResources = "SharedPropsInternal";
			popupMenuTool8.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton;
			appearance29.Image = ((object)(resources.GetObject("appearance29.Image")));
			popupMenuTool8.SharedPropsInternal.AppearancesSmall.Appearance = appearance29;
			resources.ApplyResources(popupMenuTool8.SharedPropsInternal, "popupMenuTool8.SharedPropsInternal");
			popupMenuTool8.ForceApplyResources = "SharedPropsInternal";
			popupMenuTool10.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton;
			appearance30.Image = ((object)(resources.GetObject("appearance30.Image")));
			popupMenuTool10.SharedPropsInternal.AppearancesSmall.Appearance = appearance30;
			resources.ApplyResources(popupMenuTool10.SharedPropsInternal, "popupMenuTool10.SharedPropsInternal");
			popupMenuTool10.ForceApplyResources = "SharedPropsInternal";
			appearance31.Image = ((object)(resources.GetObject("appearance31.Image")));
			buttonTool1.SharedPropsInternal.AppearancesSmall.Appearance = appearance31;
			resources.ApplyResources(buttonTool1.SharedPropsInternal, "buttonTool11.SharedPropsInternal");
			buttonTool1.ForceApplyResources = "SharedPropsInternal";
			this._ToolbarsManager.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            buttonTool6,
            stateButtonTool12,
            stateButtonTool15,
            comboBoxTool3,
            buttonTool7,
            buttonTool8,
            stateButtonTool18,
            stateButtonTool19,
            stateButtonTool20,
            stateButtonTool21,
            textBoxTool1,
            textBoxTool2,
            buttonTool9,
            stateButtonTool22,
            buttonTool10,
            stateButtonTool26,
            popupMenuTool4,
            buttonTool12,
            buttonTool16,
            buttonTool18,
            popupMenuTool2,
            popupMenuTool6,
            popupMenuTool8,
            popupMenuTool10,
            buttonTool1});
			this._ToolbarsManager.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
			this._ToolbarsManager.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
			this._ToolbarsManager.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this._ToolbarsManager_ToolClick);
			this._ToolbarsManager.ToolValueChanged += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this._ToolbarsManager_ToolValueChanged);
			// 
			// _CatalogToolbarsDockAreaRight
			// 
			this._CatalogToolbarsDockAreaRight.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._CatalogToolbarsDockAreaRight.BackColor = System.Drawing.Color.FromArgb(140, 170, 200);
			this._CatalogToolbarsDockAreaRight.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
			this._CatalogToolbarsDockAreaRight.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._CatalogToolbarsDockAreaRight, "catalogToolbarsDockAreaRight");
			this._CatalogToolbarsDockAreaRight.Name = "catalogToolbarsDockAreaRight";
			this._CatalogToolbarsDockAreaRight.ToolbarsManager = this._ToolbarsManager;
			// 
			// _CatalogToolbarsDockAreaTop
			// 
			this._CatalogToolbarsDockAreaTop.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._CatalogToolbarsDockAreaTop.BackColor = System.Drawing.Color.FromArgb(140, 170, 200);
			this._CatalogToolbarsDockAreaTop.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
			this._CatalogToolbarsDockAreaTop.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._CatalogToolbarsDockAreaTop, "catalogToolbarsDockAreaTop");
			this._CatalogToolbarsDockAreaTop.Name = "catalogToolbarsDockAreaTop";
			this._CatalogToolbarsDockAreaTop.ToolbarsManager = this._ToolbarsManager;
			// 
			// _CatalogToolbarsDockAreaBottom
			// 
			this._CatalogToolbarsDockAreaBottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this._CatalogToolbarsDockAreaBottom.BackColor = System.Drawing.Color.FromArgb(140, 170, 200);
			this._CatalogToolbarsDockAreaBottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			this._CatalogToolbarsDockAreaBottom.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this._CatalogToolbarsDockAreaBottom, "catalogToolbarsDockAreaBottom");
			this._CatalogToolbarsDockAreaBottom.Name = "catalogToolbarsDockAreaBottom";
			this._CatalogToolbarsDockAreaBottom.ToolbarsManager = this._ToolbarsManager;
			// 
			// _ProducerCatalogTreeView
			// 
			resources.ApplyResources(this._ProducerCatalogTreeView, "ctvProducerCatalogs");
			this._ProducerCatalogTreeView.HideSelection = false;
			this._ProducerCatalogTreeView.Name = "ctvProducerCatalogs";
			this._ProducerCatalogTreeView.CatalogTreeNodeDoubleClick += new Torvolio.CyGUI.Controls.CatalogTreeView.TreeNodeEventHandler(_ProducerCatalogTreeView_TreeNodeDoubleClick);
			this._ProducerCatalogTreeView.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this._ProducerCatalogTreeView_ItemDrag);
			// 
			// _CatalogListView
			// 
			this._CatalogListView.AutoUpdate = true;
			this._CatalogListView.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this._CatalogListView.CatalogView = Torvolio.CyGUI.Controls.CatalogViewType.LargeIcon;
			this._CatalogListView.DisplayFilter = null;
			resources.ApplyResources(this._CatalogListView, "catListView");
			this._CatalogListView.HideSelection = false;
			this._CatalogListView.Name = "catListView";
			this._CatalogListView.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this._CatalogListView.ItemDoubleClick += new Torvolio.CyGUI.Controls.CatalogItemEventHandler(this.catListView_ItemDoubleClick);
			this._CatalogListView.CurrenPathChanging += new Torvolio.CyGUI.Controls.CatalogPathEventHandler(this.catListView_CurrenPathChanging);
			this._CatalogListView.CurrenPathChanged += new Torvolio.CyGUI.Controls.CatalogPathEventHandler(this.catListView_CurrenPathChanged);
			this._CatalogListView.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.catListView_ItemDrag);
			// 
			// imageListCatalogPaths
			// 
			this.imageListCatalogPaths.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListCatalogPaths.ImageStream")));
			this.imageListCatalogPaths.TransparentColor = System.Drawing.Color.Transparent;
			this.imageListCatalogPaths.Images.SetKeyName(0, "catalog");
			this.imageListCatalogPaths.Images.SetKeyName(1, "myDocuments");
			this.imageListCatalogPaths.Images.SetKeyName(2, "myComputer");
			// 
			// addressDataInfo
			// 
			this.addressDataInfo.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(220)))), ((int)(((byte)(240)))));
			this.addressDataInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			resources.ApplyResources(this.addressDataInfo, "addressDataInfo");
			this.addressDataInfo.Name = "addressDataInfo";
			// 
			// Catalog
			// 
			this.AllowDrop = true;
			this.Controls.Add(this.addressDataInfo);
			this.Controls.Add(this.producerListView);
			this.Controls.Add(this.splitterProductTrees);
			this.Controls.Add(this._ProducerCatalogTreeView);
			this.Controls.Add(this._CatalogListView);
			this.Controls.Add(this._CatalogToolbarsDockAreaLeft);
			this.Controls.Add(this._CatalogToolbarsDockAreaRight);
			this.Controls.Add(this._CatalogToolbarsDockAreaBottom);
			this.Controls.Add(this._CatalogToolbarsDockAreaTop);
			this.Name = "Catalog";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this._ToolbarsManager)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this._CatalogListView)).EndInit();
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Releases the component container when disposing, then lets the base control dispose its
		/// child controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Central toolbar dispatcher. Items inside a popup menu are handled first: the two fixed
		/// entries edit the path settings and return, while any other entry is a user folder whose
		/// owning menu key becomes the switch key, so picking a folder in the "Textures" menu also
		/// selects the Textures category.
		/// </summary>
		private void _ToolbarsManager_ToolClick(object sender,
		                                        Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
		{
			// Ignore clicks raised while UpdateToolbarItems sets Checked or Visible.
			if (supressChangeEvent)
			{
				return;
			}

			string key;
			if (e.Tool.Owner is Infragistics.Win.UltraWinToolbars.PopupMenuTool)
			{
				// Modify Pathsettings
				if (e.Tool.Key == "EditDirs")
				{
					// Opens the path settings dialog; on OK the menus are rebuilt and saved and
					// the list is reloaded, so new or removed folders show at once.
					if (((CyDialogData) CyCore.Application.Settings.Path).ShowDialog() == DialogResult.OK)
					{
						UpdateCategoryMenus(true);
						UpdateListView();
					}
					return;
				}
				if (e.Tool.Key == "AddCurrentDir")
				{
					var ownerMenu =
						e.Tool.Owner as
							Infragistics.Win.UltraWinToolbars.PopupMenuTool;
					if (ownerMenu != null)
					{
						// Adds the folder now shown in the list view to the path list of the menu
						// that was clicked, using the last path segment as the display name;
						// C:\Lib\Chairs is listed as "Chairs".
						var pathListItem = new PathListItem(_CatalogListView.CurrentPath,
						                                    Path.GetFileName(_CatalogListView.CurrentPath));
						switch (ownerMenu.Key)
						{
							case "Objects":
								CyCore.Application.Settings.Path.ObjectPaths.Add(pathListItem);
								break;
							case "Textures":
								CyCore.Application.Settings.Path.TexturePaths.Add(pathListItem);
								break;
							case "Materials":
								CyCore.Application.Settings.Path.MaterialPaths.Add(pathListItem);
								break;
							case "ObjectGroups":
								CyCore.Application.Settings.Path.ObjectGroupPaths.Add(pathListItem);
								break;
							case "Graphics2D":
								CyCore.Application.Settings.Path.Graphics2DPaths.Add(pathListItem);
								break;
						}
						// Passing true writes the changed paths out before the menus are rebuilt.
						UpdateCategoryMenus(true);
						UpdateListView();
					}
					return;
				}

				// jump to an item to user catalogs
				activateGotoUserDirMenuItem = true;

				// The flag set above is set even when the item has no PathListItem, so
				// UpdateListView then opens directory as it stands rather than the remembered
				// folder.
				key =
					((Infragistics.Win.UltraWinToolbars.PopupMenuTool)
					 e.Tool.Owner).Key;
				// BuildCategoryMenu stores the PathListItem in SharedProps.Tag; a hit replaces
				// directory with that folder.
				var userPath = e.Tool.SharedProps.Tag as PathListItem;
				if (userPath != null)
				{
					directory = userPath.Path;
					activateGotoUserDirMenuItem = true;
				}
			}
			else
			{
				// Tools on the toolbars themselves are dispatched by their own key.
				key = e.Tool.Key;
			}
			switch (key)
			{
				case "DirUp":
					// The list view moves one level up; CurrenPathChanged then updates the DirUp
					// state.
					_CatalogListView.InvokeDirUp();
					break;
				// Category cases: switch the category and reload the list; with desktop
				// composition on, a Refresh repaints the control afterwards.
				case "AECElements":
					currentCategoryType = CatalogCategoryType.AEC;
					UpdateListView();
					if (SystemConfig.IsDwmCompositionEnabled)
					{
						Refresh();
					}
					break;
				case "Objects":
					currentCategoryType = CatalogCategoryType.Objects;
					UpdateListView();
					if (SystemConfig.IsDwmCompositionEnabled)
					{
						Refresh();
					}
					break;
				case "Textures":
					currentCategoryType = CatalogCategoryType.Textures;
					UpdateListView();
					if (SystemConfig.IsDwmCompositionEnabled)
					{
						Refresh();
					}
					break;
				case "Materials":
					currentCategoryType = CatalogCategoryType.Materials;
					UpdateListView();
					if (SystemConfig.IsDwmCompositionEnabled)
					{
						Refresh();
					}
					break;
				// Graphics2D reloads the list without the extra Refresh done for the other
				// categories.
				case "Graphics2D":
					currentCategoryType = CatalogCategoryType.Graphics2D;
					UpdateListView();
					break;
				case "ObjectGroups":
					currentCategoryType = CatalogCategoryType.ObjectGroups;
					UpdateListView();
					if (SystemConfig.IsDwmCompositionEnabled)
					{
						Refresh();
					}
					break;
				case "btnSearchProducer":
					{
						// Looks for an open producer search form among the MDI form's owned forms
						// by exact type; only a new form is created and subscribed, so the result
						// handler is attached once per form.
						ProducerSearchForm producerSearchForm = null;
// ReSharper disable GenericEnumeratorNotDisposed
						foreach (Form ownedForm in CyCore.Application.MDIForm.OwnedForms)
// ReSharper restore GenericEnumeratorNotDisposed
						{
							if (ownedForm.GetType() == typeof(ProducerSearchForm))
							{
								producerSearchForm = ownedForm as ProducerSearchForm;
								break;
							}
						}
						if (producerSearchForm == null)
						{
							producerSearchForm = new ProducerSearchForm();
							producerSearchForm.ProducerCatalogSearchClicked += ShowProducerSearchResult;
							producerSearchForm.Show(CyCore.Application.MDIWindow);
						}
						producerSearchForm.Focus();
					}
					break;
				case "btnStartProducerSearch":
					{
						// Same single-instance lookup as above, for the product search form and
						// its result handler.
						ProductSearchForm productSearchForm = null;
// ReSharper disable GenericEnumeratorNotDisposed
						foreach (Form ownedForm in CyCore.Application.MDIForm.OwnedForms)
// ReSharper restore GenericEnumeratorNotDisposed
						{
							if (ownedForm.GetType() == typeof(ProductSearchForm))
							{
								productSearchForm = ownedForm as ProductSearchForm;
								break;
							}
						}
						if (productSearchForm == null)
						{
							productSearchForm = new ProductSearchForm();
							productSearchForm.ProducerCatalogSearchClicked += ShowProductSearchResult;
							productSearchForm.Show(CyCore.Application.MDIWindow);
						}
						productSearchForm.Focus();
					}
					break;
				case "smallIcons":
					// The state button has already toggled when ToolClick runs, so Checked here is
					// the new state.
					if (((StateButtonTool)_ToolbarsManager.Tools["smallIcons"]).Checked)
					{
						_CatalogListView.CatalogView = CatalogViewType.SmallIcon;
						producerListView.View = View.SmallIcon;
					}
					else
					{
						_CatalogListView.CatalogView = CatalogViewType.LargeIcon;
						producerListView.View = View.LargeIcon;
					}

					if (SystemConfig.IsDwmCompositionEnabled)
					{
						Refresh();
					}
					break;
				case "openFile":
					OpenFile();
					break;
				case "ShowProducer":
					// Entering the database pane saves the category, resets the filter to all
					// producers, seeds pcLastSelectedFilter on first use and fills the tree.
					// SwitchActiveCategoryTo clears the tree, so filling must come after it.
					if (_ActiveCategory != ActiveCategory.DataBase)
					{
						SwitchActiveCategoryTo(ActiveCategory.DataBase);
						savedCategoryType = currentCategoryType;
						pcCurrentFilter = new ProducerCatalogFilterProduct("","", CatalogFilterEnum.Producer, false);
						if (pcLastSelectedFilter == null)
						{
							pcLastSelectedFilter = pcCurrentFilter;
						}
						ShowProducerCatalog(true, false, false);
					}
					// The visibility event is raised on every ShowProducer click, even when the
					// database pane was already active.
					if (DatabaseVisibleChange != null)
					{
						DatabaseVisibleChange(this, new CatalogVisibilityEventArgs(_ActiveCategory == ActiveCategory.DataBase));
					}
					if (SystemConfig.IsDwmCompositionEnabled)
					{
						// The grandparent control is the one whose width SwitchActiveCategoryTo
						// adjusts, so it is the one repainted.
						Parent.Parent.Refresh();
					}
					break;
				case "Architects":
					// Switches panes only; the address list is filled by the search or
					// ShowAllAddresses buttons.
					SwitchActiveCategoryTo(ActiveCategory.Addresses);
					break;
				case "Catalog":
					if (_ActiveCategory != ActiveCategory.Catalog)
					{
						SwitchActiveCategoryTo(ActiveCategory.Catalog);
						// Restores the category saved on entry to the database pane and picks its
						// context menu.
						currentCategoryType = savedCategoryType;
						SetContextMenu();
					}
					break;
				case "SearchPlaner":
					// Single-instance lookup for the address search form, as for the producer
					// search forms.
					AddressSearchForm addressSearchForm = null;
// ReSharper disable GenericEnumeratorNotDisposed
					foreach (Form ownedForm in CyCore.Application.MDIForm.OwnedForms)
// ReSharper restore GenericEnumeratorNotDisposed
					{
						if (ownedForm.GetType() == typeof(AddressSearchForm))
						{
							addressSearchForm = ownedForm as AddressSearchForm;
							break;
						}
					}
					if (addressSearchForm == null)
					{
						addressSearchForm = new AddressSearchForm(_lastAddressFilter);
						addressSearchForm.AddressSearchClicked += addressSearchForm_AddressSearchClicked;
						addressSearchForm.Show(CyCore.Application.MDIWindow);
					}
					addressSearchForm.Focus();
					break;
				// Loads every address and disables this button; a filtered search in
				// addressSearchForm_AddressSearchClicked enables it again.
				case "ShowAllAddresses":
					var addressDataHandler = new AddressDataHandler();
					var addresses = addressDataHandler.ReadAddressData();
					addressDataInfo.FillList(addresses);
					_ToolbarsManager.Tools["ShowAllAddresses"].SharedProps.Enabled = false;
					break;
				case "SortAddresses":
					addressDataInfo.Sort();
					break;
				case "UserCatalog":
					UpdateListView();
					break;
			}
			// Runs after every handled click so check marks and visibility match the new state.
			UpdateToolbarItems();
		}


		/// <summary>
		///   Shows the folder of the current catalog category in the list view.
		/// </summary>
		protected void UpdateListView()
		{
			// Chooses the folder to open: the one last visited for the current category, or
			// directory when a user folder was just picked; if the remembered folder is empty or
			// gone, directory is reset to GlobalConfig.CatalogPath and the category sub-folder is
			// used. With CatalogPath D:\Cat and Textures active, that gives D:\Cat\Textures.
			string currentDirectory = relativePaths[(int) currentCategoryType];

			if (activateGotoUserDirMenuItem)
			{
				currentDirectory = directory;
			}
			else if (string.IsNullOrEmpty(currentDirectory) || !Directory.Exists(currentDirectory))
			{
				directory = GlobalConfig.CatalogPath;
				currentDirectory = Path.Combine(directory,
				                                productPathsNames[(int) currentCategoryType]);
			}
			// Cleared here so the user-folder override applies to this single call.
			activateGotoUserDirMenuItem = false;

      // Set the RootPath in the ListView control. This makes navigation
      // relative to the Catalog path.
      string strRootDirectory = Path.Combine( directory,
																							productPathsNames[ (int) currentCategoryType ] ) ;

			// Falls back to the category root when no folder was found above.
			if ( string.IsNullOrEmpty( currentDirectory ) )
      {
        currentDirectory = strRootDirectory;
      }

      // A folder that does not exist leaves the list view as it is.
      if ( ! Directory.Exists( currentDirectory ) )
        return ;


      // RootPath is changed with AutoUpdate off, and AutoUpdate is on again before CurrentPath is
      // set, so only the CurrentPath assignment runs with updates enabled.
      _CatalogListView.AutoUpdate = false ;
      _CatalogListView.RootPath = strRootDirectory ;
      _CatalogListView.AutoUpdate = true ;
			_CatalogListView.CurrentPath = currentDirectory;

      // DirUp is only enabled below the root.
      if ( _CatalogListView.IsRoot )
        _ToolbarsManager.Tools[ "DirUp" ].SharedProps.Enabled = false ;
      else
        _ToolbarsManager.Tools[ "DirUp" ].SharedProps.Enabled = true ;

			// Keeps the context menu in line with the category just shown.
			SetContextMenu();
    }
    #region properties

		/// <summary>
		/// Base library path of this control.
		/// </summary>
		[ Category( "Catalog" ) ]
    [DefaultValue( @"C:\" ),
		Description( "Base library path of this control." ) ]
    public string RootDirectory
    {
      // Base library folder; setting it to null or to a folder that does not exist is ignored.
      get { return directory; }
      set
      {
        if ( value == null )
          return ;

        // if value does not point to a directory then fail
        if ( ! Directory.Exists( value ) )
          return ;

        // Replacing the root clears the remembered folders, so every category restarts at the new
        // root.
        directory = value;
				InitializeRPaths();
				UpdateListView();
      }
    }

		/// <summary>
		/// Relative library path for objects.
		/// </summary>
		[ Category( "Catalog" ) ]
		[ DefaultValue( "Objects" ),
		  Description( "Relative library path for objects." ) ]
		public string ObjectsDirectory
		{
			// Sub-folder names are not checked for existence; the list reloads only when the
			// changed category is the one being shown.
			get { return productPathsNames[0]; }
			set
			{
				if ( value == null )
					return ;

				productPathsNames[0] = value;
				// update our tree if this value was changed
				if ( currentCategoryType == CatalogCategoryType.Objects )
					UpdateListView();
			}
		}

		/// <summary>
		/// Relative library path for textures.
		/// </summary>
		[ Category( "Catalog" ) ]
		[ DefaultValue( "Textures" ),
		  Description( "Relative library path for textures." ) ]
		public string TexturesDirectory
		{
			get { return productPathsNames[1]; }
			// Null is ignored; the list reloads only when Textures is the category being shown.
			set
			{
				if ( value == null )
					return;

				productPathsNames[1] = value;
				// update our tree if this value was changed
				if ( currentCategoryType == CatalogCategoryType.Textures )
					UpdateListView();
			}
		}

		/// <summary>
		/// Relative library path for materials.
		/// </summary>
		[ Category( "Catalog" ) ]
		[ DefaultValue( "Materials" ), 
		  Description( "Relative library path for materials." ) ]
		public string MaterialsDirectory
		{
			get { return productPathsNames[2]; }
			// Null is ignored; the list reloads only when Materials is the category being shown.
			set
			{
				if ( value == null )
					return ;

				productPathsNames[2] = value;
				// update our tree if this value was changed
				if ( currentCategoryType == CatalogCategoryType.Materials )
					UpdateListView();
			}
		}

		/// <summary>
		/// Relative library path for 2D graphics.
		/// </summary>
		[ Category( "Catalog" ) ]
		[ DefaultValue( "Graphics2D" ),
		  Description( "Relative library path for 2D graphics." ) ]
		public string Graphics2DDirectory
		{
			get { return productPathsNames[6]; }
			// Null is ignored; the list reloads only when Graphics2D is the category being shown.
			set
			{
				if ( value == null )
					return ;

				productPathsNames[6] = value;
				// update our tree if this value was changed
				if ( currentCategoryType == CatalogCategoryType.Graphics2D )
					UpdateListView();
			}
		}

		/// <summary>
		/// Relative library path for object groups.
		/// </summary>
		[ Category( "Catalog" ) ]
		[ DefaultValue( "ObjectGroups" ),
		  Description( "Relative library path for object groups." ) ]
		public string ObjectGroupsDirectory
		{
			get { return productPathsNames[9]; }
			// Null is ignored; the list reloads only when ObjectGroups is the category being
			// shown.
			set
			{
				if ( value == null )
					return;

				productPathsNames[9] = value;
				// update our tree if this value was changed
				if ( currentCategoryType == CatalogCategoryType.ObjectGroups )
					UpdateListView();
			}
		}

		/// <summary>
		/// Relative library path for AEC elements.
		/// </summary>
		[ Category( "Catalog" ) ]
	  [DefaultValue( "AEC" ),
		Description( "Relative library path for AEC elements." ) ]
    public string AECDirectory
    {
      get { return productPathsNames[8]; }
      // Null is ignored; the list reloads only when AEC is the category being shown.
      set
      {
        if ( value == null )
          return ;

				productPathsNames[ 8 ] = value;
        // update our tree if this value was changed
        if ( currentCategoryType == CatalogCategoryType.AEC )
          UpdateListView();
      }
		}

		/// <summary>
		/// Indicating whether the producer database is currently visible or not.
		/// </summary>
		[Category("Catalog")]
		[DefaultValue(ActiveCategory.Catalog),
		Description("Indicating whether the producer database is currently visible or not.")]
		public ActiveCategory ActiveCategory
		{
			// Setting this stores the value and refreshes the toolbar only; it does not call
			// SwitchActiveCategoryTo, so pane visibility and widths stay as they were.
			get { return _ActiveCategory; }
			set
			{
				_ActiveCategory = value;
				// Has the adventage that when setting ActiveCategory via code that needs
				// the events to be fired, it is possible to do so directly instead of
				// performing: UpdateToolbarItems(), which made the events fire
				// directly when calling UpdateToolbarItems().
				if (!_Loading)
					UpdateToolbarItems();
			}
		}

		/// <summary>
		/// True if the catalog element supports drag and drop inside the control.
		/// </summary>
    /// <remarks>
    /// Choose <c>True</c> if the catalog element supports drag and drop inside the control.  Default is <c>False</c>.
    /// </remarks>
		public bool InternalDragDrop
		{
			// Read by the three ItemDrag handlers to choose between an inner drag and the
			// DragStart event.
			get { return allowDragAndDrop; }
			set { allowDragAndDrop = value; }
		}

		/// <summary>
		/// Indicating which toolbar items should not be visible.
		/// </summary>
		[Category("Catalog")]
		[DefaultValue(CatalogToolbarFlags.NoProducer | CatalogToolbarFlags.NoArchitects),
		Description("Indicating which toolbar items should not be visible.")]
		public CatalogToolbarFlags ToolbarFlags
		{
			get { return catalogToolBarFlags; }
			// Setting the same value again returns early and avoids a toolbar refresh.
			set
			{
				if (catalogToolBarFlags == value)
					return ;
				catalogToolBarFlags = value;
				if ( ! _Loading )
					UpdateToolbarItems();
			}
		}

		/// <summary>
		/// Indicating which item dialog should not be visible.
		/// </summary>
		[Category("Catalog")]
		[DefaultValue(SuppressedDialogFlags.None),
		 Description("Indicating which item dialog should not be visible.")]
		public SuppressedDialogFlags SuppressedDialogs
		{
			get
			{
				return suppressedDialogFlags;
			}
			// Setting the same value again returns early; a new value refreshes the toolbar unless
			// initialization is running.
			set
			{
				if (suppressedDialogFlags == value)
					return ;
				suppressedDialogFlags = value;
				if ( ! _Loading )
					UpdateToolbarItems();
			}
		}

		#endregion

		#region ISupportInitialize Members

		/// <summary>
		/// Initializes the control.
		/// </summary>
		public void BeginInit()
		{
			// From here until EndInit, property setters change fields without touching the
			// toolbar.
			_Loading = true;
		}

		/// <summary>
		/// Initailizes the UI elements if required.
		/// </summary>
		public void EndInit()
		{
			// Applies all flags set during initialization in one toolbar update.
			_Loading = false;
			UpdateToolbarItems();
		}

		#endregion

    /// <summary>
    /// Rebuilds a category popup menu from a path list. Each valid entry gets a root tool keyed
    /// menu caption plus list index, such as "Objects0", reused when it exists so repeated rebuilds
    /// register no duplicates. Invalid entries are skipped but keep their index, so with entry 1
    /// invalid the keys are "Objects0" and "Objects2".
    /// </summary>
    private void BuildCategoryMenu(string menuCaption, PathList pathlist, bool filterValidDirectory = false)
    {
      // A missing or non-popup tool leaves the menu untouched.
      PopupMenuTool tb = _ToolbarsManager.Tools[ menuCaption ] as PopupMenuTool;
      if ( tb == null )
        return ;

      // Clearing removes only the menu's instances; the root tools stay registered for reuse.
      tb.Tools.Clear();

      for (var i = 0; i < pathlist.Count; i++)
      {
        PathListItem pathListItem = pathlist[i];
        if ( pathListItem.LocationType != PathLocation.InvalidPath )
        {
          ButtonTool sharedSubTool ;
          if ( _ToolbarsManager.Tools.Exists( menuCaption + i.ToString() ) )
            sharedSubTool = (ButtonTool) _ToolbarsManager.Tools[ menuCaption + i.ToString() ] ;
          else
            sharedSubTool = new ButtonTool( menuCaption + i.ToString() ) ;

          Infragistics.Win.Appearance appearanceButton = new Infragistics.Win.Appearance() ;
          sharedSubTool.SharedProps.AppearancesSmall.Appearance = appearanceButton ;
          // The icon is picked by the entry's location type, as an index into
          // imageListCatalogPaths.
          appearanceButton.Image = imageListCatalogPaths.Images[ (int) pathListItem.LocationType ] ;
          sharedSubTool.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText ;
          sharedSubTool.SharedProps.Caption = pathListItem.UserName ;

          // Only new tools are registered; reused ones are already in the collection.
          if ( ! _ToolbarsManager.Tools.Exists( sharedSubTool.Key ) )
          {
            _ToolbarsManager.Tools.AddRange( new ButtonTool[] { sharedSubTool } ) ;
          }

          // The PathListItem is stored on the root tool, its shared props and the menu instance;
          // ToolClick reads it from SharedProps.Tag.
          sharedSubTool.Tag = pathListItem ;
          sharedSubTool.SharedProps.Tag = pathListItem ;
          tb.Tools.AddTool( sharedSubTool.Key ) ;
          tb.Tools[ sharedSubTool.Key ].Tag = pathListItem ;
        }
      }

			// The two fixed entries always come after the folders.
			tb.Tools.AddTool("EditDirs");
			tb.Tools.AddTool("AddCurrentDir");
		}

		/// <summary>
		/// Writes the user path types first when saveCategorys is true, then rebuilds the five
		/// category menus from the current path settings.
		/// </summary>
		public void UpdateCategoryMenus(bool saveCategorys)
    {
      PathSettings pathSettings = CyCore.Application.Settings.Path;
      if ( saveCategorys )
      {
        pathSettings.WriteUserTypes();
      }

			BuildCategoryMenu("Objects", pathSettings.ObjectPaths, saveCategorys);
			BuildCategoryMenu("Textures", pathSettings.TexturePaths, saveCategorys);
			BuildCategoryMenu("Materials", pathSettings.MaterialPaths, saveCategorys);
			BuildCategoryMenu("Graphics2D", pathSettings.Graphics2DPaths, saveCategorys);
			BuildCategoryMenu("ObjectGroups", pathSettings.ObjectGroupPaths, saveCategorys);
    }

		/// <summary>
		/// Maps the sort combo selection, by its Tag, to a producer database view: all producers,
		/// all supported sub categories, structured first-level categories, or a replay of the last
		/// product search.
		/// </summary>
		private void _ToolbarsManager_ToolValueChanged(object sender, Infragistics.Win.UltraWinToolbars.ToolEventArgs e)
		{
			if ( (string) e.Tool.Key == "cmbProducerOptions" )
			{
				// Every entry is given a Tag, in the designer or in the search result handlers, so
				// the tag text identifies the choice independent of its displayed text.
				string selectedTag = ((Infragistics.Win.ValueListItem) comboBoxProducerSort.SelectedItem).Tag.ToString();
				//value list with index 0 properties
				if (selectedTag == "AllProducer")
				{
					_ProducerCatalogTreeView.Focus();
					pcCurrentFilter = new ProducerCatalogFilterProduct("", "", CatalogFilterEnum.Producer, false);
					ShowProducerCatalog(true, false, false);
				}
				//value list with index 1 properties
				else if (selectedTag == "Categoriesascending")
				{
					_ProducerCatalogTreeView.Focus();
					pcCurrentFilter = new ProducerCatalogFilterProduct("", "", CatalogFilterEnum.Category, false);
					ShowProducerCatalog(false, false, true);
				}
					//value list with index 2 properties
				else if (selectedTag == "CategoriesStructured")
				{
					_ProducerCatalogTreeView.Focus();
					pcCurrentFilter = new ProducerCatalogFilterProduct("", "", CatalogFilterEnum.Category, false);
					ShowProducerCatalog(false, true, false);
				}
					//value list with index 3 properties
				else if (selectedTag == "CategorySearch")
				{
					_ProducerCatalogTreeView.Focus();
					var searchEventArgs = new ProducerCatalogSearchEventArgs(pcLastSelectedFilter);
					ShowProductSearchResult(this, searchEventArgs);
				}
			}
		}

    /// <summary>
    /// Folders are ignored. Files of a type named in suppressedDialogFlags return before
    /// FileExecuted is raised, so they raise no event and open no dialog.
    /// </summary>
    private void catListView_ItemDoubleClick(object sender, CatalogItemEventArgs e)
    {
      if ( e.Item.IsDir )
        return ;

      if ( ( ( suppressedDialogFlags & SuppressedDialogFlags.Material ) == SuppressedDialogFlags.Material ) &&
        ( IOManager.GetTypeOfFile( e.Item.FileName ) == CyFileType.Material ) )
      {
        return ;
      }
      if ( ( ( suppressedDialogFlags & SuppressedDialogFlags.Object ) == SuppressedDialogFlags.Object ) &&
        ( IOManager.GetTypeOfFile( e.Item.FileName ) == CyFileType.cyObject ) )
      {
        return ;
      }
      if ( ( ( suppressedDialogFlags & SuppressedDialogFlags.Textures ) == SuppressedDialogFlags.Textures ) &&
        ( IOManager.GetTypeOfFile( e.Item.FileName ) == CyFileType.cyTexture ) )
      {
        return ;
      }
      // Publish event.
      if ( FileExecuted != null )
        FileExecuted( this, new CatalogFileEventArgs( e.Item.FileName ) );

      // All current list items are passed so SelectEditedItem can map the dialog's ItemIndex back
      // to a file name.
      ShowCatalogItem( e.Item.FileName, e.Item.Text, _CatalogListView.Items.OfType<CatalogListViewItem>().ToList() );
    }

    /// <summary>
    ///   Sets the file filter of the list view before the folder changes.
    /// </summary>
    private void catListView_CurrenPathChanging(object sender, CatalogPathEventArgs e)
    {
      // Sets the file filter before the view loads a new folder; an empty path changes nothing.
      if ( string.IsNullOrEmpty( e.Folder.Path ) == true )
        return ;

      // Filter changes are made with AutoUpdate off and it is turned back on at the end.
      _CatalogListView.AutoUpdate = false ;
      // Starts from the filter of the current category, then lets a matching folder prefix
      // override it.
      _CatalogListView.FilterList = GetFilterListDescriptions() ;
      foreach ( var pair in FileTypeCategoryFolders )
      {
        // A registered prefix C:\Cat\Profiles matches c:\cat\profiles\steel because case is
        // ignored; the first matching key in dictionary order wins.
        if ( e.Folder.Path.StartsWith( pair.Key, StringComparison.CurrentCultureIgnoreCase ) )
        {
          _CatalogListView.FilterList = pair.Value.IORegister.LoadableFileTypes ;
          break ;
        }
      }

			// In AEC folders the context menu depends on the filter: with ".cyg" loadable,
			// objectContextMenu is used only if no menu is set yet; otherwise the folder menu is
			// used.
			if (currentCategoryType == CatalogCategoryType.AEC)
			{
				if (_CatalogListView.FilterList.IncludesExtension(".cyg"))
				{
					if (ContextMenu == null)
					{
						ContextMenu = objectContextMenu;
					}
				}
				else
				{
					ContextMenu = folderContextMenu;
				}
			}
      _CatalogListView.AutoUpdate = true ;
    }

   /// <summary>
   /// Remembers the visited folder and updates the navigation buttons.
   /// </summary>
    private void catListView_CurrenPathChanged(object sender, CatalogPathEventArgs e)
    {
	    // Stores the newly shown folder as the last visited one for the current category, so
	    // UpdateListView can reopen it later; an empty path is ignored.
	    if ((e.Folder.Path == null) || (e.Folder.Path.Length == 0))
	    {
		    return;
	    }

			// Remember the last visited folder of each category. You can then use this information
			// in order to start the next browsing session in the last folder that the user visited.
			relativePaths[(int) currentCategoryType] = e.Folder.Path;

      // Update the state of the Up Directory button.
      if ( _CatalogListView.IsRoot )
        _ToolbarsManager.Tools[ "DirUp" ].SharedProps.Enabled = false ;
      else
        _ToolbarsManager.Tools[ "DirUp" ].SharedProps.Enabled = true ;

			// Set the path in the View object.
			if ( currentCategoryType == CatalogCategoryType.Objects )
				CyCore.Application.CurrentCatalogObjectPath = _CatalogListView.CurrentPath;

			// Repaints after navigation when desktop composition is on.
			if (SystemConfig.IsDwmCompositionEnabled)
			{
				Refresh();
			}
    }

    /// <summary>
    /// Starts a drag of the item's file path; folders are not dragged.
    /// </summary>
    private void catListView_ItemDrag(object sender, ItemDragEventArgs e)
    {
      string strName = ((CatalogListViewItem)e.Item).FileName;

      if ( ((CatalogListViewItem)e.Item).IsDir )
        return ;
      
      // With internal drag and drop the list view starts the drag; otherwise listeners get
      // DragStart.
      if ( allowDragAndDrop )
        _CatalogListView.DoDragDrop( strName, DragDropEffects.All ) ;
      else if ( DragStart != null )
        DragStart( this, new CatalogFileEventArgs( strName ) ) ;

      // The control starts its own drag with the same path after either branch.
      DoDragDrop( strName, DragDropEffects.All ) ;
    }

		/// <summary>
		/// Dispatches a tree double-click on the node's tag type. The tag is cast to the subtype
		/// that matches its NodeType, so the tag object and NodeType must agree.
		/// </summary>
		private void _ProducerCatalogTreeView_TreeNodeDoubleClick(object sender,
            Torvolio.CyGUI.Controls.CatalogTreeView.CatalogTreeViewEventArgs e)
    {
	    if (e != null)
	    {
		    TreeNode selectedNode = e.Node;
		    var selectedTag = (CatalogTreeNode) selectedNode.Tag;
		    switch (selectedTag.NodeType)
		    {
			    case CatalogTreeNodeType.Producer:
				    treeView1_ProducerInfoDoubleClick((CatalogTreeNodeProducerInfo) selectedTag, selectedNode);
				    break;
			    case CatalogTreeNodeType.Category:
				    treeView1_CategoryDoubleClick((CatalogTreeNodeCategory) selectedTag, selectedNode);
				    break;
			    case CatalogTreeNodeType.Product:
				    treeView1_ProductDoubleClick((CatalogTreeNodeProduct) selectedTag, selectedNode);
				    break;
			    case CatalogTreeNodeType.Info:
				    treeView1_InfoFileDoubleClick((CatalogTreeNodeInfo) selectedTag, selectedNode);
				    break;
			    case CatalogTreeNodeType.Inet:
				    treeView1_InetFileDoubleClick((CatalogTreeNodeProducer) selectedTag, selectedNode);
				    break;
			    default:
				    break;
		    }
	    }
    }

    /// <summary>
    /// Only product nodes can be dragged. The drawing path has its backslashes doubled before it is
    /// used, so C:\a\b becomes C:\\a\\b.
    /// </summary>
    private void _ProducerCatalogTreeView_ItemDrag(object sender, ItemDragEventArgs e)
    {
      var clickedTreeNode = (CatalogTreeNode) ((TreeNode) e.Item).Tag;
      if ( clickedTreeNode.NodeType == CatalogTreeNodeType.Product )
      {
        // Same choice as in the list drag: inner drag when allowed, else the DragStart event, then
        // the control's own drag.
        if ( allowDragAndDrop )
          _ProducerCatalogTreeView.DoDragDrop( ( (CatalogTreeNodeProduct) clickedTreeNode ).AssemblyDrawingPath.Replace( "\\", @"\\" ), DragDropEffects.All ) ;
        else if ( DragStart != null )
          DragStart( this, new CatalogFileEventArgs( ((CatalogTreeNodeProduct) clickedTreeNode).AssemblyDrawingPath.Replace( "\\", @"\\" ) ) ) ;

        DoDragDrop( ( (CatalogTreeNodeProduct) clickedTreeNode ).AssemblyDrawingPath.Replace( "\\", @"\\" ), DragDropEffects.All ) ;
      }
    }
    /// <summary>
    /// Shows the results of the Producer Catalog searches in the Products tree.
    /// </summary>
    private void ShowProductSearchResult(object sender, ProducerCatalogSearchEventArgs e)
    {
	    // Shows a product text search result in the tree; the producer list is cleared first.
	    producerListView.Clear();
      _ProducerCatalogTreeView.Focus();

      // If filter for this search is stored, and its type is text search
      // then retrieve all products that satisfy this filter.
      pcCurrentFilter = e.Filter as ProducerCatalogFilterProduct;
	    // Only product filters are handled; any other filter type leaves the cleared list and the
	    // tree as they were.
	    if (pcCurrentFilter != null)
	    {
		    TreeNode availableProducts = pcDataHandler.GetHitListForTextSearch(pcCurrentFilter, false);

		    if (availableProducts != null)
		    {
			    // An empty hit list is replaced by a single info node with the "no entries" text,
			    // so the tree never shows blank.
			    if (availableProducts.Nodes.Count > 0)
			    {
				    _ProducerCatalogTreeView.ShowNodeList(availableProducts, true);
			    }
			    else
			    {
				    var tinfo = new CatalogTreeNodeInfo();
				    tinfo.NodeType = CatalogTreeNodeType.Info;
				    tinfo.PreviewDescription = ResourceHelper.GetString("strNoEntriesAvailableShort");

				    availableProducts = new TreeNode();
				    availableProducts.Nodes.Add(tinfo.PreviewDescription).Tag = tinfo;
				    _ProducerCatalogTreeView.ShowNodeList(availableProducts, true);
			    }
		    }
		    //add valuelist item for search catalog for a new search is not required
		    if (_ValueListItem.Tag == null)
		    {
			    // The "CategorySearch" combo entry is added on the first search only, guarded by
			    // its null Tag; later searches reuse it.
			    _ValueListItem.DataValue = "ValueListItem4";
			    _ValueListItem.DisplayText = ResourceHelper.GetString("strSearchResult");
			    _ValueListItem.Tag = "CategorySearch";
			    comboBoxProducerSort.ValueList.ValueListItems.Add(_ValueListItem);
			    comboBoxProducerSort.ValueList.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
		    }
		    //store last filter that was selected by any category comobox combination
		    pcLastSelectedFilter = pcCurrentFilter;
	    }
    }

    /// <summary>
    /// Shows the producers that match the filter of the producer search.
    /// </summary>
    private void ShowProducerSearchResult(object sender, ProducerCatalogSearchEventArgs e)
    {
      // Shows producers matching a producer search. Unlike ShowProductSearchResult it leaves
      // producerListView and pcLastSelectedFilter unchanged, so "CategorySearch" still replays the
      // last product search.
      _ProducerCatalogTreeView.Focus();

      // If filter for this search is stored, and its type is Producer search
      // then retrieve all products that satisfy this filter.
      ProducerCatalogFilter pcCatalogFilter = e.Filter;
      if ( pcCatalogFilter != null )
			{
				// The filter is cast to the producer filter type before the query.
				ArrayList availableProductCategories = pcDataHandler.GetProducerFiltered( pcCatalogFilter as ProducerCatalogFilterProducer ) ;

				if ( availableProductCategories != null )
				{
					if ( availableProductCategories.Count > 0 )
					{
						_ProducerCatalogTreeView.ShowNodeList( availableProductCategories, true ) ;
					}
					else
					{
              // An empty result is shown as one "no entries" info node.
              var tinfo = new CatalogTreeNodeInfo() ;
              tinfo.NodeType = CatalogTreeNodeType.Info ;
              tinfo.PreviewDescription = ResourceHelper.GetString("strNoEntriesAvailableShort") ;

              availableProductCategories = new ArrayList() ;
              availableProductCategories.Add( tinfo ) ;
              _ProducerCatalogTreeView.ShowNodeList( availableProductCategories, true ) ;
            }
				}
	    //add valuelist item for search catalog for a new search is not required
	    if (_ValueListItem.Tag == null)
	    {
		    // Adds the search result entry to the combo once, as in ShowProductSearchResult.
		    _ValueListItem.DataValue = "ValueListItem4";
		    _ValueListItem.DisplayText = ResourceHelper.GetString("strSearchResult");
		    _ValueListItem.Tag = "CategorySearch";
		    comboBoxProducerSort.ValueList.ValueListItems.Add(_ValueListItem);
		    comboBoxProducerSort.ValueList.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
			}
			}
    }

    /// <summary>
    /// ShowTree puts the backing tree node in each list item's Tag, so a list double-click is
    /// forwarded to the tree double-click handler with that node.
    /// </summary>
    private void producerListView_MouseDoubleClick(object sender, MouseEventArgs e)
    {
      if ( sender != producerListView )
        return ;

      var pcEv = new CatalogTreeViewEventArgs() ;
      if ( producerListView.SelectedItems[ 0 ].Tag == null )
        return ;

      // get the tree node behind the item in the listview
      TreeNode target = producerListView.SelectedItems[ 0 ].Tag as TreeNode ;
      if ( target == null )
        return ;

      pcEv.Node = target ;
      _ProducerCatalogTreeView_TreeNodeDoubleClick( sender, pcEv ) ;
    }

    private void producerListView_SelectedIndexChanged(object sender, EventArgs e)
    {
	    // When the selected list item is a product, its type selects the category so
	    // SetContextMenu offers that type's menu; other product types keep the previous category.
	    CatalogTreeNodeProduct catalogTreeNodeProduct = GetCatalogTreeNodeProduct();
      if ( catalogTreeNodeProduct != null )
      {
        switch ( catalogTreeNodeProduct.ProductType )
        {
          case CyFileType.cyObject:
            currentCategoryType = CatalogCategoryType.Objects;
	            break;
          case CyFileType.cyTexture:
            currentCategoryType = CatalogCategoryType.Textures;
	            break;
          case CyFileType.Material:
            currentCategoryType = CatalogCategoryType.Materials;
	            break;
        }
        SetContextMenu();
      }
    }

    private void producerListView_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
    {
      // get the tree node behind the item in the listview
      ListViewItem lItem = e.Item as ListViewItem;
      // Follows ListViewItem.Tag to the tree node and its product; any other item is not dragged.
      if ( lItem == null )
        return;

      TreeNode node = lItem.Tag as TreeNode;
      if ( node == null )
        return;

      CatalogTreeNodeProduct cNode = node.Tag as CatalogTreeNodeProduct;
      if ( cNode == null )
        return;

      // Prepare data for dragging
      string file = cNode.AssemblyDrawingPath ;

      // Unlike the tree drag, the path is used as stored, without doubling backslashes.
      if ( allowDragAndDrop )
        producerListView.DoDragDrop( file, DragDropEffects.All ) ;
      else if ( DragStart != null )
        DragStart( this, new CatalogFileEventArgs( file ) ) ;

      DoDragDrop( file, DragDropEffects.All );
    }

		/// <summary>
		/// Shows the addresses that match the filter of the search planner form.
		/// </summary>
    private void addressSearchForm_AddressSearchClicked(object sender, AddressCatalogSearchEventArgs e)
	  {
				// Reads the addresses matching the filter, shows them, and keeps the filter for
				// the next search form.
				var addressDataHandler = new AddressDataHandler();
				List<AddressData> addresses = addressDataHandler.ReadFilteredAddressData(e.Filter);
				addressDataInfo.FillList(addresses);
				_lastAddressFilter = e.Filter;
				//enable Button to display all addresses again
				_ToolbarsManager.Tools["ShowAllAddresses"].SharedProps.Enabled = true;
    }

    /// <summary>
    /// Forwards changed texture image data to the catalog list view's handler, naming whichever
    /// list is visible as the source; the catalog list takes precedence.
    /// </summary>
    private void infoTexture_ImageDataChanged(object sender, ImageDataEventArgs e2)
    {
      if ( _CatalogListView.Visible )
      {
        _CatalogListView.OnImageDataChanged( _CatalogListView, e2.FilePath, e2.ImageData ) ;
        return ;
      }

      if ( producerListView.Visible )
      {
        _CatalogListView.OnImageDataChanged( producerListView, e2.FilePath, e2.ImageData ) ;
      }
    }

    /// <summary>
    /// Offers folder properties only when a folder is selected in the catalog list; otherwise the
    /// menu opens empty.
    /// </summary>
    private void folderContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == folderContextMenu )
      {
        folderContextMenu.MenuItems.Clear();

        if ( IsCatalogFolderSelected == true )
        {
          folderContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// A selected file gets chunk edit, snap edit and properties; a selected folder gets folder
    /// properties; no selection leaves the menu empty.
    /// </summary>
    private void objectContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == objectContextMenu )
      {
        objectContextMenu.MenuItems.Clear();

        if ( IsCatalogFileSelected == true )
        {
          objectContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectChunkEdit" ), new EventHandler( editObjectChunkMenuItem_Click ) ) ;
          objectContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectSnapEdit" ), new EventHandler( editObjectSnapDataMenuItem_Click ) ) ;
          objectContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectProps" ), new EventHandler( ObjectPropertiesMenuItem_Click ) ) ;
        }
        else if ( IsCatalogFolderSelected == true )
        {
          objectContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// A selected texture file gets the size assignment entry; a folder gets folder properties.
    /// </summary>
    private void textureContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == textureContextMenu )
      {
        textureContextMenu.MenuItems.Clear();

        if ( IsCatalogFileSelected == true )
        {
          textureContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuTextureSizeAssign" ), new EventHandler( AssignTextureSizeMenuItem_Click ) ) ;
        }
        else if ( IsCatalogFolderSelected == true )
        {
          textureContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// A selected material file gets its properties entry; a folder gets folder properties.
    /// </summary>
    private void materialContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == materialContextMenu )
      {
        materialContextMenu.MenuItems.Clear();

        if ( IsCatalogFileSelected == true )
        {
          materialContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuMaterialProps" ), new EventHandler( MaterialPropertiesMenuItem_Click ) ) ;
        }
        else if ( IsCatalogFolderSelected == true )
        {
          materialContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// A selected 2D graphic gets symbol chunk edit and symbol name change; a folder gets folder
    /// properties.
    /// </summary>
    private void graphics2DContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == graphics2DContextMenu )
      {
        graphics2DContextMenu.MenuItems.Clear();

        if ( IsCatalogFileSelected == true )
        {
          graphics2DContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectChunkEdit" ), new EventHandler( editSymbolChunkMenuItem_Click ) ) ;
          graphics2DContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuChangeSymbolName" ), new EventHandler( logicalSymbolnameMenuItem_Click ) ) ;
        }
        else if ( IsCatalogFolderSelected == true )
        {
          graphics2DContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// A selected object group gets group chunk edit and properties; a folder gets folder
    /// properties.
    /// </summary>
    private void objectGroupContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == objectGroupContextMenu )
      {
        objectGroupContextMenu.MenuItems.Clear();

        if ( IsCatalogFileSelected == true )
        {
          objectGroupContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectChunkEdit" ), new EventHandler( editObjectGroupsMenuItem_Click ) ) ;
          objectGroupContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectProps" ), new EventHandler( ObjectPropertiesMenuItem_Click ) ) ;
        }
        else if ( IsCatalogFolderSelected == true )
        {
          objectGroupContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// A selected symbol gets symbol chunk edit; a folder gets folder properties.
    /// </summary>
    private void symbolContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == symbolContextMenu )
      {
        symbolContextMenu.MenuItems.Clear();

        if ( IsCatalogFileSelected == true )
        {
          symbolContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectChunkEdit" ), new EventHandler( editSymbolChunkMenuItem_Click ) ) ;
        }
        else if ( IsCatalogFolderSelected == true )
        {
          symbolContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// Same entries as symbolContextMenu_Popup, written into secondarySymbolContextMenu; the body
    /// runs only when the sender is symbolContextMenu.
    /// </summary>
    private void secondarySymbolContextMenu_Popup(object sender, EventArgs e2)
    {
      if ( sender == symbolContextMenu )
      {
        secondarySymbolContextMenu.MenuItems.Clear();

        if ( IsCatalogFileSelected == true )
        {
          secondarySymbolContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuObjectChunkEdit" ), new EventHandler( editSymbolChunkMenuItem_Click ) ) ;
        }
        else if ( IsCatalogFolderSelected == true )
        {
          secondarySymbolContextMenu.MenuItems.Add( ResourceHelper.GetString( "strMenuFolderProps" ), new EventHandler( folderPropertiesMenuItem_Click ) ) ;
        }
      }
    }

    /// <summary>
    /// Opens the properties dialog for the selected catalog file or producer product.
    /// </summary>
    private void ObjectPropertiesMenuItem_Click(object obj, EventArgs args)
    {
      ShowSelectedItemProperties() ;
    }

    /// <summary>
    /// An empty path means a folder, no selection, or a non-product item, and no dialog opens.
    /// </summary>
    private void editObjectChunkMenuItem_Click(object sender, EventArgs ev)
    {
      string toShowFile = GetCurrentCatalogOrProductFile();
      if ( toShowFile.Length == 0 )
        return ;

      new ChunkEditDialog( toShowFile ).ShowDialog( this ) ;
    }

    private void editObjectGroupsMenuItem_Click(object sender, EventArgs ev)
    {
      string toShowFile = GetCurrentCatalogOrProductFile();
      if ( toShowFile.Length == 0 )
        return ;

      new ChunkEditDialogGroups( toShowFile ).ShowDialog( this ) ;
    }

    /// <summary>
    /// The dialog receives the current file through Initialize before it is shown modally over this
    /// control.
    /// </summary>
    private void logicalSymbolnameMenuItem_Click(object obj, EventArgs args)
    {
      string file = GetCurrentCatalogOrProductFile();
      var name = new LogicalSymbolNameDialog() ;
      name.Initialize( file );
      name.ShowDialog( this );
    }

    /// <summary>
    /// Opens the symbol chunk editor for the selected file; an empty path opens nothing.
    /// </summary>
    private void editSymbolChunkMenuItem_Click(object sender, EventArgs ev)
    {
      string toShowFile = GetCurrentCatalogOrProductFile();
      if ( toShowFile.Length == 0 )
        return ;

      new SymbolChunkEditDialog( toShowFile ).ShowDialog( this ) ;
    }

    /// <summary>
    /// Opens the snap data editor for the selected object; an empty path opens nothing.
    /// </summary>
    private void editObjectSnapDataMenuItem_Click(object sender, EventArgs e)
    {
      string toShowFile = GetCurrentCatalogOrProductFile();
      if ( toShowFile.Length == 0 )
        return ;

      new SnapEditDialog( toShowFile ).ShowDialog( this ) ;
    }

    private void folderPropertiesMenuItem_Click(object sender, EventArgs e)
    {
      ShowFolderProperties();
    }

    /// <summary>
    /// Finds the texture from the visible pane: the selected catalog file, or the product behind
    /// the selected producer list item. Image data comes from the catalog list's cache in the first
    /// case and is read from the file in the second; after the user confirms the shown width and
    /// height, it is assigned through the catalog list view.
    /// </summary>
    private void AssignTextureSizeMenuItem_Click(object sender, EventArgs e)
    {
      string file = null;
      if (_ActiveCategory == ActiveCategory.Catalog && _CatalogListView.Visible)
      {
        if (_CatalogListView.SelectedItems.Count == 0)
          return;

        // get the filename selected by the user
        var li = (CatalogListViewItem)_CatalogListView.SelectedItems[0] ;
        // do not handle directorys
        if( li.IsDir )
          return;

        file = li.FileName;
      }
      else if (_ActiveCategory == ActiveCategory.DataBase && producerListView.Visible)
      {
        // No selection in the producer list ends the command.
        if (producerListView.SelectedItems.Count == 0)
          return;

        // get the tree node behind the item in the listview
        TreeNode target = producerListView.SelectedItems[0].Tag as TreeNode;
        if (target != null)
        {
          var product = target.Tag as CatalogTreeNodeProduct;
          if (product != null)
          {
            file = product.AssemblyDrawingPath;
          }
        }
      }
      // Nothing happens unless a path was found and the file exists.
      if ( ! string.IsNullOrEmpty( file ) && File.Exists( file ) )
      {
        ImageData im = null;
        if (_ActiveCategory == ActiveCategory.Catalog && _CatalogListView.Visible)
        {
          im = _CatalogListView.GetCurrentImageData( _CatalogListView, file );
        }
        else if (_ActiveCategory == ActiveCategory.DataBase && producerListView.Visible)
        {
          im = ImageData.ReadImageData( file, true );
        }

        if ( im == null )
          return ;

        // The message shows the image width and height in the format string from the resources.
        DialogResult wicht =
          MessageBox.Show(
            string.Format(
				ResourceHelper.GetString( "msgTextureSizeAssign" ),
              im.Width,
              im.Height ),
				ResourceHelper.GetString( "strMenuTextureSizeAssign" ),
            MessageBoxButtons.OKCancel,
            MessageBoxIcon.Information );
        if ( wicht == DialogResult.OK )
        {
          if (_ActiveCategory == ActiveCategory.Catalog && _CatalogListView.Visible)
          {
            _CatalogListView.OnImageDataAssign(_CatalogListView, file, im);
          }
          else if (_ActiveCategory == ActiveCategory.DataBase && producerListView.Visible)
          {
            _CatalogListView.OnImageDataAssign(producerListView, file, im);
          }
        }
      }
    }

    private void MaterialPropertiesMenuItem_Click(object sender, EventArgs e)
    {
      ShowSelectedItemProperties();
    }


    /// <summary>
    /// Opens the folder dialog, preset with the selected folder when the catalog pane has one; on
    /// OK the list is reloaded to show the changes.
    /// </summary>
    private void ShowFolderProperties()
    {
      var folderDialog = new EditFolderDialog();

	    if (_ActiveCategory != ActiveCategory.DataBase && _CatalogListView.SelectedItems.Count > 0)
	    {
		    // get the filename selected by the user
		    var li = (CatalogListViewItem) _CatalogListView.SelectedItems[0];
		    // do not handle files
		    if (li.IsDir)
		    {
			    folderDialog.Folder = li.FileName;
		    }
	    }

	    if ( folderDialog.ShowDialog( CyCore.Application.MDIWindow ) == DialogResult.OK )
      {
        _CatalogListView.UpdateListView();
      }
    }


    /// <summary>
    ///   This methods shows the infos from a .htm file.
    /// </summary>
    /// <param name="node"> The node the filename is extracted from </param>
    private void treeView1_InfoFileDoubleClick(CatalogTreeNodeInfo node,
                                               TreeNode tn)
    {
      // Unzips the node's presentation archive into TempDataPath\Unzip\<AdvancedDataContainer
      // text> and opens index.htm through the shell. ProducerInfoDoubleClick sets that container
      // to the producer description, so each producer unzips into its own folder.
      if ( node == null )
        return ;

      string toShow = productsIndexHtm;
      if ( node.InfoFile.Length <= 0 || node.AdvancedDataContainer == null )
        return ;

	    // A node without an info file or a container gives no target folder, so the method returns
	    // above.
	    var unzip = new Unzip { FullZipFileName = node.InfoFile };
		  unzip.TargetDir = Path.Combine( Path.Combine( GlobalConfig.TempDataPath, "Unzip" ),
																	node.AdvancedDataContainer.ToString() ) ;

      // A failed unzip ends here without a message.
      var unzipped = unzip.UnzipZipFile();
      if ( unzipped == false )
        return ;

      string indexFile = Path.Combine( unzip.TargetDir, toShow );
	    try
      {
        Process.Start( indexFile );
      }
      catch (Win32Exception e)
      {
        // Only Win32 errors with this code are logged, but every Win32 error message is shown to
        // the user.
        if (e.ErrorCode == -2147467259)
					Logging.Log(this, "ShowProducerInformation", e.Message, LoggingType.Exception);
        MessageBox.Show(e.Message);
      }
      catch (Exception e)
      {
		    // Any other failure is both shown and logged.
		    MessageBox.Show(e.Message);
				Logging.Log(this, "ShowProducerInformation", e.Message, LoggingType.Exception);
		  }
		}

    /// <summary>
    ///   This method shows all products for a producer in the default view.
    /// </summary>
    /// <param name="node"> The node the ID is extracted from </param>
    private void treeView1_ProducerInfoDoubleClick(CatalogTreeNodeProducerInfo node,
                                             TreeNode tn)
    {
      // Lists the items of a producer with the current filter, puts them under the clicked tree
      // node and mirrors them into the producer list.
      if ( pcDataHandler == null )
        pcDataHandler = new ProducerCatalogDataHandler( GlobalConfig.DatabasePath ) ;

      // Get items for this producer
      ArrayList entries = pcDataHandler.GetItemsForProducer( node, pcCurrentFilter ) ;

      // If these items are to be filtered by text search, then
      // the result should not contain producer information
      if ( pcCurrentFilter.Type != CatalogFilterEnum.Textphrase )
      {
        // Add the info file if we have one
        if ( node.PathToHTMLInfo.Length > 0 )
        {
          // Unless the filter is a text phrase search, nodes are inserted at index 0 twice, so the
          // final order is producer data, then the presentation node (when an HTML path exists),
          // then the items.
          var tinfo = new CatalogTreeNodeInfo() ;
          tinfo.InfoFile = node.PathToHTMLInfo ;
          tinfo.PreviewDescription = ResourceHelper.GetString( "strPresentation" ) ;
          tinfo.AdvancedDataContainer = node.PreviewDescription ;
          entries.Insert( 0, tinfo ) ;
        }

        // Retrieve and add producer information node
        entries.Insert( 0, ProducerCatalogDataHandler.GetProducerData( node.RootDirectory ) ) ;
      }

      // Show in treeview.
	    _ProducerCatalogTreeView.ShowNodeListForParentNode(entries, tn, false);

      // Also show in listview.
      ShowTree( tn.Nodes );
    }

    /// <summary>
    /// Fills the producer list from tree nodes. The image lists are first trimmed to the number of
    /// ProducerCatImageIndex values, removing preview images added by earlier calls so they do not
    /// accumulate; the fixed icons 0 to 4 come from the designer.
    /// </summary>
    private void ShowTree(TreeNodeCollection nodesToUse)
    {
      producerListView.Clear();
      // make sure that we do not have the problem with too many images
      while ( producerListView.LargeImageList.Images.Count > Enum.GetValues( typeof( ProducerCatImageIndex ) ).Length )
      {
        producerListView.LargeImageList.Images.RemoveAt( producerListView.LargeImageList.Images.Count - 1 );
      }
      while ( producerListView.SmallImageList.Images.Count > Enum.GetValues( typeof( ProducerCatImageIndex ) ).Length )
      {
        producerListView.SmallImageList.Images.RemoveAt( producerListView.SmallImageList.Images.Count - 1 );
      }
      // Nodes without a CatalogTreeNode tag are skipped. The type tests are separate ifs, so when
      // a node passes more than one test the last one sets the icon.
      for (var i = 0; i < nodesToUse.Count; i++)
      {
        CatalogTreeNode node = nodesToUse[ i ].Tag as CatalogTreeNode;
        if ( node != null )
        {
          var lvItem = new ListViewItem();
          lvItem.Text = node.PreviewDescription ;
          lvItem.Tag = nodesToUse[ i ];
          if ( node is CatalogTreeNodeCategory )
          {
            lvItem.ImageIndex = 0;
          }
          if ( node is CatalogTreeNodeProducer )
          {
            lvItem.ImageIndex = 3;
          }
          if ( node is CatalogTreeNodeProduct )
          {
            lvItem.ImageIndex = 4;
            string productPath = ( (CatalogTreeNodeProduct) node ).AssemblyDrawingPath;
            // A product whose loader can make a preview gets that image appended to both lists;
            // since both grow in step, the last index of the large list is valid in the small one
            // too.
            var previewProvider = IOManager.FindLoaderByExtension( productPath ) as ILoaderPreviewProvider;
            if ( previewProvider != null )
            {
              PreviewInfo previewInfo = previewProvider.CreatePreviewInfo( productPath );
              if ( previewInfo != null && previewInfo.Image != null )
              {
                producerListView.LargeImageList.Images.Add( previewInfo.Image );
                producerListView.SmallImageList.Images.Add( previewInfo.Image );
                // With five base icons the first preview is at index 5, the next at 6, and so on.
                lvItem.ImageIndex = producerListView.LargeImageList.Images.Count - 1;
              }
              else
              {
                lvItem.ImageIndex = 4;
              }
            }
          }
          if ( node is CatalogTreeNodeInfo )
          {
            lvItem.ImageIndex = 2;
          }
          if ( node is CatalogTreeNodeProducerInfo )
          {
            lvItem.ImageIndex = 1;
          }
          producerListView.Items.Add( lvItem ) ;
        }
      }
    }

    /// <summary>
    /// Expands a category node. Vicabo categories work on two levels: a top-level node lists its
    /// sub categories, and a sub-level node lists its producers and stores its ID in the current
    /// filter. Standard categories list their items and become the selected node.
    /// </summary>
    private void treeView1_CategoryDoubleClick(CatalogTreeNodeCategory node,
                                               TreeNode tn)
    {
      if ( pcDataHandler == null )
        pcDataHandler = new ProducerCatalogDataHandler( GlobalConfig.DatabasePath ) ;

      // Vicabo nodes are built by VicaboCategories, which keeps the source category information in
      // AdvancedDataContainer for the cast below.
      if ( node.CategoryType == CatalogTreeNodeCategoryType.Vicabo )
      {
        // Node has been constructed from Vicabo Info
        var vState = (ProducerCatalogCategoryInformation) ( (CatalogTreeNode) node ).AdvancedDataContainer;

        if ( vState.ItemType == CategoryItemType.TopLevel )
        {
          // First level Vicabo category, create second level categories
          ArrayList vCategories =
            VicaboCategories( VicaboData()
                                .GetAllVicaboSubCategoriesFiltered( vState.
                                                                    CategoryID ) ) ;

          _ProducerCatalogTreeView.ShowNodeListForParentNode( vCategories, tn, true ) ;
        }
        else if ( vState.ItemType == CategoryItemType.Sublevel )
        {
          // obtain original selected filter
          if ( pcCurrentFilter != null )
            pcCurrentFilter.ID = vState.CategoryID ;

          // Second level Vicabo Category, create leaf nodes
          ArrayList vProducts =
            pcDataHandler.GetProducerForVicaboCategory( vState.CategoryID,
                                                        null ) ;

          _ProducerCatalogTreeView.ShowNodeListForParentNode( vProducts, tn, true ) ;
        }
      }
      else if ( node.CategoryType == CatalogTreeNodeCategoryType.Standard )
      {
        // Standard categories list their entries with the current filter, and the clicked node is
        // selected.
        ArrayList entries = pcDataHandler.GetItemsForCategory( node, pcCurrentFilter );
        _ProducerCatalogTreeView.ShowNodeListForParentNode(entries, tn, true);
        _ProducerCatalogTreeView.SelectedNode = tn;
      }

      // The list mirrors the node's children after either kind of expansion.
      ShowTree( tn.Nodes );
    }

    /// <summary>
    /// A product that has sub entries is expanded in the tree; a leaf product raises FileExecuted
    /// and opens its details dialog.
    /// </summary>
    private void treeView1_ProductDoubleClick(CatalogTreeNodeProduct node,
                                              TreeNode tn)
    {
      if ( pcDataHandler == null )
        pcDataHandler = new ProducerCatalogDataHandler( GlobalConfig.DatabasePath ) ;
			
      ArrayList entries = pcDataHandler.GetItemsForProduct( node, pcCurrentFilter ) ;

      if ( entries.Count > 0 )
      {
        _ProducerCatalogTreeView.ShowNodeListForParentNode(entries, tn, true);
      }
			else 
			{
				// Publish event.
				if ( FileExecuted != null )
					FileExecuted( this, new CatalogFileEventArgs( node.AssemblyDrawingPath ) );

				ShowProductDetails( node, tn );
      }
    }

    private void treeView1_InetFileDoubleClick(CatalogTreeNodeProducer node,
                                               TreeNode tn)
    {
      // Changes made in the producer info form are saved only when the form reports them.
      var pci = new ProducerInfoForm( node ) ;
      pci.ShowDialog( this ) ;

      if ( pci.DataChanged )
      {
        pcDataHandler.SaveProducerData( node );
      }
    }

    /// <summary>
    /// Shows the producer catalog below the toolbar depending on the parameters provided.
    /// </summary>
    private void ShowProducerCatalog(bool first, bool second, bool third)
    {
			// Fills the tree in one of three modes, picked by the first true argument: producers
			// ascending, first-level Vicabo categories, or all supported Vicabo sub categories.
			// With all three false only the data handler is created.
			if (pcDataHandler == null)
				pcDataHandler = new ProducerCatalogDataHandler(GlobalConfig.DatabasePath);
				
      if ( first )
      {
        _ProducerCatalogTreeView.ClearTree();
        ArrayList r = pcDataHandler.GetProducerAscending();
        _ProducerCatalogTreeView.ShowNodeList( r, true ) ;
      }
      else if ( second )
      {
        _ProducerCatalogTreeView.ClearTree();
        ArrayList vCategories =
          VicaboCategories( VicaboData()
                              .GetVicaboFirstLevelCategoriesFiltered() ) ;
        _ProducerCatalogTreeView.ShowNodeList( vCategories, true ) ;
      }
      else if ( third )
      {
        _ProducerCatalogTreeView.ClearTree();
        ArrayList vCategories =
          VicaboCategories( VicaboData()
                              .GetAllSupportedVicaboSubCategories() ) ;
        _ProducerCatalogTreeView.ShowNodeList( vCategories, true ) ;
      }
    }

	  /// <summary>
	/// Returns the producer catalog query handler.
	/// </summary>
    private ProducerCatalogQueryHandler VicaboData()
    {
      // Created once from GlobalConfig.DatabasePath and reused afterwards.
      if ( pcCatalogQueryHandler == null )
		  pcCatalogQueryHandler = new ProducerCatalogQueryHandler( GlobalConfig.DatabasePath);
      return pcCatalogQueryHandler;
    }

		/// <summary>
		/// Processes an ArrayList of ProducerCatalogCategoryInformation objects and returns
		/// an ArrayList of CatalogTreeNodeCategory objects which are necessary to display
		/// the information in the TreeView control.
		/// </summary>
    private static ArrayList VicaboCategories(ArrayList source)
    {
      // Wraps each category record in a Vicabo category node, keeping the record in
      // AdvancedDataContainer; a null or empty source yields an empty list.
      var target = new ArrayList();
      if ( source != null && source.Count > 0 )
      {
        foreach ( ProducerCatalogCategoryInformation pcCI in source )
        {
          var info = new CatalogTreeNodeCategory();
          info.CategoryType = CatalogTreeNodeCategoryType.Vicabo;
			    info.NodeType = CatalogTreeNodeType.Category;
          info.PreviewDescription = pcCI.CategoryDescription;
          info.CategoryDBID = pcCI.CategoryID;
          info.AdvancedDataContainer = pcCI;
          target.Add( info );
        }
      }
      return target;
	}

    //View in dependence to active category
    private void SwitchActiveCategoryTo(ActiveCategory newCategory)
    {
	    //No change necessary if active category stays the same
	    if (newCategory == _ActiveCategory)
	    {
		    // Staying in the same pane changes nothing, so saved widths are not overwritten.
		    return;
	    }
	    // Saves the width of the pane being left so it can be restored on return.
	    if (_ActiveCategory == ActiveCategory.Catalog)
	    {
		    visibleWidthOfCatalogParent = Parent.Parent.Width;
	    }
	    else if (_ActiveCategory == ActiveCategory.DataBase)
	    {
		    visibleTreeViewSplitterWidth[0] = _ProducerCatalogTreeView.Width;
		    visibleTreeViewSplitterWidth[1] = producerListView.Width;
	    }
	    else if (_ActiveCategory == ActiveCategory.Addresses)
	    {
		    visibleWidthOfAddressInfoControl = addressDataInfo.Width;
	    }

	    // Restores the width for the new pane. The database pane width is tree plus list plus 31;
	    // with the starting widths that is 200 + 200 + 31 = 431.
	    if (newCategory == ActiveCategory.Catalog)
	    {
		    Parent.Parent.Width = visibleWidthOfCatalogParent;
	    }
	    else if (newCategory == ActiveCategory.DataBase)
	    {
		    Parent.Parent.Width = visibleTreeViewSplitterWidth[0] + visibleTreeViewSplitterWidth[1] + 31;
		    _ProducerCatalogTreeView.Width = visibleTreeViewSplitterWidth[0];
		    producerListView.Width = visibleTreeViewSplitterWidth[1];
		    // Entering the database pane clears the tree and list, so callers fill them after this
		    // call, as ShowProducer does.
		    _ProducerCatalogTreeView.ClearTree();
		    producerListView.Clear();
	    }
	    else if (newCategory == ActiveCategory.Addresses)
	    {
		    Parent.Parent.Width = visibleWidthOfAddressInfoControl;
	    }
	    _ActiveCategory = newCategory;
			// Visibility follows the new pane: the catalog list, the producer tree with splitter
			// and list, or the address control.
			_CatalogListView.Visible = _ActiveCategory == ActiveCategory.Catalog;
	    _ProducerCatalogTreeView.Visible = _ActiveCategory == ActiveCategory.DataBase;
	    splitterProductTrees.Visible = _ActiveCategory == ActiveCategory.DataBase;
	    producerListView.Visible = _ActiveCategory == ActiveCategory.DataBase;
	    addressDataInfo.Visible = _ActiveCategory == ActiveCategory.Addresses;
	    _CatalogListView.Visible = _ActiveCategory == ActiveCategory.Catalog;
    }

    /// <summary>
    ///   This method re-initializes the directories when s.O.b. changes the paths.
    /// </summary>
    private void InitializeRPaths()
    {
      // Empties every remembered folder so UpdateListView falls back to the root folder of each
      // category.
      foreach ( object o in Enum.GetValues( typeof( CatalogCategoryType ) ) )
      {
        relativePaths[ (int) o ] = string.Empty;
      }
    }

    /// <summary>
    ///   Shows the property dialog that belongs to the type of the given catalog file.
    /// </summary>
    private void ShowCatalogItem(string fileName, string text, List<CatalogListViewItem> items = null)
    {
      // Opens the dialog that matches the file type; objects and scene nodes share one dialog.
      // After OK, dialogs that report an ItemIndex get that item reselected; other file types open
      // nothing.
      CyFileType fileType = IOManager.GetTypeOfFile( fileName );
      if ( fileType == CyFileType.cyObject || fileType == CyFileType.SceneNode )
      {
        var infoObject = new InfoObject( fileName, text, items );
        if ( infoObject.ShowDialog() == DialogResult.OK )
        {
          SelectEditedItem( items, infoObject.ItemIndex );
        }
      }
      else if ( fileType == CyFileType.cyTexture )
      {
        // The texture dialog gets the list view's cached image data and the producer details for
        // the file's folder.
        ProducerCatalogDataHandler.GetImageData( Path.GetDirectoryName( fileName ) );
        var infoTexture = new InfoTexture( fileName, text, _CatalogListView.GetCurrentImageData( _CatalogListView, fileName ), items,
                                           (IProductDetails) ProducerCatalogDataHandler.GetImageData( Path.GetDirectoryName( fileName ) ) );
        infoTexture.ImageDataChanged += infoTexture_ImageDataChanged;
        if ( infoTexture.ShowDialog() == DialogResult.OK )
        {
          SelectEditedItem( items, infoTexture.ItemIndex );
        }
      }
      else if ( fileType == CyFileType.Material )
      {
        // The material dialog is owned by the grandparent control; after OK the list is reloaded.
        if ( ( (CyDialogObject) new MaterialHandler( fileName ) ).ShowDialog( Parent.Parent, MaterialDialogCreateFlags ) == DialogResult.OK )
        {
          _CatalogListView.UpdateListView();
        }
      }
      else if ( fileType == CyFileType.Symbol )
      {
        var infoSymbol = new InfoSymbol( fileName, text, items );
        if ( infoSymbol.ShowDialog() == DialogResult.OK )
        {
          SelectEditedItem( items, infoSymbol.ItemIndex );
        }
      }
      else if ( fileType == CyFileType.MeshData )
      {
        var infoGroup = new InfoGroup( fileName, text, items );
        if ( infoGroup.ShowDialog() == DialogResult.OK )
        {
          SelectEditedItem( items, infoGroup.ItemIndex );
        }
      }
      else if ( fileType == CyFileType.cyRailing )
      {
        var infoRailing = new InfoRailing( fileName, text, items );
        if ( infoRailing.ShowDialog() == DialogResult.OK )
        {
          SelectEditedItem( items, infoRailing.ItemIndex );
        }
      }
      else if ( fileType == CyFileType.cyFence )
      {
        var infoFences = new InfoFences( fileName, text, items );
        if ( infoFences.ShowDialog() == DialogResult.OK )
        {
          SelectEditedItem( items, infoFences.ItemIndex );
        }
      }
    }

    /// <summary>
    /// Reloads the list and reselects the file at the dialog's index. The name comes from the items
    /// captured before the reload, so the selection follows the file even if its position changed;
    /// null items from the producer path skip this.
    /// </summary>
    private void SelectEditedItem(List<CatalogListViewItem> items, int itemIndex)
    {
      if ( items != null )
      {
        _CatalogListView.UpdateListView();
        _CatalogListView.SelectItem( items[ itemIndex ].FileName );
      }
    }

    /// <summary>
    ///   Shows the property dialog of a product of the producer catalog.
    /// </summary>
    private void ShowProductDetails(CatalogTreeNodeProduct node, TreeNode tn = null)
    {
      // Opens the details dialog for a producer product by its type; objects and symbols receive
      // the tree node, textures receive the node as product details, and other types open nothing.
      if ( node.ProductType == CyFileType.cyObject )
      {
        new InfoObject( node.AssemblyDrawingPath, string.Empty, tn ).ShowDialog();
        return ;
      }
      if ( node.ProductType == CyFileType.cyTexture )
      {
        var infoTexture = new InfoTexture( node.AssemblyDrawingPath, (IProductDetails) node, _CatalogListView.GetCurrentImageData( producerListView, node.AssemblyDrawingPath ) );
        infoTexture.ImageDataChanged += infoTexture_ImageDataChanged;
        infoTexture.ShowDialog();
        return ;
      }
      if ( node.ProductType == CyFileType.Material )
      {
        if ( ( (CyDialogObject) new MaterialHandler( node.AssemblyDrawingPath ) ).ShowDialog( CyCore.Application.MDIWindow, MaterialDialogCreateFlags ) == DialogResult.OK )
        {
          _CatalogListView.UpdateListView();
        }
      }
      else if ( node.ProductType == CyFileType.Symbol )
      {
        new InfoSymbol( node.AssemblyDrawingPath, string.Empty, tn ).ShowDialog();
      }
    }

    /// <summary>
    /// Chooses the context menu for the current category; categories without their own menu use the
    /// folder menu.
    /// </summary>
    private void SetContextMenu()
    {
      switch ( currentCategoryType )
      {
        case CatalogCategoryType.Objects:
          ContextMenu = objectContextMenu;
          break;
        case CatalogCategoryType.AEC:
          // AEC folders use the object menu only when the current filter can load ".cyg" files.
          if ( _CatalogListView.FilterList.IncludesExtension( ".cyg" ) )
            ContextMenu = objectContextMenu;
          else
            ContextMenu = folderContextMenu;
          break;
        case CatalogCategoryType.Materials:
          ContextMenu = materialContextMenu;
          break;
        case CatalogCategoryType.Textures:
          ContextMenu = textureContextMenu;
          break;
        case CatalogCategoryType.Graphics2D:
          ContextMenu = graphics2DContextMenu;
          break;
        case CatalogCategoryType.ObjectGroups:
          ContextMenu = objectGroupContextMenu;
          break;
        default:
          ContextMenu = folderContextMenu;
          break;
      }
    }

    /// <summary>
    /// In the catalog pane this opens the same dialog as a double-click and raises FileExecuted,
    /// but without the suppressed dialog checks. In the database pane it opens the product dialog
    /// without the item list, so no reselection follows, and raises no event.
    /// </summary>
    private void ShowSelectedItemProperties()
    {
      if ( _ActiveCategory != ActiveCategory.DataBase )
      {
        if ( _CatalogListView.SelectedItems.Count == 0 )
          return ;

        var li = (CatalogListViewItem) _CatalogListView.SelectedItems[ 0 ];
        if ( li.IsDir )
          return ;

        // Publish event.
        if ( FileExecuted != null )
          FileExecuted( this, new CatalogFileEventArgs( li.FileName ) );

        ShowCatalogItem( li.FileName, li.Text, _CatalogListView.Items.OfType<CatalogListViewItem>().ToList() );
        return ;
      }

      // Database pane: the product is found through the selected list item's Tag chain.
      if ( producerListView.SelectedItems.Count == 0 )
        return ;

      // get the tree node behind the item in the listview
      TreeNode target = producerListView.SelectedItems[ 0 ].Tag as TreeNode;
      if ( target != null )
      {
        var product = target.Tag as CatalogTreeNodeProduct;
        if ( product != null )
        {
          ShowCatalogItem( product.AssemblyDrawingPath, product.PreviewDescription, null );
        }
      }
    }

    private bool IsCatalogFolderSelected
    {
      get
      {
        // Folders are only selectable in the catalog list, so the database pane always reports
        // false.
        if ( _ActiveCategory != ActiveCategory.DataBase )
        {
          if ( _CatalogListView.SelectedItems.Count == 0 )
            return false;

          return ( (CatalogListViewItem) _CatalogListView.SelectedItems[ 0 ] ).IsDir;
        }
        return false;
      }
    }

    private bool IsCatalogFileSelected
    {
      get
      {
        if ( _ActiveCategory != ActiveCategory.DataBase )
        {
          if ( _CatalogListView.SelectedItems.Count == 0 )
            return false;

          if ( ( (CatalogListViewItem) _CatalogListView.SelectedItems[ 0 ] ).IsDir )
            return false;

          return true;
        }
        // In the database pane, a file counts as selected when the selected list item leads to a
        // product node.
        if ( producerListView.SelectedItems.Count > 0 )
        {
          ListViewItem item = producerListView.SelectedItems[ 0 ];
          if ( item.Tag != null && item.Tag is TreeNode && GetCatalogTreeNodeProduct() != null )
            return true;
        }
        return false;
      }
    }

    private string GetCurrentCatalogOrProductFile()
    {
      // Returns the selected catalog file, or in the database pane the selected product's drawing
      // path; folders, no selection and non-product items give an empty string.
      if ( _ActiveCategory != ActiveCategory.DataBase )
      {
        if ( _CatalogListView.SelectedItems.Count == 0 )
          return string.Empty;

        var li = (CatalogListViewItem) _CatalogListView.SelectedItems[ 0 ];
        if ( li.IsDir )
          return string.Empty;

        return li.FileName;
      }
      CatalogTreeNodeProduct product = GetCatalogTreeNodeProduct();
      if ( product != null )
        return product.AssemblyDrawingPath;

      return string.Empty;
    }

    private CatalogTreeNodeProduct GetCatalogTreeNodeProduct()
    {
      // Reads producerListView whatever pane is active; null when nothing is selected or the
      // item's Tag does not lead to a product.
      if ( producerListView.SelectedItems.Count == 0 )
        return null;

      ListViewItem item = producerListView.SelectedItems[ 0 ];
      if ( item != null )
      {
        TreeNode target = item.Tag as TreeNode;
        if ( target != null )
          return target.Tag as CatalogTreeNodeProduct;
      }
      return null;
    }

    private void UpdateCategoryMenuTool(string key, CatalogToolbarFlags hideFlag, CatalogCategoryType categoryType)
    {
      // A category menu is hidden when its flag is set or when the catalog pane is not active;
      // otherwise it is shown and checked if it is the current category.
      if ( FlagSet.AnyFlagsSet( catalogToolBarFlags, hideFlag ) || _ActiveCategory != ActiveCategory.Catalog )
      {
        _ToolbarsManager.Tools[ key ].SharedProps.Visible = false;
      }
      else
      {
        _ToolbarsManager.Tools[ key ].SharedProps.Visible = true;
        ( (PopupMenuTool) _ToolbarsManager.Tools[ key ] ).Checked = currentCategoryType == categoryType;
      }
    }

    private void UpdateToolbarItems()
    {
      // Blocks ToolClick while tool state is changed below, and is reset at the end of this
      // method.
      supressChangeEvent = true;

      // The AEC button follows the same show and check rule as the category menus.
      if ( FlagSet.AnyFlagsSet( catalogToolBarFlags, CatalogToolbarFlags.NoAEC ) || _ActiveCategory != ActiveCategory.Catalog )
      {
        _ToolbarsManager.Tools[ "AECElements" ].SharedProps.Visible = false;
      }
      else
      {
        _ToolbarsManager.Tools[ "AECElements" ].SharedProps.Visible = true;
        ( (StateButtonTool) _ToolbarsManager.Tools[ "AECElements" ] ).Checked = currentCategoryType == CatalogCategoryType.AEC;
      }
      UpdateCategoryMenuTool( "Objects", CatalogToolbarFlags.NoObjects, CatalogCategoryType.Objects );
      UpdateCategoryMenuTool( "Textures", CatalogToolbarFlags.NoTextures, CatalogCategoryType.Textures );
      UpdateCategoryMenuTool( "Materials", CatalogToolbarFlags.NoMaterials, CatalogCategoryType.Materials );
      UpdateCategoryMenuTool( "Graphics2D", CatalogToolbarFlags.NoGraphics2D, CatalogCategoryType.Graphics2D );
      UpdateCategoryMenuTool( "ObjectGroups", CatalogToolbarFlags.NoObjectGroups, CatalogCategoryType.ObjectGroups );

      // The producer and architects buttons also need the database folder to exist.
      if ( FlagSet.AnyFlagsSet( catalogToolBarFlags, CatalogToolbarFlags.NoProducer ) || ! Directory.Exists( GlobalConfig.DatabasePath ) )
        _ToolbarsManager.Tools[ "ShowProducer" ].SharedProps.Visible = false;
      else
        _ToolbarsManager.Tools[ "ShowProducer" ].SharedProps.Visible = true;

      if ( FlagSet.AnyFlagsSet( catalogToolBarFlags, CatalogToolbarFlags.NoArchitects ) || ! Directory.Exists( GlobalConfig.DatabasePath ) )
        _ToolbarsManager.Tools[ "Architects" ].SharedProps.Visible = false;
      else
        _ToolbarsManager.Tools[ "Architects" ].SharedProps.Visible = true;

      // With both of the other pane buttons hidden, the Catalog button is hidden too; nothing here
      // shows it again.
      if ( ! _ToolbarsManager.Tools[ "Architects" ].SharedProps.Visible && ! _ToolbarsManager.Tools[ "ShowProducer" ].SharedProps.Visible )
        _ToolbarsManager.Tools[ "Catalog" ].SharedProps.Visible = false;

      ( (StateButtonTool) _ToolbarsManager.Tools[ "Catalog" ] ).Checked = _ActiveCategory == ActiveCategory.Catalog;
      ( (StateButtonTool) _ToolbarsManager.Tools[ "ShowProducer" ] ).Checked = _ActiveCategory == ActiveCategory.DataBase;
      ( (StateButtonTool) _ToolbarsManager.Tools[ "Architects" ] ).Checked = _ActiveCategory == ActiveCategory.Addresses;
      _ToolbarsManager.Tools[ "smallIcons" ].SharedProps.Enabled = _ActiveCategory == ActiveCategory.Catalog;
      // Open file works only in the catalog pane and for categories OpenFile handles.
      _ToolbarsManager.Tools[ "openFile" ].SharedProps.Enabled = _ActiveCategory == ActiveCategory.Catalog && IsOpenFileSupported();
      ( (StateButtonTool) _ToolbarsManager.Tools[ "openFile" ] ).Checked = false;
      _ToolbarsManager.Tools[ "cmbProducerOptions" ].SharedProps.Visible = _ActiveCategory == ActiveCategory.DataBase;
      _ToolbarsManager.Tools[ "btnStartProducerSearch" ].SharedProps.Visible = _ActiveCategory == ActiveCategory.DataBase;
      _ToolbarsManager.Tools[ "btnSearchProducer" ].SharedProps.Visible = _ActiveCategory == ActiveCategory.DataBase;
      _ToolbarsManager.Tools[ "SearchPlaner" ].SharedProps.Visible = _ActiveCategory == ActiveCategory.Addresses;
      _ToolbarsManager.Tools[ "ShowAllAddresses" ].SharedProps.Visible = _ActiveCategory == ActiveCategory.Addresses;
      _ToolbarsManager.Tools[ "SortAddresses" ].SharedProps.Visible = _ActiveCategory == ActiveCategory.Addresses;

      // From here on, ToolClick handles clicks again.
      supressChangeEvent = false;
    }

    /// <summary>
    ///   Lets the user choose a file and starts inserting it into the active view.
    /// </summary>
    private void OpenFile()
    {
      // Objects and AEC open object files, Graphics2D opens symbols; other categories do nothing.
      // A chosen file starts the insertion tool in the active view when that view is a geometry
      // view map.
      CyFileType fileType = CyFileType.cyUnknown;
      switch ( currentCategoryType )
      {
        case CatalogCategoryType.Objects:
        case CatalogCategoryType.AEC:
          fileType = CyFileType.cyObject;
          break;
        case CatalogCategoryType.Graphics2D:
          fileType = CyFileType.cySymbol;
          break;
      }

      // The open dialog lists only the loaders registered for the chosen file type.
      if ( fileType == CyFileType.cyObject || fileType == CyFileType.cySymbol )
      {
        var openDialog = new CyOpenFileDialog( fileType, IOManager.IORegistry[ fileType ].Loaders );
        if ( openDialog.ShowDialog( this ) == DialogResult.OK )
        {
          var viewMap = CyCore.Application.ActiveViewMap as IViewMapGeo;
          if ( viewMap != null )
          {
            viewMap.StartInsertionTool( openDialog.ChosenFile, IOManager.GetTypeOfFile( openDialog.ChosenFile ), 0 );
          }
        }
      }
    }

    private bool IsOpenFileSupported()
    {
      // Must list the same categories as the switch in OpenFile, since it enables the openFile
      // button.
      return currentCategoryType == CatalogCategoryType.Objects || currentCategoryType == CatalogCategoryType.AEC || currentCategoryType == CatalogCategoryType.Graphics2D;
    }

    private FileTypeDescriptionList GetFilterListDescriptions()
    {
      // Maps the category to the loadable types of its registry entry; textures, backgrounds and
      // bump maps share the texture types.
      switch ( currentCategoryType )
      {
        case CatalogCategoryType.Objects:
        case CatalogCategoryType.AEC:
          return IOManager.IORegistry[ CyFileType.cyObject ].LoadableFileTypes;
        case CatalogCategoryType.Textures:
        case CatalogCategoryType.Backgrounds:
        case CatalogCategoryType.BumpMaps:
          return IOManager.IORegistry[ CyFileType.cyTexture ].LoadableFileTypes;
        case CatalogCategoryType.Materials:
          return IOManager.IORegistry[ CyFileType.cyMaterial ].LoadableFileTypes;
        case CatalogCategoryType.Projects:
          return IOManager.IORegistry[ CyFileType.cyProject ].LoadableFileTypes;
        case CatalogCategoryType.Graphics2D:
          return IOManager.IORegistry[ CyFileType.cySymbol ].LoadableFileTypes;
        case CatalogCategoryType.ObjectGroups:
          return IOManager.IORegistry[ CyFileType.cyObjectGroup ].LoadableFileTypes;
        case CatalogCategoryType.Profiles:
          return IOManager.IORegistry[ CyFileType.cyProfile ].LoadableFileTypes;
        // Categories not listed return null.
        default:
          return null;
      }
    }
  }
}
