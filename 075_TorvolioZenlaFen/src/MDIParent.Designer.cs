// The main window's controls: the toolbars manager with its toolbars, menus and tools (by the keys the other pieces read),
// the ribbon, the dock manager with the catalog and document viewer panes, the tabbed MDI manager, the status bar
// (its panels are added by CreateStatusPanels) and the undo/redo lists shown by the Undo and Redo tools.
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent
    {
        private UltraToolbar simplePlugInToolbar;
        private UltraToolbar taskbarToolbar;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolbarsManager = new UltraToolbarsManager(this.components);
            this.m_toolbarImageList = new ImageList(this.components);
            this.m_imageList = new ImageList(this.components);
            this.tabbedMdiManager = new Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager(this.components);
            this.dockManager = new UltraDockManager(this.components);
            this.statusBar = new Infragistics.Win.UltraWinStatusBar.UltraStatusBar();
            this.catalog = new Torvolio.CyCatalog.Catalog();
            this.documentViewer = new Torvolio.DalbeNia.DocumentViewer();
            this.m_windowDockingArea = new WindowDockingArea();
            this.m_dockableWindow1 = new DockableWindow();
            this.m_dockableWindow2 = new DockableWindow();
            this.m_toolbarsDockAreaLeft = new UltraToolbarsDockArea();
            this.m_toolbarsDockAreaRight = new UltraToolbarsDockArea();
            this.m_toolbarsDockAreaTop = new UltraToolbarsDockArea();
            this.m_toolbarsDockAreaBottom = new UltraToolbarsDockArea();
            this.m_groupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.undoStatusText = new TextBox();
            this.undoList = new ListBox();
            this.m_groupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
            this.redoStatusText = new TextBox();
            this.redoList = new ListBox();
            ((System.ComponentModel.ISupportInitialize)(this.toolbarsManager)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabbedMdiManager)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dockManager)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.catalog)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.documentViewer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_groupBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_groupBox2)).BeginInit();
            this.m_groupBox1.SuspendLayout();
            this.m_groupBox2.SuspendLayout();
            this.m_windowDockingArea.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_toolbarImageList, m_imageList (images of the tools and of the dock panes)
            // 
            this.m_toolbarImageList.ColorDepth = ColorDepth.Depth32Bit;
            this.m_toolbarImageList.ImageSize = new Size(16, 16);
            this.m_imageList.ColorDepth = ColorDepth.Depth32Bit;
            this.m_imageList.ImageSize = new Size(16, 16);
            // 
            // toolbarsManager
            // 
            this.toolbarsManager.DockWithinContainer = this;
            this.toolbarsManager.DockWithinContainerBaseType = typeof(Form);
            this.toolbarsManager.ImageListSmall = this.m_toolbarImageList;
            this.toolbarsManager.ShowFullMenusDelay = 500;
            this.toolbarsManager.ToolbarSettings.AllowCustomize = DefaultableBoolean.False;
            this.toolbarsManager.OptionSets.Add("UserInterface", false);
            this.toolbarsManager.OptionSets.Add("DisplayMode", false);
            this.toolbarsManager.OptionSets.Add("BackgroundMode", false);
            this.toolbarsManager.OptionSets.Add("Guides", false);
            this.toolbarsManager.OptionSets.Add("Measurement", false);
            this.toolbarsManager.OptionSets.Add("Text", false);

            // The tools of the manager; toolbars, menus and ribbon groups hold instances of them.
            {
                var tool = new ButtonTool("New");
                tool.SharedPropsInternal.Caption = "New";
                tool.SharedPropsInternal.Shortcut = Shortcut.CtrlN;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Open");
                tool.SharedPropsInternal.Caption = "Open...";
                tool.SharedPropsInternal.Shortcut = Shortcut.CtrlO;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Close");
                tool.SharedPropsInternal.Caption = "Close";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Save");
                tool.SharedPropsInternal.Caption = "Save";
                tool.SharedPropsInternal.Shortcut = Shortcut.CtrlS;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("SaveAs");
                tool.SharedPropsInternal.Caption = "Save As...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("SaveAll");
                tool.SharedPropsInternal.Caption = "Save All";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("DocumentProperties");
                tool.SharedPropsInternal.Caption = "Document Properties...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("PrintPreview");
                tool.SharedPropsInternal.Caption = "Print Preview";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("PrintSequence");
                tool.SharedPropsInternal.Caption = "Print Sequence...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Print");
                tool.SharedPropsInternal.Caption = "Print...";
                tool.SharedPropsInternal.Shortcut = Shortcut.CtrlP;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("PrinterSetup");
                tool.SharedPropsInternal.Caption = "Printer Setup...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Licensing");
                tool.SharedPropsInternal.Caption = "Licensing...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Exit");
                tool.SharedPropsInternal.Caption = "Exit";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("FileImport");
                tool.SharedPropsInternal.Caption = "Import";
                tool.SharedPropsInternal.Enabled = false;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ListTool("MRUFiles");
                tool.SharedPropsInternal.Caption = "Recent Files";
                tool.DisplayCheckmark = false;
                tool.MaxItemsToDisplay = MaxRecentFiles;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("FileMenu");
                tool.SharedPropsInternal.Caption = "&File";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Cut");
                tool.SharedPropsInternal.Caption = "Cut";
                tool.SharedPropsInternal.Shortcut = Shortcut.CtrlX;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Copy");
                tool.SharedPropsInternal.Caption = "Copy";
                tool.SharedPropsInternal.Shortcut = Shortcut.CtrlC;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Paste");
                tool.SharedPropsInternal.Caption = "Paste";
                tool.SharedPropsInternal.Shortcut = Shortcut.CtrlV;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Delete");
                tool.SharedPropsInternal.Caption = "Delete";
                tool.SharedPropsInternal.Shortcut = Shortcut.Del;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("EditProperties");
                tool.SharedPropsInternal.Caption = "Properties...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("EditMenu");
                tool.SharedPropsInternal.Caption = "&Edit";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ZoomRect");
                tool.SharedPropsInternal.Caption = "Zoom Window";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ZoomIn");
                tool.SharedPropsInternal.Caption = "Zoom In";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ZoomOut");
                tool.SharedPropsInternal.Caption = "Zoom Out";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ZoomAll");
                tool.SharedPropsInternal.Caption = "Zoom All";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("AllViewsShowAll");
                tool.SharedPropsInternal.Caption = "Zoom All in All Views";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RefreshView");
                tool.SharedPropsInternal.Caption = "Refresh";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Adjust3DView");
                tool.SharedPropsInternal.Caption = "Adjust 3D View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("AdjustView3D");
                tool.SharedPropsInternal.Caption = "Adjust 3D View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ShowAllToolbars");
                tool.SharedPropsInternal.Caption = "Show All Toolbars";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("HideAllToolbars");
                tool.SharedPropsInternal.Caption = "Hide All Toolbars";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("ZoomMenu");
                tool.SharedPropsInternal.Caption = "Zoom";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("StatusBar");
                tool.SharedPropsInternal.Caption = "Status Bar";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("ToolTips");
                tool.SharedPropsInternal.Caption = "Tool Tips";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("UIRibbon", "UserInterface");
                tool.SharedPropsInternal.Caption = "Ribbon";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("UIToolBars", "UserInterface");
                tool.SharedPropsInternal.Caption = "Toolbars";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("UserInterface");
                tool.SharedPropsInternal.Caption = "User Interface";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("ViewToolbars");
                tool.SharedPropsInternal.Caption = "Toolbars";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Language");
                tool.SharedPropsInternal.Caption = "Language";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("ViewMenu");
                tool.SharedPropsInternal.Caption = "&View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("CommonSettings");
                tool.SharedPropsInternal.Caption = "General Settings...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("AppSettings");
                tool.SharedPropsInternal.Caption = "Program Settings...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("VisuSettings");
                tool.SharedPropsInternal.Caption = "3D Settings...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Customize");
                tool.SharedPropsInternal.Caption = "Customize...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Settings");
                tool.SharedPropsInternal.Caption = "&Settings";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Lists");
                tool.SharedPropsInternal.Caption = "Lists";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Roombook");
                tool.SharedPropsInternal.Caption = "Room Book";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Reports");
                tool.SharedPropsInternal.Caption = "Reports";
                tool.SharedPropsInternal.Enabled = false;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("2DFormats");
                tool.SharedPropsInternal.Caption = "2D Formats";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("3DOutput");
                tool.SharedPropsInternal.Caption = "3D Output";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("BatchOutput");
                tool.SharedPropsInternal.Caption = "Batch Output";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("CNC");
                tool.SharedPropsInternal.Caption = "CNC";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("OutputMenu");
                tool.SharedPropsInternal.Caption = "&Output";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("New2DView");
                tool.SharedPropsInternal.Caption = "New 2D View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("New3DView");
                tool.SharedPropsInternal.Caption = "New 3D View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("FullscreenWalkthrough");
                tool.SharedPropsInternal.Caption = "Full-Screen Walkthrough";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MDILayoutCascade");
                tool.SharedPropsInternal.Caption = "Cascade";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MDILayoutHorizontalTile");
                tool.SharedPropsInternal.Caption = "Tile Horizontally";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MDILayoutVerticalTile");
                tool.SharedPropsInternal.Caption = "Tile Vertically";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MDILayoutArrangeIcons");
                tool.SharedPropsInternal.Caption = "Arrange Icons";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("NewSectionView");
                tool.SharedPropsInternal.Caption = "New Section View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("TabbedMDI");
                tool.SharedPropsInternal.Caption = "Tabbed Windows";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new MdiWindowListTool("MDIWindowList");
                tool.SharedPropsInternal.Caption = "Windows";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("PlugIns");
                tool.SharedPropsInternal.Caption = "Plug-ins";
                tool.SharedPropsInternal.Enabled = false;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("ToolsMenu");
                tool.SharedPropsInternal.Caption = "&Tools";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("WindowMenu");
                tool.SharedPropsInternal.Caption = "&Window";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("HelpContent");
                tool.SharedPropsInternal.Caption = "Contents";
                tool.SharedPropsInternal.Shortcut = Shortcut.F1;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("HelpIndex");
                tool.SharedPropsInternal.Caption = "Index";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("HelpFind");
                tool.SharedPropsInternal.Caption = "Search";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("TrainingVideos");
                tool.SharedPropsInternal.Caption = "Training Videos";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("HelpInfo");
                tool.SharedPropsInternal.Caption = "About...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("PlugInHelp");
                tool.SharedPropsInternal.Caption = "Plug-in Manuals";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("HelpMenu");
                tool.SharedPropsInternal.Caption = "&Help";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupControlContainerTool("Undo");
                tool.SharedPropsInternal.Caption = "Undo";
                tool.ControlName = "m_groupBox1";
                tool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupControlContainerTool("Redo");
                tool.SharedPropsInternal.Caption = "Redo";
                tool.ControlName = "m_groupBox2";
                tool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Grid");
                tool.SharedPropsInternal.Caption = "Grid";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Snap");
                tool.SharedPropsInternal.Caption = "Snap";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SnapOnObjects");
                tool.SharedPropsInternal.Caption = "Snap on Objects";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("ShowLineWidth");
                tool.SharedPropsInternal.Caption = "Line Width";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("ShowGuides");
                tool.SharedPropsInternal.Caption = "Guides";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("DispWire", "DisplayMode");
                tool.SharedPropsInternal.Caption = "Wireframe";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("DispInklined", "DisplayMode");
                tool.SharedPropsInternal.Caption = "Inclined";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("DispFullFeatured", "DisplayMode");
                tool.SharedPropsInternal.Caption = "Shaded";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("DispGTex", "DisplayMode");
                tool.SharedPropsInternal.Caption = "Textured";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("DispHiddenLine", "DisplayMode");
                tool.SharedPropsInternal.Caption = "Hidden Lines";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("DisplayMode");
                tool.SharedPropsInternal.Caption = "Display Mode";
                tool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("BackColor", "BackgroundMode");
                tool.SharedPropsInternal.Caption = "Colour";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("BackGradient", "BackgroundMode");
                tool.SharedPropsInternal.Caption = "Gradient";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("BackPic", "BackgroundMode");
                tool.SharedPropsInternal.Caption = "Picture";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("BackPicTile", "BackgroundMode");
                tool.SharedPropsInternal.Caption = "Picture Tiled";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("BackPicCenter", "BackgroundMode");
                tool.SharedPropsInternal.Caption = "Picture Centred";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("BackPicEnvironment", "BackgroundMode");
                tool.SharedPropsInternal.Caption = "Environment Picture";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("BackgroundMode");
                tool.SharedPropsInternal.Caption = "Background";
                tool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("ViewOrtho");
                tool.SharedPropsInternal.Caption = "Orthographic";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("InternalLights");
                tool.SharedPropsInternal.Caption = "Lights";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ComboBoxTool("ViewPointCombo");
                tool.SharedPropsInternal.Caption = "View Point";
                tool.SharedPropsInternal.ToolTipText = "View point";
                tool.SharedPropsInternal.Width = 150;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("AddViewPoint");
                tool.SharedPropsInternal.Caption = "Add View Point";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RemoveViewPoint");
                tool.SharedPropsInternal.Caption = "Remove View Point";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("SetPointOfView");
                tool.SharedPropsInternal.Caption = "Point of View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Raytrace");
                tool.SharedPropsInternal.Caption = "Raytrace";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RaytraceSection");
                tool.SharedPropsInternal.Caption = "Raytrace Section";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("WalkthroughMode");
                tool.SharedPropsInternal.Caption = "Walkthrough";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("SavePicture");
                tool.SharedPropsInternal.Caption = "Save Picture...";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("Adjust3DTopView");
                tool.SharedPropsInternal.Caption = "Top View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("AdjustSideView3D");
                tool.SharedPropsInternal.Caption = "Side View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ShadowSim");
                tool.SharedPropsInternal.Caption = "Shadow Simulation";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ReplaceMaterial");
                tool.SharedPropsInternal.Caption = "Replace Material";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("ReplaceTexture");
                tool.SharedPropsInternal.Caption = "Replace Texture";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("EditMaterial");
                tool.SharedPropsInternal.Caption = "Edit Material";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Select");
                tool.SharedPropsInternal.Caption = "Select";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Tools");
                tool.SharedPropsInternal.Caption = "Tools";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Measuring");
                tool.SharedPropsInternal.Caption = "Measure Distance";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideLine", "Guides");
                tool.SharedPropsInternal.Caption = "Guide Line";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideRange", "Guides");
                tool.SharedPropsInternal.Caption = "Guide Range";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideRect", "Guides");
                tool.SharedPropsInternal.Caption = "Guide Rectangle";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideCircle", "Guides");
                tool.SharedPropsInternal.Caption = "Guide Circle";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideEllipse", "Guides");
                tool.SharedPropsInternal.Caption = "Guide Ellipse";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideLine3D", "Guides");
                tool.SharedPropsInternal.Caption = "3D Guide Line";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Guides");
                tool.SharedPropsInternal.Caption = "Guides";
                tool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MultiGuides");
                tool.SharedPropsInternal.Caption = "Multiple Guides";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SingleMeasurement", "Measurement");
                tool.SharedPropsInternal.Caption = "Single Dimension";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MultiMeasurement", "Measurement");
                tool.SharedPropsInternal.Caption = "Chain Dimension";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasurementHeight1", "Measurement");
                tool.SharedPropsInternal.Caption = "Height";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasurementHeight2", "Measurement");
                tool.SharedPropsInternal.Caption = "Total Height";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("CumulativeMeasurement", "Measurement");
                tool.SharedPropsInternal.Caption = "Cumulative Dimension";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("AngleMeasurement", "Measurement");
                tool.SharedPropsInternal.Caption = "Angle Dimension";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Measurement");
                tool.SharedPropsInternal.Caption = "Dimension";
                tool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("TextTool", "Text");
                tool.SharedPropsInternal.Caption = "Text";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("TextLabelTool", "Text");
                tool.SharedPropsInternal.Caption = "Label";
                tool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("Text");
                tool.SharedPropsInternal.Caption = "Text";
                tool.DropDownArrowStyle = DropDownArrowStyle.Segmented;
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SelectHow1");
                tool.SharedPropsInternal.Caption = "Select";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasuringDistance");
                tool.SharedPropsInternal.Caption = "Measuring Distance";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasuringLinePoint");
                tool.SharedPropsInternal.Caption = "Measuring Distance from Line";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasuringDistancePolygon");
                tool.SharedPropsInternal.Caption = "Measuring Distance Polygon";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasuringDistancePolygonText");
                tool.SharedPropsInternal.Caption = "Measuring Distance Polygon as Text";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasuringAngle");
                tool.SharedPropsInternal.Caption = "Measuring Angle";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow1");
                tool.SharedPropsInternal.Caption = "Two Points";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow2");
                tool.SharedPropsInternal.Caption = "Horizontal";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow3");
                tool.SharedPropsInternal.Caption = "Vertical";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow4");
                tool.SharedPropsInternal.Caption = "Parallel";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow5");
                tool.SharedPropsInternal.Caption = "Perpendicular";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow6");
                tool.SharedPropsInternal.Caption = "Angle Bisector";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow7");
                tool.SharedPropsInternal.Caption = "Perpendicular Bisector";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideHow8");
                tool.SharedPropsInternal.Caption = "Horizontal and Vertical";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideRectHow1");
                tool.SharedPropsInternal.Caption = "Two Corners";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideCircleHow1");
                tool.SharedPropsInternal.Caption = "Center and Point";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideCircleHow2");
                tool.SharedPropsInternal.Caption = "Diameter";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideCircleHow3");
                tool.SharedPropsInternal.Caption = "Three Points";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideCircleHow4");
                tool.SharedPropsInternal.Caption = "Inscribed in a Triangle";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideCircleHow5");
                tool.SharedPropsInternal.Caption = "Concentric";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideCircleHow6");
                tool.SharedPropsInternal.Caption = "Center and Distance";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideEllipseHow1");
                tool.SharedPropsInternal.Caption = "Center and Axes";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideEllipseHow2");
                tool.SharedPropsInternal.Caption = "In a Rectangle";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("GuideEllipseHow3");
                tool.SharedPropsInternal.Caption = "Ends of an Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow1");
                tool.SharedPropsInternal.Caption = "Two Points";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow2");
                tool.SharedPropsInternal.Caption = "Along X";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow3");
                tool.SharedPropsInternal.Caption = "Along Y";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow4");
                tool.SharedPropsInternal.Caption = "Along Z";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow5");
                tool.SharedPropsInternal.Caption = "Parallel";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow6");
                tool.SharedPropsInternal.Caption = "Perpendicular";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow7");
                tool.SharedPropsInternal.Caption = "Normal to Plane";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow8");
                tool.SharedPropsInternal.Caption = "Angle Bisector";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow9");
                tool.SharedPropsInternal.Caption = "Perpendicular Bisector";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow10");
                tool.SharedPropsInternal.Caption = "Along X and Y";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow11");
                tool.SharedPropsInternal.Caption = "Along X, Y and Z";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("Guide3DHow12");
                tool.SharedPropsInternal.Caption = "Point by Point";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SingleMeasurementHow1");
                tool.SharedPropsInternal.Caption = "Aligned";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SingleMeasurementHow2");
                tool.SharedPropsInternal.Caption = "Horizontal";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SingleMeasurementHow3");
                tool.SharedPropsInternal.Caption = "Vertical";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SingleMeasurementHow4");
                tool.SharedPropsInternal.Caption = "Measure Distance";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SingleMeasurementHow5");
                tool.SharedPropsInternal.Caption = "Measure Distance from Line";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MultiMeasurementHow1");
                tool.SharedPropsInternal.Caption = "Along a Line";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MultiMeasurementHow2");
                tool.SharedPropsInternal.Caption = "Point by Point";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MultiMeasurementHow3");
                tool.SharedPropsInternal.Caption = "Horizontal";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasurementHeight1How1");
                tool.SharedPropsInternal.Caption = "Measure Height";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("MeasurementHeight2How1");
                tool.SharedPropsInternal.Caption = "Measure Total Height";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("CumulativeMeasurementHow1");
                tool.SharedPropsInternal.Caption = "Along a Line";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("CumulativeMeasurementHow2");
                tool.SharedPropsInternal.Caption = "Point by Point";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("FullMeasurement");
                tool.SharedPropsInternal.Caption = "Full Dimension";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("FullMeasurementWall");
                tool.SharedPropsInternal.Caption = "Wall Dimension";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("AngleMeasurementHow1");
                tool.SharedPropsInternal.Caption = "Measure Angle";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("TextHow1");
                tool.SharedPropsInternal.Caption = "Place Text";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("TextLabelHowLine");
                tool.SharedPropsInternal.Caption = "Label an Object";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SectionViewHow1");
                tool.SharedPropsInternal.Caption = "Straight Section";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new StateButtonTool("SectionViewHow2");
                tool.SharedPropsInternal.Caption = "Section View";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("AutoPosText");
                tool.SharedPropsInternal.Caption = "Place Text Automatically";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MoveSelection");
                tool.SharedPropsInternal.Caption = "Move Selection";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MoveSelectionPoint");
                tool.SharedPropsInternal.Caption = "Move Selection Point";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MirrorAxis");
                tool.SharedPropsInternal.Caption = "Mirror Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MirrorAtCenter");
                tool.SharedPropsInternal.Caption = "Mirror At Center";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MirrorCopyAxis");
                tool.SharedPropsInternal.Caption = "Mirror Copy Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MirrorCopyCenter");
                tool.SharedPropsInternal.Caption = "Mirror Copy Center";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionViewPlane");
                tool.SharedPropsInternal.Caption = "Rotate Selection View Plane";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionPointViewPlane");
                tool.SharedPropsInternal.Caption = "Rotate Selection Point View Plane";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionXAxis");
                tool.SharedPropsInternal.Caption = "Rotate Selection X Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionXPointAxis");
                tool.SharedPropsInternal.Caption = "Rotate Selection X Point Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionYAxis");
                tool.SharedPropsInternal.Caption = "Rotate Selection Y Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionYPointAxis");
                tool.SharedPropsInternal.Caption = "Rotate Selection Y Point Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionZAxis");
                tool.SharedPropsInternal.Caption = "Rotate Selection Z Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("RotateSelectionZPointAxis");
                tool.SharedPropsInternal.Caption = "Rotate Selection Z Point Axis";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("DrawingPriorityMax");
                tool.SharedPropsInternal.Caption = "Drawing Priority Max";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("DrawingPriorityMin");
                tool.SharedPropsInternal.Caption = "Drawing Priority Min";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("DrawingPriorityUp");
                tool.SharedPropsInternal.Caption = "Drawing Priority Up";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("DrawingPriorityDown");
                tool.SharedPropsInternal.Caption = "Drawing Priority Down";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("GroupObjects");
                tool.SharedPropsInternal.Caption = "Group";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("UngroupObjects");
                tool.SharedPropsInternal.Caption = "Ungroup";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("MultiCopySelection");
                tool.SharedPropsInternal.Caption = "Multiple Copy";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("CopySelectionPoint");
                tool.SharedPropsInternal.Caption = "Copy by Two Points";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new ButtonTool("AssignProperties");
                tool.SharedPropsInternal.Caption = "Assign Properties";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("ModificationCategories");
                tool.SharedPropsInternal.Caption = "Modification";
                this.toolbarsManager.Tools.Add(tool);
            }
            {
                var tool = new PopupMenuTool("ToolStackMenu");
                tool.SharedPropsInternal.Caption = "Recent Tools";
                this.toolbarsManager.Tools.Add(tool);
            }

            // The menus
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["FileMenu"];
                menu.Tools.AddTool("New");
                menu.Tools.AddTool("Open");
                menu.Tools.AddTool("Close");
                menu.Tools.AddTool("Save");
                menu.Tools.AddTool("SaveAs");
                menu.Tools.AddTool("SaveAll");
                menu.Tools.AddTool("FileImport").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("DocumentProperties").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("PrintPreview").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("PrintSequence");
                menu.Tools.AddTool("Print");
                menu.Tools.AddTool("PrinterSetup");
                menu.Tools.AddTool("Licensing").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("MRUFiles").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("Exit").InstanceProps.IsFirstInGroup = true;
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["EditMenu"];
                menu.Tools.AddTool("Cut");
                menu.Tools.AddTool("Copy");
                menu.Tools.AddTool("Paste");
                menu.Tools.AddTool("Delete");
                menu.Tools.AddTool("EditProperties").InstanceProps.IsFirstInGroup = true;
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["ZoomMenu"];
                menu.Tools.AddTool("ZoomRect");
                menu.Tools.AddTool("ZoomIn");
                menu.Tools.AddTool("ZoomOut");
                menu.Tools.AddTool("ZoomAll");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["UserInterface"];
                menu.Tools.AddTool("UIRibbon");
                menu.Tools.AddTool("UIToolBars");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["ViewToolbars"];
                menu.Tools.AddTool("ShowAllToolbars");
                menu.Tools.AddTool("HideAllToolbars");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["ViewMenu"];
                menu.Tools.AddTool("ZoomMenu");
                menu.Tools.AddTool("AllViewsShowAll");
                menu.Tools.AddTool("RefreshView");
                menu.Tools.AddTool("Adjust3DView");
                menu.Tools.AddTool("StatusBar").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("ToolTips");
                menu.Tools.AddTool("UserInterface").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("ViewToolbars");
                menu.Tools.AddTool("Language");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["Settings"];
                menu.Tools.AddTool("CommonSettings");
                menu.Tools.AddTool("AppSettings");
                menu.Tools.AddTool("VisuSettings");
                menu.Tools.AddTool("Customize").InstanceProps.IsFirstInGroup = true;
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["Reports"];
                menu.Tools.AddTool("Lists");
                menu.Tools.AddTool("Roombook");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["OutputMenu"];
                menu.Tools.AddTool("Reports");
                menu.Tools.AddTool("2DFormats").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("3DOutput");
                menu.Tools.AddTool("BatchOutput");
                menu.Tools.AddTool("CNC");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["ToolsMenu"];
                menu.Tools.AddTool("PlugIns");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["WindowMenu"];
                menu.Tools.AddTool("New2DView");
                menu.Tools.AddTool("New3DView");
                menu.Tools.AddTool("NewSectionView");
                menu.Tools.AddTool("FullscreenWalkthrough");
                menu.Tools.AddTool("TabbedMDI").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("MDILayoutCascade").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("MDILayoutHorizontalTile");
                menu.Tools.AddTool("MDILayoutVerticalTile");
                menu.Tools.AddTool("MDILayoutArrangeIcons");
                menu.Tools.AddTool("MDIWindowList").InstanceProps.IsFirstInGroup = true;
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["HelpMenu"];
                menu.Tools.AddTool("HelpContent");
                menu.Tools.AddTool("HelpIndex");
                menu.Tools.AddTool("HelpFind");
                menu.Tools.AddTool("TrainingVideos").InstanceProps.IsFirstInGroup = true;
                menu.Tools.AddTool("PlugInHelp");
                menu.Tools.AddTool("HelpInfo").InstanceProps.IsFirstInGroup = true;
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["DisplayMode"];
                menu.Tools.AddTool("DispWire");
                menu.Tools.AddTool("DispInklined");
                menu.Tools.AddTool("DispFullFeatured");
                menu.Tools.AddTool("DispGTex");
                menu.Tools.AddTool("DispHiddenLine");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["BackgroundMode"];
                menu.Tools.AddTool("BackColor");
                menu.Tools.AddTool("BackGradient");
                menu.Tools.AddTool("BackPic");
                menu.Tools.AddTool("BackPicTile");
                menu.Tools.AddTool("BackPicCenter");
                menu.Tools.AddTool("BackPicEnvironment");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["Guides"];
                menu.Tools.AddTool("GuideLine");
                menu.Tools.AddTool("GuideRange");
                menu.Tools.AddTool("GuideRect");
                menu.Tools.AddTool("GuideCircle");
                menu.Tools.AddTool("GuideEllipse");
                menu.Tools.AddTool("GuideLine3D");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["Measurement"];
                menu.Tools.AddTool("SingleMeasurement");
                menu.Tools.AddTool("MultiMeasurement");
                menu.Tools.AddTool("MeasurementHeight1");
                menu.Tools.AddTool("MeasurementHeight2");
                menu.Tools.AddTool("CumulativeMeasurement");
                menu.Tools.AddTool("AngleMeasurement");
            }
            {
                var menu = (PopupMenuTool)this.toolbarsManager.Tools["Text"];
                menu.Tools.AddTool("TextTool");
                menu.Tools.AddTool("TextLabelTool");
            }

            // The checked state buttons (set after the option sets hold all their buttons)
            ((StateButtonTool)this.toolbarsManager.Tools["StatusBar"]).Checked = true;
            ((StateButtonTool)this.toolbarsManager.Tools["ToolTips"]).Checked = true;
            ((StateButtonTool)this.toolbarsManager.Tools["UIToolBars"]).Checked = true;
            ((StateButtonTool)this.toolbarsManager.Tools["GuideLine"]).Checked = true;
            ((StateButtonTool)this.toolbarsManager.Tools["SingleMeasurement"]).Checked = true;
            ((StateButtonTool)this.toolbarsManager.Tools["TextTool"]).Checked = true;

            // The toolbars
            this.mainToolbar = new UltraToolbar("MainMenubar");
            this.mainToolbar.Text = "Menu";
            this.mainToolbar.DockedRow = 0;
            this.mainToolbar.DockedColumn = 0;
            this.mainToolbar.IsMainMenuBar = true;
            this.toolbarsManager.Toolbars.Add(this.mainToolbar);
            this.mainToolbar.Tools.AddTool("FileMenu");
            this.mainToolbar.Tools.AddTool("EditMenu");
            this.mainToolbar.Tools.AddTool("ViewMenu");
            this.mainToolbar.Tools.AddTool("Settings");
            this.mainToolbar.Tools.AddTool("OutputMenu");
            this.mainToolbar.Tools.AddTool("ToolsMenu");
            this.mainToolbar.Tools.AddTool("WindowMenu");
            this.mainToolbar.Tools.AddTool("HelpMenu");
            this.mainMenubar = new UltraToolbar("PlugInMenubar");
            this.mainMenubar.Text = "Plug-in Menus";
            this.mainMenubar.DockedRow = 0;
            this.mainMenubar.DockedColumn = 1;
            this.toolbarsManager.Toolbars.Add(this.mainMenubar);
            this.snapToolbar = new UltraToolbar("Standard");
            this.snapToolbar.Text = "Standard";
            this.snapToolbar.DockedRow = 1;
            this.snapToolbar.DockedColumn = 0;
            this.toolbarsManager.Toolbars.Add(this.snapToolbar);
            this.snapToolbar.Tools.AddTool("New");
            this.snapToolbar.Tools.AddTool("Open");
            this.snapToolbar.Tools.AddTool("Save");
            this.snapToolbar.Tools.AddTool("Print").InstanceProps.IsFirstInGroup = true;
            this.snapToolbar.Tools.AddTool("PrintPreview");
            this.snapToolbar.Tools.AddTool("Cut").InstanceProps.IsFirstInGroup = true;
            this.snapToolbar.Tools.AddTool("Copy");
            this.snapToolbar.Tools.AddTool("Paste");
            this.snapToolbar.Tools.AddTool("Delete");
            this.snapToolbar.Tools.AddTool("Undo").InstanceProps.IsFirstInGroup = true;
            this.snapToolbar.Tools.AddTool("Redo");
            this.snapToolbar.Tools.AddTool("Grid").InstanceProps.IsFirstInGroup = true;
            this.snapToolbar.Tools.AddTool("Snap");
            this.snapToolbar.Tools.AddTool("SnapOnObjects");
            this.snapToolbar.Tools.AddTool("ShowLineWidth");
            this.snapToolbar.Tools.AddTool("ShowGuides");
            this.viewToolbar = new UltraToolbar("Window");
            this.viewToolbar.Text = "Window";
            this.viewToolbar.DockedRow = 1;
            this.viewToolbar.DockedColumn = 1;
            this.toolbarsManager.Toolbars.Add(this.viewToolbar);
            this.viewToolbar.Tools.AddTool("New2DView");
            this.viewToolbar.Tools.AddTool("New3DView");
            this.viewToolbar.Tools.AddTool("NewSectionView");
            this.viewToolbar.Tools.AddTool("ZoomRect").InstanceProps.IsFirstInGroup = true;
            this.viewToolbar.Tools.AddTool("ZoomIn");
            this.viewToolbar.Tools.AddTool("ZoomOut");
            this.viewToolbar.Tools.AddTool("ZoomAll");
            this.viewToolbar.Tools.AddTool("AllViewsShowAll");
            this.viewToolbar.Tools.AddTool("RefreshView");
            this.displayToolbar = new UltraToolbar("View3D");
            this.displayToolbar.Text = "3D View";
            this.displayToolbar.DockedRow = 2;
            this.displayToolbar.DockedColumn = 0;
            this.toolbarsManager.Toolbars.Add(this.displayToolbar);
            this.displayToolbar.Tools.AddTool("DisplayMode");
            this.displayToolbar.Tools.AddTool("BackgroundMode");
            this.displayToolbar.Tools.AddTool("ViewOrtho");
            this.displayToolbar.Tools.AddTool("InternalLights");
            this.displayToolbar.Tools.AddTool("ViewPointCombo").InstanceProps.IsFirstInGroup = true;
            this.displayToolbar.Tools.AddTool("AddViewPoint");
            this.displayToolbar.Tools.AddTool("RemoveViewPoint");
            this.displayToolbar.Tools.AddTool("SetPointOfView");
            this.displayToolbar.Tools.AddTool("Raytrace").InstanceProps.IsFirstInGroup = true;
            this.displayToolbar.Tools.AddTool("RaytraceSection");
            this.displayToolbar.Tools.AddTool("WalkthroughMode");
            this.displayToolbar.Tools.AddTool("FullscreenWalkthrough");
            this.displayToolbar.Tools.AddTool("SavePicture");
            this.displayToolbar.Tools.AddTool("Adjust3DTopView").InstanceProps.IsFirstInGroup = true;
            this.displayToolbar.Tools.AddTool("AdjustSideView3D");
            this.displayToolbar.Tools.AddTool("ShadowSim");
            this.displayToolbar.Tools.AddTool("ReplaceMaterial").InstanceProps.IsFirstInGroup = true;
            this.displayToolbar.Tools.AddTool("ReplaceTexture");
            this.displayToolbar.Tools.AddTool("EditMaterial");
            this.documentToolbar = new UltraToolbar("Modification");
            this.documentToolbar.Text = "Modification";
            this.documentToolbar.DockedRow = 3;
            this.documentToolbar.DockedColumn = 0;
            this.toolbarsManager.Toolbars.Add(this.documentToolbar);
            this.documentToolbar.Tools.AddTool("ModificationCategories");
            this.categoryToolbar = new UltraToolbar("PlugIn");
            this.categoryToolbar.Text = "Plug-ins";
            this.categoryToolbar.DockedRow = 3;
            this.categoryToolbar.DockedColumn = 1;
            this.toolbarsManager.Toolbars.Add(this.categoryToolbar);
            this.simplePlugInToolbar = new UltraToolbar("SimplePlugIn");
            this.simplePlugInToolbar.Text = "Plug-in Tools";
            this.simplePlugInToolbar.DockedRow = 4;
            this.simplePlugInToolbar.DockedColumn = 0;
            this.toolbarsManager.Toolbars.Add(this.simplePlugInToolbar);
            this.mainToolbar2 = new UltraToolbar("What");
            this.mainToolbar2.Text = "What";
            this.mainToolbar2.DockedPosition = DockedPosition.Left;
            this.mainToolbar2.DockedRow = 0;
            this.mainToolbar2.DockedColumn = 0;
            this.toolbarsManager.Toolbars.Add(this.mainToolbar2);
            this.mainToolbar2.Tools.AddTool("Select");
            this.mainToolbar2.Tools.AddTool("Tools").InstanceProps.IsFirstInGroup = true;
            this.mainToolbar2.Tools.AddTool("Measuring").InstanceProps.IsFirstInGroup = true;
            this.mainToolbar2.Tools.AddTool("Guides");
            this.mainToolbar2.Tools.AddTool("MultiGuides");
            this.mainToolbar2.Tools.AddTool("Measurement");
            this.mainToolbar2.Tools.AddTool("Text");
            this.secondaryToolbar = new UltraToolbar("How");
            this.secondaryToolbar.Text = "How";
            this.secondaryToolbar.DockedPosition = DockedPosition.Left;
            this.secondaryToolbar.DockedRow = 1;
            this.secondaryToolbar.DockedColumn = 0;
            this.toolbarsManager.Toolbars.Add(this.secondaryToolbar);
            this.secondaryToolbar.Tools.AddTool("SelectHow1");
            this.secondaryToolbar.Tools.AddTool("MeasuringDistance");
            this.secondaryToolbar.Tools.AddTool("MeasuringLinePoint");
            this.secondaryToolbar.Tools.AddTool("MeasuringDistancePolygon");
            this.secondaryToolbar.Tools.AddTool("MeasuringDistancePolygonText");
            this.secondaryToolbar.Tools.AddTool("MeasuringAngle");
            this.secondaryToolbar.Tools.AddTool("GuideHow1");
            this.secondaryToolbar.Tools.AddTool("GuideHow2");
            this.secondaryToolbar.Tools.AddTool("GuideHow3");
            this.secondaryToolbar.Tools.AddTool("GuideHow4");
            this.secondaryToolbar.Tools.AddTool("GuideHow5");
            this.secondaryToolbar.Tools.AddTool("GuideHow6");
            this.secondaryToolbar.Tools.AddTool("GuideHow7");
            this.secondaryToolbar.Tools.AddTool("GuideHow8");
            this.secondaryToolbar.Tools.AddTool("GuideRectHow1");
            this.secondaryToolbar.Tools.AddTool("GuideCircleHow1");
            this.secondaryToolbar.Tools.AddTool("GuideCircleHow2");
            this.secondaryToolbar.Tools.AddTool("GuideCircleHow3");
            this.secondaryToolbar.Tools.AddTool("GuideCircleHow4");
            this.secondaryToolbar.Tools.AddTool("GuideCircleHow5");
            this.secondaryToolbar.Tools.AddTool("GuideCircleHow6");
            this.secondaryToolbar.Tools.AddTool("GuideEllipseHow1");
            this.secondaryToolbar.Tools.AddTool("GuideEllipseHow2");
            this.secondaryToolbar.Tools.AddTool("GuideEllipseHow3");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow1");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow2");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow3");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow4");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow5");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow6");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow7");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow8");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow9");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow10");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow11");
            this.secondaryToolbar.Tools.AddTool("Guide3DHow12");
            this.secondaryToolbar.Tools.AddTool("SingleMeasurementHow1");
            this.secondaryToolbar.Tools.AddTool("SingleMeasurementHow2");
            this.secondaryToolbar.Tools.AddTool("SingleMeasurementHow3");
            this.secondaryToolbar.Tools.AddTool("SingleMeasurementHow4");
            this.secondaryToolbar.Tools.AddTool("SingleMeasurementHow5");
            this.secondaryToolbar.Tools.AddTool("MultiMeasurementHow1");
            this.secondaryToolbar.Tools.AddTool("MultiMeasurementHow2");
            this.secondaryToolbar.Tools.AddTool("MultiMeasurementHow3");
            this.secondaryToolbar.Tools.AddTool("MeasurementHeight1How1");
            this.secondaryToolbar.Tools.AddTool("MeasurementHeight2How1");
            this.secondaryToolbar.Tools.AddTool("CumulativeMeasurementHow1");
            this.secondaryToolbar.Tools.AddTool("CumulativeMeasurementHow2");
            this.secondaryToolbar.Tools.AddTool("FullMeasurement");
            this.secondaryToolbar.Tools.AddTool("FullMeasurementWall");
            this.secondaryToolbar.Tools.AddTool("AngleMeasurementHow1");
            this.secondaryToolbar.Tools.AddTool("TextHow1");
            this.secondaryToolbar.Tools.AddTool("TextLabelHowLine");
            this.secondaryToolbar.Tools.AddTool("SectionViewHow1");
            this.secondaryToolbar.Tools.AddTool("SectionViewHow2");
            this.secondaryToolbar.Tools.AddTool("AutoPosText").InstanceProps.IsFirstInGroup = true;
            this.secondaryToolbar.Tools.AddTool("MoveSelection");
            this.secondaryToolbar.Tools.AddTool("MoveSelectionPoint");
            this.secondaryToolbar.Tools.AddTool("MirrorAxis");
            this.secondaryToolbar.Tools.AddTool("MirrorAtCenter");
            this.secondaryToolbar.Tools.AddTool("MirrorCopyAxis");
            this.secondaryToolbar.Tools.AddTool("MirrorCopyCenter");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionViewPlane");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionPointViewPlane");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionXAxis");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionXPointAxis");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionYAxis");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionYPointAxis");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionZAxis");
            this.secondaryToolbar.Tools.AddTool("RotateSelectionZPointAxis");
            this.secondaryToolbar.Tools.AddTool("DrawingPriorityMax");
            this.secondaryToolbar.Tools.AddTool("DrawingPriorityMin");
            this.secondaryToolbar.Tools.AddTool("DrawingPriorityUp");
            this.secondaryToolbar.Tools.AddTool("DrawingPriorityDown");
            this.secondaryToolbar.Tools.AddTool("GroupObjects");
            this.secondaryToolbar.Tools.AddTool("UngroupObjects");
            this.secondaryToolbar.Tools.AddTool("MultiCopySelection");
            this.secondaryToolbar.Tools.AddTool("CopySelectionPoint");
            this.secondaryToolbar.Tools.AddTool("AssignProperties");
            // The how tools stay hidden until their what tool (or the selection) shows them.
            foreach (ToolBase tool in this.secondaryToolbar.Tools)
                tool.InstanceProps.Visible = DefaultableBoolean.False;
            this.taskbarToolbar = new UltraToolbar("Taskbar");
            this.taskbarToolbar.Text = "Taskbar";
            this.taskbarToolbar.DockedPosition = DockedPosition.Bottom;
            this.taskbarToolbar.DockedRow = 0;
            this.taskbarToolbar.DockedColumn = 0;
            this.toolbarsManager.Toolbars.Add(this.taskbarToolbar);

            // The ribbon (shown instead of the toolbars when the user interface is switched to it)
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonBuilding", "Building");
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonConstruction", "Construction");
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonEdit", "Edit");
            {
                RibbonGroup group = this.toolbarsManager.Ribbon.Tabs["RibbonEdit"].Groups.Add("EditClipboard", "Clipboard");
                group.Tools.AddTool("Cut");
                group.Tools.AddTool("Copy");
                group.Tools.AddTool("Paste");
                group.Tools.AddTool("Delete");
            }
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonEditSelection", "Selection");
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonLayout", "Layout");
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonTerrain", "Terrain");
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonView", "View");
            {
                RibbonGroup group = this.toolbarsManager.Ribbon.Tabs["RibbonView"].Groups.Add("ViewNew", "New View");
                group.Tools.AddTool("New2DView");
                group.Tools.AddTool("New3DView");
                group.Tools.AddTool("NewSectionView");
                group.Tools.AddTool("AdjustView3D");
            }
            this.toolbarsManager.Ribbon.Tabs.Add("Ribbon3D", "3D");
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonWizards", "Wizards");
            this.toolbarsManager.Ribbon.Tabs.Add("RibbonHelp", "Help");
            {
                RibbonGroup group = this.toolbarsManager.Ribbon.Tabs["RibbonHelp"].Groups.Add("HelpHelp", "Help");
                group.Tools.AddTool("HelpContent");
                group.Tools.AddTool("HelpIndex");
                group.Tools.AddTool("HelpFind");
                group.Tools.AddTool("TrainingVideos");
                group.Tools.AddTool("HelpInfo");
            }
            this.toolbarsManager.Ribbon.Tabs["RibbonEditSelection"].Visible = false;
            this.toolbarsManager.Ribbon.QuickAccessToolbar.Tools.AddTool("ToolStackMenu");
            this.toolbarsManager.Ribbon.QuickAccessToolbar.Tools.AddTool("New");
            this.toolbarsManager.Ribbon.QuickAccessToolbar.Tools.AddTool("Open");
            this.toolbarsManager.Ribbon.QuickAccessToolbar.Tools.AddTool("Save");
            this.toolbarsManager.BeforeToolbarListDropdown += new BeforeToolbarListDropdownEventHandler(this.OnBeforeToolbarListDropdown);
            this.toolbarsManager.ToolClick += new ToolClickEventHandler(this.OnToolClick);
            this.toolbarsManager.ToolDoubleClick += new ToolEventHandler(this.OnToolEvent);
            this.toolbarsManager.ToolValueChanged += new ToolEventHandler(this.UpdateViewPointCombo);
            // 
            // m_toolbarsDockAreaLeft, m_toolbarsDockAreaRight, m_toolbarsDockAreaTop, m_toolbarsDockAreaBottom
            // 
            this.m_toolbarsDockAreaLeft.DockedPosition = DockedPosition.Left;
            this.m_toolbarsDockAreaLeft.Name = "m_toolbarsDockAreaLeft";
            this.m_toolbarsDockAreaLeft.ToolbarsManager = this.toolbarsManager;
            this.m_toolbarsDockAreaRight.DockedPosition = DockedPosition.Right;
            this.m_toolbarsDockAreaRight.Name = "m_toolbarsDockAreaRight";
            this.m_toolbarsDockAreaRight.ToolbarsManager = this.toolbarsManager;
            this.m_toolbarsDockAreaTop.DockedPosition = DockedPosition.Top;
            this.m_toolbarsDockAreaTop.Name = "m_toolbarsDockAreaTop";
            this.m_toolbarsDockAreaTop.ToolbarsManager = this.toolbarsManager;
            this.m_toolbarsDockAreaBottom.DockedPosition = DockedPosition.Bottom;
            this.m_toolbarsDockAreaBottom.Name = "m_toolbarsDockAreaBottom";
            this.m_toolbarsDockAreaBottom.ToolbarsManager = this.toolbarsManager;
            // 
            // m_groupBox1: the undo list shown by the Undo tool
            // 
            this.m_groupBox1.Controls.Add(this.undoList);
            this.m_groupBox1.Controls.Add(this.undoStatusText);
            this.m_groupBox1.Name = "m_groupBox1";
            this.m_groupBox1.Size = new Size(200, 180);
            this.m_groupBox1.Visible = false;
            this.m_groupBox1.Enter += new System.EventHandler(this.UpdateUndoStatus);
            this.undoStatusText.BackColor = SystemColors.InactiveBorder;
            this.undoStatusText.BorderStyle = BorderStyle.None;
            this.undoStatusText.Dock = DockStyle.Bottom;
            this.undoStatusText.Name = "undoStatusText";
            this.undoStatusText.ReadOnly = true;
            this.undoList.BorderStyle = BorderStyle.None;
            this.undoList.Dock = DockStyle.Fill;
            this.undoList.Name = "undoList";
            this.undoList.SelectionMode = SelectionMode.MultiSimple;
            this.undoList.Leave += new System.EventHandler(this.ClearUndoSelection);
            this.undoList.MouseDown += new MouseEventHandler(this.HandleUndoListClick);
            this.undoList.MouseMove += new MouseEventHandler(this.HandleUndoListMouseMove);
            // 
            // m_groupBox2: the redo list shown by the Redo tool
            // 
            this.m_groupBox2.Controls.Add(this.redoList);
            this.m_groupBox2.Controls.Add(this.redoStatusText);
            this.m_groupBox2.Name = "m_groupBox2";
            this.m_groupBox2.Size = new Size(200, 180);
            this.m_groupBox2.Visible = false;
            this.m_groupBox2.Enter += new System.EventHandler(this.UpdateRedoStatus);
            this.redoStatusText.BackColor = SystemColors.InactiveBorder;
            this.redoStatusText.BorderStyle = BorderStyle.None;
            this.redoStatusText.Dock = DockStyle.Bottom;
            this.redoStatusText.Name = "redoStatusText";
            this.redoStatusText.ReadOnly = true;
            this.redoList.BorderStyle = BorderStyle.None;
            this.redoList.Dock = DockStyle.Fill;
            this.redoList.Name = "redoList";
            this.redoList.SelectionMode = SelectionMode.MultiSimple;
            this.redoList.Leave += new System.EventHandler(this.ClearRedoSelection);
            this.redoList.MouseDown += new MouseEventHandler(this.HandleRedoListClick);
            this.redoList.MouseMove += new MouseEventHandler(this.HandleRedoListMouseMove);
            // 
            // catalog, documentViewer (the panes of the dock manager)
            // 
            this.catalog.AllowDrop = true;
            this.catalog.Dock = DockStyle.Fill;
            this.catalog.Name = "catalog";
            this.documentViewer.Dock = DockStyle.Fill;
            this.documentViewer.Name = "documentViewer";
            this.m_dockableWindow1.Controls.Add(this.catalog);
            this.m_dockableWindow1.Dock = DockStyle.Fill;
            this.m_dockableWindow1.Name = "m_dockableWindow1";
            this.m_dockableWindow1.Owner = this.dockManager;
            this.m_dockableWindow2.Controls.Add(this.documentViewer);
            this.m_dockableWindow2.Dock = DockStyle.Fill;
            this.m_dockableWindow2.Name = "m_dockableWindow2";
            this.m_dockableWindow2.Owner = this.dockManager;
            this.m_windowDockingArea.Controls.Add(this.m_dockableWindow1);
            this.m_windowDockingArea.Controls.Add(this.m_dockableWindow2);
            this.m_windowDockingArea.Dock = DockStyle.Right;
            this.m_windowDockingArea.Name = "m_windowDockingArea";
            this.m_windowDockingArea.Owner = this.dockManager;
            this.m_windowDockingArea.Size = new Size(240, 600);
            // 
            // dockManager
            // 
            {
                var dockAreaPane = new DockAreaPane(DockedLocation.DockedRight);
                dockAreaPane.ChildPaneStyle = ChildPaneStyle.TabGroup;
                dockAreaPane.DefaultPaneSettings.AllowClose = DefaultableBoolean.False;
                dockAreaPane.Size = new Size(240, 600);
                var catalogPane = new DockableControlPane("Catalog", "Catalog", this.catalog);
                catalogPane.FlyoutSize = new Size(195, -1);
                catalogPane.Size = new Size(177, 455);
                var documentViewerPane = new DockableControlPane("DocumentViewer", "Document", this.documentViewer);
                documentViewerPane.FlyoutSize = new Size(195, -1);
                documentViewerPane.Size = new Size(177, 455);
                dockAreaPane.Panes.AddRange(new DockablePaneBase[] { catalogPane, documentViewerPane });
                this.dockManager.DockAreas.AddRange(new DockAreaPane[] { dockAreaPane });
            }
            this.dockManager.HostControl = this;
            this.dockManager.ImageList = this.m_imageList;
            this.dockManager.ShowCloseButton = false;
            // 
            // tabbedMdiManager
            // 
            this.tabbedMdiManager.MdiParent = this;
            // 
            // statusBar
            // 
            this.statusBar.Name = "statusBar";
            this.statusBar.ShowToolTips = false;
            // 
            // MDIParent
            // 
            this.AllowDrop = true;
            this.BackColor = SystemColors.Control;
            this.ClientSize = new Size(1024, 740);
            this.Controls.Add(this.m_groupBox1);
            this.Controls.Add(this.m_groupBox2);
            this.Controls.Add(this.m_windowDockingArea);
            this.Controls.Add(this.m_toolbarsDockAreaLeft);
            this.Controls.Add(this.m_toolbarsDockAreaRight);
            this.Controls.Add(this.m_toolbarsDockAreaBottom);
            this.Controls.Add(this.statusBar);
            this.Controls.Add(this.m_toolbarsDockAreaTop);
            this.IsMdiContainer = true;
            this.KeyPreview = true;
            this.Name = "MDIParent";
            this.Closed += new System.EventHandler(this.HandleExitClick);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.HandleFormClosing);
            this.DragDrop += new DragEventHandler(this.HandleDragDrop);
            this.DragOver += new DragEventHandler(this.HandleDragOver);
            this.Layout += new LayoutEventHandler(this.HandleLayoutVisible);
            this.Load += new System.EventHandler(this.InitializeApplication);
            this.MdiChildActivate += new System.EventHandler(this.UpdateChildMenuState);
            ((System.ComponentModel.ISupportInitialize)(this.toolbarsManager)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tabbedMdiManager)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dockManager)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.catalog)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.documentViewer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_groupBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_groupBox2)).EndInit();
            this.m_groupBox1.ResumeLayout(false);
            this.m_groupBox1.PerformLayout();
            this.m_groupBox2.ResumeLayout(false);
            this.m_groupBox2.PerformLayout();
            this.m_windowDockingArea.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
