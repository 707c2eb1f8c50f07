using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Printing;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The main window as the core and the plug-in host see it (<see cref="Application.MDIParent"/>):
	/// it makes and closes the views, shows status texts and the undo/redo lists, and takes the
	/// tools, categories and menu entries of the core and the plug-ins into its toolbars and menus.
	/// </summary>
	public interface IMDIParent
	{
		#region views and state

		IView CreateView(Document document, ViewMan viewMan, BFoil activeFoil, bool fullscreen);

		IView RecreateView(Document document, ViewMan viewMan, Guid viewGuid, CyFormProps formProps, Guid activeFoilGuid, BView viewFoil);

		void CloseView(IView view);

		/// <summary>Shows a plug-in's own (non-document) view among the main window's views; a view
		/// already held is brought to the front instead of being added again.</summary>
		void AddCustomView(CyBaseChild childView);

		PrintDocument PrintDocument { get; }

		bool IsApplicationClosing { get; }

		string StatusText { get; set; }

		string StatusCoord { get; set; }

		void UpdateTitleBar();

		void UpdateUI();

		void UpdateDocumentUI();

		void SetSelectionMode(bool updateToolbarsManager);

		void UpdateModificationHowButtons(bool updateToolbarsManager);

		void AddTemporaryHowButton(ButtonDescriptor buttonDescriptor);

		void RemoveTemporaryHowButton(Guid guid);

		#endregion

		#region undo / redo

		void AddToUndoListBox(string undoText);

		void AddToRedoListBox(string redoText);

		void RemoveFromUndoListBox(int index);

		void RemoveFromRedoListBox(int index);

		void ClearUndoListBox();

		void ClearRedoListBox();

		void EnableUndoButton(bool enabled);

		void EnableRedoButton(bool enabled);

		#endregion

		#region tools and menus

		void ToolbarAddTool(ApplicationToolbars toolBar, Image toolImage, ToolsData toolDescriptor, int position, Image largeImage = null);

		/// <summary>Adds the tool to the toolbar; the first image is the tool's, the next ones those of its popup sub tools.</summary>
		void ToolbarAddTool(ApplicationToolbars toolBar, List<Image> toolImages, ToolsData toolDescriptor, int position);

		void ToolbarAddTools(ToolbarToolsData toolbarToolsData);

		void MenuebarAddTool(ApplicationMenubarEntry menubar, Image toolImage, ToolsData toolDescriptor, int position, Image largeImage = null);

		void CategoryAddTools(CategoryToolsData categoryToolData, ApplicationRibbonTabs ribbonTab = ApplicationRibbonTabs.None, string ribbonGroupKey = null);

		/// <summary>Adds one tool to the category (under the given parent tool of it, Guid.Empty: at its top).</summary>
		void CategoryAddTool(Guid categoryID, Guid parentToolID, ImageList toolImages, ToolsData toolData, ApplicationRibbonTabs ribbon = ApplicationRibbonTabs.None, string ribbonGroupKey = null);

		/// <summary>Clicks the tool with the key as the user would (the handlers of the tool run).</summary>
		void InvokeToolClickEvent(string toolKey);

		void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, CategoryToolsData.LargeImageDic largeImages = null);

		/// <summary>Adds the tool to the category, the category also as a popup menu to the group of the ribbon tab.</summary>
		void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup);

		void ModificationToolbarSelectCategory(string categoryName);

		void AddPlugInMenuEntry(PlugInMenuEntry menuEntry);

		/// <summary>Adds the image of a plug-in menu entry to the window's menu images; returns its index.</summary>
		int AddPlugInMenuImage(Image menuImage, Color transparentColor);

		void PlugInMenubarAddMenu(Guid menuID, string menuText, Image menuImage, string ribbonTabKey = null, string ribbonGroupKey = null);

		void PlugInMenubarAddMenuEntries(Guid menuID, ImageList entryImages, MenuEntryList menuEntryList);

		void PlugInMenubarRemoveMenu(Guid menuID);

		void PlugInMenubarRemoveEntry(Guid menuID, Guid menuEntryID);

		void PlugInMenubarEnableEntry(Guid menuID, Guid menuEntryID, bool enable);

		#endregion

		#region ribbon, quick access toolbar and toolbox

		/// <summary>Adds the tab (or fills the existing one) with its groups, menu entries and tools.</summary>
		void AddRibbonTabWithExistingTools(RibbonTabData ribbonTabData);

		/// <summary>Adds the group to the tab; the images of its entries and tools come from the list.</summary>
		void RibbonTabAddGroup(string ribbonTabKey, RibbonGroupData newGroup, ImageList imageList);

		/// <summary>Shows the existing tool in the group of the tab.</summary>
		void RibbonTabAddExistingTool(string toolKey, string ribbonTabKey, string ribbonGroupKey);

		/// <summary>Adds the tool to the group of the tab (with its sub tools as a popup menu on request).</summary>
		void RibbonTabAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup, bool createSubMenu);

		/// <summary>Adds the tool as a popup menu to the existing tool.</summary>
		void RibbonToolAddPopupMenu(ImageList imageList, ToolsData tool, string parentToolId, bool cretaSubPopupMenus = false);

		/// <summary>Shows the existing tool in the quick access toolbar.</summary>
		void QuickAccessToolBarAddExistingTools(Guid key);

		/// <summary>Takes the changed text, image and state of the tool.</summary>
		void CategoryUpdateTool(ToolsData toolsData);

		/// <summary>Enables or disables the tool.</summary>
		void CategoryEnableTool(Guid guid, bool enable);

		/// <summary>Enables, disables, hides or shows the tool button.</summary>
		void EditToolButtonState(string key, Torvolio.CyPlugIn.ToolButtonState buttonState);

		/// <summary>Whether the state button is checked.</summary>
		bool GetToolCheckedState(string toolKey);

		/// <summary>Checks or unchecks the state button.</summary>
		void SetToolCheckedState(string toolKey, bool checkedState);

		/// <summary>Adds the pane to the toolbox.</summary>
		void AddToolboxItem(ToolboxItemData itemData);

		/// <summary>Hides the toolbox pane of the key; false when no pane has it.</summary>
		bool HideToolboxItem(string key);

		/// <summary>Brings the toolbox pane holding the control to the front.</summary>
		void ActivateToolboxItem(Control control);

		/// <summary>
		/// Activates the document viewer's toolbox item.
		/// </summary>
		void ActivateToolboxItemDocViewer();

		/// <summary>
		/// Shows the catalog's toolbox item.
		/// </summary>
		void ShowCatalogPage();

		/// <summary>
		/// The window's tool object of a category or tool id; null if none.
		/// </summary>
		object CategoryGetToolObject(Guid guid);

		/// <summary>
		/// Activates the plug-in category whose tool object CategoryGetToolObject gave; another object does nothing.
		/// </summary>
		void MainToolbarsManager_ActivatePluginTools(object toolObj);

		#endregion
	}
}
