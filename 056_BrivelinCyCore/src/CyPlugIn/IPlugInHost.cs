using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyPlugIn
{
	/// <summary>
	/// What the application offers a plug-in in <see cref="IPlugIn.Initialize"/>: registering its
	/// base object types and default properties, adding its tools, categories and menu entries to
	/// the main window, its settings category, its help file and the application's events.
	/// </summary>
	public interface IPlugInHost
	{
		/// <summary>
		/// Raised when the application is about to close; a plug-in may keep it open (Cancel).
		/// </summary>
		event ApplicationClosingEventHandler ApplicationClosing;

		/// <summary>
		/// Raised for the clicks and mouse events on the main window's tools.
		/// </summary>
		event MDIParentToolEventHandler MDIParentTool;

		void RegisterBaseObjectType(string category, Type baseObjectType, string baseObjectName);

		void RegisterBaseObjectType(string category, Type baseObjectType, string baseObjectName, bool visible);

		void RegisterBaseObjectType(BaseObjectCategory category, Type baseObjectType, string baseObjectName);

		void RegisterBaseObjectType(BaseObjectCategory category, Type baseObjectType, string baseObjectName, bool visible);

		void RegisterBasePropertiesObject(BaseProperties baseProps);

		/// <summary>
		/// The settings category of the plug-in (made when it does not exist yet).
		/// </summary>
		CyConfigCategory RegisterConfigCategory(object configCategoryProvider);

		void CategoryAddTools(CategoryToolsData categoryToolsData, ApplicationRibbonTabs ribbonTab = ApplicationRibbonTabs.None, string ribbonGroupKey = null);

		void CategoryAddTool(Guid categoryID, Guid parentToolID, ImageList toolImages, ToolsData toolData, ApplicationRibbonTabs ribbon = ApplicationRibbonTabs.None, string ribbonGroupKey = null);

		void ToolbarAddTools(ToolbarToolsData toolbarToolsData);

		/// <summary>
		/// Adds a plug-in's kind of project to those the new-document dialog offers.
		/// </summary>
		void AddProjectStartCategorie(ProjectStartCategorie categorie);

		void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool);

		void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, CategoryToolsData.LargeImageDic largeImages);

		void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup);

		/// <summary>
		/// Adds the image to the images of the plug-in menu entries and gives its index.
		/// </summary>
		int MenuAddImage(Image image);

		/// <summary>
		/// Adds the menu entry (a <see cref="PlugInMenuEntry"/>) to the main menus.
		/// </summary>
		void MenuAddEntry(object menuEntry);

		void PlugInMenubarAddMenu(Guid menuID, string menuText, Image menuImage, string ribbonTabKey = null, string ribbonGroupKey = null);

		void PlugInMenubarAddMenuEntries(Guid menuID, ImageList entryImages, MenuEntryList menuEntryList);

		/// <summary>
		/// The full path of the plug-in's help file (in the plug-in folder, the culture's first);
		/// null when there is none.
		/// </summary>
		string GetHelpFilePath(string helpFileName);

		/// <summary>
		/// Adds the ribbon tab (or fills the existing one) with its groups, menu entries and tools.
		/// </summary>
		void AddRibbonTabWithGroupsAndTools(RibbonTabData ribbonTabData);

		/// <summary>
		/// Adds the group to the ribbon tab; the images of its entries and tools come from the list.
		/// </summary>
		void RibbonTabAddGroup(string ribbonTabKey, RibbonGroupData newGroup, ImageList imageList);

		/// <summary>
		/// Shows the existing tool (or menu entry, by its key) in the group of the ribbon tab.
		/// </summary>
		void RibbonTabAddExistingTool(string toolKey, string ribbonTabKey, string ribbonGroupKey);

		/// <summary>
		/// Adds the tool to the group of the ribbon tab.
		/// </summary>
		void RibbonTabAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup, bool createSubMenu);

		/// <summary>
		/// Adds the tool as a popup menu to the existing tool.
		/// </summary>
		void RibbonToolAddPopupMenu(ImageList imageList, ToolsData tool, string parentToolId, bool cretaSubPopupMenus);

		/// <summary>
		/// Shows the existing tool in the quick access toolbar.
		/// </summary>
		void QuickAccessToolBarAddExistingTools(Guid key);

		/// <summary>
		/// Takes the changed text, image and state of the tool.
		/// </summary>
		void CategoryUpdateTool(ToolsData toolsData);
	}
}
