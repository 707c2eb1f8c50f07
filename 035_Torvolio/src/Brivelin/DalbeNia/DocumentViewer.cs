/*
 * Builds the designer layout of a user control: a tree inside four toolbar dock areas, all driven
 * by one toolbars manager, with tree events and tool clicks wired to handlers of this class.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;

using Brivelin;
using Brivelin.CyCore;
using Brivelin.CyAEC;
using Brivelin.CyGUI;
using Brivelin.PrilaZo;

using Infragistics.Win.UltraWinTree;

namespace Brivelin.DalbeNia
{
	[ToolboxItem(true)]
	public partial class DocumentViewer : System.Windows.Forms.UserControl, System.ComponentModel.ISupportInitialize
	{
		private Infragistics.Win.UltraWinTree.UltraTree DocTreeView;
		private System.ComponentModel.IContainer components;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea rightDock;
		/// <summary>
		/// Holds every tool; the docked toolbars are locked and cannot move, float, hide or be
		/// customized.
		/// </summary>
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsManager ultraToolbarsManager1;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea TopDock;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea BottomDock;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea LeftDock;
		
		#region InitializeComponent

		/// <summary>
		/// Wraps setup in BeginInit/EndInit and SuspendLayout/ResumeLayout so the tree and toolbars
		/// settle only after all properties are set.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocumentViewer));
			Infragistics.Win.UltraWinTree.Override _Override1 = new Infragistics.Win.UltraWinTree.Override();
			Infragistics.Win.UltraWinToolbars.OptionSet _OptionSet1 = new Infragistics.Win.UltraWinToolbars.OptionSet("ToolbarVisibility");
			Infragistics.Win.UltraWinToolbars.UltraToolbar _DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("DocumentsViewer_Toolbars_Dock_Area_Top");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainTop_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SaveFilter");
			Infragistics.Win.UltraWinToolbars.UltraToolbar _MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("Menubar Manager - Toolbars Dock Area Top");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Expand");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Collapse");
			Infragistics.Win.UltraWinToolbars.UltraToolbar _DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("DocumentViewer_Toolbars_Dock_Area_Left");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainLeft_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainLeft_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainLeft_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ReloadFilter");
			Infragistics.Win.UltraWinToolbars.UltraToolbar _DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("DocumentViewer_Toolbars_Dock_Area_Right");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainRight_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainRight_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainRight_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainRight_ButtonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Exit");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainRight_ButtonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ImportSettings");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainRight_ButtonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ToggleShowDescriptions");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainRight_ButtonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ToggleShowIdNumbers");
			Infragistics.Win.UltraWinToolbars.UltraToolbar _DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1 = new Infragistics.Win.UltraWinToolbars.UltraToolbar("DocumentsViewer_Toolbars_Dock_Area_Bottom");
			Infragistics.Win.UltraWinToolbars.ButtonTool _DocumentViewerMainBottom_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Export");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SaveFilter");
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Collapse");
			Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SearchFilter");
			Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool8 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandFilter");
			Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool9 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseFilter");
			Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool10 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ReloadFilter");
			Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool11 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ImportSettings");
			Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool12 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ToggleShowIdNumbers");
			Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool13 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ToggleShowDescriptions");
			Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool14 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Exit");
			Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool _DocumentViewerMainTop_PopupMenuTool1 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("ExpandFilters");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ExpandFilters_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ExpandFilters_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Exit");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ExpandFilters_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ExpandFilters_ButtonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ExpandFilters_ButtonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ExpandFilters_ButtonTool6 = new Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ExpandFilters_ButtonTool7 = new Infragistics.Win.UltraWinToolbars.ButtonTool("ReloadFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool15 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool _DocumentViewerMainTop_PopupMenuTool2 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("NodeFormatting");
			Infragistics.Win.UltraWinToolbars.ButtonTool _NodeFormatting_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _NodeFormatting_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Exit");
			Infragistics.Win.UltraWinToolbars.ButtonTool _NodeFormatting_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _NodeFormatting_ButtonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _NodeFormatting_ButtonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Export");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool _DocumentViewerMainTop_PopupMenuTool3 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Filters");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Filters_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Filters_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Filters_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Filters_ButtonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Expand");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Filters_ButtonTool5 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Collapse");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool16 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool17 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Export");
			Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
			Infragistics.Win.UltraWinToolbars.PopupMenuTool _DocumentViewerMainTop_PopupMenuTool4 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("File");
			Infragistics.Win.UltraWinToolbars.ButtonTool _File_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _File_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Exit");
			Infragistics.Win.UltraWinToolbars.ButtonTool _File_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _File_ButtonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SearchFilter");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool _DocumentViewerMainTop_PopupMenuTool5 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("View");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool _DocumentViewerMainTop_PopupMenuTool6 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Tools");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Tools_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Tools_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Exit");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Tools_ButtonTool3 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Tools_ButtonTool4 = new Infragistics.Win.UltraWinToolbars.ButtonTool("SearchFilter");
			Infragistics.Win.UltraWinToolbars.PopupMenuTool _DocumentViewerMainTop_PopupMenuTool7 = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Window");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Window_ButtonTool1 = new Infragistics.Win.UltraWinToolbars.ButtonTool("NextSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _Window_ButtonTool2 = new Infragistics.Win.UltraWinToolbars.ButtonTool("PreviousSearchFilter");
			Infragistics.Win.UltraWinToolbars.ButtonTool _ButtonTool_ButtonTool18 = new Infragistics.Win.UltraWinToolbars.ButtonTool("Expand");
			Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
			this.DocTreeView = new Infragistics.Win.UltraWinTree.UltraTree();
			this.LeftDock = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.ultraToolbarsManager1 = new Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(this.components);
			this.rightDock = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.TopDock = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			this.BottomDock = new Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea();
			((System.ComponentModel.ISupportInitialize)(this.DocTreeView)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).BeginInit();
			this.SuspendLayout();
			// 
			// DocTreeView
			// 
			resources.ApplyResources(this.DocTreeView, "DocTreeView");
			this.DocTreeView.Name = "DocTreeView";
			_Override1.NodeDoubleClickAction = Infragistics.Win.UltraWinTree.NodeDoubleClickAction.ToggleNodeExpansion;
			this.DocTreeView.Override = _Override1;
			this.DocTreeView.AfterSelect += new Infragistics.Win.UltraWinTree.AfterNodeSelectEventHandler(this.DocTreeView_AfterSelect);
			this.DocTreeView.AfterLabelEdit += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(DocTreeView_AfterLabelEdit);
			this.DocTreeView.MouseDown += new System.Windows.Forms.MouseEventHandler(this.DocumentViewer_MouseDown);
			this.DocTreeView.AfterCollapse += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.DocTreeView_AfterCollapse);
			this.DocTreeView.AfterExpand += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.DocTreeView_AfterExpand);
			this.DocTreeView.DoubleClick += new System.EventHandler(this.DocTreeView_DoubleClick);
			this.DocTreeView.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(DocTreeViexw_AfterCheckChange);
			// 
			// LeftDock
			// 
			this.LeftDock.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.LeftDock.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
			this.LeftDock.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left;
			this.LeftDock.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.LeftDock, "LeftDock");
			this.LeftDock.Name = "LeftDock";
			this.LeftDock.ToolbarsManager = this.ultraToolbarsManager1;
			// 
			// ultraToolbarsManager1
			// 
			this.ultraToolbarsManager1.DesignerFlags = 1;
			this.ultraToolbarsManager1.DockWithinContainer = this;
			this.ultraToolbarsManager1.ImageSizeLarge = new System.Drawing.Size(24, 24);
			this.ultraToolbarsManager1.LockToolbars = true;
			this.ultraToolbarsManager1.MdiMergeable = false;
			_OptionSet1.AllowAllUp = false;
			this.ultraToolbarsManager1.OptionSets.Add(_OptionSet1);
			this.ultraToolbarsManager1.ShowFullMenusDelay = 0;
			this.ultraToolbarsManager1.ShowShortcutsInToolTips = true;
			this.ultraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.OfficeXP;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.DockedColumn = 0;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.DockedRow = 0;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.IsStockToolbar = false;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																																	_DocumentViewerMainTop_ButtonTool2});
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1, "_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1");
			_DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1.Visible = false;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.DockedColumn = 0;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.DockedRow = 0;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.IsStockToolbar = false;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																																	_ButtonTool_ButtonTool3,
																																	_ButtonTool_ButtonTool4});
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1, "_MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1");
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.DockedColumn = 1;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.DockedRow = 0;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.IsStockToolbar = false;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																																	_DocumentViewerMainLeft_ButtonTool1,
																																	_DocumentViewerMainLeft_ButtonTool2,
																																	_DocumentViewerMainLeft_ButtonTool3});
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1, "_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1");
			_DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1.Visible = false;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.DockedColumn = 1;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.DockedRow = 0;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.IsStockToolbar = false;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																																		 _DocumentViewerMainRight_ButtonTool1,
																																		 _DocumentViewerMainRight_ButtonTool2,
																																		 _DocumentViewerMainRight_ButtonTool3,
																																		 _DocumentViewerMainRight_ButtonTool4,
																																		 _DocumentViewerMainRight_ButtonTool5,
																																		 _DocumentViewerMainRight_ButtonTool6,
																																		 _DocumentViewerMainRight_ButtonTool7});
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1, "_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1");
			_DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1.Visible = false;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.DockedColumn = 0;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.DockedRow = 0;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.IsStockToolbar = false;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.NonInheritedTools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																																		   _DocumentViewerMainBottom_ButtonTool1});
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Settings.AllowDockTop = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.False;
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
			resources.ApplyResources(_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1, "_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1");
			_DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1.Visible = false;
			this.ultraToolbarsManager1.Toolbars.AddRange(new Infragistics.Win.UltraWinToolbars.UltraToolbar[] {
																				  _DocumentsViewer_Toolbars_Dock_Area_Top_UltraToolbar1,
																				  _MenubarManager_Toolbars_Dock_Area_Top_UltraToolbar1,
																				  _DocumentViewer_Toolbars_Dock_Area_Left_UltraToolbar1,
																				  _DocumentViewer_Toolbars_Dock_Area_Right_UltraToolbar1,
																				  _DocumentsViewer_Toolbars_Dock_Area_Bottom_UltraToolbar1});
			appearance1.Image = ((object)(resources.GetObject("resource")));
			resources.ApplyResources(appearance1.FontData, "appearance1.FontData");
			resources.ApplyResources(appearance1, "appearance1");
			appearance1.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool5.SharedPropsInternal.AppearancesLarge.Appearance = appearance1;
			appearance2.Image = ((object)(resources.GetObject("resource1")));
			resources.ApplyResources(appearance2.FontData, "appearance2.FontData");
			resources.ApplyResources(appearance2, "appearance2");
			appearance2.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool5.SharedPropsInternal.AppearancesSmall.Appearance = appearance2;
			resources.ApplyResources(_ButtonTool_ButtonTool5.SharedPropsInternal, "_ButtonTool_ButtonTool5.SharedPropsInternal");
			_ButtonTool_ButtonTool5.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F5;
			_ButtonTool_ButtonTool5.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance3.Image = ((object)(resources.GetObject("resource2")));
			resources.ApplyResources(appearance3.FontData, "appearance3.FontData");
			resources.ApplyResources(appearance3, "appearance3");
			appearance3.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool6.SharedPropsInternal.AppearancesLarge.Appearance = appearance3;
			appearance4.Image = ((object)(resources.GetObject("resource3")));
			resources.ApplyResources(appearance4.FontData, "appearance4.FontData");
			resources.ApplyResources(appearance4, "appearance4");
			appearance4.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool6.SharedPropsInternal.AppearancesSmall.Appearance = appearance4;
			appearance5.BackColorAlpha = Infragistics.Win.Alpha.Opaque;
			resources.ApplyResources(appearance5.FontData, "appearance5.FontData");
			resources.ApplyResources(appearance5, "appearance5");
			appearance5.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool6.SharedPropsInternal.AppearancesSmall.AppearanceOnToolbar = appearance5;
			resources.ApplyResources(_ButtonTool_ButtonTool6.SharedPropsInternal, "_ButtonTool_ButtonTool6.SharedPropsInternal");
			_ButtonTool_ButtonTool6.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance6.Image = ((object)(resources.GetObject("resource4")));
			resources.ApplyResources(appearance6.FontData, "appearance6.FontData");
			resources.ApplyResources(appearance6, "appearance6");
			appearance6.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool7.SharedPropsInternal.AppearancesLarge.Appearance = appearance6;
			appearance7.Image = ((object)(resources.GetObject("resource5")));
			resources.ApplyResources(appearance7.FontData, "appearance7.FontData");
			resources.ApplyResources(appearance7, "appearance7");
			appearance7.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool7.SharedPropsInternal.AppearancesSmall.Appearance = appearance7;
			resources.ApplyResources(_ButtonTool_ButtonTool7.SharedPropsInternal, "_ButtonTool_ButtonTool7.SharedPropsInternal");
			_ButtonTool_ButtonTool7.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool7.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance8.Image = ((object)(resources.GetObject("resource6")));
			resources.ApplyResources(appearance8.FontData, "appearance8.FontData");
			resources.ApplyResources(appearance8, "appearance8");
			appearance8.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool8.SharedPropsInternal.AppearancesLarge.Appearance = appearance8;
			appearance9.Image = ((object)(resources.GetObject("resource7")));
			resources.ApplyResources(appearance9.FontData, "appearance9.FontData");
			resources.ApplyResources(appearance9, "appearance9");
			appearance9.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool8.SharedPropsInternal.AppearancesSmall.Appearance = appearance9;
			resources.ApplyResources(_ButtonTool_ButtonTool8.SharedPropsInternal, "_ButtonTool_ButtonTool8.SharedPropsInternal");
			_ButtonTool_ButtonTool8.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool8.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance10.Image = ((object)(resources.GetObject("resource8")));
			resources.ApplyResources(appearance10.FontData, "appearance10.FontData");
			resources.ApplyResources(appearance10, "appearance10");
			appearance10.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool9.SharedPropsInternal.AppearancesLarge.Appearance = appearance10;
			appearance11.Image = ((object)(resources.GetObject("resource9")));
			resources.ApplyResources(appearance11.FontData, "appearance11.FontData");
			resources.ApplyResources(appearance11, "appearance11");
			appearance11.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool9.SharedPropsInternal.AppearancesSmall.Appearance = appearance11;
			resources.ApplyResources(_ButtonTool_ButtonTool9.SharedPropsInternal, "_ButtonTool_ButtonTool9.SharedPropsInternal");
			_ButtonTool_ButtonTool9.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool9.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance12.Image = ((object)(resources.GetObject("resource10")));
			resources.ApplyResources(appearance12.FontData, "appearance12.FontData");
			resources.ApplyResources(appearance12, "appearance12");
			appearance12.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool10.SharedPropsInternal.AppearancesLarge.Appearance = appearance12;
			appearance13.Image = ((object)(resources.GetObject("resource11")));
			resources.ApplyResources(appearance13.FontData, "appearance13.FontData");
			resources.ApplyResources(appearance13, "appearance13");
			appearance13.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool10.SharedPropsInternal.AppearancesSmall.Appearance = appearance13;
			resources.ApplyResources(_ButtonTool_ButtonTool10.SharedPropsInternal, "_ButtonTool_ButtonTool10.SharedPropsInternal");
			_ButtonTool_ButtonTool10.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool10.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance14.Image = ((object)(resources.GetObject("resource12")));
			resources.ApplyResources(appearance14.FontData, "appearance14.FontData");
			resources.ApplyResources(appearance14, "appearance14");
			appearance14.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool11.SharedPropsInternal.AppearancesLarge.Appearance = appearance14;
			appearance15.Image = ((object)(resources.GetObject("resource13")));
			resources.ApplyResources(appearance15.FontData, "appearance15.FontData");
			resources.ApplyResources(appearance15, "appearance15");
			appearance15.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool11.SharedPropsInternal.AppearancesSmall.Appearance = appearance15;
			resources.ApplyResources(_ButtonTool_ButtonTool11.SharedPropsInternal, "_ButtonTool_ButtonTool11.SharedPropsInternal");
			_ButtonTool_ButtonTool11.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool11.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance16.Image = ((object)(resources.GetObject("resource14")));
			resources.ApplyResources(appearance16.FontData, "appearance16.FontData");
			resources.ApplyResources(appearance16, "appearance16");
			appearance16.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool12.SharedPropsInternal.AppearancesLarge.Appearance = appearance16;
			appearance17.Image = ((object)(resources.GetObject("resource15")));
			resources.ApplyResources(appearance17.FontData, "appearance17.FontData");
			resources.ApplyResources(appearance17, "appearance17");
			appearance17.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool12.SharedPropsInternal.AppearancesSmall.Appearance = appearance17;
			resources.ApplyResources(_ButtonTool_ButtonTool12.SharedPropsInternal, "_ButtonTool_ButtonTool12.SharedPropsInternal");
			_ButtonTool_ButtonTool12.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool12.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance18.Image = ((object)(resources.GetObject("resource16")));
			resources.ApplyResources(appearance18.FontData, "appearance18.FontData");
			resources.ApplyResources(appearance18, "appearance18");
			appearance18.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool13.SharedPropsInternal.AppearancesLarge.Appearance = appearance18;
			appearance19.Image = ((object)(resources.GetObject("resource17")));
			resources.ApplyResources(appearance19.FontData, "appearance19.FontData");
			resources.ApplyResources(appearance19, "appearance19");
			appearance19.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool13.SharedPropsInternal.AppearancesSmall.Appearance = appearance19;
			resources.ApplyResources(_ButtonTool_ButtonTool13.SharedPropsInternal, "_ButtonTool_ButtonTool13.SharedPropsInternal");
			_ButtonTool_ButtonTool13.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool13.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance20.Image = ((object)(resources.GetObject("resource18")));
			resources.ApplyResources(appearance20.FontData, "appearance20.FontData");
			resources.ApplyResources(appearance20, "appearance20");
			appearance20.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool14.SharedPropsInternal.AppearancesLarge.Appearance = appearance20;
			appearance21.Image = ((object)(resources.GetObject("resource19")));
			resources.ApplyResources(appearance21.FontData, "appearance21.FontData");
			resources.ApplyResources(appearance21, "appearance21");
			appearance21.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool14.SharedPropsInternal.AppearancesSmall.Appearance = appearance21;
			resources.ApplyResources(_ButtonTool_ButtonTool14.SharedPropsInternal, "_ButtonTool_ButtonTool14.SharedPropsInternal");
			_ButtonTool_ButtonTool14.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool14.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			_ExpandFilters_ButtonTool5.InstanceProps.IsFirstInGroup = true;
			_DocumentViewerMainTop_PopupMenuTool1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																						_ExpandFilters_ButtonTool1,
																						_ExpandFilters_ButtonTool2,
																						_ExpandFilters_ButtonTool3,
																						_ExpandFilters_ButtonTool4,
																						_ExpandFilters_ButtonTool5,
																						_ExpandFilters_ButtonTool6,
																						_ExpandFilters_ButtonTool7});
			resources.ApplyResources(_DocumentViewerMainTop_PopupMenuTool1.SharedPropsInternal, "_DocumentViewerMainTop_PopupMenuTool1.SharedPropsInternal");
			_DocumentViewerMainTop_PopupMenuTool1.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance22.Image = ((object)(resources.GetObject("resource20")));
			resources.ApplyResources(appearance22.FontData, "appearance22.FontData");
			resources.ApplyResources(appearance22, "appearance22");
			appearance22.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool15.SharedPropsInternal.AppearancesLarge.Appearance = appearance22;
			appearance23.Image = ((object)(resources.GetObject("resource21")));
			resources.ApplyResources(appearance23.FontData, "appearance23.FontData");
			resources.ApplyResources(appearance23, "appearance23");
			appearance23.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool15.SharedPropsInternal.AppearancesSmall.Appearance = appearance23;
			resources.ApplyResources(_ButtonTool_ButtonTool15.SharedPropsInternal, "_ButtonTool_ButtonTool15.SharedPropsInternal");
			_ButtonTool_ButtonTool15.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			_NodeFormatting_ButtonTool5.InstanceProps.IsFirstInGroup = true;
			_DocumentViewerMainTop_PopupMenuTool2.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																						_NodeFormatting_ButtonTool1,
																						_NodeFormatting_ButtonTool2,
																						_NodeFormatting_ButtonTool3,
																						_NodeFormatting_ButtonTool4,
																						_NodeFormatting_ButtonTool5});
			resources.ApplyResources(_DocumentViewerMainTop_PopupMenuTool2.SharedPropsInternal, "_DocumentViewerMainTop_PopupMenuTool2.SharedPropsInternal");
			_DocumentViewerMainTop_PopupMenuTool2.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			_Filters_ButtonTool5.InstanceProps.IsFirstInGroup = true;
			_DocumentViewerMainTop_PopupMenuTool3.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																						_Filters_ButtonTool1,
																						_Filters_ButtonTool2,
																						_Filters_ButtonTool3,
																						_Filters_ButtonTool4,
																						_Filters_ButtonTool5});
			resources.ApplyResources(_DocumentViewerMainTop_PopupMenuTool3.SharedPropsInternal, "_DocumentViewerMainTop_PopupMenuTool3.SharedPropsInternal");
			_DocumentViewerMainTop_PopupMenuTool3.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance24.Image = ((object)(resources.GetObject("resource22")));
			resources.ApplyResources(appearance24.FontData, "appearance24.FontData");
			resources.ApplyResources(appearance24, "appearance24");
			appearance24.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool16.SharedPropsInternal.AppearancesLarge.Appearance = appearance24;
			appearance25.Image = ((object)(resources.GetObject("resource23")));
			resources.ApplyResources(appearance25.FontData, "appearance25.FontData");
			resources.ApplyResources(appearance25, "appearance25");
			appearance25.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool16.SharedPropsInternal.AppearancesSmall.Appearance = appearance25;
			resources.ApplyResources(_ButtonTool_ButtonTool16.SharedPropsInternal, "_ButtonTool_ButtonTool16.SharedPropsInternal");
			_ButtonTool_ButtonTool16.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool16.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance26.Image = ((object)(resources.GetObject("resource24")));
			resources.ApplyResources(appearance26.FontData, "appearance26.FontData");
			resources.ApplyResources(appearance26, "appearance26");
			appearance26.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool17.SharedPropsInternal.AppearancesLarge.Appearance = appearance26;
			appearance27.Image = ((object)(resources.GetObject("resource25")));
			resources.ApplyResources(appearance27.FontData, "appearance27.FontData");
			resources.ApplyResources(appearance27, "appearance27");
			appearance27.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool17.SharedPropsInternal.AppearancesSmall.Appearance = appearance27;
			resources.ApplyResources(_ButtonTool_ButtonTool17.SharedPropsInternal, "_ButtonTool_ButtonTool17.SharedPropsInternal");
			_ButtonTool_ButtonTool17.SharedPropsInternal.Visible = false;
			_ButtonTool_ButtonTool17.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			_DocumentViewerMainTop_PopupMenuTool4.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																						_File_ButtonTool1,
																						_File_ButtonTool2,
																						_File_ButtonTool3,
																						_File_ButtonTool4});
			resources.ApplyResources(_DocumentViewerMainTop_PopupMenuTool4.SharedPropsInternal, "_DocumentViewerMainTop_PopupMenuTool4.SharedPropsInternal");
			_DocumentViewerMainTop_PopupMenuTool4.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			resources.ApplyResources(_DocumentViewerMainTop_PopupMenuTool5.SharedPropsInternal, "_DocumentViewerMainTop_PopupMenuTool5.SharedPropsInternal");
			_DocumentViewerMainTop_PopupMenuTool5.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			resources.ApplyResources(_DocumentViewerMainTop_PopupMenuTool6.SharedPropsInternal, "_DocumentViewerMainTop_PopupMenuTool6.SharedPropsInternal");
			_DocumentViewerMainTop_PopupMenuTool6.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																						_Tools_ButtonTool1,
																						_Tools_ButtonTool2,
																						_Tools_ButtonTool3,
																						_Tools_ButtonTool4});
			_DocumentViewerMainTop_PopupMenuTool6.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			resources.ApplyResources(_DocumentViewerMainTop_PopupMenuTool7.SharedPropsInternal, "_DocumentViewerMainTop_PopupMenuTool7.SharedPropsInternal");
			_DocumentViewerMainTop_PopupMenuTool7.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																						_Window_ButtonTool1,
																						_Window_ButtonTool2});
			_DocumentViewerMainTop_PopupMenuTool7.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			appearance28.Image = ((object)(resources.GetObject("resource26")));
			resources.ApplyResources(appearance28.FontData, "appearance28.FontData");
			resources.ApplyResources(appearance28, "appearance28");
			appearance28.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool18.SharedPropsInternal.AppearancesLarge.Appearance = appearance28;
			appearance29.Image = ((object)(resources.GetObject("resource27")));
			resources.ApplyResources(appearance29.FontData, "appearance29.FontData");
			resources.ApplyResources(appearance29, "appearance29");
			appearance29.ForceApplyResources = "FontData.SizeInPoints|FontData.BoldAsString|FontData.ItalicAsString|FontData.N" +
    "ameAsString|FontData.StrikeoutAsString|FontData.UnderlineAsString";
			_ButtonTool_ButtonTool18.SharedPropsInternal.AppearancesSmall.Appearance = appearance29;
			resources.ApplyResources(_ButtonTool_ButtonTool18.SharedPropsInternal, "_ButtonTool_ButtonTool18.SharedPropsInternal");
			_ButtonTool_ButtonTool18.ForceApplyResources = "InstanceProps.IsFirstInGroup";
			this.ultraToolbarsManager1.Tools.AddRange(new Infragistics.Win.UltraWinToolbars.ToolBase[] {
																			   _ButtonTool_ButtonTool5,
																			   _ButtonTool_ButtonTool6,
																			   _ButtonTool_ButtonTool7,
																			   _ButtonTool_ButtonTool8,
																			   _ButtonTool_ButtonTool9,
																			   _ButtonTool_ButtonTool10,
																			   _ButtonTool_ButtonTool11,
																			   _ButtonTool_ButtonTool12,
																			   _ButtonTool_ButtonTool13,
																			   _ButtonTool_ButtonTool14,
																			   _DocumentViewerMainTop_PopupMenuTool1,
																			   _ButtonTool_ButtonTool15,
																			   _DocumentViewerMainTop_PopupMenuTool2,
																			   _DocumentViewerMainTop_PopupMenuTool3,
																			   _ButtonTool_ButtonTool16,
																			   _ButtonTool_ButtonTool17,
																			   _DocumentViewerMainTop_PopupMenuTool4,
																			   _DocumentViewerMainTop_PopupMenuTool5,
																			   _DocumentViewerMainTop_PopupMenuTool6,
																			   _DocumentViewerMainTop_PopupMenuTool7,
																			   _ButtonTool_ButtonTool18});
			this.ultraToolbarsManager1.UseFlatMode = Infragistics.Win.DefaultableBoolean.True;
			this.ultraToolbarsManager1.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;
			this.ultraToolbarsManager1.ToolClick += new Infragistics.Win.UltraWinToolbars.ToolClickEventHandler(this.ultraToolbarsManager1_ToolClick);
			// 
			// rightDock
			// 
			this.rightDock.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.rightDock.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
			this.rightDock.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right;
			this.rightDock.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.rightDock, "rightDock");
			this.rightDock.Name = "rightDock";
			this.rightDock.ToolbarsManager = this.ultraToolbarsManager1;
			// 
			// TopDock
			// 
			this.TopDock.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.TopDock.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
			this.TopDock.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top;
			this.TopDock.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.TopDock, "TopDock");
			this.TopDock.Name = "TopDock";
			this.TopDock.ToolbarsManager = this.ultraToolbarsManager1;
			// 
			// BottomDock
			// 
			this.BottomDock.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.BottomDock.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(158)))), ((int)(((byte)(190)))), ((int)(((byte)(245)))));
			this.BottomDock.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom;
			this.BottomDock.ForeColor = System.Drawing.SystemColors.ControlText;
			resources.ApplyResources(this.BottomDock, "BottomDock");
			this.BottomDock.Name = "BottomDock";
			this.BottomDock.ToolbarsManager = this.ultraToolbarsManager1;
			// 
			// DocumentViewer
			// 
			this.AllowDrop = true;
			this.Controls.Add(this.DocTreeView);
			this.Controls.Add(this.LeftDock);
			this.Controls.Add(this.rightDock);
			this.Controls.Add(this.TopDock);
			this.Controls.Add(this.BottomDock);
			this.Name = "DocumentViewer";
			resources.ApplyResources(this, "$this");
			this.Load += new System.EventHandler(this.DocumentViewer_Load);
			((System.ComponentModel.ISupportInitialize)(this.DocTreeView)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraToolbarsManager1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
