using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.CyCore;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

namespace Brivelin.ZenlaFen
{
    partial class MDIParent
    {
        //========================================================================================
        #region Events, Methods
        //========================================================================================
        #region IMDIParent

        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Adds a new tool-category to the modification-toolbar and a new menu to the corresponding panel ribbon.
        /// </summary>
        /// <param name="categoryName">The name of the category.</param>
        /// <param name="categoryImageIndex">The index of the category image.</param>
        /// <param name="categoryImages">The category images.</param>
        /// <param name="tool">The tool to add to the category.</param>
        /// <param name="ribbon">The application ribbon tab.</param>
        /// <param name="ribbonGroup">The application ribbon group.</param>
        public void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, Brivelin.CyCore.ApplicationRibbonTabs ribbon, string ribbonGroup)
        {
            // An invalid category silently adds nothing, not even the tool.
            if (categoryName == null || categoryImageIndex < 0 || categoryImages == null)
                return;

            StateButtonTool modificationTool = null;// modificationToolbar-tool to add to
            ToolsMap modificationMap = null;// the map belongs to the modificationTool

            #region retrieve the corresponding modificationTool:
            // A category that already exists must have a matching map; finding the tool without
            // one is treated as an inconsistent state.
            foreach (ToolBase tool_search in modificationMenu.Tools)
            {
                if (tool_search.Key == categoryName)
                {
                    modificationTool = tool_search as StateButtonTool;

                    // Retrieve Modification-Map                        
                    foreach (KeyValuePair<ToolBase, ToolsMap> map in maps)
                    {
                        if (map.Key.Key == tool_search.Key)
                        {
                            modificationMap = map.Value;
                            break;
                        } // if (map.Key.Key == tool_search.Key)
                    } // foreach (KeyValuePair<ToolBase, ToolsMap> map in maps)
                    // The maps are matched by tool key, not by reference.
                    if (modificationMap == null)
                        throw new BaseInvalidOperationException("No Map-Informations for the tool found");
                    break;
                } // if (tool_search.Key == categoryName)
            } // foreach (ToolBase tool_search in modificationMenu.Tools)
            #endregion retrieve the corresponding modificationTool

            // Retrieve visual Ribbon Components
            var ribbonTab = FindRibbonTab(ribbon);

            // add new modification (ribbon-button) if it's not existent:
            if (modificationTool == null)
            {
                // MODIFICATION:
                modificationTool = new StateButtonTool(categoryName);

                // New categories get their image, button and map only the first time; later calls
                // with the same name reuse them and ignore the image arguments.
                var appear = new Infragistics.Win.Appearance();
                appear.Image = categoryImages.Images[categoryImageIndex];
                modificationTool.SharedProps.AppearancesSmall.Appearance.Image = appear.Image;
                modificationTool.SharedProps.Caption = categoryName;
                modificationTool.SharedProps.CustomizerCaption = categoryName;
                // add new ToolBase instance to all tools
                appToolbarManager.Tools.Add(modificationTool);
                // add it to its menu!!!
                modificationMenu.Tools.AddTool(modificationTool.Key);

                modificationMap = new ToolsMap();
                // The map is registered together with the category button so later calls can find
                // it by key.
                maps.Add(new KeyValuePair<ToolBase, ToolsMap>(modificationTool, modificationMap));


                #region Add a new popup-menu per category to the ribbon for it:
                // The ribbon popup is named "Menu" + category name; the lookup further down
                // depends on this naming.
                if (ribbonTab != null)
                {
                    // MENU: new menu about every tool-category
                    var menuPopupTool = new PopupMenuTool("Menu" + categoryName);

                    #region Menu-ribbon-button properties ...
                    menuPopupTool.SharedProps.AppearancesSmall.Appearance.Image = appear.Image;
                    menuPopupTool.SharedProps.Caption = categoryName;
                    menuPopupTool.SharedProps.CustomizerCaption = categoryName;                    

                    // add new ToolBase instance to all tools
                    appToolbarManager.Tools.Add(menuPopupTool);

                    // add it to the modifications-group in the modification-menu                    
                    if (ribbonTab.Groups.Exists(ribbonGroup))
                        ribbonTab.Groups[ribbonGroup].Tools.Add(menuPopupTool);
                    #endregion ... Menu-ribbon-button properties
                } // if (ribbonTab != null)
                #endregion Add a new popup-menu per category to the ribbon for it
            } // if (modificationTool == null)

            // A null tool creates just the category, e.g. to reserve the ribbon menu before any
            // tools exist.
            if (tool == null)
                return;


            #region Create a CommandButton and add it to the collection:
            // create a new loadable torvolio-format ribbon-button:           
            
            var appearance = new Infragistics.Win.Appearance();
            // ToolImageIndex is not range-checked here, so an invalid index throws after the
            // category was already created.
            appearance.Image = categoryImages.Images[tool.ToolImageIndex];

            // MODIFICATION:
            var iToolBase = new StateButtonTool(tool.ToolID.ToString());
            iToolBase.SharedProps.AppearancesSmall.Appearance = appearance;
            iToolBase.SharedProps.Caption = tool.ToolName;
            iToolBase.SharedProps.CustomizerCaption = tool.ToolName;
            // New tools start disabled and hidden on the toolbar; they are shown later through the
            // category's map.
            iToolBase.SharedProps.Enabled = false;
            if (tool.DisplayStyle == ToolsData.ToolStyle.OnlyImage)
                iToolBase.SharedProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars;                        
                                                   
            // add new ToolBase instance to all tools:
            appToolbarManager.Tools.Add(iToolBase);
            // add tool linking to the button:
            modificationToolbar.Tools.AddTool(iToolBase.Key);

            // store it in its map:
            ToolBase mToolBase = modificationToolbar.Tools[iToolBase.Key];
            // Hiding only this instance keeps the shared tool visible in the ribbon popup.
            mToolBase.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False;
            modificationMap.Add(new KeyValuePair<ToolBase, ToolsData>(iToolBase, tool));
            #endregion Create a CommandButton and add it to the collection

            #region add to the new popup-menu of its category in the ribbon
            if (ribbonTab != null && ribbonTab.Groups.Exists(ribbonGroup))
            {
                // find the right menu-button in the ribbon-group
                PopupMenuTool popupMenu = ribbonTab.Groups[ribbonGroup].Tools["Menu" + categoryName] as PopupMenuTool;
                if (popupMenu != null)
                   popupMenu.Tools.Add(iToolBase);
            } // if (ribbonTab != null)
            #endregion add to the new popup-menu of its category in the ribbon
        } // ModificationToolbarAddTool()


        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Adds a new tool to the rhibbon.
        /// </summary>
        /// <param name="categoryName">The name of the category.</param>
        /// <param name="categoryImageIndex">The index of the category image.</param>
        /// <param name="categoryImages">The category images.</param>
        /// <param name="tool">The tool to add to the category.</param>
        /// <param name="ribbon">The ribbon.</param>
        /// <param name="ribbonGroup">The ribbon group.</param>
        public void RibbonTabAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup)
        {
            // An invalid category silently adds nothing.
            if (categoryName == null || categoryImageIndex < 0 || categoryImages == null)
                return;

            StateButtonTool ribbonCategory = null;// ribbon-tool to add to

            // If FindRibbonTab gives null nothing is added; the tab must have at least one group.
            Infragistics.Win.UltraWinToolbars.RibbonTab ribbonTab = FindRibbonTab(ribbon);
            if (ribbonTab == null)
                return;
            
            if (!appToolbarManager.Tools.Exists(categoryName))
            {
                // MODIFICATION:
                ribbonCategory = new StateButtonTool(categoryName);
                Infragistics.Win.Appearance appear = new Infragistics.Win.Appearance();
                appear.Image = categoryImages.Images[categoryImageIndex];
                ribbonCategory.SharedProps.AppearancesSmall.Appearance.Image = appear.Image;
                ribbonCategory.SharedProps.Caption = categoryName;
                ribbonCategory.SharedProps.CustomizerCaption = categoryName;
                // add new ToolBase instance to all tools
                appToolbarManager.Tools.Add(ribbonCategory);
                // add it to its group!!!
                ribbonTab.Groups[0].Tools.AddTool(ribbonCategory.Key);
            }

            #region ribbon Tool-Button
            // A null tool means only the category button is created.
            if (tool == null) // just menu (no button) to be created!!
                return;
            
            // create a new loadable torvolio-format ribbon-button:            
            Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
            appearance.Image = categoryImages.Images[tool.ToolImageIndex];

            // MODIFICATION:
            ToolBase iToolBase = new StateButtonTool(tool.ToolID.ToString());
            iToolBase.SharedProps.AppearancesSmall.Appearance = appearance;
            iToolBase.SharedProps.Caption = tool.ToolName;
            iToolBase.SharedProps.CustomizerCaption = tool.ToolName;
            iToolBase.SharedProps.Enabled = false;
            if (tool.DisplayStyle == ToolsData.ToolStyle.OnlyImage)
                iToolBase.SharedProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars;
            appToolbarManager.Tools.Add(iToolBase);
            ribbonTab.Groups[0].Tools.AddTool(iToolBase.Key);
            #endregion ribbon Tool-Button
        } // RibbonTabAddTool()


        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Selects the category in the modification-toolbar.
        /// </summary>
        /// <param name="categoryName">The category name.</param>
        public void ModificationToolbarSelectCategory(string categoryName)
        {
            // Selection is by key in the modification menu; unknown names do nothing.
            if (string.IsNullOrEmpty(categoryName))
                return;

            // Select the modification in the toolbar:
            foreach (ToolBase tools in modificationMenu.Tools)
            {
                #region
                if (tools.Key == categoryName)
                {
                    StateButtonTool modification = tools as StateButtonTool;
                    if (modification == null)
                        break;

                    // Setting Checked again is skipped so an already selected category does not
                    // raise a second change.
                    if (modification.Checked)
                        break;
                    modification.Checked = true;
                    break;
                }
                #endregion
            }
        } // ModificationToolbarSelectCategory()


        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Edits the button state for a tool
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="buttonState">State of the button.</param>
        public void EditToolButtonState(string key, ToolButtonState buttonState)
        {
            // Unknown keys are ignored, so plug-ins can target tools that may not exist.
            if (appToolbarManager.Tools.Exists(key))
            {
                switch (buttonState)
                {
                    // Enable and Disable change SharedProps, so every instance of the tool in
                    // every menu and toolbar is affected; the same holds for Show and Hide.
                    case ToolButtonState.Disable:
                        appToolbarManager.Tools[key].SharedProps.Enabled = false;
                        break;

                    case ToolButtonState.Enable:
                        appToolbarManager.Tools[key].SharedProps.Enabled = true;
                        break;

                    case ToolButtonState.Hide:
                        appToolbarManager.Tools[key].SharedProps.Visible = false;
                        break;

                    case ToolButtonState.Show:
                        appToolbarManager.Tools[key].SharedProps.Visible = true;
                        break;
                } // switch (buttonState) 
            } // if (appToolbarManager.Tools.Exists(key)) 
        } // EditToolButtonState()


        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Adds tools to toolbars
        /// </summary>
        /// <param name="toolbarToolsData">The toolbar tools data.</param>
        public void ToolbarAddTools(ToolbarToolsData toolbarToolsData)
        {
            try
            {
                foreach (ToolsData tool in toolbarToolsData.ToolbarTools)
                {
                    List<System.Drawing.Image> ima = new List<System.Drawing.Image>();

                    // The tool's own image goes first; menu tools then append the images of up to
                    // three nested levels of sub-tools in depth-first order.
                    if (toolbarToolsData.ToolbarToolsImageList != null && tool.ToolImageIndex >= 0 && tool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count)
                        ima.Add(toolbarToolsData.ToolbarToolsImageList.Images[tool.ToolImageIndex]);

                    if (tool.ToolType == ToolsData.TypeOfTool.Menu && tool.SubOrHowTools != null && toolbarToolsData.ToolbarToolsImageList != null)
                    {
                        foreach (ToolsData subTool in tool.SubOrHowTools)
                        {
                            // Each sub-tool image is added only if its own index is within the
                            // image list.
                            if (subTool.ToolImageIndex >= 0 && subTool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count)
                                ima.Add(toolbarToolsData.ToolbarToolsImageList.Images[subTool.ToolImageIndex]);

                            if (subTool.SubOrHowTools != null)
                            {
                                foreach (ToolsData subsubTool in subTool.SubOrHowTools)
                                {
                                    if (subsubTool.ToolImageIndex >= 0 && subsubTool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count)
                                        ima.Add(toolbarToolsData.ToolbarToolsImageList.Images[subsubTool.ToolImageIndex]);

                                    if (subsubTool.SubOrHowTools != null)
                                    {
                                        foreach (ToolsData subsubsubTool in subsubTool.SubOrHowTools)
                                        {
                                            if (subsubsubTool.ToolImageIndex >= 0 && subsubsubTool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count)
                                                ima.Add(toolbarToolsData.ToolbarToolsImageList.Images[subsubsubTool.ToolImageIndex]);
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // A tool that throws stops the loop, so the tools after it are not added
                    // either.
                    ToolbarAddTool(toolbarToolsData.ApplicationToolbar, ima, tool, -1);
                }
            }
            catch (Exception exc)
            {
                Logging.Log(this, exc);
            }
        } // ToolbarAddTools()


        //----------------------------------------------------------------------------------------
        /// <summary>
        /// Set toolbars visibility to hide or show it.
        /// </summary>
        /// <param name="toolbar">The toolbar name.</param>
        /// <param name="visible">if set to <c>true</c> [visible].</param>
        /// <param name="checkUserSettings">if set to <c>true</c> [check user settings].</param>
        public void ToolbarSetVisibility(ApplicationToolbars toolbar, bool visible, bool checkUserSettings)
        {
            // When the user's saved setting differs from the requested state, that choice wins and
            // the call does nothing.
            if (checkUserSettings)
            {// retrieve stored settings and skip visibility-setting if it differs from the stored one:
                CyConfigCategory applicationSettings = GlobalConfig.UserConfig.Categories["MDIParent", false];
                if (applicationSettings != null)
                {
                    string myToolbarName = "Toolbar:" + (int)toolbar;
                    if (applicationSettings.Categories != null && applicationSettings.Categories[myToolbarName] != null)
                    {
                        // A missing Visible option counts as hidden.
                        bool storedVisible = applicationSettings.Categories[myToolbarName].Options["Visible"] != null && (bool)applicationSettings.Categories[myToolbarName].Options["Visible"].Value;
                        if (visible != storedVisible)
                            return;
                    }
                }
            } // if checkUserSettings
            // The flag stays set while visibility changes so handlers reacting to the change can
            // tell it came from code; an exception here would leave it set.
            recursionCheck = true;

            // if the toolbar exists: set it's visibility:
            string strToolbar = toolbar.ToString();
            // A toolbar is looked up by the enum name, while the saved settings use its numeric
            // value, e.g. "Toolbar:3".
            if (appToolbarManager.Toolbars.Exists(strToolbar))
            {
                appToolbarManager.Toolbars[strToolbar].Visible = visible;
            }

            recursionCheck = false;
        } // ToolbarSetVisibility()
        #endregion IMDIParent
        #endregion Events, Methods
    } // class MDIParent
} // namespace Brivelin.ZenlaFen
