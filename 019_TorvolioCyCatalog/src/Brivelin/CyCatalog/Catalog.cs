/*
 * Hosts a user control that shows one of three views: a library browser (catalogListView) rooted
 * at RootDirectory plus a per-category subfolder, a producer database as a tree
 * (producerCatalogTreeView) beside a product list (ostView), and an address list
 * (adressDataInfoControl). Toolbar clicks go to HandleToolClick, which changes _catalogCategory or
 * _activeCategory, calls UpdateListView or UpdateCatalog, and then, unless suppressed, calls
 * UpdateToolBar to resync button visibility and check states. Double-clicks in either view end in
 * InspectCatalogObject, which opens a dialog chosen by file type, while FileExecuted, DragStart
 * and DatabaseVisibleChange let the host react. Per-category folders live in _categoryPaths and
 * _lastPaths, indexed by the CatalogCategoryType value, and the producer database accessors are
 * created on first use.
 */
namespace Brivelin.CyCatalog {
    using System;
    using System.IO;
    using System.Threading;
    using System.Windows.Forms;
    using Brivelin.CyCatalog.Addresses;
    using Brivelin.CyCatalog.ProducerCatalog;
    using Brivelin.CyCore;
    using Brivelin.CyCore.Graphics3D;
    using Brivelin.CyGUI;
    using Brivelin.CyGUI.Base;
    using Brivelin.CyGUI.Controls;
    using Brivelin.CyGUI.Controls.CatalogTreeView;
    using Brivelin.PrilaZo;
    using Brivelin.PrilaZo.IO;
    using Infragistics.Win.UltraWinToolbars;

    using System.ComponentModel;
    using System.Collections;
    using Brivelin.CyCatalog.Design;
    using System.Collections.Generic;
    using Infragistics.Win;
    using System.Drawing;
    using Application = Brivelin.CyCore.Application;

    /// <summary>
    /// This class provides and controls the catalog functionality. This includes:
    /// - Toolbar and menu structure
    /// - Direct loading and preview of catalog objects (media files)
    /// - Organization of media files and ensemble of objects (virtual supplier portfolios) in a treeview control
    /// - Producer/supplier catalog
    /// </summary>
    [ToolboxItem(true), Designer(typeof(CatalogDesigner))]
    public class Catalog : UserControl, ISupportInitialize {
        // ----------------------------------------------------------------------
        // Catalog Instance data
        // ----------------------------------------------------------------------

        private System.ComponentModel.IContainer components;
        // Toolbar component for catalog controls
        private UltraToolbarsManager ultraToolbarsManager;
        // Docking regions of catalog component
        private UltraToolbarsDockArea topCatalogDockArea;
        /// <summary>
        /// Together with topCatalogDockArea these dock areas are bound to ultraToolbarsManager in
        /// InitializeComponent, and both toolbars forbid docking elsewhere, so in practice only the
        /// top area holds tools.
        /// </summary>
        private UltraToolbarsDockArea bottomCatalogDockArea;
        private UltraToolbarsDockArea rightCatalogDockArea;
        private UltraToolbarsDockArea leftCatalogDockArea;
        // File catalog window and file catalog object window
        private CatalogListView catalogListView;
        // Default paths for catalog windows
        private string _rootDirectory;
        /// <summary>
        /// Relative subfolder per category, indexed by the integer value of CatalogCategoryType and
        /// sized to the number of enum values in the constructor; entries the constructor or the
        /// directory properties never assign stay null.
        /// </summary>
        private readonly string[] _categoryPaths;
        /// <summary>
        /// Last folder browsed per category, indexed like _categoryPaths. OnCurrentPathChanged
        /// writes it, UpdateListView reads it so returning to a category reopens that folder, and
        /// ResetCatalogRootDirPath blanks all entries when the root changes.
        /// </summary>
        private readonly string[] _lastPaths;
        private CatalogCategoryType _catalogCategory;
        /// <summary>
        /// Library category that was active when the producer database was opened; the CatalogBack
        /// tool restores _catalogCategory from it.
        /// </summary>
        private CatalogCategoryType _catalogCategoryEDB;
        /// <summary>
        /// Which of the three views is shown. UpdateCatalog switches it together with view
        /// visibility and widths, and most selection helpers branch on DataBase against everything
        /// else.
        /// </summary>
        private ActiveCategory _activeCategory;
        /// <summary>
        /// When true, drags start a drag-and-drop inside this control's list or tree; when false,
        /// the DragStart event is raised instead. A drag from the control itself follows in both
        /// cases.
        /// </summary>
        private bool _internalDragDrop;
        /// <summary>
        /// Menu used for the objects and AEC categories; OnCatalogContextMenuPopup rebuilds its
        /// items on each popup from the current selection.
        /// </summary>
        private readonly ContextMenu catalogContextMenu = new ContextMenu();
        /// <summary>
        /// Menu assigned for the textures category; its popup is handled by
        /// OnMediaStorageContextMenuPopup and offers image assignment.
        /// </summary>
        private readonly ContextMenu catalogObjectStorageContextMenu = new ContextMenu();
        /// <summary>
        /// Menu assigned for the materials category; its popup is handled by
        /// OnProducerCatalogContextMenuPopup and offers inspection.
        /// </summary>
        private readonly ContextMenu catalogMediaStorageContextMenu = new ContextMenu();

        // store toolbar flags
        private CatalogToolbarFlags _toolbarFlags;
        /// <summary>
        /// Flag set naming the file kinds whose inspect dialog must not open on a double-click in
        /// the library list; tested bit by bit in OnCatalogListViewItemSelected.
        /// </summary>
        private SuppressedDialogFlags _suppressedDialogs;

        /// <summary>
        /// Tree of producers, categories and products shown only while _activeCategory is DataBase;
        /// its double-click and drag events are wired in InitializeComponent.
        /// </summary>
        private CatalogTreeView producerCatalogTreeView;
        /// <summary>
        /// Producer database accessor, created from GlobalConfig.DatabasePath the first time a
        /// handler needs it and then reused.
        /// </summary>
        private FileCatalogManager fileCatalog;
        /// <summary>
        /// Category accessor, created on demand by CategoryList and reused for all later category
        /// queries.
        /// </summary>
        private CategoryCatalogManager searchManager;
        /// <summary>
        /// Filter passed to the file catalog when nodes are expanded. It is replaced when the
        /// producer view opens, when the combo box mode changes and by product search results;
        /// ProductCatalog_OnProducerSelected dereferences it without a null test.
        /// </summary>
        private ProducerCatalogFilterProduct _producerCatalogFilter;
        /// <summary>
        /// Last product search filter, kept so the search entry in the combo box can replay it; the
        /// first opening of the producer view seeds it with the default producer filter.
        /// </summary>
        private ProducerCatalogFilterProduct _categoryCatalogFilter;
        /// <summary>
        /// Name of the file that InspectProducerCatalogDescription opens inside the unpacked info
        /// archive.
        /// </summary>
        private string EviauConfigFile = Brivelin.Strings.eviauTools;

        private System.Windows.Forms.Splitter splitter1;
        /// <summary>
        /// List of the child nodes of the tree node last expanded in the producer view; each
        /// ListViewItem.Tag holds the TreeNode it was built from, which the list handlers read
        /// back.
        /// </summary>
        private System.Windows.Forms.ListView ostView;
        /// <summary>
        /// Small and large image lists for ostView; the first entries come from resources and
        /// FillProductListView appends product previews after them.
        /// </summary>
        private System.Windows.Forms.ImageList imageListObjectStorageView;
        private System.Windows.Forms.ImageList imageListObjectStorageViewLargeIcon;
        /// <summary>
        /// Combo box entry for search results, created empty and filled and inserted only once, on
        /// the first search, which the DataValue null test detects.
        /// </summary>
        private ValueListItem producerCatalogItem = new ValueListItem();
        /// <summary>
        /// Combo box of producer catalog modes, looked up by key in the toolbar manager after
        /// InitializeComponent has registered its tools.
        /// </summary>
        private ComboBoxTool _producerCatalogComboBoxTool;
        private AdressDataInfoControl adressDataInfoControl;
        /// <summary>
        /// True between BeginInit and EndInit; property setters skip UpdateToolBar while it is set
        /// and EndInit performs the deferred update.
        /// </summary>
        private bool initializing;
        /// <summary>
        /// Saved width of the grandparent container for each view; UpdateCatalog stores the width
        /// of the view being left and applies that of the view entered.
        /// </summary>
        private int _standardCatalogWidth;
        /// <summary>
        /// Tree width and product list width for the producer view, both starting at 200 pixels.
        /// </summary>
        private int[] _producerCatalogAbsoluteWidth = new int[2];
        private int _addressCatalogSearchWidth;
        /// <summary>
        /// Set by UpdateToolBar while it changes tool states, so ToolClick events raised by those
        /// changes are ignored in HandleToolClick.
        /// </summary>
        private bool suppressCatalogUpdateEvent;
        /// <summary>
        /// Address filter of the last address search; a newly created AddressSearchForm receives
        /// it.
        /// </summary>
        private AddressDataFilter _addressDataFilter;
        /// <summary>
        /// Backing delegates for the three public events, written only through the compare-exchange
        /// loops of their add and remove accessors and raised after a null test.
        /// </summary>
        private FileEventHandler FileExecutedEvent;
        private FileEventHandler DragStartEvent;
        private CatalogVisibilityEventHandler DatabaseVisibleChangeEvent;

        // ----------------------------------------------------------------------
        // Catalog construction/destruction
        // ----------------------------------------------------------------------

        /// <summary>
        /// constructor
        /// </summary>
        public Catalog() {
            // This call is required by the Windows.Forms Designer.
            this.InitializeComponent();
            // Both producer view widths start at 200, so the first switch to the producer view
            // makes the container 200 + 200 + 31 = 431 pixels wide in UpdateCatalog.
            this._producerCatalogAbsoluteWidth[0] = this._producerCatalogAbsoluteWidth[1] = 200;
            //init catalog parameters
            this._addressCatalogSearchWidth = this.adressDataInfoControl.Width;
            // The objects category is the starting category; this matches the objects button that
            // InitializeComponent checks.
            this._catalogCategory = CatalogCategoryType.ObjectsDirectory;
            //init context menus
            if (this.catalogContextMenu != null) {
                // Each menu gets its own popup handler, which rebuilds the items from the current
                // selection every time it opens.
                this.catalogContextMenu.Popup += new EventHandler(this.OnCatalogContextMenuPopup);
            }
            if (this.catalogObjectStorageContextMenu != null) {
                // The textures menu popup offers assignment of image data through
                // OnMediaStorageEdit.
                this.catalogObjectStorageContextMenu.Popup += new EventHandler(this.OnMediaStorageContextMenuPopup);
            }
            if (this.catalogMediaStorageContextMenu != null) {
                // The materials menu popup offers inspection through OnDiskArchElementInspect.
                this.catalogMediaStorageContextMenu.Popup += new EventHandler(this.OnProducerCatalogContextMenuPopup);
            }
            //init current catalog and last catalog path properties
            Array categories = Enum.GetValues(typeof(CatalogCategoryType));
            // Both arrays have one slot per CatalogCategoryType value, so the enum value can be
            // used as index.
            _categoryPaths = new string[categories.Length];
            _lastPaths = new string[categories.Length];
            // Library subfolders are set at fixed positions 0, 1, 2, 6 and 8; every other slot
            // stays null until a directory property sets it.
            this._rootDirectory = Strings.Identifiers.CatalogDefaultDirectory;
            _categoryPaths[0] = Strings.Identifiers.TORVOLIOLibraryObjectsDirectory;
            _categoryPaths[1] = Strings.Identifiers.TORVOLIOLibraryTexturesDirectory;
            _categoryPaths[2] = Strings.Identifiers.TORVOLIOLibraryMaterialsDirectory;
            _categoryPaths[6] = Strings.Identifiers.TORVOLIOLibraryGraphics2DDirectory;
            _categoryPaths[8] = Strings.Identifiers.AECLibraryDirectory;

            // The control opens on the file library view with internal drag-and-drop off.
            this._activeCategory = ActiveCategory.Catalog;
            this._catalogCategory = CatalogCategoryType.ObjectsDirectory;
            this._internalDragDrop = false;
            // ostView takes its two image lists here; FillProductListView later appends preview
            // images to both, keeping the indices of both lists in step.
            this.ostView.SmallImageList = this.imageListObjectStorageView;
            this.ostView.LargeImageList = this.imageListObjectStorageViewLargeIcon;
            //init combobox reference
            this._producerCatalogComboBoxTool = this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogProducerCatalogClass] as ComboBoxTool;
            //init AdressData filter class
            this._addressDataFilter = new AddressDataFilter();
            // Shows the start category once all fields are set; UpdateListView returns silently if
            // the resulting folder does not exist.
            this.UpdateListView();
        }

        // Folders whose file type filter overrides the default filter of the current category.
        public static Dictionary<string, IFileTypeCategory> FileTypeCategoryFolders = new Dictionary<string, IFileTypeCategory>();

        /// <summary>
        /// The specified event is fired when the user executes an element in the catalogs.
        /// </summary>
        [Category("Catalog"), Description("Occurs when a file is double-clicked.")]
        public event FileEventHandler FileExecuted {
            // Adds the handler without a lock: it reads the current delegate, builds the combined
            // one and stores it only if the field still equals the value read; if another thread
            // changed it meanwhile, the loop retries with the new value.
            add {
                FileEventHandler vp;
                FileEventHandler vg = this.FileExecutedEvent; // use local copies to prevent racing conditions
                do {
                    vp = vg;
                    FileEventHandler vq = (FileEventHandler)Delegate.Combine(vp, value);
                    vg = Interlocked.CompareExchange(ref this.FileExecutedEvent, vq, vp);
                } while (vg != vp);
            }
            // Removal uses the same retry loop with Delegate.Remove; removing a handler that was
            // never added leaves the delegate unchanged.
            remove {
                FileEventHandler vp;
                FileEventHandler vg = this.FileExecutedEvent; // use local copies to prevent racing conditions
                do {
                    vp = vg;
                    FileEventHandler vq = (FileEventHandler)Delegate.Remove(vp, value);
                    vg = Interlocked.CompareExchange(ref this.FileExecutedEvent, vq, vp);
                } while (vg != vp);
            }
        }
        /// <summary>
        /// The specified event is fired when the user drag an element in the catalogs.
        /// </summary>
        [Category("Catalog"), Description("Occurs when a file is dragged.")]
        public event FileEventHandler DragStart {
            // Same lock-free add loop as FileExecuted, on the DragStart delegate.
            add {
                FileEventHandler vp;
                FileEventHandler vg = this.DragStartEvent; // use local copies to prevent racing conditions
                do {
                    vp = vg;
                    FileEventHandler vq = (FileEventHandler)Delegate.Combine(vp, value);
                    vg = Interlocked.CompareExchange(ref this.DragStartEvent, vq, vp);
                } while (vg != vp);
            }
            remove {
                FileEventHandler vp;
                FileEventHandler vg = this.DragStartEvent; // use local copies to prevent racing conditions
                do {
                    vp = vg;
                    FileEventHandler vq = (FileEventHandler)Delegate.Remove(vp, value);
                    vg = Interlocked.CompareExchange(ref this.DragStartEvent, vq, vp);
                } while (vg != vp);
            }
        }
        /// <summary>
        /// The specified event is fired when the catalog's visibility changes.
        /// </summary>
        [Category("Catalog"), Description("Occurs when the producer database visibility changes.")]
        public event CatalogVisibilityEventHandler DatabaseVisibleChange {
            // Same lock-free add and remove loops, on the database visibility delegate.
            add {
                CatalogVisibilityEventHandler vp;
                CatalogVisibilityEventHandler vg = this.DatabaseVisibleChangeEvent; // use local copies to prevent racing conditions
                do {
                    vp = vg;
                    CatalogVisibilityEventHandler vq = (CatalogVisibilityEventHandler)Delegate.Combine(vp, value);
                    vg = Interlocked.CompareExchange(ref this.DatabaseVisibleChangeEvent, vq, vp);
                } while (vg != vp);
            }
            remove {
                CatalogVisibilityEventHandler vp;
                CatalogVisibilityEventHandler vg = this.DatabaseVisibleChangeEvent; // use local copies to prevent racing conditions
                do {
                    vp = vg;
                    CatalogVisibilityEventHandler vq = (CatalogVisibilityEventHandler)Delegate.Remove(vp, value);
                    vg = Interlocked.CompareExchange(ref this.DatabaseVisibleChangeEvent, vq, vp);
                } while (vg != vp);
            }
        }

        /// <summary>
        /// destructor
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing) {
            // Only managed components registered in the container are disposed here; the context
            // menus, created as field initializers, are not in that container.
            if (disposing) {
                if (this.components != null) {
                    this.components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        // ----------------------------------------------------------------------
        // Property wrapper
        // ----------------------------------------------------------------------

        /// <summary>
        /// Property wrapper for the catalog base library directory.
        /// </summary>
        [Category("Catalog"), Description("Base library path of this control."), DefaultValue("C:\\")]
        public string RootDirectory {
            get {
                return this._rootDirectory;
            }
            set {
                // 1st param == null?
                if (value == null) {
                    return;
                }

                // 2nd param Exist()?
                if (!Directory.Exists(value)) {
                    // A folder that does not exist is ignored as well, so RootDirectory always
                    // names a directory that existed when it was set.
                    return;
                }

                this._rootDirectory = value;
                // A new root makes every remembered category folder stale, so they are blanked and
                // the next UpdateListView starts at the root of the category.
                this.ResetCatalogRootDirPath();
                this.UpdateListView();
            }
        }
        /// <summary>
        /// Property wrapper for the catalog object library directory.
        /// </summary>
        [Category("Catalog"), Description("Relative library path for objects."), DefaultValue("Objects")]
        public string ObjectsDirectory {
            get {
                return this._categoryPaths[(int)CatalogCategoryType.ObjectsDirectory];
            }
            set {
                // 1st param == null?
                if (value == null) {
                    return;
                }

                // Stores the relative subfolder; the list is refreshed only when objects is the
                // category being shown, otherwise the new path takes effect on the next switch to
                // it.
                this._categoryPaths[(int)CatalogCategoryType.ObjectsDirectory] = value;
                if (this._catalogCategory == CatalogCategoryType.ObjectsDirectory) {
                    this.UpdateListView();
                }
            }
        }
        /// <summary>
        /// Property wrapper for the catalog texture library directory.
        /// </summary>
        [Category("Catalog"), Description("Relative library path for textures."), DefaultValue("Textures")]
        public string TexturesDirectory {
            get {
                return this._categoryPaths[(int)CatalogCategoryType.TexturesDirectory];
            }
            set {
                // 1st param == null?
                if (value == null) {
                    return;
                }

                // Same rule as ObjectsDirectory, for the textures slot.
                this._categoryPaths[(int)CatalogCategoryType.TexturesDirectory] = value;
                if (this._catalogCategory == CatalogCategoryType.TexturesDirectory) {
                    this.UpdateListView();
                }
            }
        }
        /// <summary>
        /// Property wrapper for the catalog material library directory.
        /// </summary>
        [Category("Catalog"), Description("Relative library path for materials."), DefaultValue("Materials")]
        public string MaterialsDirectory {
            get {
                return this._categoryPaths[(int)CatalogCategoryType.MaterialsDirectory];
            }
            set {
                // 1st param == null?
                if (value == null) {
                    return;
                }

                // Same rule as ObjectsDirectory, for the materials slot.
                this._categoryPaths[(int)CatalogCategoryType.MaterialsDirectory] = value;
                if (this._catalogCategory == CatalogCategoryType.MaterialsDirectory) {
                    this.UpdateListView();
                }
            }
        }
        /// <summary>
        /// Property wrapper for the catalog 2D graphics library directory.
        /// </summary>
        [Category("Catalog"), Description("Relative library path for 2D graphics."), DefaultValue("Graphics2D")]
        public string Graphics2DDirectory {
            get {
                return this._categoryPaths[(int)CatalogCategoryType.Graphics2DDirectory];
            }
            set {
                // 1st param == null?
                if (value == null) {
                    return;
                }

                // Same rule as ObjectsDirectory, for the 2D graphics slot.
                this._categoryPaths[(int)CatalogCategoryType.Graphics2DDirectory] = value;
                if (this._catalogCategory == CatalogCategoryType.Graphics2DDirectory) {
                    this.UpdateListView();
                }
            }
        }
        /// <summary>
        /// Property wrapper for the catalog AEC library directory.
        /// </summary>
        [Category("Catalog"), Description("Relative library path for AEC elements."), DefaultValue("AEC")]
        public string AECDirectory {
            get {
                return this._categoryPaths[(int)CatalogCategoryType.AECObjectsDirectory];
            }
            set {
                // 1st param == null?
                if (value == null) {
                    return;
                }

                // Same rule as ObjectsDirectory, for the AEC slot, which the CATVCCatalogClass
                // tool selects.
                this._categoryPaths[(int)CatalogCategoryType.AECObjectsDirectory] = value;
                if (this._catalogCategory == CatalogCategoryType.AECObjectsDirectory) {
                    this.UpdateListView();
                }
            }
        }
        /// <summary>
        /// Property wrapper for the currently active catalog.
        /// </summary>
        [Category("Catalog"), Description("Indicating whether the producer database is currently visible or not."), DefaultValue(ActiveCategory.Catalog)]
        public ActiveCategory ActiveCategory {
            get {
                return this._activeCategory;
            }
            set {
                // Only the field and the toolbar are updated here; swapping visible views and
                // widths is done by UpdateCatalog, which the toolbar handlers call.
                this._activeCategory = value;
                if (!this.initializing) {
                    this.UpdateToolBar();
                }
            }
        }

        /// <summary>
        /// Read at each drag start, so changing it affects the next drag only.
        /// </summary>
        public bool InternalDragDrop {
            get {
                return this._internalDragDrop;
            }
            set {
                this._internalDragDrop = value;
            }
        }

        /// <summary>
        /// Property wrapper for the toolbar visibility flags.
        /// </summary>
        [Category("Catalog"), Description("Indicating which toolbar items should not be visible."), DefaultValue(CatalogToolbarFlags.None)]
        public CatalogToolbarFlags ToolbarFlags {
            get {
                return this._toolbarFlags;
            }
            set {
                // Assigning the same flags again does nothing; a change rebuilds tool visibility
                // unless initialization is in progress.
                if (this._toolbarFlags != value) {
                    this._toolbarFlags = value;

                    // update visibility
                    if (!this.initializing) {
                        this.UpdateToolBar();
                    }
                }
            }
        }
        /// <summary>
        /// Property wrapper for the suppressed dialogs flags.
        /// </summary>
        [Category("Catalog"), Description("Indicating which item dialog should not be visible."), DefaultValue(SuppressedDialogFlags.None)]
        public SuppressedDialogFlags SuppressedDialogs {
            get {
                return this._suppressedDialogs;
            }
            set {
                // The flags are read only when an item is double-clicked, but a change still
                // reruns UpdateToolBar.
                if (this._suppressedDialogs != value) {
                    this._suppressedDialogs = value;

                    // update visibility
                    if (!this.initializing) {
                        this.UpdateToolBar();
                    }
                }
            }
        }

        // ----------------------------------------------------------------------
        // Catalog ISupportInitialize implementation
        // ----------------------------------------------------------------------

        /// <summary>
        /// 'BeginInit' method (as prescribed by ISupportInitialize)
        /// </summary>
        public void BeginInit() {
            // Defers the toolbar refreshes of ActiveCategory, ToolbarFlags and SuppressedDialogs
            // until EndInit.
            this.initializing = true;
        }
        /// <summary>
        /// 'EndInit' method (as prescribed by ISupportInitialize)
        /// </summary>
        public void EndInit() {
            this.initializing = false;
            // One UpdateToolBar call applies every property set during initialization.
            this.UpdateToolBar();
        }

        // ----------------------------------------------------------------------
        // Catalog public interface
        // ----------------------------------------------------------------------

        /// <summary>
        /// Update current list view.
        /// </summary>
        protected void UpdateListView() {
            // Folder of the current category: the last visited one if stored, otherwise the
            // category root. With root "D:\Lib" and subfolder "Textures" and no stored path, both
            // become "D:\Lib\Textures".
            string currentPath = this._lastPaths[(int)this._catalogCategory];
            string rootPath = Path.Combine(this._rootDirectory, this._categoryPaths[(int)this._catalogCategory]);

            // initialize current path
            if (currentPath == null || currentPath == string.Empty) {
                currentPath = rootPath;
            }

            // such a path exist?
            if (!Directory.Exists(currentPath)) {
                // A missing folder leaves the list, the dir-up button and the context menu as they
                // were.
                return;
            }

            // update list
            this.catalogListView.AutoUpdate = false;
            // AutoUpdate is off while RootPath changes and back on before CurrentPath is set, so
            // the folder change is the step applied with AutoUpdate active.
            this.catalogListView.RootPath = rootPath;
            this.catalogListView.AutoUpdate = true;
            this.catalogListView.CurrentPath = currentPath;
            // update toolbar
            if (this.catalogListView.IsRoot) {
                // Going up is disabled at the category root so the user cannot leave the library
                // folder of the category.
                this.ultraToolbarsManager.Tools[Strings.Identifiers.GenericDirFollowing].SharedProps.Enabled = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.GenericDirFollowing].SharedProps.Enabled = true;
            }
            // update context menu items
            this.UpdateContextMenuItems();
        }

        #region Catalog ToolBar

        /// <summary>
        /// Catalog toolbar event handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void HandleToolClick(object sender, ToolClickEventArgs e) {
            // ignore clicks while the toolbar is being updated
            if (this.suppressCatalogUpdateEvent) {
                // UpdateToolBar changes check states while this flag is set; clicks reported
                // during that are dropped.
                return;
            }

            // The tool key selects the action; every case that does not return falls through to
            // UpdateToolBar at the end.
            string tool = e.Tool.Key;
            switch (tool) {
                case Strings.Identifiers.GenericDirFollowing: {
                    // Moving up fires the list's path events, which store the new folder and
                    // update the dir-up button.
                    this.catalogListView.InvokeDirUp();
                    break;
                }

                case Strings.Identifiers.CATVCCatalogClass: {
                    // Each category button sets _catalogCategory and reloads the list; because
                    // _lastPaths is per category, the last folder of that category reopens.
                    this._catalogCategory = CatalogCategoryType.AECObjectsDirectory;
                    this.UpdateListView();
                    if (SystemConfig.IsDwmCompositionEnabled) {
                        // A full repaint is forced only when desktop composition is active.
                        this.Refresh();
                    }

                    break;
                }

                case Strings.Identifiers.ObjectsClass: {
                    this._catalogCategory = CatalogCategoryType.ObjectsDirectory;
                    this.UpdateListView();
                    if (SystemConfig.IsDwmCompositionEnabled) {
                        this.Refresh();
                    }

                    break;
                }

                case Strings.Identifiers.TexturesClass: {
                    this._catalogCategory = CatalogCategoryType.TexturesDirectory;
                    this.UpdateListView();
                    if (SystemConfig.IsDwmCompositionEnabled) {
                        this.Refresh();
                    }

                    break;
                }

                case Strings.Identifiers.MaterialsClass: {
                    this._catalogCategory = CatalogCategoryType.MaterialsDirectory;
                    this.UpdateListView();
                    if (SystemConfig.IsDwmCompositionEnabled) {
                        this.Refresh();
                    }

                    break;
                }

                case Strings.Identifiers.Graphics2DClass: {
                    this._catalogCategory = CatalogCategoryType.Graphics2DDirectory;
                    this.UpdateListView();
                    if (SystemConfig.IsDwmCompositionEnabled) {
                        this.Refresh();
                    }

                    break;
                }

                // At most one producer search form is kept: an existing owned form of exactly this
                // type is reused and focused, and the result handler is attached only when a new
                // form is created, so handlers are not added twice.
                case Strings.Identifiers.CatalogSearchProducersClass: {
                    ProducerSearchForm psf = null;
                    foreach (Form form in Application.MDIForm.OwnedForms) {
                        if (form.GetType() == typeof(ProducerSearchForm)) {
                            psf = form as ProducerSearchForm;
                            break;
                        }
                    }

                    if (psf == null) {
                        psf = new ProducerSearchForm();
                        psf.ProducerCatalogSearchClicked += new ProducerCatalogSearchHandler(this.analyzeTreeViewCatalog_OnProductCatalogSearch);
                        psf.Show(Application.MDIWindow);
                    }

                    psf.Focus();
                    break;
                }

                // Same reuse rule for the product search form; its results arrive in
                // analyzeTreeViewCatalog_OnProducerCatalogSearch.
                case Strings.Identifiers.CatalogSearchProductsClass: {
                    ProductSearchForm psf = null;
                    foreach (Form form in Application.MDIForm.OwnedForms) {
                        if (form.GetType() == typeof(ProductSearchForm)) {
                            psf = form as ProductSearchForm;
                            break;
                        }
                    }

                    if (psf == null) {
                        psf = new ProductSearchForm();
                        psf.ProducerCatalogSearchClicked += new ProducerCatalogSearchHandler(this.analyzeTreeViewCatalog_OnProducerCatalogSearch);
                        psf.Show(Application.MDIWindow);
                    }

                    bool _ = psf.Focus();
                    break;
                }

                case Strings.Identifiers.CatalogListLayout: {
                    // The layout tool is a state button: checked gives list and small icons in
                    // both views, unchecked gives large icons.
                    if (((StateButtonTool)this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogListLayout]).Checked) {
                        this.catalogListView.CatalogView = CatalogViewType.ListView;
                        this.ostView.View = View.SmallIcon;
                    } else {
                        this.catalogListView.CatalogView = CatalogViewType.LargeIcon;
                        this.ostView.View = View.LargeIcon;
                    }

                    if (SystemConfig.IsDwmCompositionEnabled) {
                        this.Refresh();
                    }

                    break;
                }

                case Strings.Identifiers.CatalogUpdateView: {
                    // Opens the import dialog for the current category; only objects, AEC and 2D
                    // graphics lead to a dialog.
                    this.ShowTORVOLIOLibrary();

                    break;
                }

                // Opening the producer view runs only on the transition from another view: it
                // swaps views, remembers the library category for CatalogBack, resets the filter
                // to producer mode and loads the producer list.
                case Strings.Identifiers.CatalogProducers: {
                    // has state changed?
                    if (this._activeCategory != ActiveCategory.DataBase) {
                        // update catalog toolbar
                        this.UpdateCatalog(ActiveCategory.DataBase);
                        // update combobox
                        this._catalogCategoryEDB = this._catalogCategory;
                        // A fresh producer filter replaces any search filter; the first time, it
                        // also seeds the replay filter used by the combo box search entry.
                        this._producerCatalogFilter = new ProducerCatalogFilterProduct(string.Empty, string.Empty, CatalogFilterEnum.Producer, false);
                        if (this._categoryCatalogFilter == null) {
                            this._categoryCatalogFilter = this._producerCatalogFilter;
                        }

                        // The true first flag selects the producer list from
                        // CallProducerCatalogManager.
                        this.CallProducerCatalogManager(true, false, false);
                    }

                    // notify client
                    if (this.DatabaseVisibleChangeEvent != null) {
                        // Raised on every click of this tool, also when the producer view was
                        // already open; the argument is true while the database view is shown.
                        this.DatabaseVisibleChangeEvent(this, new CatalogVisibilityEventArgs(this._activeCategory == ActiveCategory.DataBase));
                    }

                    if (SystemConfig.IsDwmCompositionEnabled) {
                        // The repaint goes to the grandparent, the container whose width
                        // UpdateCatalog changes.
                        this.Parent.Parent.Refresh();
                    }

                    break;
                }

                case Strings.Identifiers.CatalogArchitects: {
                    // Switching to addresses does not store _catalogCategoryEDB, so a later
                    // CatalogBack restores the value it last held.
                    this.UpdateCatalog(ActiveCategory.Addresses);
                    break;
                }

                case Strings.Identifiers.CatalogBack: {
                    // Back does nothing while the library view is already shown; otherwise it
                    // returns to the library, restores the stored category and reassigns the
                    // matching context menu.
                    if (this._activeCategory == ActiveCategory.Catalog) {
                        break;
                    }

                    // switch to main catalog view
                    this.UpdateCatalog(ActiveCategory.Catalog);
                    // restore last used category
                    this._catalogCategory = this._catalogCategoryEDB;
                    // update context menu for the restored category
                    this.UpdateContextMenuItems();
                    break;
                }

                // Same one-instance rule as the other search forms; a new address form starts from
                // the last address filter.
                case Strings.Identifiers.CatalogSearchArchitectsClass: {
                    AddressSearchForm psf = null;
                    foreach (Form form in Application.MDIForm.OwnedForms) {
                        if (form.GetType() == typeof(AddressSearchForm)) {
                            psf = form as AddressSearchForm;
                            break;
                        }
                    }

                    if (psf == null) {
                        psf = new AddressSearchForm(this._addressDataFilter);
                        psf.AddressSearchClicked += new AddressCatalogSearchHandler(this.analyzeTreeViewCatalog_OnAddressCatalogSearch);
                        psf.Show(Application.MDIWindow);
                    }

                    psf.Focus();
                    break;
                }

                case Strings.Identifiers.resendingTypeClass: {
                    // Loads all address records unfiltered and then disables this tool; a filtered
                    // address search enables it again.
                    AddressDataHandler catReader = new AddressDataHandler();
                    List<AddressData> results = catReader.ReadAddressData();
                    this.adressDataInfoControl.FillList(results);
                    this.ultraToolbarsManager.Tools[Strings.Identifiers.resendingTypeClass].SharedProps.Enabled = false;
                    break;
                }

                case Strings.Identifiers.ApplicationClass: {
                    // Sorting is done by the address control itself.
                    this.adressDataInfoControl.Sort();
                    break;
                }

                default:
                    break;
            }

            // Resyncs visibility, check and enable states with the category and view just chosen.
            this.UpdateToolBar();
        }
        /// <summary>
        /// Catalog supplier toolbar event handler.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ProducerCatalogCallback(object sender, ToolEventArgs e) {
            // Only value changes of the producer combo box are handled; the Tag of the chosen
            // item, set in InitializeComponent or on the first search, selects the mode.
            if (e.Tool.Key == Strings.Identifiers.CatalogProducerCatalogClass) {
                string categoryMode = ((ValueListItem)this._producerCatalogComboBoxTool.SelectedItem).Tag.ToString();
                switch (categoryMode) {
                    case Strings.Identifiers.CatalogProducerCatalogComboBoxProducerText:
                        this.producerCatalogTreeView.Focus();
                        this._producerCatalogFilter = new ProducerCatalogFilterProduct(string.Empty, string.Empty, CatalogFilterEnum.Producer, false);
                        // Producer mode: resets the filter to producers and reloads the producer
                        // list.
                        this.CallProducerCatalogManager(true, false, false);
                        break;

                    case Strings.Identifiers.CatalogProducerCatalogComboBoxCategorySearchText:
                        this.producerCatalogTreeView.Focus();
                        this._producerCatalogFilter = new ProducerCatalogFilterProduct(string.Empty, string.Empty, CatalogFilterEnum.Category, false);
                        // Category search mode: category filter with the category search list, the
                        // third flag of CallProducerCatalogManager.
                        this.CallProducerCatalogManager(false, false, true);
                        break;

                    case Strings.Identifiers.CatalogProducerCatalogComboBoxCategoryText:
                        this.producerCatalogTreeView.Focus();
                        this._producerCatalogFilter = new ProducerCatalogFilterProduct(string.Empty, string.Empty, CatalogFilterEnum.Category, false);
                        // Category mode: category filter with the root sub-categories, the second
                        // flag.
                        this.CallProducerCatalogManager(false, true, false);
                        break;

                    case Strings.Identifiers.CatalogProducerCatalogComboBoxSearchText:
                        this.producerCatalogTreeView.Focus();
                        // Search mode replays the last product search filter through the same
                        // handler that the product search form uses.
                        ProducerCatalogSearchEventArgs ea = new ProducerCatalogSearchEventArgs(this._categoryCatalogFilter);
                        this.analyzeTreeViewCatalog_OnProducerCatalogSearch(this, ea);
                        break;

                    default:
                        break;
                }
            }
        }
        /// <summary>
        /// Event handler for clicking the objects and textures pictogram on the list view.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCatalogListViewItemSelected(object sender, CatalogItemEventArgs e) {
            // discard virtual directories
            if (e.Item.IsDir) {
                // Double-clicks on folders are ignored here; the list control handles folder
                // navigation.
                return;
            }

            // A file whose type matches a suppressed kind ends the handler before FileExecuted is
            // raised. Example: with SuppressedDialogs = Material, a material file shows no dialog
            // and raises no event, while a texture file still does both.
            if ((this._suppressedDialogs & SuppressedDialogFlags.Material) == SuppressedDialogFlags.Material) {
                // is material
                if (IOManager.GetTypeOfFile(e.Item.FileName) == CyFileType.MaterialText) {
                    // exit
                    return;
                }
            }
            if ((this._suppressedDialogs & SuppressedDialogFlags.Object) == SuppressedDialogFlags.Object) {
                // is object
                if (IOManager.GetTypeOfFile(e.Item.FileName) == CyFileType.DwgDxfFile) {
                    // exit
                    return;
                }
            }
            if ((this._suppressedDialogs & SuppressedDialogFlags.Textures) == SuppressedDialogFlags.Textures) {
                // is texture
                if (IOManager.GetTypeOfFile(e.Item.FileName) == CyFileType.RGBTexture) {
                    // exit
                    return;
                }
            }

            // The host is told first, then the inspect dialog for the file type opens.
            if (FileExecutedEvent != null) {
                FileExecutedEvent(this, new CatalogFileEventArgs(e.Item.FileName));
            }

            this.InspectCatalogObject(e.Item.FileName, e.Item.Text);
        }
        /// <summary>
        /// Event handler for the case the current folder path is changing; sets the file filter.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCurrentPathChanging(object sender, CatalogPathEventArgs e) {
            // any folder specified?
            if (string.IsNullOrEmpty(e.Folder.Path)) {
                // An empty folder path leaves the current filter in place.
                return;
            }

            // Updates are off while the filter is replaced so the list is not refreshed with a
            // half-set filter.
            this.catalogListView.AutoUpdate = false;

            // set filter for load and predefine object dialogs
            this.catalogListView.FilterList = this.CatalogCreateFileTypes();
            // check if we can override the default filters
            foreach (KeyValuePair<string, IFileTypeCategory> ftc in FileTypeCategoryFolders) {
                // The first registered folder, in dictionary order, whose key starts the path
                // (ignoring case) supplies the filter. Example: key "C:\Lib\Sym" matches
                // "c:\lib\sym\doors", and also "C:\Lib\Symbols", since this is a plain prefix
                // test.
                if (e.Folder.Path.StartsWith(ftc.Key, StringComparison.CurrentCultureIgnoreCase)) {
                    this.catalogListView.FilterList = ftc.Value.IORegister.LoadableFileTypes;
                    break;
                }
            }

            this.catalogListView.AutoUpdate = true;
        }
        /// <summary>
        /// Event handler for the case the current folder path changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCurrentPathChanged(object sender, CatalogPathEventArgs e) {
            // empty path?
            if ((e.Folder.Path == null) || (e.Folder.Path.Length == 0)) {
                // An empty path is neither stored nor used for the button state.
                return;
            }

            // store path of catalog category if this path is valid
            this._lastPaths[(int)this._catalogCategory] = e.Folder.Path;

            // update catalog toolbar
            if (this.catalogListView.IsRoot) {
                // Dir-up follows the IsRoot state of the list after each navigation, as in
                // UpdateListView.
                this.ultraToolbarsManager.Tools[Strings.Identifiers.GenericDirFollowing].SharedProps.Enabled = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.GenericDirFollowing].SharedProps.Enabled = true;
            }

            if (SystemConfig.IsDwmCompositionEnabled) {
                this.Refresh();
            }
        }
        /// <summary>
        /// Event handler for the case that an item become dragged from the list view.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCatalogListViewItemDrag(object sender, ItemDragEventArgs e) {
            // Takes the file name before the folder test; dragging a folder ends without any drag.
            string fileName = (e.Item as CatalogListViewItem).FileName;

            // exit on directories
            if ((e.Item as CatalogListViewItem).IsDir) {
                return;
            }

            if (this._internalDragDrop) {
                // Internal mode drags the file name from the list control itself.
                DragDropEffects effect = this.catalogListView.DoDragDrop(fileName, DragDropEffects.All);
            } else if (this.DragStartEvent != null) {
                // External mode hands the file to the host via DragStart.
                this.DragStartEvent(this, new CatalogFileEventArgs(fileName));
            }
            // In both modes a second drag with the file name is started from this control.
            DragDropEffects result = this.DoDragDrop(fileName, DragDropEffects.All);
        }
        /// <summary>
        /// Event handler for the case the user specifies to inspect on item of the treeview control.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TreeDoubleClickItem(object sender, CatalogTreeViewEventArgs e) {
            // A null argument is ignored; the node Tag is cast to the node class that matches its
            // NodeType, and a Tag of another class makes the cast throw.
            if (e != null) {
                // get referenced node from treeview hit
                TreeNode nSenderNode = e.Node;

                CatalogTreeNode senderNode = (CatalogTreeNode)nSenderNode.Tag;
                // Producer, category, product, info and product-info nodes each have their own
                // handler, and any other node type does nothing.
                if (senderNode.NodeType == CatalogTreeNodeType.ProducerNode) {
                    this.ProductCatalog_OnProducerSelected((CatalogTreeNodeProducerInfo)senderNode, nSenderNode);
                } else if (senderNode.NodeType == CatalogTreeNodeType.CategoryNode) {
                    this.ProductCatalog_OnCategorySelected((CatalogTreeNodeCategory)senderNode, nSenderNode);
                } else if (senderNode.NodeType == CatalogTreeNodeType.ProductNode) {
                    this.ProductCatalog_OnProductSelected((CatalogTreeNodeProduct)senderNode, nSenderNode);
                } else if (senderNode.NodeType == CatalogTreeNodeType.ProducerInfoNode) {
                    this.ProductCatalog_OnInfoSelected((CatalogTreeNodeInfo)senderNode, nSenderNode);
                } else if (senderNode.NodeType == CatalogTreeNodeType.ProductInfoNode) {
                    this.ProductCatalog_OnProducerInfoSelected((CatalogTreeNodeProducer)senderNode, nSenderNode);
                }
            }
        }

        /// <summary>
        /// Event handler for the tree view event drag'n'drop the selected item
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnTreeItemDrag(object sender, ItemDragEventArgs e) {
            // convert Item to treeview node
            CatalogTreeNode senderNode = (CatalogTreeNode)((TreeNode)e.Item).Tag;

            // is product?  Drag'n'Drop only for product/objects enabled
            if (senderNode.NodeType == CatalogTreeNodeType.ProductNode) {
                // Only product nodes can be dragged. The drag path is AssemblyDrawingPath with
                // every occurrence of AssetTypeCatalogPath replaced by AssetTypeConversionPath.
                if (this._internalDragDrop) {
                    this.producerCatalogTreeView.DoDragDrop(((CatalogTreeNodeProduct)senderNode).AssemblyDrawingPath.Replace(Strings.Identifiers.AssetTypeCatalogPath, Strings.Identifiers.AssetTypeConversionPath), DragDropEffects.All);
                } else if (this.DragStartEvent != null) {
                    this.DragStartEvent(this, new CatalogFileEventArgs(((CatalogTreeNodeProduct)senderNode).AssemblyDrawingPath.Replace(Strings.Identifiers.AssetTypeCatalogPath, Strings.Identifiers.AssetTypeConversionPath)));
                }

                // As in the list drag, a drag from this control follows the internal drag or the
                // DragStart event.
                DragDropEffects result = this.DoDragDrop(((CatalogTreeNodeProduct)senderNode).AssemblyDrawingPath.Replace(Strings.Identifiers.AssetTypeCatalogPath, Strings.Identifiers.AssetTypeConversionPath), DragDropEffects.All);
            }
        }

        /// <summary>
        /// Handle product search results
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void analyzeTreeViewCatalog_OnProducerCatalogSearch(object sender, ProducerCatalogSearchEventArgs e) {
            // clear current list view
            this.ostView.Clear();

            // focus catalog productcatalog
            this.producerCatalogTreeView.Focus();

            // working with product items?
            this._producerCatalogFilter = e.Filter as ProducerCatalogFilterProduct;
            // Results whose filter is not a product filter only clear the product list and focus
            // the tree.
            if (this._producerCatalogFilter != null) {
                // update tree
                TreeNode root = this.fileCatalog.RootNode(this._producerCatalogFilter, false);
                // A null root leaves the tree unchanged; an empty root shows a single info node
                // with the localized no-result text, so an empty search is visible to the user.
                if (root != null) {
                    if (root.Nodes.Count > 0) {
                        // A non-empty root is shown with its child nodes.
                        this.producerCatalogTreeView.ShowNodeList(root, true);
                    } else {
                        CatalogTreeNodeInfo node = new CatalogTreeNodeInfo();
                        node.NodeType = CatalogTreeNodeType.ProducerInfoNode;
                        node.PreviewDescription = ResourceHelper.GetString("ProducerCatalog_ProducerSearchNoResult");
                        // The placeholder is built as a child of a new root, the same shape as a
                        // real result.
                        root = new TreeNode();
                        TreeNode infoNode = root.Nodes.Add(node.PreviewDescription);
                        infoNode.Tag = node;

                        this.producerCatalogTreeView.ShowNodeList(root, true);
                    }
                }

                // update combobox
                if (this.producerCatalogItem.DataValue == null) {
                    // The search entry joins the combo box only on the first search; the list is
                    // then kept sorted ascending.
                    this.producerCatalogItem.DataValue = Strings.Identifiers.CatalogProducerCatalogComboBoxSearchValue;
                    this.producerCatalogItem.DisplayText = ResourceHelper.GetString("ProducerCatalog_ProducerSearchText");
                    this.producerCatalogItem.Tag = Strings.Identifiers.CatalogProducerCatalogComboBoxSearchText;
                    int ifoo = this._producerCatalogComboBoxTool.ValueList.ValueListItems.Add(this.producerCatalogItem);
                    this._producerCatalogComboBoxTool.ValueList.SortStyle = ValueListSortStyle.Ascending;
                }

                // The filter is kept so choosing the search entry in the combo box runs this
                // search again.
                this._categoryCatalogFilter = this._producerCatalogFilter;
            }
        }
        /// <summary>
        /// Handle producer search results
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void analyzeTreeViewCatalog_OnProductCatalogSearch(object sender, ProducerCatalogSearchEventArgs e) {
            // focus catalog productcatalog
            bool _ = this.producerCatalogTreeView.Focus();

            // Handles results from the producer search form; unlike the product search it neither
            // clears ostView nor records the filter for replay.
            ProducerCatalogFilter filter = e.Filter;
            if (filter != null) {
                // The filter is cast to a producer filter, and this RootNode overload returns a
                // flat list of nodes.
                ArrayList root = this.fileCatalog.RootNode(filter as ProducerCatalogFilterProducer);
                if (root != null) {
                    // A null list leaves the tree unchanged, an empty list is replaced by one info
                    // node with the no-result text.
                    if (root.Count > 0) {
                        this.producerCatalogTreeView.ShowNodeList(root, true);
                    } else {
                        CatalogTreeNodeInfo node = new CatalogTreeNodeInfo();
                        node.NodeType = CatalogTreeNodeType.ProducerInfoNode;
                        node.PreviewDescription = ResourceHelper.GetString("ProducerCatalog_ProducerSearchNoResult");
                        root = new ArrayList { node };
                        this.producerCatalogTreeView.ShowNodeList(root, true);
                    }
                }

                // update combobox
                if (this.producerCatalogItem.DataValue == null) {
                    // Same one-time insertion of the search entry as in the product search
                    // handler.
                    this.producerCatalogItem.DataValue = Strings.Identifiers.CatalogProducerCatalogComboBoxSearchValue;
                    this.producerCatalogItem.DisplayText = ResourceHelper.GetString("ProducerCatalog_ProducerSearchText");
                    this.producerCatalogItem.Tag = Strings.Identifiers.CatalogProducerCatalogComboBoxSearchText;
                    this._producerCatalogComboBoxTool.ValueList.ValueListItems.Add(this.producerCatalogItem);
                    this._producerCatalogComboBoxTool.ValueList.SortStyle = ValueListSortStyle.Ascending;
                }
            }
        }

        /// <summary>
        /// Handle list view mouse double click
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ListViewMouseDoubleClick(object sender, MouseEventArgs e) {
            // Only double-clicks on ostView are handled.
            if (sender != this.ostView) {
                return;
            }

            // The list item Tag holds the tree node it was built from; wrapping it in tree event
            // arguments lets TreeDoubleClickItem handle the list like the tree.
            CatalogTreeViewEventArgs ee = new CatalogTreeViewEventArgs();

            // 'data ok?
            if (this.ostView.SelectedItems[0].Tag == null) {
                return;
            }

            // A Tag of another type is ignored.
            TreeNode tNode = this.ostView.SelectedItems[0].Tag as TreeNode;
            if (tNode == null) {
                return;
            }

            ee.Node = tNode;
            this.TreeDoubleClickItem(sender, ee);
        }
        /// <summary>
        /// Handle selected index changed event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ListViewSelectedIndexChanged(object sender, EventArgs e) {
            // Picking a product in the list selects the library category of its type so the
            // context menu fits it.
            CatalogTreeNodeProduct selectedProduct = this.analyzeTreeView_GetSelectedProductListView();

            // ok?
            if (selectedProduct != null) {
                // update current supplier category tab?
                switch (selectedProduct.ProductType) {
                    // Objects, textures and materials map to their categories; other product types
                    // keep the current category.
                    case CyFileType.DwgDxfFile:
                        this._catalogCategory = CatalogCategoryType.ObjectsDirectory;
                        break;

                    case CyFileType.RGBTexture:
                        this._catalogCategory = CatalogCategoryType.TexturesDirectory;
                        break;

                    case CyFileType.MaterialText:
                        this._catalogCategory = CatalogCategoryType.MaterialsDirectory;
                        break;
                }

                // update toolbars/menus
                this.UpdateContextMenuItems();
            }
        }
        /// <summary>
        /// Handle item drag event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ListViewItemDrag(object sender, ItemDragEventArgs e) {
            // Each step of the ListViewItem, TreeNode, product chain returns quietly if the
            // expected type is missing, so only products can be dragged.
            ListViewItem listItem = e.Item as ListViewItem;
            if (listItem == null) {
                return;
            }

            TreeNode tNode = listItem.Tag as TreeNode;
            if (tNode == null) {
                return;
            }

            CatalogTreeNodeProduct product = tNode.Tag as CatalogTreeNodeProduct;
            if (product == null) {
                return;
            }

            // Unlike the tree drag, the assembly drawing path is used unchanged.
            string fn = product.AssemblyDrawingPath;

            // Internal drag from ostView or DragStart to the host, then a drag from this control
            // in both cases.
            if (this._internalDragDrop) {
                DragDropEffects effect = this.ostView.DoDragDrop(fn, DragDropEffects.All);
            } else if (this.DragStartEvent != null) {
                this.DragStartEvent(this, new CatalogFileEventArgs(fn));
            }

            DragDropEffects result = this.DoDragDrop(fn, DragDropEffects.All);
        }
        /// <summary>
        /// Handle address search results.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void analyzeTreeViewCatalog_OnAddressCatalogSearch(object sender, AddressCatalogSearchEventArgs e) {
            // Reads only the records that match the filter and shows them.
            AddressDataHandler catReader = new AddressDataHandler();
            List<AddressData> items = catReader.ReadFilteredAddressData(e.Filter);
            this.adressDataInfoControl.FillList(items);
            // Keeps the filter so a newly opened address search form starts with it.
            this._addressDataFilter = e.Filter;
            // Enables the tool that reloads the full unfiltered list.
            this.ultraToolbarsManager.Tools[Strings.Identifiers.resendingTypeClass].SharedProps.Enabled = true;
        }

        // Image file data changed handler
        private void OnCatalogImageFileDataChanges(object sender, ImageDataEventArgs e) {
            // Forwards changed image data to whichever view is visible; both paths go through
            // catalogListView, passing the target control.
            if (this.catalogListView.Visible) {
                this.catalogListView.OnImageDataChanged(this.catalogListView, e.FilePath, e.ImageData);
            } else if (this.ostView.Visible) {
                this.catalogListView.OnImageDataChanged(this.ostView, e.FilePath, e.ImageData);
            }
        }

        /// <summary>
        /// Event handler for context menu (objects and AEC elements)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCatalogContextMenuPopup(object sender, EventArgs e) {
            // The menu is rebuilt on every popup: a selected object gives info, paste board and
            // image data entries, a selected folder gives folder management, and no selection
            // leaves it empty.
            if (sender == this.catalogContextMenu) {
                // first clear all nodes
                this.catalogContextMenu.MenuItems.Clear();

                // has selected item?
                if (this.HasCatalogObjectSelected()) {
                    MenuItem inspect = this.catalogContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuImageFileInfo"), new EventHandler(this.OnDefSupplierActivation));
                    this.catalogContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuImageFilePasteBoard"), new EventHandler(this.OnAssetActivation));
                    MenuItem snapedit = this.catalogContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuImageFileData"), new EventHandler(this.OnMediaStorageInspect));
                    // Returns so an object selection never also offers folder management.
                    return;
                }

                // has selected folder?
                if (this.HasCatalogFolderSelected()) {
                    MenuItem folder = this.catalogContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuConsoleManageFolder"), new EventHandler(this.OnDiskFolderManagement));
                }
            }
        }
        /// <summary>
        /// Event handler for context menu (textures)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnMediaStorageContextMenuPopup(object sender, EventArgs e) {
            // Textures menu: a selected object gives the assign entry, a folder gives folder
            // management.
            if (sender == this.catalogObjectStorageContextMenu) {
                // first clear all nodes
                this.catalogObjectStorageContextMenu.MenuItems.Clear();

                // has selected item?
                if (this.HasCatalogObjectSelected()) {
                    MenuItem edit = this.catalogObjectStorageContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuImageFileAssign"), new EventHandler(this.OnMediaStorageEdit));
                    return;
                }

                // has selected folder?
                if (this.HasCatalogFolderSelected()) {
                    MenuItem folder = this.catalogObjectStorageContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuConsoleManageFolder"), new EventHandler(this.OnDiskFolderManagement));
                }
            }
        }
        /// <summary>
        /// Event handler for context menu (materials)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnProducerCatalogContextMenuPopup(object sender, EventArgs e) {
            // Materials menu: a selected object gives the inspect entry, a folder gives folder
            // management.
            if (sender == this.catalogMediaStorageContextMenu) {
                // first clear all nodes
                this.catalogMediaStorageContextMenu.MenuItems.Clear();
                // has selected item?
                if (this.HasCatalogObjectSelected()) {
                    this.catalogMediaStorageContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuImageFileInspect"), new EventHandler(this.OnDiskArchElementInspect));
                    return;
                }

                // has selected folder?
                if (this.HasCatalogFolderSelected()) {
                    this.catalogMediaStorageContextMenu.MenuItems.Add(ResourceHelper.GetString("MnuConsoleManageFolder"), new EventHandler(this.OnDiskFolderManagement));
                }
            }
        }
        /// <summary>
        /// Opens the chunk editor for the selected object.
        /// </summary>
        /// <param name="sender">Sender of the function.</param>
        /// <param name="e">Event arguments.</param>
        private void OnDefSupplierActivation(object sender, EventArgs e) {
            // An empty name means no object is selected, so no dialog opens.
            string objectName = this.GetActiveObjectName();
            if (objectName.Length == 0) {
                return;
            }

            ChunkEditDialog dialog = new ChunkEditDialog(objectName);
            dialog.ShowDialog(this);
        }

        /// <summary>
        /// Opens the snap editor for the selected object.
        /// </summary>
        /// <param name="sender">Sender of the function.</param>
        /// <param name="e">Event arguments.</param>
        private void OnAssetActivation(object sender, EventArgs e) {
            // Same selection rule as OnDefSupplierActivation; the dialog result is not used.
            string objectName = this.GetActiveObjectName();
            if (objectName.Length == 0) {
                return;
            }

            DialogResult _ = new SnapEditDialog(objectName).ShowDialog(this);
        }

        /// <summary>
        /// Inspects the selected catalog item.
        /// </summary>
        /// <param name="sender">Sender of the function.</param>
        /// <param name="e">Event arguments.</param>
        private void OnMediaStorageInspect(object sender, EventArgs e) {
            // Same effect as a double-click on the selection, including the FileExecuted event in
            // the library view.
            this.ExecuteSelectedItem();
        }

        /// <summary>
        /// Assigns the image data of the selected texture after confirmation.
        /// </summary>
        /// <param name="sender">Sender of the function.</param>
        /// <param name="e">Event arguments.</param>
        private void OnMediaStorageEdit(object sender, EventArgs e) {
            // The file comes from the view matching the active category; in the address view it
            // stays null and the method returns.
            string fileName = null;
            // In the library view a folder or an empty selection ends the method.
            if (this._activeCategory == ActiveCategory.Catalog && this.catalogListView.Visible) {
                if (this.catalogListView.SelectedItems.Count == 0) {
                    return;
                }

                CatalogListViewItem item = (CatalogListViewItem)this.catalogListView.SelectedItems[0];
                if (item.IsDir) {
                    return;
                }

                fileName = item.FileName;
            } else if (this._activeCategory == ActiveCategory.DataBase && this.ostView.Visible) {
                if (this.ostView.SelectedItems.Count == 0) {
                    return;
                }

                // In the database view the product path is read through the tree node stored in
                // the list item Tag.
                TreeNode tNode = this.ostView.SelectedItems[0].Tag as TreeNode;
                if (tNode != null) {
                    CatalogTreeNodeProduct product = tNode.Tag as CatalogTreeNodeProduct;
                    if (product != null) {
                        fileName = product.AssemblyDrawingPath;
                    }
                }
            }

            // A missing or nonexistent file ends here before any image data is read.
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName)) {
                return;
            }

            ImageData imageData = null;
            // Library images come from the list control; database images are read from the file.
            if (this._activeCategory == ActiveCategory.Catalog && this.catalogListView.Visible) {
                imageData = this.catalogListView.GetCurrentImageData(this.catalogListView, fileName);
            } else if (this._activeCategory == ActiveCategory.DataBase && this.ostView.Visible) {
                imageData = ImageData.ReadImageData(fileName, true);
            }

            if (imageData == null) {
                return;
            }

            // The user confirms in a box showing the image width and height; only OK assigns.
            if (System.Windows.Forms.MessageBox.Show(string.Format(ResourceHelper.GetString("MsgImageFileAssign"), imageData.Width, imageData.Height), ResourceHelper.GetString("MnuImageFileAssign"), System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Asterisk) == DialogResult.OK) {
                // The view branch is tested again, so a view switched meanwhile assigns nothing.
                if (this._activeCategory == ActiveCategory.Catalog && this.catalogListView.Visible) {
                    this.catalogListView.OnImageDataAssign(this.catalogListView, fileName, imageData);
                } else if (this._activeCategory == ActiveCategory.DataBase && this.ostView.Visible) {
                    this.catalogListView.OnImageDataAssign(this.ostView, fileName, imageData);
                }
            }
        }

        /// <summary>
        /// Inspects the selected catalog item.
        /// </summary>
        /// <param name="sender">Sender of the function.</param>
        /// <param name="e">Event arguments.</param>
        private void OnDiskArchElementInspect(object sender, EventArgs e) {
            this.ExecuteSelectedItem();
        }

        /// <summary>
        /// This function opens the folder management.
        /// </summary>
        /// <param name="sender">Sender of the function.</param>
        /// <param name="e">Event arguments.</param>
        private void OnDiskFolderManagement(object sender, EventArgs e) {
            // The dialog starts empty unless a folder is selected in the library view.
            EditFolderDialog dialog = new EditFolderDialog();
            if (this._activeCategory != ActiveCategory.DataBase) {
                if (this.catalogListView.SelectedItems.Count > 0) {
                    CatalogListViewItem item = (CatalogListViewItem)this.catalogListView.SelectedItems[0];
                    if (item.IsDir) {
                        dialog.Folder = item.FileName;
                    }
                }
            }

            // After OK the list reloads to show folder changes.
            if (dialog.ShowDialog(Application.MDIWindow) == DialogResult.OK) {
                this.catalogListView.UpdateListView();
            }
        }

        /// <summary>
        /// Invoke details dialog for product info
        /// </summary>
        /// <param name="productInfo"></param>
        private void InspectProducerCatalogDescription(CatalogTreeNodeInfo productInfo) {
            // Requires a non-empty InfoFile and an AdvancedDataContainer; otherwise nothing is
            // opened.
            string file = EviauConfigFile;
            // init document
            if (productInfo.InfoFile.Length <= 0) {
                return;
            }

            if (productInfo.AdvancedDataContainer == null) {
                return;
            }

            // The archive is unpacked into a folder under the temporary catalog path named after
            // AdvancedDataContainer.ToString(), so each producer gets its own folder.
            ArchiveHandler arch = new ArchiveHandler();

            // set archive path
            arch.ArchiveFile = productInfo.InfoFile;

            // set expansion directory
            arch.ExpansionPath = Path.Combine(Path.Combine(GlobalConfig.TempDataPath, SharedDataPaths.CatalogPath), productInfo.AdvancedDataContainer.ToString());

            // The info file is opened only if the archive analysis reports success.
            if (arch.AnalyzeArchive()) {
                string infoFile = Path.Combine(arch.ExpansionPath, file);
                try {
                    // Opens the file with the shell, which picks the program registered for its
                    // type.
                    System.Diagnostics.Process.Start(infoFile);
                } catch (System.ComponentModel.Win32Exception ex) {
                    // A Win32Exception is logged only for this one error code, but its message is
                    // always shown.
                    if (ex.ErrorCode == -2147467259) {
                        Logging.Log(this, "StartProcess fileinfo", ex.Message, LoggingType.Error);
                    }

                    DialogResult q = System.Windows.Forms.MessageBox.Show(ex.Message);
                } catch (Exception ex) {
                    // Other exceptions are both shown and logged.
                    DialogResult q = System.Windows.Forms.MessageBox.Show(ex.Message);
                    Logging.Log(this, "StartProcess fileinfo", ex.Message, LoggingType.Error);
                }
            }
        }

        /// <summary>
        /// Called when a producer node of the producerCatalogTreeView has been double-clicked.
        /// </summary>
        /// <param name="senderNode"></param>
        /// <param name="nSenderNode"></param>
        private void ProductCatalog_OnProducerSelected(CatalogTreeNodeProducerInfo senderNode, TreeNode nSenderNode) {
            // Creates the database accessor on first use, like the other producer handlers.
            if (this.fileCatalog == null) {
                this.fileCatalog = new FileCatalogManager(GlobalConfig.DatabasePath);
            }

            // Loads the producer's child nodes under the current filter; requires
            // _producerCatalogFilter to be set.
            ArrayList producerCatalogItems = this.fileCatalog.RootNode(senderNode, this._producerCatalogFilter);

            // load database fileinfo
            if (this._producerCatalogFilter.Type != CatalogFilterEnum.Textphrase) {
                // Outside text phrase searches, info nodes are put ahead of the children: the
                // brochure node if the producer has an HTML path, then the producer node at index
                // 0 in front of it. Example: children [A, B] with an HTML path become [producer,
                // brochure, A, B].
                if (senderNode.PathToHTMLInfo.Length > 0) {
                    CatalogTreeNodeInfo producerInfoNode = new CatalogTreeNodeInfo();

                    producerInfoNode.InfoFile = senderNode.PathToHTMLInfo;
                    producerInfoNode.PreviewDescription = ResourceHelper.GetString("ProducerCatalog_BrochureText");
                    producerInfoNode.AdvancedDataContainer = senderNode.PreviewDescription;

                    producerCatalogItems.Insert(0, producerInfoNode);
                }

                // insert producer information button
                producerCatalogItems.Insert(0, this.fileCatalog.GetProducerNode(senderNode.RootDirectory));
            }

            // show new nodelist
            this.producerCatalogTreeView.ShowNodeListForParentNode(producerCatalogItems, nSenderNode, false);
            // The list shows the child nodes that the tree now holds under the double-clicked
            // node.
            this.FillProductListView(nSenderNode.Nodes);
        }
        /// <summary>
        /// Show the given tree nodes in the product list view.
        /// </summary>
        /// <param name="tNodes"></param>
        private void FillProductListView(TreeNodeCollection tNodes) {
            // Removes items and trims both image lists to the base icons, one per
            // ProducerCatImageIndex value, dropping previews of earlier fills.
            this.ostView.Clear();

            // remove preview images added before
            while (this.ostView.LargeImageList.Images.Count > Enum.GetValues(typeof(ProducerCatImageIndex)).Length) {
                this.ostView.LargeImageList.Images.RemoveAt(this.ostView.LargeImageList.Images.Count - 1);
            }
            while (this.ostView.SmallImageList.Images.Count > Enum.GetValues(typeof(ProducerCatImageIndex)).Length) {
                this.ostView.SmallImageList.Images.RemoveAt(this.ostView.SmallImageList.Images.Count - 1);
            }

            // set modified nodes in listview
            for (int i = 0; i < tNodes.Count; i++) {
                // Nodes whose Tag is not a catalog node are skipped.
                CatalogTreeNode dataContent = tNodes[i].Tag as CatalogTreeNode;
                if (dataContent != null) {
                    ListViewItem node = new ListViewItem();
                    node.Text =
                        dataContent.PreviewDescription;
                    // Keeps the tree node in the Tag for the list's click and drag handlers.
                    node.Tag = tNodes[i];

                    // Icons are chosen by node class; the checks run in order and a later match
                    // overrides an earlier one.
                    if (dataContent is CatalogTreeNodeCategory) {
                        node.ImageIndex = 0;
                    }

                    if (dataContent is CatalogTreeNodeProducer) {
                        node.ImageIndex = 3;
                    }

                    // Products start with icon 4 and get their own preview when the loader
                    // registered for the file extension can render one.
                    if (dataContent is CatalogTreeNodeProduct) {
                        node.ImageIndex = 4;
                        string drawingPath = (dataContent as CatalogTreeNodeProduct).AssemblyDrawingPath;
                        ILoaderPreviewProvider previewRenderer = IOManager.FindLoaderByExtension(drawingPath) as ILoaderPreviewProvider;
                        if (previewRenderer != null) {
                            PreviewInfo pi = previewRenderer.CreatePreviewInfo(drawingPath);
                            if (pi != null && pi.Image != null) {
                                // The preview is added to both image lists at once, so the same
                                // index fits both; if 5 base icons exist, the first preview gets
                                // index 5.
                                this.ostView.LargeImageList.Images.Add(pi.Image);
                                this.ostView.SmallImageList.Images.Add(pi.Image);
                                node.ImageIndex = this.ostView.LargeImageList.Images.Count - 1;
                            } else {
                                // A loader without an image keeps the product at icon 4; no loader
                                // also leaves icon 4.
                                node.ImageIndex = 4;
                            }
                        }
                    }

                    if (dataContent is CatalogTreeNodeInfo) {
                        node.ImageIndex = 2;
                    }

                    if (dataContent is CatalogTreeNodeProducerInfo) {
                        node.ImageIndex = 1;
                    }

                    // Items appear in the order of the tree nodes.
                    ListViewItem item = this.ostView.Items.Add(node);
                }
            }
        }

        /// <summary>
        /// Called when a category node of the producerCatalogTreeView has been double-clicked.
        /// </summary>
        /// <param name="senderNode"></param>
        /// <param name="nSenderNode"></param>
        private void ProductCatalog_OnCategorySelected(CatalogTreeNodeCategory senderNode, TreeNode nSenderNode) {
            if (this.fileCatalog == null) {
                this.fileCatalog = new FileCatalogManager(GlobalConfig.DatabasePath);
            }

            // Core categories use the category database; user categories use the file catalog.
            if (senderNode.CategoryType == CatalogTreeNodeCategoryType.CoreCategory) {
                // A core node carries its UserCatalogCategory in AdvancedDataContainer, set by
                // ConvertCategoryList.
                UserCatalogCategory ucc = (UserCatalogCategory)senderNode.AdvancedDataContainer;

                // product type selected?
                if (ucc.CategoryID == ProducerCatRootID.CATALOG_ROOT_CATEGORYID) {
                    // show sub categories
                    ArrayList items = ConvertCategoryList(this.CategoryList().ReadSubCategories(ucc.CategoryID));
                    // The catalog root shows its sub-categories as core category nodes under the
                    // clicked node.
                    this.producerCatalogTreeView.ShowNodeListForParentNode(items, nSenderNode, true);
                } else if (ucc.CategoryID == ProducerCatRootID.CATALOG_CATEGORIES_CATEGORYID) {
                    // reset filter
                    if (this._producerCatalogFilter != null) {
                        // The categories root writes its ID into the current filter before loading
                        // the sub-category nodes; other core IDs load nothing new.
                        this._producerCatalogFilter.ID = ucc.CategoryID;
                    }

                    ArrayList items = this.fileCatalog.SubCategoryNodes(ucc.CategoryID, null);
                    this.producerCatalogTreeView.ShowNodeListForParentNode(items, nSenderNode, true);
                }
            } else if (senderNode.CategoryType == CatalogTreeNodeCategoryType.UserCategory) {
                // update tree
                ArrayList items = this.fileCatalog.RootNode(senderNode, this._producerCatalogFilter);
                // User categories load their content under the current filter, and the clicked
                // node is selected in the tree.
                this.producerCatalogTreeView.ShowNodeListForParentNode(items, nSenderNode, true);
                // force tree select
                this.producerCatalogTreeView.SelectedNode = nSenderNode;
            }

            // In every branch the list shows the children the clicked node now holds.
            this.FillProductListView(nSenderNode.Nodes);
        }
        /// <summary>
        /// Called when a product node of the producerCatalogTreeView has been double-clicked.
        /// </summary>
        /// <param name="senderNode"></param>
        /// <param name="nSenderNode"></param>
        private void ProductCatalog_OnProductSelected(CatalogTreeNodeProduct senderNode, TreeNode nSenderNode) {
            // Products with child nodes expand like categories; a product without children is a
            // leaf and gets opened instead.
            if (this.fileCatalog == null) {
                this.fileCatalog = new FileCatalogManager(GlobalConfig.DatabasePath);
            }

            // load content views and sub category
            ArrayList nodelist = this.fileCatalog.RootNode(senderNode, this._producerCatalogFilter);
            if (nodelist.Count > 0) {
                this.producerCatalogTreeView.ShowNodeListForParentNode(nodelist, nSenderNode, true);
            } else {
                // notify client
                if (this.FileExecutedEvent != null) {
                    // For a leaf the host is told first, then the inspect dialog for the product
                    // type opens.
                    this.FileExecutedEvent(this, new CatalogFileEventArgs(senderNode.AssemblyDrawingPath));
                }

                this.InspectCatalogObject(senderNode);
            }
        }
        /// <summary>
        /// Called when an info node of the producerCatalogTreeView has been double-clicked.
        /// </summary>
        /// <param name="senderNode"></param>
        /// <param name="nSenderNode"></param>
        private void ProductCatalog_OnInfoSelected(CatalogTreeNodeInfo senderNode, TreeNode nSenderNode) {
            // Null nodes are ignored; otherwise the producer info archive is opened.
            if (senderNode != null) {
                this.InspectProducerCatalogDescription(senderNode);
            }
        }

        /// <summary>
        /// Called when the producer information button has been pressed.
        /// </summary>
        /// <param name="senderNode"></param>
        /// <param name="nSenderNode"></param>
        private void ProductCatalog_OnProducerInfoSelected(CatalogTreeNodeProducer senderNode, TreeNode nSenderNode) {
            // first open producer editor
            ProducerInfoForm pif = new ProducerInfoForm(senderNode);
            // The producer form is modal, so DataChanged is read after it closes.
            pif.ShowDialog(this);

            // update database item?
            if (pif.DataChanged) {
                // Writes back only when the form reports a change; uses the accessor that built
                // the nodes being shown.
                this.fileCatalog.UpdateProducerInformation(senderNode);
            }
        }

        /// <summary>
        /// Fill the producer catalog tree with producers, categories or search categories.
        /// </summary>
        /// <param name="producerCat"></param>
        /// <param name="categoryCat"></param>
        /// <param name="categorySearch"></param>
        private void CallProducerCatalogManager(bool producerCat, bool categoryCat, bool categorySearch) {
            // The flags are tested in the order producer, category, category search, and the first
            // true one wins; all false only creates the accessor.
            if (this.fileCatalog == null) {
                this.fileCatalog = new FileCatalogManager(GlobalConfig.DatabasePath);
            }

            // Read Producers
            if (producerCat) {
                // Each mode clears the tree before showing its root list.
                this.producerCatalogTreeView.ClearTree();
                ArrayList items = this.fileCatalog.RootNode();
                this.producerCatalogTreeView.ShowNodeList(items, true);
                return;
            }

            // Read categories
            if (categoryCat) {
                // Root sub-categories are turned into core category nodes.
                this.producerCatalogTreeView.ClearTree();
                ArrayList items = ConvertCategoryList(this.CategoryList().ReadRootSubCategories());
                this.producerCatalogTreeView.ShowNodeList(items, true);
                return;
            }

            // Read categories for search
            if (categorySearch) {
                // The category search list uses the same node conversion.
                this.producerCatalogTreeView.ClearTree();
                ArrayList items = ConvertCategoryList(this.CategoryList().SearchCategories());
                this.producerCatalogTreeView.ShowNodeList(items, true);
            }
        }

        /// <summary>
        /// Get the supplier category accessor.
        /// </summary>
        /// <returns></returns>
        private CategoryCatalogManager CategoryList() {
            // The accessor is created once from the database path and reused.
            if (this.searchManager == null) {
                this.searchManager = new CategoryCatalogManager(GlobalConfig.DatabasePath);
            }

            return this.searchManager;
        }

        /// <summary>
        /// Convert user category list to tree node list
        /// </summary>
        /// <param name="nodes"></param>
        /// <returns></returns>
        private static ArrayList ConvertCategoryList(ArrayList nodes) {
            // A null or empty input gives an empty list, never null.
            ArrayList convertedList = new ArrayList();
            // result empty?
            if (nodes != null) {
                // collect categories from database
                if (nodes.Count > 0) {
                    // Each element must be a UserCatalogCategory; the cast in the loop throws
                    // otherwise.
                    foreach (UserCatalogCategory category in nodes) {
                        // create new node
                        CatalogTreeNodeCategory node = new CatalogTreeNodeCategory();
                        // set category type
                        node.CategoryType = CatalogTreeNodeCategoryType.CoreCategory;
                        // general node data
                        node.NodeType = CatalogTreeNodeType.CategoryNode;
                        node.PreviewDescription = category.Name;
                        // specific node data
                        node.CategoryDBID = category.CategoryID;
                        // link advanced data
                        node.AdvancedDataContainer = category;
                        int i = convertedList.Add(node);
                    }
                }
            }

            // Nodes keep the input order and link back to their category via
            // AdvancedDataContainer.
            return convertedList;
        }

        /// <summary>
        /// Switches the visible view and the container width. It requires a grandparent control,
        /// because the width is read from and written to this.Parent.Parent.
        /// </summary>
        private void UpdateCatalog(ActiveCategory lActiveCategory) {
            // Switching to the view already shown leaves widths and visibility unchanged.
            if (lActiveCategory == this._activeCategory) {
                return;
            }

            // store width of current active catalog
            if (this._activeCategory == ActiveCategory.Catalog) {
                // Saves the width of the view being left so it comes back on return.
                this._standardCatalogWidth = this.Parent.Parent.Width;
            } else if (this._activeCategory == ActiveCategory.DataBase) {
                // The producer view stores the tree and list widths separately.
                this._producerCatalogAbsoluteWidth[0] = this.producerCatalogTreeView.Width;
                this._producerCatalogAbsoluteWidth[1] = this.ostView.Width;
            } else if (this._activeCategory == ActiveCategory.Addresses) {
                this._addressCatalogSearchWidth = this.adressDataInfoControl.Width;
            }

            // update width of plugin catalog
            if (lActiveCategory == ActiveCategory.Catalog) {
                // The entered view gets its saved width.
                this.Parent.Parent.Width = this._standardCatalogWidth;
            } else if (lActiveCategory == ActiveCategory.DataBase) {
                // The producer view width is tree plus list plus a fixed 31; with the 200 + 200
                // start widths that is 431.
                this.Parent.Parent.Width = this._producerCatalogAbsoluteWidth[0] + this._producerCatalogAbsoluteWidth[1] + 31;
                this.producerCatalogTreeView.Width = this._producerCatalogAbsoluteWidth[0];
                this.ostView.Width = this._producerCatalogAbsoluteWidth[1];
                // Entering the producer view clears the tree and the list; HandleToolClick then
                // reloads the content.
                this.producerCatalogTreeView.ClearTree();
                this.ostView.Clear();
            } else if (lActiveCategory == ActiveCategory.Addresses) {
                this.Parent.Parent.Width = this._addressCatalogSearchWidth;
            }

            // set the current active catalog
            this._activeCategory = lActiveCategory;

            // update visible catalog
            this.catalogListView.Visible = this._activeCategory == ActiveCategory.Catalog;
            // Exactly one view is visible afterwards; the splitter shows only with the tree and
            // list of the producer view.
            this.producerCatalogTreeView.Visible = this._activeCategory == ActiveCategory.DataBase;
            this.splitter1.Visible = this._activeCategory == ActiveCategory.DataBase;
            this.ostView.Visible = this._activeCategory == ActiveCategory.DataBase;
            this.adressDataInfoControl.Visible = this._activeCategory == ActiveCategory.Addresses;
            this.catalogListView.Visible = this._activeCategory == ActiveCategory.Catalog;
        }

        /// <summary>
        /// Reset all last used category paths.
        /// </summary>
        private void ResetCatalogRootDirPath() {
            foreach (object item in Enum.GetValues(typeof(CatalogCategoryType))) {
                // Empty strings, not null, are stored; UpdateListView treats both as unset and
                // uses the category root.
                this._lastPaths[(int)item] = string.Empty;
            }
        }

        /// <summary>
        /// Response to the double click on the object or texture pictogram.
        /// </summary>
        /// <param name="fileName">File name in the catalog.</param>
        /// <param name="name">Name of the pictogram.</param>
        private void InspectCatalogObject(string fileName, string name) {
            // The dialog is chosen by the file type that IOManager detects from the name.
            CyFileType type = IOManager.GetTypeOfFile(fileName);

            switch (type) {
                case CyFileType.DwgDxfFile: {
                    // Object info dialog; OK reloads the list to show changes.
                    if (new InfoObject(fileName, name).ShowDialog() == DialogResult.OK) {
                        this.catalogListView.UpdateListView();
                    }

                    break;
                }

                case CyFileType.RGBTexture: {
                    // The texture dialog gets the image data cached in the list, and image changes
                    // flow back through OnCatalogImageFileDataChanges.
                    InfoTexture info = new InfoTexture(fileName, name, this.catalogListView.GetCurrentImageData(this.catalogListView, fileName));
                    info.ImageDataChanged += new ImageDataEventHandler(this.OnCatalogImageFileDataChanges);
                    DialogResult result = info.ShowDialog();
                    break;
                }

                case CyFileType.MaterialText: {
                    // The material dialog is owned by the grandparent container; the flag value
                    // passed is used as is. OK reloads the list.
                    if (new MaterialHandler(fileName).ShowDialog(this.Parent.Parent, (DialogCreateFlags)630) == DialogResult.OK) {
                        this.catalogListView.UpdateListView();
                    }

                    break;
                }

                case CyFileType.MacroHandledFile: {
                    // Macro files show the symbol info dialog; the result is not used.
                    DialogResult insTorvolio = new InfoSymbol(fileName, name).ShowDialog();
                    break;
                }

                // Other file types open nothing.
                default:
                    break;
            }
        }

        /// <summary>
        /// Inspect catalog supplier converted object at preview click.
        /// </summary>
        /// <param name="product"></param>
        private void InspectCatalogObject(CatalogTreeNodeProduct product) {
            // Same dialogs as the file overload, chosen by ProductType and using
            // AssemblyDrawingPath with an empty name.
            if (product.ProductType == CyFileType.DwgDxfFile) {
                if (new InfoObject(product.AssemblyDrawingPath, string.Empty).ShowDialog() == DialogResult.OK) {
                    this.catalogListView.UpdateListView();
                }
            } else if (product.ProductType == CyFileType.RGBTexture) {
                // Texture image data is looked up for ostView, the list the product was shown in.
                InfoTexture info = new InfoTexture(product.AssemblyDrawingPath, product, this.catalogListView.GetCurrentImageData(this.ostView, product.AssemblyDrawingPath));
                info.ImageDataChanged += new ImageDataEventHandler(this.OnCatalogImageFileDataChanges);
                DialogResult result = info.ShowDialog();
            } else if (product.ProductType == CyFileType.MaterialText) {
                // Here the material dialog is owned by the main MDI window.
                if (new MaterialHandler(product.AssemblyDrawingPath).ShowDialog(Application.MDIWindow, (DialogCreateFlags)630) == DialogResult.OK) {
                    this.catalogListView.UpdateListView();
                }
            } else if (product.ProductType == CyFileType.MacroHandledFile) {
                DialogResult xr = new InfoSymbol(product.AssemblyDrawingPath, string.Empty).ShowDialog();
            }
        }

        /// <summary>
        /// Assign the context menu matching the current catalog category.
        /// </summary>
        private void UpdateContextMenuItems() {
            // Objects and AEC share the object menu, textures and materials have their own, and
            // all other categories get no context menu.
            switch (this._catalogCategory) {
                case CatalogCategoryType.ObjectsDirectory:
                case CatalogCategoryType.AECObjectsDirectory:
                    this.ContextMenu = this.catalogContextMenu;
                    break;

                case CatalogCategoryType.TexturesDirectory:
                    this.ContextMenu = this.catalogObjectStorageContextMenu;
                    break;

                case CatalogCategoryType.MaterialsDirectory:
                    this.ContextMenu = this.catalogMediaStorageContextMenu;
                    break;

                default:
                    this.ContextMenu = null;
                    break;
            }
        }

        /// <summary>
        /// Execute and inspect the currently selected item.
        /// </summary>
        private void ExecuteSelectedItem() {
            // Outside the database view the list selection is used; a folder or no selection does
            // nothing.
            if (this._activeCategory != ActiveCategory.DataBase) {
                if (this.catalogListView.SelectedItems.Count == 0) {
                    return;
                }

                CatalogListViewItem item = (CatalogListViewItem)this.catalogListView.SelectedItems[0];
                if (item.IsDir) {
                    return;
                }

                // In the library view the host is told before the dialog opens.
                if (this.FileExecutedEvent != null) {
                    this.FileExecutedEvent(this, new CatalogFileEventArgs(item.FileName));
                }

                this.InspectCatalogObject(item.FileName, item.Text);
                return;
            }

            // In the database view only product items open a dialog, without a FileExecuted event.
            if (this.ostView.SelectedItems.Count == 0) {
                return;
            }

            TreeNode tNode = this.ostView.SelectedItems[0].Tag as TreeNode;
            if (tNode != null) {
                CatalogTreeNodeProduct product = tNode.Tag as CatalogTreeNodeProduct;
                if (product != null) {
                    // The product goes through the file overload with its description as name.
                    this.InspectCatalogObject(product.AssemblyDrawingPath, product.PreviewDescription);
                }
            }
        }

        /// <summary>
        /// Check whether a folder is selected in the catalog list view.
        /// </summary>
        /// <returns></returns>
        private bool HasCatalogFolderSelected() {
            // Folders exist only in the library list; the database view always answers false.
            if (this._activeCategory != ActiveCategory.DataBase) {
                if (this.catalogListView.SelectedItems.Count == 0) {
                    return false;
                }

                return ((CatalogListViewItem)this.catalogListView.SelectedItems[0]).IsDir;
            }

            return false;
        }

        /// <summary>
        /// Check whether a catalog object (no folder) is selected.
        /// </summary>
        /// <returns></returns>
        private bool HasCatalogObjectSelected() {
            // Outside the database view any non-folder list selection counts as an object.
            if (this._activeCategory != ActiveCategory.DataBase) {
                if (this.catalogListView.SelectedItems.Count == 0) {
                    return false;
                }

                if (((CatalogListViewItem)this.catalogListView.SelectedItems[0]).IsDir) {
                    return false;
                }

                return true;
            }

            // In the database view only a list item that leads to a product counts.
            if (this.ostView.SelectedItems.Count > 0) {
                ListViewItem item = this.ostView.SelectedItems[0];
                if (item.Tag != null) {
                    if (item.Tag is TreeNode) {
                        if (this.analyzeTreeView_GetSelectedProductListView() != null) {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Get the file name of the selected object.
        /// </summary>
        /// <returns>The file name or an empty string.</returns>
        private string GetActiveObjectName() {
            // Returns the library file path or the product path, and an empty string if nothing
            // usable is selected; callers test for an empty string.
            if (this._activeCategory != ActiveCategory.DataBase) {
                if (this.catalogListView.SelectedItems.Count == 0) {
                    return string.Empty;
                }

                CatalogListViewItem item = (CatalogListViewItem)this.catalogListView.SelectedItems[0];
                if (item.IsDir) {
                    return string.Empty;
                }

                return item.FileName;
            }

            CatalogTreeNodeProduct product = this.analyzeTreeView_GetSelectedProductListView();
            if (product != null) {
                return product.AssemblyDrawingPath;
            }

            return string.Empty;
        }

        /// <summary>
        /// Get the product selected in the product list view.
        /// </summary>
        /// <returns></returns>
        private CatalogTreeNodeProduct analyzeTreeView_GetSelectedProductListView() {
            // Follows the first selected item via ListViewItem.Tag to the TreeNode and its Tag;
            // any missing link gives null.
            if (this.ostView.SelectedItems.Count == 0) {
                return null;
            }

            ListViewItem item = this.ostView.SelectedItems[0];
            if (item != null) {
                TreeNode tNode = item.Tag as TreeNode;
                if (tNode != null) {
                    return tNode.Tag as CatalogTreeNodeProduct;
                }
            }

            return null;
        }

        /// <summary>
        /// Update graphical elements.
        /// </summary>
        private void UpdateToolBar() {
            // block event handlers
            this.suppressCatalogUpdateEvent = true;

            // update visibility of toolbar items
            if ((this._toolbarFlags & CatalogToolbarFlags.NoAEC) == CatalogToolbarFlags.NoAEC || this._activeCategory != ActiveCategory.Catalog) {
                // Each library category button shows only in the library view and when its hide
                // flag is clear.
                this.ultraToolbarsManager.Tools[Strings.Identifiers.CATVCCatalogClass].SharedProps.Visible = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.CATVCCatalogClass].SharedProps.Visible = true;
            }
            if ((this._toolbarFlags & CatalogToolbarFlags.NoObjects) == CatalogToolbarFlags.NoObjects || this._activeCategory != ActiveCategory.Catalog) {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.ObjectsClass].SharedProps.Visible = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.ObjectsClass].SharedProps.Visible = true;
            }
            if ((this._toolbarFlags & CatalogToolbarFlags.NoTextures) == CatalogToolbarFlags.NoTextures || this._activeCategory != ActiveCategory.Catalog) {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.TexturesClass].SharedProps.Visible = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.TexturesClass].SharedProps.Visible = true;
            }
            if ((this._toolbarFlags & CatalogToolbarFlags.NoMaterials) == CatalogToolbarFlags.NoMaterials || this._activeCategory != ActiveCategory.Catalog) {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.MaterialsClass].SharedProps.Visible = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.MaterialsClass].SharedProps.Visible = true;
            }
            if ((this._toolbarFlags & CatalogToolbarFlags.NoGraphics2D) == CatalogToolbarFlags.NoGraphics2D || this._activeCategory != ActiveCategory.Catalog) {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.Graphics2DClass].SharedProps.Visible = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.Graphics2DClass].SharedProps.Visible = true;
            }
            // The producer and address buttons also need the database folder to exist, checked on
            // each update.
            if ((this._toolbarFlags & CatalogToolbarFlags.NoProducer) == CatalogToolbarFlags.NoProducer || !Directory.Exists(GlobalConfig.DatabasePath)) {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogProducers].SharedProps.Visible = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogProducers].SharedProps.Visible = true;
            }
            if ((this._toolbarFlags & CatalogToolbarFlags.NoArchitects) == CatalogToolbarFlags.NoArchitects || !Directory.Exists(GlobalConfig.DatabasePath)) {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogArchitects].SharedProps.Visible = false;
            } else {
                this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogArchitects].SharedProps.Visible = true;
            }
            // hide the back button if neither the producer nor the address catalog is available
            if (!this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogArchitects].SharedProps.Visible) {
                // With both catalog buttons hidden, Back is hidden as well, since no other view
                // can be opened.
                if (!this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogProducers].SharedProps.Visible) {
                    this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogBack].SharedProps.Visible = false;
                }
            }

            // update checkstate
            ((StateButtonTool)this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogBack]).Checked = this._activeCategory == ActiveCategory.Catalog;
            ((StateButtonTool)this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogProducers]).Checked = this._activeCategory == ActiveCategory.DataBase;
            ((StateButtonTool)this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogArchitects]).Checked = this._activeCategory == ActiveCategory.Addresses;

            // update enable state
            this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogListLayout].SharedProps.Enabled = this._activeCategory == ActiveCategory.Catalog;
            // Refresh only applies to objects, AEC and 2D graphics, the categories ShowTORVOLIOLibrary
            // can import.
            this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogUpdateView].SharedProps.Enabled = this._activeCategory == ActiveCategory.Catalog && this.UpdateButtonEnabled();
            ((StateButtonTool)this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogUpdateView]).Checked = false;

            // update visibility of combobox
            this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogProducerCatalogClass].SharedProps.Visible = this._activeCategory == ActiveCategory.DataBase;
            // update visibility of search buttons
            this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogSearchProductsClass].SharedProps.Visible = this._activeCategory == ActiveCategory.DataBase;
            // Search tools show only in the view they search: product and producer search with the
            // producer view, address tools with the address view.
            this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogSearchProducersClass].SharedProps.Visible = this._activeCategory == ActiveCategory.DataBase;

            this.ultraToolbarsManager.Tools[Strings.Identifiers.CatalogSearchArchitectsClass].SharedProps.Visible = this._activeCategory == ActiveCategory.Addresses;
            this.ultraToolbarsManager.Tools[Strings.Identifiers.resendingTypeClass].SharedProps.Visible = this._activeCategory == ActiveCategory.Addresses;
            this.ultraToolbarsManager.Tools[Strings.Identifiers.ApplicationClass].SharedProps.Visible = this._activeCategory == ActiveCategory.Addresses;

            // re-enable event handlers
            this.suppressCatalogUpdateEvent = false;
        }

        /// <summary>
        /// Select the drawing type according to the filter criteria.
        /// </summary>
        private void ShowTORVOLIOLibrary() {
            // Objects and AEC import object files, 2D graphics imports macro files, and any other
            // category keeps Other and opens nothing.
            CyFileType ft = CyFileType.Other;
            // update file type
            switch (this._catalogCategory) {
                case CatalogCategoryType.ObjectsDirectory:
                case CatalogCategoryType.AECObjectsDirectory:
                    ft = CyFileType.DwgDxfFile;
                    break;

                case CatalogCategoryType.Graphics2DDirectory:
                    ft = CyFileType.MacroHandledFile;
                    break;
            }

            switch (ft) {
                case CyFileType.DwgDxfFile:
                case CyFileType.MacroHandledFile: {
                    // The open dialog lists the loaders registered for the chosen file type.
                    CyOpenFileDialog openDialog = new CyOpenFileDialog(ft, IOManager.IORegistry[ft].Loaders);
                    // import file via file dialog?
                    if (openDialog.ShowDialog(this) == DialogResult.OK) {
                        // OK: import file
                        IViewMapGeo currentMap = Application.ActiveViewMap as IViewMapGeo;
                        // The chosen file goes to the insertion tool of the active view map, only
                        // when that map supports IViewMapGeo.
                        if (currentMap != null) {
                            currentMap.StartInsertionTool(openDialog.ChosenFile, IOManager.GetTypeOfFile(openDialog.ChosenFile), 0);
                        }
                    }

                    break;
                }
            }
        }

        /// <summary>
        /// Check wheter the update button shall be enabled or not.
        /// </summary>
        /// <returns>TRUE if it shall be enabled and FALSE if not.</returns>
        private bool UpdateButtonEnabled() {
            // Same three categories as the file type switch in ShowTORVOLIOLibrary, so the refresh
            // tool is enabled only where it opens a dialog.
            if (this._catalogCategory == CatalogCategoryType.ObjectsDirectory ||
                this._catalogCategory == CatalogCategoryType.AECObjectsDirectory ||
                this._catalogCategory == CatalogCategoryType.Graphics2DDirectory) {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Get supported file types by current library.
        /// </summary>
        /// <returns></returns>
        private FileTypeDescriptionList CatalogCreateFileTypes() {
            // Maps the current category to the loadable file types for its file type; textures,
            // files and folders share the texture types.
            switch (this._catalogCategory) {
                case CatalogCategoryType.ObjectsDirectory:
                case CatalogCategoryType.AECObjectsDirectory:
                    return IOManager.IORegistry[CyFileType.DwgDxfFile].LoadableFileTypes;

                case CatalogCategoryType.TexturesDirectory:
                case CatalogCategoryType.Files:
                case CatalogCategoryType.Folders:
                    return IOManager.IORegistry[CyFileType.RGBTexture].LoadableFileTypes;

                case CatalogCategoryType.MaterialsDirectory:
                    return IOManager.IORegistry[CyFileType.MaterialText].LoadableFileTypes;

                case CatalogCategoryType.LineStyleDirectory:
                    return IOManager.IORegistry[CyFileType.LineStyleText].LoadableFileTypes;

                case CatalogCategoryType.Graphics2DDirectory:
                    return IOManager.IORegistry[CyFileType.MacroHandledFile].LoadableFileTypes;

                case CatalogCategoryType.FillPatternDirectory:
                    return IOManager.IORegistry[CyFileType.FillPatternText].LoadableFileTypes;
            }

            // Categories not listed return null as filter list.
            return null;
        }

        #endregion

        #region Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Catalog));
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            OptionSet optionSet1 = new OptionSet(Strings.Identifiers.OptionSetClass);
            UltraToolbar DataBankToolbar = new UltraToolbar(Strings.Identifiers.CatalogToolbar);
            ButtonTool DirUpButton = new ButtonTool(Strings.Identifiers.GenericDirFollowing);
            StateButtonTool CATVCCatalogButton = new StateButtonTool(Strings.Identifiers.CATVCCatalogClass, Strings.Identifiers.OptionSetClass);
            StateButtonTool ObjectButton = new StateButtonTool(Strings.Identifiers.ObjectsClass, Strings.Identifiers.OptionSetClass);
            StateButtonTool TextureButton = new StateButtonTool(Strings.Identifiers.TexturesClass, Strings.Identifiers.OptionSetClass);
            StateButtonTool MaterialButton = new StateButtonTool(Strings.Identifiers.MaterialsClass, Strings.Identifiers.OptionSetClass);
            StateButtonTool Graphics2dButton = new StateButtonTool(Strings.Identifiers.Graphics2DClass, Strings.Identifiers.OptionSetClass);
            ButtonTool SearchProducerButton = new ButtonTool(Strings.Identifiers.CatalogSearchProducersClass);
            ComboBoxTool productCatalogComboBoxEntry = new ComboBoxTool(Strings.Identifiers.CatalogProducerCatalogClass);
            ButtonTool SearchProductButton = new ButtonTool(Strings.Identifiers.CatalogSearchProductsClass);
            StateButtonTool SearchArchitectButton = new StateButtonTool(Strings.Identifiers.CatalogSearchArchitectsClass, "");
            ButtonTool resendingTypeButton = new ButtonTool(Strings.Identifiers.resendingTypeClass);
            ButtonTool applicationDefinition = new ButtonTool(Strings.Identifiers.ApplicationClass);
            UltraToolbar ManageDatabaseToolbar = new UltraToolbar(Strings.Identifiers.HandleDataToolbar);
            StateButtonTool CatalogListLayoutButton = new StateButtonTool(Strings.Identifiers.CatalogListLayout, "");
            StateButtonTool CatalogRefreshButton = new StateButtonTool(Strings.Identifiers.CatalogUpdateView, "");
            StateButtonTool CatalogCheckStateButton = new StateButtonTool(Strings.Identifiers.CatalogBack, "");
            StateButtonTool CatalogItemsButton = new StateButtonTool(Strings.Identifiers.CatalogProducers, "");
            StateButtonTool AGKatalogButton = new StateButtonTool(Strings.Identifiers.CatalogArchitects, "");
            ButtonTool DirUpButton1 = new ButtonTool(Strings.Identifiers.GenericDirFollowing);
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            StateButtonTool CATVCCatalogButton1 = new StateButtonTool(Strings.Identifiers.CATVCCatalogClass, Strings.Identifiers.OptionSetClass);
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            StateButtonTool ObjectButton1 = new StateButtonTool(Strings.Identifiers.ObjectsClass, Strings.Identifiers.OptionSetClass);
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            StateButtonTool TextureButton1 = new StateButtonTool(Strings.Identifiers.TexturesClass, Strings.Identifiers.OptionSetClass);
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            StateButtonTool CatalogListLayoutButton1 = new StateButtonTool(Strings.Identifiers.CatalogListLayout, "");
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            StateButtonTool MaterialButton1 = new StateButtonTool(Strings.Identifiers.MaterialsClass, Strings.Identifiers.OptionSetClass);
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            StateButtonTool Graphics2dButton1 = new StateButtonTool(Strings.Identifiers.Graphics2DClass, Strings.Identifiers.OptionSetClass);
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            ComboBoxTool productCatalogComboBoxEntry1 = new ComboBoxTool(Strings.Identifiers.CatalogProducerCatalogClass);
            ValueList producerValueList = new ValueList(0);
            ValueListItem button1 = new ValueListItem();
            ValueListItem button2 = new ValueListItem();
            ValueListItem button3 = new ValueListItem();
            ButtonTool SearchProductButton1 = new ButtonTool(Strings.Identifiers.CatalogSearchProductsClass);
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
            ButtonTool SearchProducerButton1 = new ButtonTool(Strings.Identifiers.CatalogSearchProducersClass);
            Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
            StateButtonTool SearchArchitectButton1 = new StateButtonTool(Strings.Identifiers.CatalogSearchArchitectsClass, "");
            Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
            StateButtonTool CatalogCheckStateButton1 = new StateButtonTool(Strings.Identifiers.CatalogBack, "");
            Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
            StateButtonTool CatalogItemsButton1 = new StateButtonTool(Strings.Identifiers.CatalogProducers, "");
            Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
            StateButtonTool AGKatalogButton1 = new StateButtonTool(Strings.Identifiers.CatalogArchitects, "");
            Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
            TextBoxTool Kostenartentext = new TextBoxTool(Strings.Identifiers.LooselyTypeSafeClass);
            TextBoxTool OPZTilDateText = new TextBoxTool(Strings.Identifiers.OutputClass);
            ButtonTool resendingTypeButton1 = new ButtonTool(Strings.Identifiers.resendingTypeClass);
            Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
            StateButtonTool CatalogRefreshButton1 = new StateButtonTool(Strings.Identifiers.CatalogUpdateView, "");
            Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
            ButtonTool applicationDefinition1 = new ButtonTool(Strings.Identifiers.ApplicationClass);
            Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.ostView = new System.Windows.Forms.ListView();
            this.imageListObjectStorageView = new System.Windows.Forms.ImageList(this.components);
            this.imageListObjectStorageViewLargeIcon = new System.Windows.Forms.ImageList(this.components);
            this.producerCatalogTreeView = new Brivelin.CyGUI.Controls.CatalogTreeView.CatalogTreeView(this.components);
            this.catalogListView = new Brivelin.CyGUI.Controls.CatalogListView(this.components);
            this.adressDataInfoControl = new Brivelin.CyCatalog.Addresses.AdressDataInfoControl();
            this.topCatalogDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.ultraToolbarsManager = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
            this.bottomCatalogDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.leftCatalogDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            this.rightCatalogDockArea = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
            ((System.ComponentModel.ISupportInitialize)(this.catalogListView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager)).BeginInit();
            this.SuspendLayout();
            // 
            // splitter1
            // 
            resources.ApplyResources(this.splitter1, "splitter1");
            this.splitter1.Name = "splitter1";
            this.splitter1.TabStop = false;
            // 
            // ostView
            // 
            resources.ApplyResources(this.ostView, "ostView");
            this.ostView.Name = "ostView";
            this.ostView.UseCompatibleStateImageBehavior = false;
            this.ostView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.ListViewMouseDoubleClick);
            this.ostView.SelectedIndexChanged += new System.EventHandler(this.ListViewSelectedIndexChanged);
            this.ostView.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.ListViewItemDrag);
            // 
            // imageListObjectStorageView
            // 
            this.imageListObjectStorageView.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListObjectStorageView.ImageStream")));
            this.imageListObjectStorageView.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListObjectStorageView.Images.SetKeyName(0, "");
            this.imageListObjectStorageView.Images.SetKeyName(1, "");
            this.imageListObjectStorageView.Images.SetKeyName(2, "");
            this.imageListObjectStorageView.Images.SetKeyName(3, "");
            this.imageListObjectStorageView.Images.SetKeyName(4, "");
            // 
            // imageListObjectStorageViewLargeIcon
            // 
            this.imageListObjectStorageViewLargeIcon.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListObjectStorageViewLargeIcon.ImageStream")));
            this.imageListObjectStorageViewLargeIcon.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListObjectStorageViewLargeIcon.Images.SetKeyName(0, "MediaStorageFolder.ico");
            this.imageListObjectStorageViewLargeIcon.Images.SetKeyName(1, "MediaStorageProducer.ico");
            this.imageListObjectStorageViewLargeIcon.Images.SetKeyName(2, "MediaStorageAttachments.ico");
            this.imageListObjectStorageViewLargeIcon.Images.SetKeyName(3, "PortfolioFolderOpen.ico");
            this.imageListObjectStorageViewLargeIcon.Images.SetKeyName(4, "EviauGroup2.ico");
            // 
            // productCatalogTreeView
            // 
            resources.ApplyResources(this.producerCatalogTreeView, "productCatalogTreeView");
            this.producerCatalogTreeView.HideSelection = false;
            this.producerCatalogTreeView.Name = "productCatalogTreeView";
            this.producerCatalogTreeView.CatalogTreeNodeDoubleClick += new Brivelin.CyGUI.Controls.CatalogTreeView.TreeNodeEventHandler(this.TreeDoubleClickItem);
            this.producerCatalogTreeView.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.OnTreeItemDrag);
            // 
            // catalogListView
            // 
            this.catalogListView.AutoUpdate = true;
            this.catalogListView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.catalogListView.CatalogView = Brivelin.CyGUI.Controls.CatalogViewType.LargeIcon;
            this.catalogListView.CurrentPath = "";
            resources.ApplyResources(this.catalogListView, "catalogListView");
            this.catalogListView.Name = "catalogListView";
            this.catalogListView.RootPath = "";
            this.catalogListView.CurrenPathChanging += new Brivelin.CyGUI.Controls.CatalogPathEventHandler(this.OnCurrentPathChanging);
            this.catalogListView.CurrenPathChanged += new Brivelin.CyGUI.Controls.CatalogPathEventHandler(this.OnCurrentPathChanged);
            this.catalogListView.ItemDoubleClick += new Brivelin.CyGUI.Controls.CatalogItemEventHandler(this.OnCatalogListViewItemSelected);
            this.catalogListView.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.OnCatalogListViewItemDrag);
            // 
            // adressDataInfoControl
            // 
            this.adressDataInfoControl.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(204)))), ((int)(((byte)(220)))), ((int)(((byte)(240)))));
            this.adressDataInfoControl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.adressDataInfoControl, "adressDataInfoControl");
            this.adressDataInfoControl.MinimumSize = new System.Drawing.Size(282, 4);
            this.adressDataInfoControl.Name = "adressDataInfoControl";
            // 
            // topCatalogDockArea
            // 
            this.topCatalogDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this.topCatalogDockArea.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(170)))), ((int)(((byte)(200)))));
            this.topCatalogDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            this.topCatalogDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this.topCatalogDockArea, "topCatalogDockArea");
            this.topCatalogDockArea.Name = "topCatalogDockArea";
            this.topCatalogDockArea.ToolbarsManager = this.ultraToolbarsManager;
            // 
            // ultraToolbarsManager
            // 
            this.ultraToolbarsManager.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.True;
            appearance1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(170)))), ((int)(((byte)(200)))));
            appearance1.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(228)))), ((int)(((byte)(238)))), ((int)(((byte)(248)))));
            appearance1.BackColorDisabled = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(235)))), ((int)(((byte)(242)))));
            appearance1.BackColorDisabled2 = System.Drawing.Color.FromArgb(((int)(((byte)(249)))), ((int)(((byte)(252)))), ((int)(((byte)(254)))));
            appearance1.BackGradientAlignment = Infragistics.Win.GradientAlignment.Form;
            appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            this.ultraToolbarsManager.Appearance = appearance1;
            this.ultraToolbarsManager.DesignerFlags = 1;
            this.ultraToolbarsManager.DockWithinContainer = this;
            this.ultraToolbarsManager.ImageSizeLarge = new System.Drawing.Size(24, 24);
            this.ultraToolbarsManager.ImageSizeSmall = new System.Drawing.Size(24, 24);
            this.ultraToolbarsManager.LockToolbars = true;
            this.ultraToolbarsManager.MdiMergeable = false;
            optionSet1.AllowAllUp = false;
            this.ultraToolbarsManager.OptionSets.Add(optionSet1);
            this.ultraToolbarsManager.ShowFullMenusDelay = 0;
            DataBankToolbar.DockedColumn = 0;
            DataBankToolbar.DockedRow = 0;
            ObjectButton.Checked = true;
            DataBankToolbar.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            DirUpButton,
            CATVCCatalogButton,
            ObjectButton,
            TextureButton,
            MaterialButton,
            Graphics2dButton,
            SearchProducerButton,
            productCatalogComboBoxEntry,
            SearchProductButton,
            SearchArchitectButton,
            resendingTypeButton,
            applicationDefinition});
            DataBankToolbar.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
            DataBankToolbar.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
            DataBankToolbar.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
            DataBankToolbar.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
            DataBankToolbar.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
            DataBankToolbar.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
            DataBankToolbar.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
            resources.ApplyResources(DataBankToolbar, "DataBankToolbar");
            ManageDatabaseToolbar.DockedColumn = 0;
            ManageDatabaseToolbar.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
            ManageDatabaseToolbar.DockedRow = 0;
            CatalogRefreshButton.InstanceProps.IsFirstInGroup = true;
            CatalogCheckStateButton.InstanceProps.IsFirstInGroup = true;
            ManageDatabaseToolbar.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            CatalogListLayoutButton,
            CatalogRefreshButton,
            CatalogCheckStateButton,
            CatalogItemsButton,
            AGKatalogButton});
            ManageDatabaseToolbar.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
            ManageDatabaseToolbar.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
            ManageDatabaseToolbar.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
            ManageDatabaseToolbar.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
            ManageDatabaseToolbar.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
            ManageDatabaseToolbar.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
            ManageDatabaseToolbar.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
            resources.ApplyResources(ManageDatabaseToolbar, "ManageDatabaseToolbar");
            this.ultraToolbarsManager.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
            DataBankToolbar,
            ManageDatabaseToolbar});
            appearance2.Image = resources.GetObject("appearance2.Image");
            DirUpButton1.SharedProps.AppearancesLarge.Appearance = appearance2;
            appearance3.Image = resources.GetObject("appearance3.Image");
            DirUpButton1.SharedProps.AppearancesSmall.Appearance = appearance3;
            DirUpButton1.SharedProps.Caption = resources.GetString("DirUpButton1.SharedProps.Caption");
            DirUpButton1.SharedProps.Enabled = false;
            CATVCCatalogButton1.OptionSetKey = Strings.Identifiers.OptionSetClass;
            appearance4.Image = resources.GetObject("appearance4.Image");
            CATVCCatalogButton1.SharedProps.AppearancesLarge.Appearance = appearance4;
            appearance5.Image = resources.GetObject("appearance5.Image");
            CATVCCatalogButton1.SharedProps.AppearancesSmall.Appearance = appearance5;
            CATVCCatalogButton1.SharedProps.Caption = resources.GetString("CATVCCatalogButton1.SharedProps.Caption");
            ObjectButton1.Checked = true;
            ObjectButton1.OptionSetKey = Strings.Identifiers.OptionSetClass;
            appearance6.Image = resources.GetObject("appearance6.Image");
            ObjectButton1.SharedProps.AppearancesLarge.Appearance = appearance6;
            appearance7.Image = resources.GetObject("appearance7.Image");
            ObjectButton1.SharedProps.AppearancesSmall.Appearance = appearance7;
            ObjectButton1.SharedProps.Caption = resources.GetString("ObjectButton1.SharedProps.Caption");
            TextureButton1.OptionSetKey = Strings.Identifiers.OptionSetClass;
            appearance8.Image = resources.GetObject("appearance8.Image");
            TextureButton1.SharedProps.AppearancesLarge.Appearance = appearance8;
            appearance9.Image = resources.GetObject("appearance9.Image");
            TextureButton1.SharedProps.AppearancesSmall.Appearance = appearance9;
            TextureButton1.SharedProps.Caption = resources.GetString("TextureButton1.SharedProps.Caption");
            appearance10.Image = resources.GetObject("appearance10.Image");
            CatalogListLayoutButton1.SharedProps.AppearancesLarge.Appearance = appearance10;
            appearance11.Image = resources.GetObject("appearance11.Image");
            CatalogListLayoutButton1.SharedProps.AppearancesSmall.Appearance = appearance11;
            CatalogListLayoutButton1.SharedProps.Caption = resources.GetString("CatalogListLayoutButton1.SharedProps.Caption");
            MaterialButton1.OptionSetKey = Strings.Identifiers.OptionSetClass;
            appearance12.Image = resources.GetObject("appearance12.Image");
            MaterialButton1.SharedProps.AppearancesSmall.Appearance = appearance12;
            MaterialButton1.SharedProps.Caption = resources.GetString("MaterialButton1.SharedProps.Caption");
            Graphics2dButton1.OptionSetKey = Strings.Identifiers.OptionSetClass;
            appearance13.Image = resources.GetObject("appearance13.Image");
            Graphics2dButton1.SharedProps.AppearancesSmall.Appearance = appearance13;
            Graphics2dButton1.SharedProps.Caption = resources.GetString("Graphics2dButton1.SharedProps.Caption");
            productCatalogComboBoxEntry1.MaxLength = 30;
            productCatalogComboBoxEntry1.SharedProps.MaxWidth = 30;
            productCatalogComboBoxEntry1.SharedProps.MinWidth = 20;
            productCatalogComboBoxEntry1.SharedProps.Width = 148;
            resources.ApplyResources(productCatalogComboBoxEntry1, "productCatalogComboBoxEntry1");
            producerValueList.DropDownListWidth = 148;
            producerValueList.MaxDropDownItems = 100;
            producerValueList.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
            button1.DataValue = Strings.Identifiers.CatalogProducerCatalogComboBoxProducerValue;
            resources.ApplyResources(button1, "button1");
            button1.Tag = Strings.Identifiers.CatalogProducerCatalogComboBoxProducerText;
            button2.DataValue = Strings.Identifiers.CatalogProducerCatalogComboBoxCategorySearchValue;
            resources.ApplyResources(button2, "button2");
            button2.Tag = Strings.Identifiers.CatalogProducerCatalogComboBoxCategorySearchText;
            button3.DataValue = Strings.Identifiers.CatalogProducerCatalogComboBoxCategoryValue;
            resources.ApplyResources(button3, "button3");
            button3.Tag = Strings.Identifiers.CatalogProducerCatalogComboBoxCategoryText;
            producerValueList.ValueListItems.AddRange(new Infragistics.Win.ValueListItem[] {
            button1,
            button2,
            button3});
            productCatalogComboBoxEntry1.ValueList = producerValueList;
            appearance14.Image = resources.GetObject("appearance14.Image");
            SearchProductButton1.SharedProps.AppearancesLarge.Appearance = appearance14;
            appearance15.Image = resources.GetObject("appearance15.Image");
            SearchProductButton1.SharedProps.AppearancesSmall.Appearance = appearance15;
            SearchProductButton1.SharedProps.Caption = resources.GetString("SearchProductButton1.SharedProps.Caption");
            appearance16.Image = resources.GetObject("appearance16.Image");
            SearchProducerButton1.SharedProps.AppearancesSmall.Appearance = appearance16;
            SearchProducerButton1.SharedProps.Caption = resources.GetString("SearchProducerButton1.SharedProps.Caption");
            appearance17.Image = resources.GetObject("appearance17.Image");
            SearchArchitectButton1.SharedProps.AppearancesSmall.Appearance = appearance17;
            SearchArchitectButton1.SharedProps.Caption = resources.GetString("SearchArchitectButton1.SharedProps.Caption");
            appearance18.Image = resources.GetObject("appearance18.Image");
            CatalogCheckStateButton1.SharedProps.AppearancesSmall.Appearance = appearance18;
            CatalogCheckStateButton1.SharedProps.Caption = resources.GetString("CatalogCheckStateButton1.SharedProps.Caption");
            appearance19.Image = resources.GetObject("appearance19.Image");
            CatalogItemsButton1.SharedProps.AppearancesLarge.Appearance = appearance19;
            appearance20.Image = resources.GetObject("appearance20.Image");
            CatalogItemsButton1.SharedProps.AppearancesSmall.Appearance = appearance20;
            CatalogItemsButton1.SharedProps.Caption = resources.GetString("CatalogItemsButton1.SharedProps.Caption");
            appearance21.Image = resources.GetObject("appearance21.Image");
            AGKatalogButton1.SharedProps.AppearancesSmall.Appearance = appearance21;
            AGKatalogButton1.SharedProps.Caption = resources.GetString("AGKatalogButton1.SharedProps.Caption");
            Kostenartentext.SharedProps.Caption = resources.GetString("Kostenartentext.SharedProps.Caption");
            Kostenartentext.SharedProps.Width = 30;
            OPZTilDateText.SharedProps.Caption = resources.GetString("OPZTilDateText.SharedProps.Caption");
            OPZTilDateText.SharedProps.Width = 30;
            appearance22.Image = resources.GetObject("appearance22.Image");
            resendingTypeButton1.SharedProps.AppearancesSmall.Appearance = appearance22;
            resendingTypeButton1.SharedProps.Caption = resources.GetString("resendingTypeButton1.SharedProps.Caption");
            resendingTypeButton1.SharedProps.Enabled = false;
            appearance23.Image = resources.GetObject("appearance23.Image");
            CatalogRefreshButton1.SharedProps.AppearancesLarge.Appearance = appearance23;
            appearance24.Image = resources.GetObject("appearance24.Image");
            CatalogRefreshButton1.SharedProps.AppearancesSmall.Appearance = appearance24;
            CatalogRefreshButton1.SharedProps.Caption = resources.GetString("CatalogRefreshButton1.SharedProps.Caption");
            appearance25.Image = resources.GetObject("appearance25.Image");
            applicationDefinition1.SharedProps.AppearancesLarge.Appearance = appearance25;
            appearance26.Image = resources.GetObject("appearance26.Image");
            applicationDefinition1.SharedProps.AppearancesSmall.Appearance = appearance26;
            applicationDefinition1.SharedProps.Caption = resources.GetString("applicationDefinition1.SharedProps.Caption");
            this.ultraToolbarsManager.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
            DirUpButton1,
            CATVCCatalogButton1,
            ObjectButton1,
            TextureButton1,
            CatalogListLayoutButton1,
            MaterialButton1,
            Graphics2dButton1,
            productCatalogComboBoxEntry1,
            SearchProductButton1,
            SearchProducerButton1,
            SearchArchitectButton1,
            CatalogCheckStateButton1,
            CatalogItemsButton1,
            AGKatalogButton1,
            Kostenartentext,
            OPZTilDateText,
            resendingTypeButton1,
            CatalogRefreshButton1,
            applicationDefinition1});
            this.ultraToolbarsManager.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
            this.ultraToolbarsManager.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
            this.ultraToolbarsManager.ToolValueChanged += new Infragistics.Win.UltraWinToolbars.ToolEventHandler(this.ProducerCatalogCallback);
            this.ultraToolbarsManager.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.HandleToolClick);
            // 
            // bottomCatalogDockArea
            // 
            this.bottomCatalogDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this.bottomCatalogDockArea.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(170)))), ((int)(((byte)(200)))));
            this.bottomCatalogDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
            this.bottomCatalogDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this.bottomCatalogDockArea, "bottomCatalogDockArea");
            this.bottomCatalogDockArea.Name = "bottomCatalogDockArea";
            this.bottomCatalogDockArea.ToolbarsManager = this.ultraToolbarsManager;
            // 
            // leftCatalogDockArea
            // 
            this.leftCatalogDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this.leftCatalogDockArea.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(170)))), ((int)(((byte)(200)))));
            this.leftCatalogDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
            this.leftCatalogDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this.leftCatalogDockArea, "leftCatalogDockArea");
            this.leftCatalogDockArea.Name = "leftCatalogDockArea";
            this.leftCatalogDockArea.ToolbarsManager = this.ultraToolbarsManager;
            // 
            // rightCatalogDockArea
            // 
            this.rightCatalogDockArea.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this.rightCatalogDockArea.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(140)))), ((int)(((byte)(170)))), ((int)(((byte)(200)))));
            this.rightCatalogDockArea.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
            this.rightCatalogDockArea.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this.rightCatalogDockArea, "rightCatalogDockArea");
            this.rightCatalogDockArea.Name = "rightCatalogDockArea";
            this.rightCatalogDockArea.ToolbarsManager = this.ultraToolbarsManager;
            // 
            // Catalog
            // 
            this.AllowDrop = true;
            this.Controls.Add(this.adressDataInfoControl);
            this.Controls.Add(this.ostView);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.producerCatalogTreeView);
            this.Controls.Add(this.catalogListView);
            this.Controls.Add(this.topCatalogDockArea);
            this.Controls.Add(this.bottomCatalogDockArea);
            this.Controls.Add(this.leftCatalogDockArea);
            this.Controls.Add(this.rightCatalogDockArea);
            this.Name = Strings.Identifiers.CatalogBack;
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.catalogListView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
