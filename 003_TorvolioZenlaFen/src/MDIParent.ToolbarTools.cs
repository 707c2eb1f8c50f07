using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Appearance = Infragistics.Win.Appearance;


namespace Torvolio.ZenlaFen
{
  public partial class MDIParent : Form, IMDIParent
  {
    #region Methods


    /// <summary>
    /// Aendert den Zustand einer Werkzeugknopfleiste (Tools). 
    /// </summary>
    /// <param name="key">
    /// Schluessel (Parameter Key von class <see cref="Torvolio.CyCore.PlugIn.CyCommand"/>), der bei der Registrierung des Werkzeugs (Tools) an die Hauptapplikation (MDIParent) 
    /// angegeben wurde.
    /// </param>
    /// <param name="buttonState">
    /// Aufzaehlung der den neuen Zustand des Werkzeugs angibt. 
    /// </param>
    /// <remarks>Mit dieser Methode kann der Zustand eines beliebigen Werkzeugs (Tools) geaendert werden.</remarks>
    public void EditToolButtonState(string key, ToolButtonState buttonState)
    {
      // Unknown keys are ignored. Enabled and Visible are SharedProps, so the change applies to
      // every place the tool appears.
      if (toolbarsManager.Tools.Exists(key))
      {
        switch (buttonState)
        {
          case ToolButtonState.ToolDisabled:
            toolbarsManager.Tools[key].SharedProps.Enabled = false; 
            break;
          case ToolButtonState.ToolEnabled :
            toolbarsManager.Tools[key].SharedProps.Enabled = true;
            break;
          case ToolButtonState.ToolHide:
            toolbarsManager.Tools[key].SharedProps.Visible = false;
            break;
          case ToolButtonState.ToolShow:
            toolbarsManager.Tools[key].SharedProps.Visible = true;
            break;
        }
      } //if
    }

    /// <summary>
    /// Fuegt nach Aufforderung des CyGuttis, Werkzeuge (bzw. Buttons) zur Haupt-Toolbar hinzu. 
    /// </summary>
    public void ToolbarAddTools(ToolbarToolsData toolbarToolsData)
    {
      // Errors are logged, not rethrown, so callers get no signal that some tools were not added.
      try
      {
        foreach (ToolsData toolsData in toolbarToolsData.ToolbarTools)
        {
          // A fresh list is built for every tool, and index 0 is the tool's own image. If that
          // index is out of range the list stays empty, ToolbarAddTool throws, and the catch below
          // ends the loop for all remaining tools.
          List<Image> lstToolImages = new List<Image>();

          if (toolbarToolsData.ToolbarToolsImageList != null && toolsData.ToolImageIndex >= 0 &&
              toolsData.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count)
            lstToolImages.Add(toolbarToolsData.ToolbarToolsImageList.Images[toolsData.ToolImageIndex]);

          // Images after index 0 are appended depth-first (each entry, then its children, then
          // theirs), the same order in which AddPopupSubTools consumes them from index 1 onward.
          // Entries below the third level get no image here and receive a null image there.
          if (IsMenu(toolsData.ToolType))
          {
            if (toolsData.SubOrHowTools != null && toolbarToolsData.ToolbarToolsImageList != null)
            {
              // add imageList images for nested subtools
              foreach (ToolsData firstLevelSubTool in toolsData.SubOrHowTools)
              {
                lstToolImages.Add(firstLevelSubTool.ToolImageIndex >= 0 &&
                    firstLevelSubTool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count
                  ? toolbarToolsData.ToolbarToolsImageList.Images[firstLevelSubTool.ToolImageIndex] : null);

                if (firstLevelSubTool.SubOrHowTools != null)
                  foreach (ToolsData secondLevelSubTool in firstLevelSubTool.SubOrHowTools)
                  {
                    lstToolImages.Add(secondLevelSubTool.ToolImageIndex >= 0 &&
                        secondLevelSubTool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count
                      ? toolbarToolsData.ToolbarToolsImageList.Images[secondLevelSubTool.ToolImageIndex] : null);

                    if (secondLevelSubTool.SubOrHowTools != null)
                      foreach (ToolsData thirdLevelSubTool in secondLevelSubTool.SubOrHowTools)
                        lstToolImages.Add(thirdLevelSubTool.ToolImageIndex >= 0 &&
                            thirdLevelSubTool.ToolImageIndex <
                            toolbarToolsData.ToolbarToolsImageList.Images.Count
                          ? toolbarToolsData.ToolbarToolsImageList.Images[thirdLevelSubTool.ToolImageIndex] : null);
                  }
              } //foreach
            } //if
          } //if

          ToolbarAddTool(toolbarToolsData.ApplicationToolbar, lstToolImages, toolsData, -1);
        } //foreach
      } //try
      catch (Exception ex)
      {
        Logging.Log(this, ex);
      } //catch
    } //ToolbarAddTools

    /// <summary>
    /// Aendert die sichtbarkeit einer ApplicationToolbars.
    /// </summary>
    /// <param name="toolbar">Toolbar.</param>
    /// <param name="visible">Sichtbarkeit der Toolbar.</param>
    /// <param name="checkUserSettings">
    /// Toolbar-Sichtbarkeit anhand UserSettings pruefen und nur bei Aenderung setzen.
    /// </param>
    public void ToolbarSetVisibility(ApplicationToolbars toolbar, bool visible, bool checkUserSettings)
    {
      // With checkUserSettings, the change is applied only when the requested state equals the
      // saved one. A missing "Visible" option counts as false. If no saved category exists for
      // this toolbar, the change is applied unconditionally.
      if (checkUserSettings)
      {
        var tbConfig = GlobalConfig.UserConfig.Categories["MDIParent", false];
        if (tbConfig != null)
        {
          // The settings key uses the numeric enum value (for example, value 3 gives "Toolbar:3").
          // The toolbar lookup below uses the enum member name instead.
          string catKey = "Toolbar:" + ((int) toolbar).ToString();
          if (tbConfig.Categories != null && tbConfig.Categories[catKey] != null)
          {
            bool visState = tbConfig.Categories[catKey].Options["Visible"] != null &&
                            (bool) tbConfig.Categories[catKey].Options["Visible"].Value;
            if (visible != visState)
              return;
          }
        } //if
      } //if

      // The flag is true only while the visibility assignment runs.
      isUpdatingToolbars = true;
      string key = toolbar.ToString();
      if (toolbarsManager.Toolbars.Exists(key))
        toolbarsManager.Toolbars[key].Visible = visible;
      isUpdatingToolbars = false;
    }

	
    /// <summary>
    /// Fuegt ein Werkzeug mit Untermenue dem Hauptprogramm hinzu. (Das Toolmenue wird vom CyGutti aus aufgerufen und an das MainProgramm 
    /// weitergeleitet)
    /// </summary>
    /// <param name="toolBar">Toolbar in die das Werkzeug eingefuegt werden soll.</param>
    /// <param name="toolImages">Bilder die den Werkzeugen der Toolbar zugeordnet werden.</param>
    /// <param name="toolDescriptor">Informationen des hinzuzufuegenden Werkzeugs.</param>
    /// <param name="position">Index der Position in der Toolbar (0 = an den Anfang; -1 = an das Ende).</param>
    /// <exception cref="CyUtil.BaseArgumentNullException">Falls ein Paramter null ist.</exception>
    /// <exception cref="CyUtil.BaseArgumentException">Falls die ToolbarToolData.ToolID leer ist.</exception>
    public void ToolbarAddTool(ApplicationToolbars toolBar,List<Image> toolImages, ToolsData toolDescriptor, int position)
    {
      // These checks run before the try block, so these exceptions reach the caller, while any
      // later error is only logged. An empty image list is reported as a null argument because
      // toolImages[0] is required below.
      if(toolImages.Count == 0)
        throw new BaseArgumentNullException("toolImages");
      if(toolDescriptor == null)
        throw new BaseArgumentNullException("toolDescriptor");
      if(toolDescriptor.ToolID == Guid.Empty)
        throw new BaseArgumentException("toolDescriptor.ToolID is empty Guid!");

      // True is the value handed to EndToolbarUpdate if BeginToolbarUpdate itself throws.
      bool hideToolTips = true;
      try
      {
        hideToolTips = BeginToolbarUpdate();

        UltraToolbar tb = null;

        // Only these six toolbars are accepted. Any other value returns silently, and the finally
        // block still calls EndToolbarUpdate.
        if (toolBar == ApplicationToolbars.StandardTools)
        {
          tb = toolbarsManager.Toolbars["Standard"];
        } //if
        else if (toolBar == ApplicationToolbars.Window)
        {
          tb = toolbarsManager.Toolbars["Window"];
        } //if
        else if (toolBar == ApplicationToolbars.View3D)
        {
          tb = toolbarsManager.Toolbars["View3D"];
        } //if
        else if (toolBar == ApplicationToolbars.Taskbar)
        {
          tb = toolbarsManager.Toolbars["Taskbar"];
        } //if
        else if (toolBar == ApplicationToolbars.SimplePlugIn)
        {
          tb = toolbarsManager.Toolbars["SimplePlugIn"];
        } //if
        else if (toolBar == ApplicationToolbars.View || toolBar == ApplicationToolbars.ViewZoom || toolBar == ApplicationToolbars.FoilToolbar)
        {
          tb = viewToolbar;
        } //if
        if (tb == null)
          return;

        ToolBase newTool = null;
        Appearance toolImage = new Appearance();
        ToolBase toolToolbarAdded;
        if (IsStateButton(toolDescriptor.ToolType))
        {
          // The GUID string becomes the tool key. ToolbarRemoveTool and ToolbarEnableTool look
          // tools up by this same string.
          newTool = new StateButtonTool(toolDescriptor.ToolID.ToString());
        } //else if
        else if (IsButton(toolDescriptor.ToolType))
        {
          newTool = new ButtonTool(toolDescriptor.ToolID.ToString());
        } //else if
        else if (IsMenu(toolDescriptor.ToolType)) //Sonderfall mit Untermenu
        {
          newTool = new PopupMenuTool(toolDescriptor.ToolID.ToString());
          // Index 0 belongs to the menu itself, so submenu images start at 1.
          int idx = 1;
          this.AddPopupSubTools(newTool, toolDescriptor.SubOrHowTools, toolImages, ref idx);
        } //else if

        // Tool types other than the three above are ignored without an error.
        if (newTool == null)
          return;

        toolImage.Image = toolImages[0];
        newTool.SharedProps.AppearancesSmall.Appearance = toolImage;
        newTool.SharedProps.Caption = toolDescriptor.ToolName;
        newTool.SharedProps.CustomizerCaption = toolDescriptor.ToolName;

        if (toolDescriptor.DisplayStyle == ToolsData.ToolStyle.ImageAndText) // Text beim Icon anzeigen
          newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
          
        // The tool must be registered in the manager's root Tools before the toolbar can place it
        // by key.
        toolbarsManager.Tools.Add(newTool);
        // The key-to-descriptor entry is removed again by ToolbarRemoveTool.
        toolDataByKey.Add(new KeyValuePair<string, ToolsData>(newTool.Key, toolDescriptor));

        // Any position outside the current range, including -1, appends to the end.
        if (position >= 0 && position < tb.Tools.Count) // Werkzeug an Position einfuegen
          toolToolbarAdded = tb.Tools.InsertTool(position, newTool.Key);
        else
          toolToolbarAdded = tb.Tools.AddTool(newTool.Key); // Werkzeug uebernehmen

        // IsFirstInGroup is set on this toolbar instance only, not on SharedProps, so other
        // placements of the tool keep their grouping.
        if (toolToolbarAdded != null && toolDescriptor.FirstInGroup)
          toolToolbarAdded.InstanceProps.IsFirstInGroup = true;
      } //try
      catch (Exception ex)
      {
        Logging.Log(this, "ToolbarAddTool", ex, LoggingType.Error);
      } // catch
      finally
      {
        EndToolbarUpdate(hideToolTips);
      } // finally
    } //ToolbarAddTool

    /// <summary>
    /// Form of the core with one image: hands on to the form with the image list. The window shows
    /// the small images only, so the large one is not used.
    /// </summary>
    public void ToolbarAddTool(ApplicationToolbars toolBar, Image toolImage, ToolsData toolDescriptor, int position, Image largeImage = null)
    {
      ToolbarAddTool(toolBar, new List<Image> { toolImage }, toolDescriptor, position);
    }

    /// <summary>
    /// Places the tool in the window menu (views) or the tools menu; a tool already made for a
    /// toolbar is placed by its key, any other one is made as a menu entry.
    /// </summary>
    public void MenuebarAddTool(ApplicationMenubarEntry menubar, Image toolImage, ToolsData toolDescriptor, int position, Image largeImage = null)
    {
      string menuKey = menubar == ApplicationMenubarEntry.views ? "WindowMenu" : "Tools";
      string toolKey = toolDescriptor.ToolID.ToString();
      if (!toolbarsManager.Tools.Exists(toolKey))
      {
        PopupToolAddSubTool(menuKey, toolDescriptor);
        toolbarsManager.Tools[toolKey].SharedProps.AppearancesSmall.Appearance.Image = toolImage;
        return;
      }
      PopupMenuTool menu = toolbarsManager.Tools[menuKey] as PopupMenuTool;
      if (menu != null && position >= 0 && position < menu.Tools.Count)
        menu.Tools.InsertTool(position, toolKey);
      else if (menu != null)
        menu.Tools.AddTool(toolKey);
    }

    /// <summary>
    /// Fuegt vorhandene Werkzeuge in eine Toolbar und einen Ribbon-Reiter ein. 
    /// </summary>
    /// <param name="toolkeys">Liste mit Schluesseln (Parameter Key von class CyCore.PlugIn.CyCommand) der Werkzeuge die hinzugefuegt werden sollen zur Toolbar.</param>
    /// <param name="toolbar">Toolbar in der die Tools eingefuegt werden sollen.</param>
    /// <param name="ribbon">Reiter im Ribbon Menu zu der die Tools eingefuegt werden sollen.</param>
    /// <param name="ribbonGroupKey">Schluessel der Ribbon Gruppe in die Tools eingefuegt werden sollen.</param>    
    /// <remarks>Aufgabe dieser Funktion ist es Werkzeuge (Tools) die zuvor ohne Angabe von <see cref="ApplicationToolbars"/> mit einem der Methoden: 
    ///  <see cref="IMDIParent.ToolbarAddTool(ApplicationToolbars, System.Collections.Generic.List{System.Drawing.Image}, ToolsData, int)"/> oder 
    ///  <see cref="IMDIParent.ToolbarAddTools(ToolbarToolsData)"/> angelegt wurden in bestehende Toolbars und Ribbons einzufuegen (Wird wegen 
    /// Kompatibilitaets Gruenden immer noch in Anwendungen benutzt).
    /// </remarks>    
    public void ToolbarAddExistingTools(List<string> toolkeys, ApplicationToolbars toolbar, ApplicationRibbonTabs ribbon, string ribbonGroupKey)
    {
      // Only Taskbar and SimplePlugIn map to a toolbar. For any other value only the ribbon tab is
      // filled.
      string toolbarKey = null;
      switch (toolbar)
      {
        case ApplicationToolbars.Taskbar:
          toolbarKey = "Taskbar";
          break;
        case ApplicationToolbars.SimplePlugIn:
          toolbarKey = "SimplePlugin";
          break;
      } //switch
      UltraToolbar targetToolbar = !string.IsNullOrEmpty(toolbarKey) ? toolbarsManager.Toolbars[toolbarKey] : null;

      // Without a group key tools go into the first group of the tab; a tab without groups gets
      // nothing. An unmapped ribbon value gives null and skips the ribbon.
      RibbonTab targetRibbonTab = GetRibbonTab(ribbon);

      foreach (string toolKey in toolkeys)
      {        
        // Keys not registered in the manager are skipped.
        if (toolbarsManager.Tools.Exists(toolKey))
        {
          if (targetToolbar != null)
            targetToolbar.Tools.Add(toolbarsManager.Tools[toolKey]);
          if(targetRibbonTab != null && !string.IsNullOrEmpty(ribbonGroupKey))
          {
            RibbonTab groupTab;
            RibbonGroup ribbonGroup;
            GetOrCreateRibbonGroup(out groupTab, out ribbonGroup, targetRibbonTab.Key, ribbonGroupKey);
            ribbonGroup.Tools.Add(toolbarsManager.Tools[toolKey]);
          }
          else if(targetRibbonTab != null && targetRibbonTab.Groups.Count > 0)
            targetRibbonTab.Groups[0].Tools.Add(toolbarsManager.Tools[toolKey]);          
        }

        // Toolbar nur anzeigen, wenn Tools vorhanden
        if (targetToolbar != null && targetToolbar.Tools.Count > 0)
          targetToolbar.ShowInToolbarList = true;
      } //foreach
    }

    /// <summary>
    /// Fuegt ein vorhandenes Werkzeug einer Ribbon-Gruppe hinzu. 
    /// </summary>
    public void RibbonTabAddExistingTool(string toolKey, string ribbonTabKey, string ribbonGroupKey)
    {
      // "None" means the tool is not placed on the ribbon at all.
      if (ribbonTabKey == "None") return;
      RibbonTab ribbonTab;
      RibbonGroup ribbonGroup;
      // The tab and group are created even when toolKey does not exist.
      GetOrCreateRibbonGroup(out ribbonTab, out ribbonGroup, ribbonTabKey, ribbonGroupKey);
      if (toolbarsManager.Tools.Exists(toolKey))
        if (ribbonTab.Groups.Exists(ribbonGroupKey))
          ribbonTab.Groups[ribbonGroupKey].Tools.Add(toolbarsManager.Tools[toolKey]);
    }

    private void AddToolToRibbonTab(string toolKey, string ribbonTabKey, string ribbonGroupKey, PopupMenuTool toolMenu)
    {
      if (ribbonTabKey == "None") return;
      RibbonTabAddExistingTool(toolKey, ribbonTabKey, ribbonGroupKey);
    }

    /// <summary>
    /// Hinzufuegen einer Ribbon-Gruppe für neu hinzukommende Tools
    /// </summary>
    /// <param name="ribbonTabKey">Schlüssel des Ribbon-Tabs</param>
    /// <param name="newGroup">Details der neuen Ribbon-Gruppe</param>
    /// <param name="imageList">Image List</param>
    public void RibbonTabAddGroup(string ribbonTabKey, RibbonGroupData newGroup, ImageList imageList)
    {
      // Unlike GetOrCreateRibbonGroup, this never creates a tab. An existing group keeps its
      // caption.
      if(!toolbarsManager.Ribbon.Tabs.Exists(ribbonTabKey))
        return;
      RibbonTab ribbonTab = toolbarsManager.Ribbon.Tabs[ribbonTabKey];
      RibbonGroup ribbonGroup = null;
      if(!ribbonTab.Groups.Exists(newGroup.GroupId))
      {        
        ribbonGroup = new RibbonGroup(newGroup.GroupId);
        ribbonGroup.Caption = newGroup.GroupText;
        ribbonTab.Groups.Add(ribbonGroup);                
      }
    }

    /// <summary>
    /// liefert zu einem Schlüssel das Ribbon-Tab
    /// </summary>
    /// <param name="k">Ribbon-Tab Key</param>
    private RibbonTab GetRibbonTab(ApplicationRibbonTabs k)
    {
      // Values not listed here leave strK null, and the method returns null.
      string strK = null;
      switch (k)
      {
        case ApplicationRibbonTabs.Building:
          strK = "RibbonBuilding";
          break;
        case ApplicationRibbonTabs.Construction:
          strK = "RibbonConstruction";
          break;
        case ApplicationRibbonTabs.Edit:
          strK = "RibbonEdit";
          break;
        case ApplicationRibbonTabs.Help:
          strK = "RibbonHelp";
          break;
        case ApplicationRibbonTabs.Layout:
          strK = "RibbonLayout";
          break;
        case ApplicationRibbonTabs.Terrain:
          strK = "RibbonTerrain";
          break;
        case ApplicationRibbonTabs.View:
          strK = "RibbonView";
          break;
        case ApplicationRibbonTabs.View3D:
          strK = "Ribbon3D";
          break;
        case ApplicationRibbonTabs.Wizards:
          strK = "RibbonWizards";
          break;
      } //switch
      return string.IsNullOrEmpty(strK) ? null : toolbarsManager.Ribbon.Tabs[strK];
    } //GetRibbonTab

    /// <summary>
    /// Erzeugt die Untermenueeintraege eines Menue-Werkzeugs 
    /// </summary>
    /// <param name="toolMenu">Oberstes Menue-Werkzeug.</param>
    /// <param name="toolsData">Daten der Untertools.</param>
    /// <param name="toolImages">Bilder zugeordnet zu den Werkzeugen der Toolbar.</param>
    /// <param name="imgIndex">Positionsindex des ersten Untermenu-Elementes. </param>
    private void AddPopupSubTools(ToolBase toolMenu, ToolsDataList toolsData, List<Image> toolImages, ref int imgIndex)
    {
      // pm is only dereferenced inside the loop. A non-popup toolMenu is therefore harmless as
      // long as toolsData is null or empty.
      PopupMenuTool pm = toolMenu as PopupMenuTool;
      if (toolsData != null)
      {
        // Bei einem Tool mit Untermenu SubOrHowTools Liste wird jeder Untereintrag hinzugefügt.
        for (int i = 0; i < toolsData.Count; i++)
        {
          ToolsData td = toolsData[i];
          ToolBase tb;
          // Wenn es sich nicht um das "endgültige" Untermenu handelt, dann handelt es sich um ein PopUpMenu
          if (td.SubOrHowTools != null && td.SubOrHowTools.Count > 0)
            tb = new PopupMenuTool(td.ToolID.ToString());
          else if (td.ToolType == ToolsData.TypeOfTool.PopupControlContainerTool)
          {
            tb = new PopupControlContainerTool(td.ToolID.ToString());
            tb.Control = td.ContainerControl;
          }
          else
            // ansonsten einen einfachen Button.
            tb = new ButtonTool(td.ToolID.ToString());
          tb.SharedProps.Caption = td.ToolName;
          Appearance toolImage = new Appearance();
          // imgIndex is shared by ref across the recursion, so images are consumed in the same
          // depth-first order in which the entries are created. Once the list runs out, the
          // remaining entries get a null image instead of an index error.
          toolImage.Image = imgIndex < toolImages.Count ? toolImages[imgIndex++] : null;
          tb.SharedProps.AppearancesSmall.Appearance = toolImage;
          // Submenu entries always show image and text, regardless of DisplayStyle in the
          // descriptor.
          tb.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
          toolDataByKey.Add(new KeyValuePair<string, ToolsData>(tb.Key, td));
          toolbarsManager.Tools.Add(tb);
          // Each entry goes into the root Tools before it is added to the parent menu, as at line
          // 226.
          pm.Tools.Add(tb);
          // Rekursiver Aufruf je nach Default Parameter.
          AddPopupSubTools(tb, td.SubOrHowTools, toolImages, ref imgIndex);
        } // foreach Untermenu-Tool
      } // if
    }


    /// <summary>
    /// Loesche Submenue aus einem Popup-Menue-Tool.
    /// </summary>
    /// <param name="toolID">GUID des Menueeintrages in den die<paramref name="subToolId"/> gehoert.</param>
    /// <param name="subToolId">GUID des Submenueeintrages .</param>
    public void PopupToolRemoveSubTool(string toolID, string subToolId)
    {     
      if (toolbarsManager.Tools.Exists(toolID))
      {
        PopupMenuTool parentMenu = toolbarsManager.Tools[toolID] as PopupMenuTool;
        if (parentMenu != null)
        {        
          if (toolbarsManager.Tools.Exists(subToolId))
          {
            // Removal goes through the manager's root Tools collection. The parent menu lookup
            // only decides whether removal happens.
            toolbarsManager.Tools.Remove(toolbarsManager.Tools[subToolId]);
          } //if
        } //if
      } //if
    }

    /// <summary>
    /// Loescht ein Tool aus einer Toolbar. 
    /// </summary>
    /// <param name="toolBar">Toolbar die das Tool enthält.</param>
    /// <param name="toolGuid">Schluessel des zu loeschenden Tools.</param>
    /// <exception cref="CyUtil.BaseArgumentException">Falls die Guid-Toolbar-Tool-Id leer ist.</exception>
    public void ToolbarRemoveTool(ApplicationToolbars toolBar, Guid toolGuid)
    {
      // The empty-GUID check is outside the try, so it reaches the caller.
      if (toolGuid == Guid.Empty)
        throw new BaseArgumentException("toolGuid is empty Guid!");

      bool hideToolTips = true;
      try
      {
        hideToolTips = BeginToolbarUpdate();
        string toolId = toolGuid.ToString();
        UltraToolbar tb = null;
        // Only these five toolbars are handled here. For any other toolbar nothing is removed.
        if (toolBar == ApplicationToolbars.StandardTools)
        {
          tb = toolbarsManager.Toolbars["Standard"];
        } //if
        else if (toolBar == ApplicationToolbars.Window)
        {
          tb = toolbarsManager.Toolbars["Window"];
        } //if
        else if (toolBar == ApplicationToolbars.View3D)
        {
          tb = toolbarsManager.Toolbars["View3D"];
        } //if
        else if (toolBar == ApplicationToolbars.Taskbar)
        {
          tb = toolbarsManager.Toolbars["Taskbar"];
        } //if
        else if (toolBar == ApplicationToolbars.SimplePlugIn)
        {
          tb = toolbarsManager.Toolbars["SimplePlugIn"];
        } //if
        if (tb == null || string.IsNullOrEmpty(toolId))
          return;
        // The tool is looked up within this toolbar, so a tool not placed on it is left untouched.
        ToolBase toolBase = tb.Tools[toolId];

        if (toolBase != null)
        {
          // The instance is removed from the toolbar first, then the tool from the manager.
          tb.Tools.Remove(toolBase);
          toolbarsManager.Tools.Remove(toolBase);

          // evtl. Tool aus der internen Liste entfernen
          for (int i = 0; i < toolDataByKey.Count; i++)
            if (toolDataByKey[i].Key != null && toolDataByKey[i].Key == toolBase.Key)
            {
              ToolsData toolsData = toolDataByKey[i].Value;
              // An entry is removed only when its descriptor's ToolID matches the key, and only
              // the first such match is removed.
              if (toolsData == null || toolsData.ToolID.ToString() != toolBase.Key)
                // kann eigentlich gar nicht sein, weil alle vom MainProgramm eingefuegten Tools die Guid-ToolKey haben muessten
                continue;
              toolDataByKey.Remove(toolDataByKey[i]); // Werkzeug gefunden, aus der Liste entfernen              
              break;
            } // if
        } // if
      } //try
      catch (Exception ex)
      {
        Logging.Log(this, ex);
      } //catch
      finally
      {
        EndToolbarUpdate(hideToolTips);
      } //finally
    }

    /// <summary>
    /// Aendert den Aktivitaetszustand eines Toolbar-Tools. 
    /// </summary>
    /// <param name="toolBar">Toolbar die das Tool enthält.</param>
    /// <param name="toolGuid">Schluessel des Tools.</param>
    /// <param name="enable">Aktivitaet des Toolbar-Tools (True = Aktiv, False = Inaktiv).</param>
    /// <exception cref="CyUtil.BaseArgumentException">Falls die Guid-Toolbar-Tool-Id leer ist.</exception>
    public void ToolbarEnableTool(ApplicationToolbars toolBar, Guid toolGuid, bool enable)
    {
      if (toolGuid == Guid.Empty)
        throw new BaseArgumentException("toolGuid is empty Guid!");

      bool hideToolTips = true;
      try
      {
        hideToolTips = BeginToolbarUpdate();

        string toolId = toolGuid.ToString();
        UltraToolbar ultraToolbar = null;
        if (toolBar == ApplicationToolbars.StandardTools)
        {
          ultraToolbar = toolbarsManager.Toolbars["Standard"];
        } //if
        else if (toolBar == ApplicationToolbars.Window)
        {
          ultraToolbar = toolbarsManager.Toolbars["Window"];
        } //if
        else if (toolBar == ApplicationToolbars.View3D)
        {
          ultraToolbar = toolbarsManager.Toolbars["View3D"];
        } //if
        else if (toolBar == ApplicationToolbars.Taskbar)
        {
          ultraToolbar = toolbarsManager.Toolbars["Taskbar"];
        } //if
        else if (toolBar == ApplicationToolbars.SimplePlugIn)
        {
          ultraToolbar = toolbarsManager.Toolbars["SimplePlugIn"];
        } //if

        if (ultraToolbar == null || string.IsNullOrEmpty(toolId))
          return;
        ToolBase toolBase = ultraToolbar.Tools[toolId];

        if (toolBase != null)
        {
          // Enabled is a SharedProps value, so every placement of the tool changes, not only the
          // one on this toolbar.
          toolBase.SharedProps.Enabled = enable;
        } //if
      } //try
      catch (Exception ex)
      {
        Logging.Log(this, "ToolbarEnableTool", ex, LoggingType.Error);
      } //catch
      finally
      {
        EndToolbarUpdate(hideToolTips);
      } //finally
    }

    /// <summary>
    /// Aktualisiert die Toolbar fuer den Schnellstart. 
    /// </summary>
    /// <param name="key">Guid des neuen Tools.</param>
    public void QuickAccessToolBarAddExistingTools(Guid key)
    {
      // The tool is inserted before the last existing entry. For example, with 4 entries it goes
      // to index 3, and the former last entry moves to index 4.
      int count = toolbarsManager.Ribbon.QuickAccessToolbar.Tools.Count;
      ToolBase toolBase = toolbarsManager.Tools[key.ToString()];
      if (toolBase != null)
        toolbarsManager.Ribbon.QuickAccessToolbar.Tools.Insert(count - 1, toolBase);
    }


    /// <summary>
    /// Ruft ein Tool (das vom CyGutti hinzugefuegt wurde) über das Hauptprogramm auf. 
    /// </summary>
    /// <param name="toolKey">Schluessel des aufzurufenden Werkzeugs.</param>
    public void InvokeToolClickEvent(string toolKey)
    {
      ToolBase toolToInvoke = null;

      //Durchwandert alle Menueleisten
      foreach (UltraToolbar utbManToolbar in toolbarsManager.Toolbars)
      {
        // The first match in toolbar order wins. Within a toolbar, a direct tool is preferred over
        // one nested in a popup.
        if (toolToInvoke != null)
          break;
        if (utbManToolbar.Tools.Exists(toolKey))
        {
          toolToInvoke = utbManToolbar.Tools[toolKey];
        } //if
        else
        {
          //suche in Untermenus
          foreach (ToolBase item01 in utbManToolbar.Tools)
          {
            PopupMenuTool t = item01 as PopupMenuTool;
            if (t != null)
              toolToInvoke = FindNestedTool(item01 as PopupMenuTool, toolKey);
            if (toolToInvoke != null)
              break;
          } //foreach ToolBase
        } //else
      } //foreach UltraToolbar

      // The same handler as a real click runs. An unknown key does nothing.
      if (toolToInvoke != null)
        OnToolClick(toolbarsManager, new ToolClickEventArgs(toolToInvoke, null));
    }
    /// <summary>
    /// Suche rekursiv nach einem Tool und liefert dieses zurück.
    /// </summary>
    /// <param name="pt">Popup ToolBase welche durchsucht wird.</param>
    /// <param name="toolKey">Key nach dem gesucht wird.</param> 
    /// <returns>Tool mit dem angegebenen Schluessel wenn found, sonst null.</returns>
    private ToolBase FindNestedTool(PopupMenuTool pt, string toolKey)
    {
      // The search is depth-first and returns the first match at any level.
      if (pt == null)
        return null;
      else if (pt.Tools.Exists(toolKey))
        return pt.Tools[toolKey];
      else
      {
        foreach (ToolBase item in pt.Tools)
        {
          PopupMenuTool t = item as PopupMenuTool;
          if (t != null)
          {
            if(t.Tools.Exists(toolKey))
              return t.Tools[toolKey];
            ToolBase toolBase = FindNestedTool(t, toolKey);
            if (toolBase != null)
              return toolBase;
          } //if
        } //foreach
      } //else
      return null;
    }

    /// <summary>
    /// Fuegt ein Werkzeug mit Untermenue dem Hauptprogramm hinzu.
    /// </summary>
    /// <param name="toolID">Guid des PopMenuTool dem ein Werkzeug hinzuzufuegen ist.</param>
    /// <param name="subTool">Informationen des hinzuzufuegenden Untermenue-Tools.</param>
    public void PopupToolAddSubTool(string toolID, ToolsData subTool)
    {
      // Sub-tools added here are always plain buttons without an image. Unlike AddPopupSubTools,
      // they get no toolDataByKey entry.
      ToolBase newTool = new ButtonTool(subTool.ToolID.ToString());
      newTool.SharedProps.Caption = subTool.ToolName;

      Appearance toolImage = new Appearance();
      toolImage.Image = null;      
      newTool.SharedProps.AppearancesSmall.Appearance = toolImage;
      newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;

      // The tool is registered even if toolID is not a popup menu. In that case it is simply not
      // shown in any menu.
      toolbarsManager.Tools.Add(newTool);

      PopupMenuTool parentMenu = toolbarsManager.Tools[toolID] as PopupMenuTool;
      if (parentMenu != null)
      {        
        parentMenu.Tools.AddTool(newTool.Key);
      }
    }

    /// <summary>
    /// Fuegt neues PopUpmenü ins Hauptmenü ein.
    /// </summary>
    /// <param name="menuID">Menueeintrag-GUID.</param>
    /// <param name="menuText">Menueeintrag-Text.</param>
    /// <param name="menuImage">Menueeintrag-Image.</param>
    /// <param name="ribbonTabKey">Ribbon-Tab Menueeintrag-GUID.</param>
    /// <param name="ribbonGroupKey">Ribbon-Group Menueeintrag-GUID.</param>
    /// <exception cref="CyUtil.BaseArgumentException">Falls die GUID leer ist bzw. kein menuText angegeben wurde.</exception>
    public void PlugInMenubarAddMenu(Guid menuID, string menuText, Image menuImage, string ribbonTabKey = null, string ribbonGroupKey = null)
    {
      if(menuID == Guid.Empty)
        throw new BaseArgumentException("Invalid Guid (Guid is empty).","menuID");
      if(string.IsNullOrEmpty(menuText))
        throw new BaseArgumentException("Menu-Text is missing","menuText");

      // A menuID already bound returns silently. The first registration's text and image stay.
      foreach (MenuBinding knowMenu in menuBindings)
      {
        if(knowMenu.menuID == menuID)
          return;
      }

      ToolBase menuTool = new PopupMenuTool(menuID.ToString());
      ((PopupMenuTool) menuTool).DropDownArrowStyle = DropDownArrowStyle.Segmented;
      // The Appearance object is attached before its image is set. The later ap.Image assignment
      // still shows because the same object is referenced.
      Appearance ap = new Appearance();
      menuTool.SharedProps.AppearancesSmall.Appearance = ap;
      menuTool.SharedProps.Caption = menuText;
      menuTool.SharedProps.CustomizerCaption = menuText;
      if (menuImage != null)
      {
        ap.Image = menuImage;
        menuTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
      } //if
      else
      {
        menuTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;        
      } //else
      toolbarsManager.Tools.Add(menuTool);
      mainMenubar.Tools.AddTool(menuTool.Key);
      MenuBinding importedMenu = new MenuBinding(menuID, menuText, menuTool);
      menuBindings.Add(importedMenu);

      // Ribbon placement needs both keys. Otherwise the menu appears only in the main menubar.
      if (!string.IsNullOrEmpty(ribbonTabKey) && !string.IsNullOrEmpty(ribbonGroupKey))
      {
        RibbonTab ribbonTab;
        RibbonGroup ribbonGroup;
        GetOrCreateRibbonGroup(out ribbonTab, out ribbonGroup, ribbonTabKey, ribbonGroupKey);
        ribbonGroup.Tools.Add(menuTool);
      }
    }

       
    /// <summary>
    /// Liefert zu dem angegebenen Tab und Gruppe Schluessel zurueck und legt sie bei Bedarf an.
    /// </summary>
    /// <param name="ribbonTab">Ribbonreiter.</param>
    /// <param name="ribbonGroup">Ribbongruppe.</param>
    /// <param name="ribbonTabKey">Schluessel des Reiters.</param>
    /// <param name="ribbonGroupKey">Schluessel der Gruppe.</param>    
    private void GetOrCreateRibbonGroup(out RibbonTab ribbonTab, out RibbonGroup ribbonGroup, string ribbonTabKey, string ribbonGroupKey)
    {
      // A missing tab or group is created with its key as identifier. Both out values are read
      // back by key, so they are assigned on every path.
      if (!toolbarsManager.Ribbon.Tabs.Exists(ribbonTabKey))
      {
        ribbonTab = new RibbonTab(ribbonTabKey);
        toolbarsManager.Ribbon.Tabs.Add(ribbonTab);
      } //if
      ribbonTab = toolbarsManager.Ribbon.Tabs[ribbonTabKey];
      if (!ribbonTab.Groups.Exists(ribbonGroupKey))
      {
        ribbonGroup = new RibbonGroup(ribbonGroupKey);
        ribbonTab.Groups.Add(ribbonGroup);
      }
      ribbonGroup = ribbonTab.Groups[ribbonGroupKey];
    }
#endregion


  }
}
