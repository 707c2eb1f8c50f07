/*
 * Adds plug-in menu entries, images, category toolbar buttons and ribbon tools to the main
 * window's toolbars manager, as part of the window's IMDIParent implementation. AddPlugInMenuEntry
 * maps each entry's category and sub-category to a popup menu, records its keys in one of the
 * per-menu dictionaries and only then builds the tools. Each tool is added to the manager's root
 * Tools collection before any menu, toolbar or ribbon group gets an instance of it by key. Images
 * come from the shared menuImages list, which AddPlugInMenuImage creates on demand and whose
 * indexes callers put into ImageIndex. Ribbon tools must be registered before a parent that lists
 * them as sub-tools, because missing children are skipped.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinToolbars;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyMath;
using Torvolio.CaltaRa;
using Torvolio.CyCatalog;



namespace Torvolio.ZenlaFen
{
  public partial class MDIParent : System.Windows.Forms.Form, IMDIParent
  {
    #region IMDIParent
    /// <summary>
    /// Checks the entry, picks the target popup, registers the keys and then builds and places the
    /// tool; the switch has no default, so a category not listed below is neither registered nor
    /// shown.
    /// </summary>
    public void AddPlugInMenuEntry(PlugInMenuEntry menuEntry)
    {
      // just build it..
      if (menuEntry == null)                                           
        throw new BaseArgumentNullException("menuEntry");
      if (String.IsNullOrEmpty(menuEntry.Name))                         
        throw new BaseArgumentOutOfRangeException("menuEntry.Name");
      // An entry must either act on click or open a submenu, so it needs a handler or sub-entries.
      if (menuEntry.EventHandler == null && menuEntry.SubEntries == null)   
        throw new BaseArgumentOutOfRangeException("menuEntry.EventHandler");

      // Both stay at their defaults when no sub-category matches, so the entry is registered but
      // no tool is built.
      var p_popupMenu        = default(Infragistics.Win.UltraWinToolbars.PopupMenuTool);
      var p_addFirstInGroup  = false;
      switch (menuEntry.Category)
      {
        case MenuCategories.File:
        case MenuCategories.Desk3D:
        case MenuCategories.FileImport:
          // Registration runs before any tool exists, so a duplicate key throws here and leaves
          // the toolbars untouched.
          RegisterMenuEntry(menuEntry, ref fileMenuEntries);
          if (this.mainToolbar.Tools["FileMenu"] is PopupMenuTool p)
          { 
            if (menuEntry.SubCategory == SubMenuCategories.FileNew || menuEntry.SubCategory == SubMenuCategories.FileUserPlugIns || menuEntry.SubCategory == SubMenuCategories.Planwork)
            {
              p_popupMenu         = p;
              // The count is taken after registration, so it is 1 only when this entry is the
              // first registered one with no sub-entries. Example: a first File entry without
              // sub-entries gives 1 and starts a group; one with two sub-entries gives 2 and
              // starts none.
              p_addFirstInGroup   = fileMenuEntries.Count == 1;
            }
            else if (menuEntry.SubCategory == SubMenuCategories.FileImport || menuEntry.SubCategory == SubMenuCategories.Import || menuEntry.SubCategory == SubMenuCategories.FileImport_Plans)
            {
              if (p.Tools["FileImport"] is PopupMenuTool pi)
              {
                p_popupMenu = pi;
                // The import submenu is enabled once an entry lands in it.
                pi.SharedProps.Enabled = true;
              }
            }
          }
        break;
        case MenuCategories.View:
          RegisterMenuEntry(menuEntry, ref viewMenuEntries);
          if (this.mainToolbar.Tools["ViewMenu"] is PopupMenuTool pv)
          {
            if (menuEntry.SubCategory == SubMenuCategories.View || menuEntry.SubCategory == SubMenuCategories.ViewOther || menuEntry.SubCategory == SubMenuCategories.Views || menuEntry.SubCategory == SubMenuCategories.ViewWindows)
            {
              p_popupMenu       = pv;
              p_addFirstInGroup = viewMenuEntries.Count == 1;
            }
            else if (menuEntry.SubCategory == SubMenuCategories.ViewSettings)
            {
              p_popupMenu         = pv;
              // The entry is placed at a fixed position, so it does not start a group of its own.
              p_addFirstInGroup   = false;  // is global...
              
              // Puts the entry right after the ToolTips item; if that item is missing, the
              // caller's EntryIndex is kept.
              var p_insertTool    = pv.Tools["ToolTips"];
              if (p_insertTool != null)
                menuEntry.EntryIndex = pv.Tools.IndexOf(p_insertTool) + 1;
            }
          }
        break;
        case MenuCategories.Settings:
          RegisterMenuEntry(menuEntry, ref settingsMenuEntries);
          if (this.mainToolbar.Tools["Settings"] is PopupMenuTool ps)
          {
            if (menuEntry.SubCategory == SubMenuCategories.Settings || menuEntry.SubCategory == SubMenuCategories.SettingsUserPlugIns)
            {
              p_popupMenu       = ps;
              p_addFirstInGroup = settingsMenuEntries.Count == 1;
            }
          }
        break;
        case MenuCategories.Output:
        case MenuCategories.Project_Tools:
        case MenuCategories.FileExport:
          RegisterMenuEntry(menuEntry, ref outputMenuEntries);
          if (this.mainToolbar.Tools["OutputMenu"] is PopupMenuTool pm)
          {
            if (menuEntry.SubCategory == SubMenuCategories.OutputToPrint || menuEntry.SubCategory == SubMenuCategories.ResultsColored ||
                menuEntry.SubCategory == SubMenuCategories.OutputListDataToPrint || menuEntry.SubCategory == SubMenuCategories.Project_Reports ||
                menuEntry.SubCategory == SubMenuCategories.Output)
            {
              if (pm.Tools["Reports"] is PopupMenuTool pmr)
              {
                // Output goes straight into Reports, while the list and room-book sub-categories
                // go one level deeper into its Lists and Roombook submenus.
                if (menuEntry.SubCategory == SubMenuCategories.Output)
                  p_popupMenu = pmr;
                else if (menuEntry.SubCategory == SubMenuCategories.OutputToPrint || menuEntry.SubCategory == SubMenuCategories.ResultsColored)
                  p_popupMenu = pmr.Tools["Lists"] as PopupMenuTool;
                else if (menuEntry.SubCategory == SubMenuCategories.OutputListDataToPrint || menuEntry.SubCategory == SubMenuCategories.Project_Reports)
                  p_popupMenu = pmr.Tools["Roombook"] as PopupMenuTool;

                // Reports is enabled even if the nested Lists or Roombook lookup gives null, in
                // which case nothing is added.
                pmr.SharedProps.Enabled = true;
              }
            }
            else if (menuEntry.SubCategory == SubMenuCategories.Output2D2Img)
              p_popupMenu = pm.Tools["2DFormats"] as PopupMenuTool;

            else if (menuEntry.SubCategory == SubMenuCategories.Output3D || menuEntry.SubCategory == SubMenuCategories.FileExportStandard)
              p_popupMenu = pm.Tools["3DOutput"] as PopupMenuTool;

            else if (menuEntry.SubCategory == SubMenuCategories.OutputGCode)
              p_popupMenu = pm.Tools["BatchOutput"] as PopupMenuTool;

            else if (menuEntry.SubCategory == SubMenuCategories.Mach)
              p_popupMenu = pm.Tools["CNC"] as PopupMenuTool;
          }
        break;
        case MenuCategories.Tools:
        case MenuCategories.PlugIns:
        case MenuCategories.Applications:
        case MenuCategories.AppOptionsAuditEpwPlugIns:
          RegisterMenuEntry(menuEntry, ref toolsMenuEntries);
          // Only these sub-categories get a tool, all in the PlugIns submenu of the Tools menu;
          // other Tools-category entries are only registered.
          if ((menuEntry.SubCategory == SubMenuCategories.ToolsPlugIns || menuEntry.SubCategory == SubMenuCategories.Isometrics || menuEntry.SubCategory == SubMenuCategories.ToolsUserPlugIns || menuEntry.SubCategory == SubMenuCategories.CustomPlugInApp
              || menuEntry.SubCategory == SubMenuCategories.AppPlugIns || menuEntry.SubCategory == SubMenuCategories.BuildingPlanning) && this.mainToolbar.Tools["ToolsMenu"] is PopupMenuTool pt)
            p_popupMenu = pt.Tools["PlugIns"] as PopupMenuTool;
        break;
        // the window's Help menu is its information menu: plug-in help and web links go there
        case MenuCategories.Help:
        case MenuCategories.Information:
        case MenuCategories.User_Plugins:
        case MenuCategories.PlugIn:
        case MenuCategories.HelpInformation:
        case MenuCategories.Navigate:
          RegisterMenuEntry(menuEntry, ref helpMenuEntries);
          if (this.mainToolbar.Tools["HelpMenu"] is PopupMenuTool ph)
          {
            if (menuEntry.SubCategory == SubMenuCategories.Help || menuEntry.SubCategory == SubMenuCategories.HelpPlugIn || menuEntry.SubCategory == SubMenuCategories.InfoWebLinks || menuEntry.SubCategory == SubMenuCategories.User_Pulgins || menuEntry.SubCategory == SubMenuCategories.All
                || menuEntry.SubCategory == SubMenuCategories.PlugIn || menuEntry.SubCategory == SubMenuCategories.HelpPlugin || menuEntry.SubCategory == SubMenuCategories.Help_Plugins
                || menuEntry.SubCategory == SubMenuCategories.PlugIns || menuEntry.SubCategory == (SubMenuCategories.PlugIns | SubMenuCategories.TeachingMaterial))
            {
              p_popupMenu       = ph;
              p_addFirstInGroup = helpMenuEntries.Count == 1;
            }
          }
        break;
      }
      // add to menu!
      if (p_popupMenu != null)
      {
        // create tools..
        p_popupMenu.SharedProps.Enabled = true; // the menu..
        // Sub-entries take precedence over checkable when choosing the tool type.
        ToolBase p_menuTool;
        // A checkable entry becomes a StateButtonTool only without sub-entries; with sub-entries a
        // PopupMenuTool is built instead.
        if (menuEntry.IsCheckable && menuEntry.SubEntries == null)
        {
          p_menuTool = new StateButtonTool(menuEntry.Key);
          ((StateButtonTool)p_menuTool).MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;
        }
        else if (menuEntry.SubEntries == null)
        {
          p_menuTool = new ButtonTool(menuEntry.Key);
        }
        else
        {
          p_menuTool = new PopupMenuTool(menuEntry.Key);
        }

        if (menuEntry.ImageIndex >= 0)
        {
          // A bad ImageIndex, or a menuImages list never created by AddPlugInMenuImage, throws
          // here; the error is logged and the entry shows text only.
          try
          {
            var p_appear = new Infragistics.Win.Appearance();
            p_appear.Image = menuImages.Images[menuEntry.ImageIndex];
            p_menuTool.SharedProps.AppearancesSmall.Appearance = p_appear;

            p_menuTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
          }
          catch(Exception p_addException)
          {
            Logging.Log(this, p_addException);
            p_menuTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
          }
        }
        else
        {
          p_menuTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
        }

        // Both captions use the entry name, so the customize dialog shows the same text as the
        // menu.
        p_menuTool.SharedProps.Caption = menuEntry.Name;
        p_menuTool.SharedProps.CustomizerCaption = menuEntry.Name;

        // add..
        this.toolbarsManager.Tools.Add(p_menuTool);

        if (menuEntry.SubEntries != null)
        {
          // Each sub-entry is built like the parent but always as a plain ButtonTool, registered
          // in the manager and then added to the parent popup.
          foreach (var p_subEntry in menuEntry.SubEntries)
          {
            // create tools..
            ButtonTool p_subMenuTool  = new ButtonTool(p_subEntry.Key);
            if (p_subEntry.ImageIndex >= 0)
            {
              try
              {
                var p_appear  = new Infragistics.Win.Appearance();
                p_appear.Image = menuImages.Images[p_subEntry.ImageIndex];
                p_subMenuTool.SharedProps.AppearancesSmall.Appearance = p_appear;

                p_subMenuTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
              }
              catch (Exception p_addException)
              {
                Logging.Log(this, p_addException);
                p_subMenuTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
              }
            }
            else
            {
              p_subMenuTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
            }

            p_subMenuTool.SharedProps.Caption = p_subEntry.Name;
            p_subMenuTool.SharedProps.CustomizerCaption = p_subEntry.Name;

            this.toolbarsManager.Tools.Add(p_subMenuTool);
            ((PopupMenuTool)p_menuTool).Tools.Add(p_subMenuTool); 
          }
        }

        // add to popup menu..
        try
        {
          if (menuEntry.EntryIndex >= 0)
            p_popupMenu.Tools.InsertTool(menuEntry.EntryIndex, menuEntry.Key);
          else
            p_popupMenu.Tools.AddTool(menuEntry.Key);

          // and to toolbar?
          if (menuEntry.SubCategory == SubMenuCategories.ViewSettings)
          {
            // ViewSettings entries also get an instance in the UserInterface popup.
            if (menuEntry.SubCategory == SubMenuCategories.ViewSettings)
            {
              PopupMenuTool pms = this.toolbarsManager.Tools["UserInterface"] as PopupMenuTool;
              pms.Tools.Add(p_menuTool);
            }
            
          }
        }
        catch(Exception p_addException)
        {
          Logging.Log(this, p_addException);
        }

        // Marks the instance on this menu, not the shared tool, so only this menu shows the group
        // separator.
        if (p_addFirstInGroup)
        {
          var p_firstToolInGroup = p_popupMenu.Tools[menuEntry.Key];
          p_firstToolInGroup.InstanceProps.IsFirstInGroup = true;
        }
      }
    }

    /// <summary>
    /// Creates the dictionary on first use through the ref parameter. An entry with sub-entries
    /// records only the keys of its sub-entries, not its own. A duplicate throws at the first
    /// clash, so sub-entries before it stay recorded.
    /// </summary>
    private void RegisterMenuEntry(PlugInMenuEntry menuEntry, ref StringObjectDictionary menuDictionary)
    {
      if (menuDictionary == null)
        menuDictionary = new StringObjectDictionary();

      // subentries?
      if (menuEntry.SubEntries != null)
      {
        foreach(var p_subEntry in menuEntry.SubEntries)
        {
          if (menuDictionary.ContainsKey(p_subEntry.Key))
            throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");

          menuDictionary.Add(p_subEntry.Key, p_subEntry);
        }
      }
      else
      {
        if (menuDictionary.ContainsKey(menuEntry.Key))
          throw new BaseArgumentOutOfRangeException("menuEntry.Key", "Entry-Key already present");

        menuDictionary.Add(menuEntry.Key, menuEntry);
      }
    }

    /// <summary>
    /// Looks in the file entries first and then the output entries, and gives an empty string
    /// instead of null when neither has a match.
    /// </summary>
    public string GetMenuEntryKey(string menuEntry, int index)   
    {
      string p_key = FindMenuEntryKey(this.fileMenuEntries, menuEntry, index);
      if (p_key == null)
        p_key = FindMenuEntryKey(this.outputMenuEntries, menuEntry, index);

      return p_key ?? String.Empty;
    }
    /// <summary>
    /// A match needs the same plug-in index, a plug-in whose ToString equals menuEntry, and a tool
    /// under the entry's key in the manager. Values that are not PlugInMenuEntry objects are
    /// skipped, and a null dictionary gives null.
    /// </summary>
    private string FindMenuEntryKey(StringObjectDictionary menuCollection, string menuEntry, int index)
    {
      if (menuCollection == null)
        return null;
      foreach (var p_entry in menuCollection)
      {
        if ((p_entry.Value is PlugInMenuEntry p_menuEntry) && p_menuEntry.PlugInIndex == index)
        {
          if (p_menuEntry.PlugIn.ToString() == menuEntry)
          {
            var p_menuTool = this.toolbarsManager.Tools[p_menuEntry.Key];
            if (p_menuTool != null)
              return p_menuEntry.Key;
          }
        }
      }
      return null;
    }

    /// <summary>
    /// Creates the shared 16x16, 32-bit list on first use. The returned value is the image's
    /// position in that list, which callers pass back as ImageIndex.
    /// </summary>
    public int AddPlugInMenuImage(Image menuImage, Color transparentColor)
    {
      if (menuImages == null)
      {
        menuImages                  = new System.Windows.Forms.ImageList();
        menuImages.ColorDepth       = ColorDepth.Depth32Bit;
        menuImages.ImageSize        = new Size(16, 16);
      }

      return menuImages.Images.Add(menuImage, transparentColor);
    }

    /// <summary>
    /// Ensures a category button exists in the category menu, with its own map of tool buttons, and
    /// then adds the optional tool under it. Invalid category data returns at once without changes.
    /// </summary>
    public void ModificationToolbarAddTool(
      string categoryName,
      int categoryImageIndex,
      System.Windows.Forms.ImageList categoryImages,
      ToolsData tool,
      ApplicationRibbonTabs ribbon,
      string ribbonGroup)
    {
      if (categoryName == null || categoryImageIndex < 0 || categoryImages == null)
        return;

      var p_cateTool  = default(Infragistics.Win.UltraWinToolbars.StateButtonTool);
      var p_uiMap     = default(ToolCategoryEntries);

      #region find category if exists..

      // Looks for an existing category by key and takes its tool map from toolCategoryMap; a
      // category present in the menu but missing from the map throws.
      foreach (var p_entry in this.categoryMenu.Tools)
      {
        if (p_entry.Key == categoryName)
        {
          p_cateTool = p_entry as Infragistics.Win.UltraWinToolbars.StateButtonTool;
          foreach (var p_map in toolCategoryMap)
          {
            if (p_map.Key.Key == p_entry.Key)
            {
              p_uiMap = p_map.Value;
              break;
            }
          }
          if (p_uiMap == null)
            throw new BaseInvalidOperationException("No Map-Informations for the tool found");
          break;
        }
      }

      #endregion

      var p_ribbon  = GetRibbonTab(ribbon);
      #region create category
      if (p_cateTool == null)
      {
        // A new category gets a state button in the category menu and an empty map entry, so later
        // calls with the same name find and reuse it.
        p_cateTool = new Infragistics.Win.UltraWinToolbars.StateButtonTool(categoryName);

        var p_appear = new Infragistics.Win.Appearance();
        p_appear.Image          = categoryImages.Images[categoryImageIndex];

        p_cateTool.SharedProps.AppearancesSmall.Appearance.Image = p_appear.Image;
        p_cateTool.SharedProps.Caption          = categoryName;
        p_cateTool.SharedProps.CustomizerCaption = categoryName;

        this.toolbarsManager.Tools.Add(p_cateTool);
        this.categoryMenu.Tools.AddTool(p_cateTool.Key);

        p_uiMap = new ToolCategoryEntries();
        toolCategoryMap.Add(new KeyValuePair<Infragistics.Win.UltraWinToolbars.ToolBase, ToolCategoryEntries>(p_cateTool, p_uiMap));

        if (p_ribbon != null)
        {
          // With a ribbon tab, the category also gets a popup keyed "Menu" plus the name, for
          // example "MenuWalls" for "Walls". It joins the ribbon group only if that group exists
          // on the tab.
          var p_menuTool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool("Menu" + categoryName);

          p_menuTool.SharedProps.AppearancesSmall.Appearance.Image = p_appear.Image;
          p_menuTool.SharedProps.Caption      = categoryName;
          p_menuTool.SharedProps.CustomizerCaption = categoryName;

          this.toolbarsManager.Tools.Add(p_menuTool);
          if (p_ribbon.Groups.Exists(ribbonGroup))
            p_ribbon.Groups[ribbonGroup].Tools.Add(p_menuTool);
        }
      }
     
      #endregion

      // A null tool just makes sure the category exists.
      if (tool == null) 
        return;

      var p_to      = new Infragistics.Win.Appearance();
      // Tool buttons start disabled and hidden on the document toolbar. They are linked to their
      // ToolsData through the category map.
      var p_butTool = new Infragistics.Win.UltraWinToolbars.StateButtonTool(tool.ToolID.ToString());

      // The tool's own image index is read from the category's image list.
      p_to.Image                = categoryImages.Images[tool.ToolImageIndex];
      p_butTool.SharedProps.AppearancesSmall.Appearance = p_to;
      p_butTool.SharedProps.Caption = tool.ToolName;
      p_butTool.SharedProps.CustomizerCaption = tool.ToolName;
      p_butTool.SharedProps.Enabled = false;

      if(tool.DisplayStyle == ToolsData.ToolStyle.IconAndText)
        p_butTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;

      this.toolbarsManager.Tools.Add(p_butTool);
      this.documentToolbar.Tools.AddTool(p_butTool.Key);

      // Visibility is set on the toolbar instance, not on the shared properties, so this hides
      // only the document toolbar's copy.
      var p_tool2 = this.documentToolbar.Tools[p_butTool.Key];
      p_tool2.InstanceProps.Visible = DefaultableBoolean.False;

      p_uiMap.Add(new KeyValuePair<Infragistics.Win.UltraWinToolbars.ToolBase, ToolsData>(p_butTool, tool));

      if (p_ribbon != null)
      {
        // The category popup is found only if it was put into this same ribbon group when the
        // category was first created.
        if (p_ribbon.Groups.Exists(ribbonGroup))
        {
          var p_menuTool = p_ribbon.Groups[ribbonGroup].Tools["Menu" + categoryName] as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
          if (p_menuTool != null)
            p_menuTool.Tools.Add(p_butTool);
        }
      }
    }

    /// <summary>
    /// Form of the core with large images: hands on to the form with the ribbon, without a ribbon
    /// tab. The window shows the small images only.
    /// </summary>
    public void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, System.Windows.Forms.ImageList categoryImages, ToolsData tool, CategoryToolsData.LargeImageDic largeImages = null)
    {
      ModificationToolbarAddTool(categoryName, categoryImageIndex, categoryImages, tool, ApplicationRibbonTabs.None, null);
    }

    public void RibbonTabAddTool(
      string              categoryName, 
      int                 categoryImageIndex,
      System.Windows.Forms.ImageList categoryImages,
      ToolsData           tool,
      ApplicationRibbonTabs ribbon, 
      string              ribbonGroup,
      bool                createSubMenu)
    {
      // Reuses the tool under the ToolID key if the manager has one; otherwise it creates a button
      // or a popup according to RibbonToolType.
      if (categoryName == null || categoryImageIndex < 0 || categoryImages == null)
        return;

      var p_tool      = default(Infragistics.Win.UltraWinToolbars.ToolBase);
      var p_tab       = this.GetRibbonTab(ribbon);
      if (!this.toolbarsManager.Tools.Exists(tool.ToolID.ToString()))
      {
        if (IsButton(tool.RibbonToolType))
          p_tool        = new Infragistics.Win.UltraWinToolbars.ButtonTool(tool.ToolID.ToString());
        else
          p_tool        = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(tool.ToolID.ToString());

        // A new tool takes its image from categoryImageIndex, not from tool.ToolImageIndex.
        var p_to        = new Infragistics.Win.Appearance();
        p_to.Image      = categoryImages.Images[categoryImageIndex];

        p_tool.SharedProps.AppearancesSmall.Appearance.Image = p_to.Image;
        p_tool.SharedProps.Caption      = tool.ToolName;
        p_tool.SharedProps.ToolTipText  = tool.ToolTipText;

        this.toolbarsManager.Tools.Add(p_tool);
      }
      else
      {
        p_tool  = this.toolbarsManager.Tools[tool.ToolID.ToString()];
      }

      // creation of subpopup-menus...
      if (tool.SubOrHowTools != null)
      {
        var p_popupTool = p_tool as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
        if (p_popupTool != null)
        {
          // With createSubMenu, each menu-type sub-tool becomes a nested popup, filled with those
          // of its own sub-tools already in the manager.
          if (createSubMenu)
          {
            for (int i = 0; i < tool.SubOrHowTools.Count; i++)
            {
              var p_sub   = tool.SubOrHowTools[i];
              if (!IsMenu(p_sub.RibbonToolType))
                continue;

              var p_popupMenu         = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(p_sub.ToolID.ToString());

              var p_to                = new Infragistics.Win.Appearance();
              p_to.Image              = categoryImages.Images[p_sub.ToolImageIndex];

              p_popupMenu.SharedProps.AppearancesSmall.Appearance.Image = p_to.Image;
              p_popupMenu.SharedProps.Caption = p_sub.ToolName;
              p_popupMenu.SharedProps.ToolTipText = p_sub.ToolTipText;

              // An existing popup under the same key is not replaced in the manager.
              if (!this.toolbarsManager.Tools.Exists(p_popupMenu.Key))
                this.toolbarsManager.Tools.Add(p_popupMenu);

              for (int j = 0; j < p_sub.SubOrHowTools.Count; j++)
              {
                var p_subsub  = p_sub.SubOrHowTools[j];
                if (this.toolbarsManager.Tools.Exists(p_sub.SubOrHowTools[j].ToolID.ToString()))
                {
                  p_popupMenu.Tools.Add(this.toolbarsManager.Tools[p_subsub.ToolID.ToString()]);
                }
              }

              p_popupTool.Tools.Add(p_popupMenu);
            }
          }

          // Menu-type sub-tools already handled above are skipped, and the rest are added only if
          // already registered. A child registered after this call is therefore not added.
          for (int i = 0; i < tool.SubOrHowTools.Count; i++)
          {
            if (createSubMenu && IsMenu(tool.SubOrHowTools[i].RibbonToolType))
              continue;

            if (this.toolbarsManager.Tools.Exists(tool.SubOrHowTools[i].ToolID.ToString()))
            {
              p_popupTool.Tools.Add(this.toolbarsManager.Tools[tool.SubOrHowTools[i].ToolID.ToString()]);
            }
          }
        }
      }
      // If the tab or the group is missing, the tool is registered but placed nowhere on the ribbon.
      if (p_tab != null && p_tab.Groups.Exists(ribbonGroup))
      {
        p_tab.Groups[ribbonGroup].Tools.AddTool(p_tool.Key);
      }
    }

    /// <summary>
    /// Attaches a submenu built from tool under an existing popup with key parentToolId. It does
    /// nothing if the parent is missing or not a popup, or if tool is a button type.
    /// </summary>
    public void RibbonToolAddPopupMenu(
      System.Windows.Forms.ImageList imageList, 
      ToolsData      tool, 
      string         parentToolId, 
      bool           cretaSubPopupMenus = false)
    {
      if (!this.toolbarsManager.Tools.Exists(parentToolId))
        return;

      var p_tool      = this.toolbarsManager.Tools[parentToolId];
      var p_popupTool = p_tool as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
      if (p_popupTool == null)
        return;

      if (IsButton(tool.RibbonToolType))
        return;

      var p_popupMenu = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(tool.ToolID.ToString());

      var p_to        = new Infragistics.Win.Appearance();
      p_to.Image      = imageList.Images[tool.ToolImageIndex];

      p_popupMenu.SharedProps.AppearancesSmall.Appearance.Image = p_to.Image;
      p_popupMenu.SharedProps.Caption = tool.ToolName;
      p_popupMenu.SharedProps.ToolTipText = tool.ToolTipText;

      // When the key is new, the popup is registered and filled with sub-tools already in the
      // manager. Otherwise the registered popup is attached and the one just built is not used.
      var p_poIndex   = this.toolbarsManager.Tools.IndexOf(p_popupMenu.Key);
      if (p_poIndex < 0)
      {
        this.toolbarsManager.Tools.Add(p_popupMenu);
        for (int i = 0; tool.SubOrHowTools != null && i < tool.SubOrHowTools.Count; i++)
        {
          var p_sub   = tool.SubOrHowTools[i];
          if (this.toolbarsManager.Tools.Exists(p_sub.ToolID.ToString()))
          {
            p_popupMenu.Tools.Add(this.toolbarsManager.Tools[p_sub.ToolID.ToString()]);
          }
        }
        p_popupTool.Tools.Add(p_popupMenu);
      }
      else
      {
        p_popupTool.Tools.Add(this.toolbarsManager.Tools[p_popupMenu.Key]);
      }
    }

    /// <summary>
    /// Checks the category's state button by key. An empty name, an unknown key, a non-state tool
    /// or an already checked button leaves everything as it is.
    /// </summary>
    public void ModificationToolbarSelectCategory(string categoryName)
    {
      if (String.IsNullOrEmpty(categoryName))
        return;

      foreach (var p_entry in this.categoryMenu.Tools)
      {
        if (p_entry.Key == categoryName)
        {
          var p_cate  = p_entry as Infragistics.Win.UltraWinToolbars.StateButtonTool;
          if (p_cate != null && !p_cate.Checked)
          {
            p_cate.Checked = true;
          }
          break;
        }
      }
    }
    #endregion
  }
}
