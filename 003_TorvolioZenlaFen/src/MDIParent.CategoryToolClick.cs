/*
 * Routes mouse clicks on toolbar and ribbon tools to plug-in handlers held in category and tool
 * data. HandleToolClick first turns the clicked tool's key into a Guid, removing a ribbon tab key
 * prefix when the ribbon is visible. It then looks that Guid up in categoriesById and in the
 * nested CategoryTools and SubOrHowTools collections. Right clicks only call a
 * ToolRightClickHandler through InvokeToolClick, or ShowRightClickError when none is set. Left
 * clicks also change toolbar contents: a category swaps the tools shown on mainToolbar2, and a
 * tool shows its children on secondaryToolbar, recorded in hiddenTools, before its click handlers
 * run. Each toolbar change sits between BeginToolbarUpdate and an EndToolbarUpdate call in a
 * finally block.
 */
namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : System.Windows.Forms.Form, Torvolio.CyCore.IMDIParent
    {
        /// <summary>
        /// Does nothing for a null tool or while isInitializing is set. Every lookup below starts
        /// from the tool's key, so the key must be a Guid string or a ribbon tab key followed by
        /// one. activeView, a Guid naming the parent item, the category and the matched tool data
        /// are what each handler receives.
        /// </summary>
        private void HandleToolClick(Infragistics.Win.UltraWinToolbars.ToolBase tool, System.Windows.Forms.MouseButtons button)
        {
            if (null == tool || isInitializing)
                return;

            Infragistics.Win.UltraWinToolbars.ToolBase clickedTool = tool;
            // ownerToolbar is null when the tool is not owned directly by an UltraToolbar. Only
            // the right-click branches use it, to tell the toolbars keyed "What" and "How" apart.
            Infragistics.Win.UltraWinToolbars.UltraToolbar ownerToolbar = clickedTool.Owner as Infragistics.Win.UltraWinToolbars.UltraToolbar;
            // Null when there is no active MDI child or it does not implement IView; it is passed
            // unchanged to every handler.
            Torvolio.CyCore.IView activeView = ActiveMdiChild as Torvolio.CyCore.IView;
            // toolId stays Guid.Empty until a key parses, and isRibbonTool records a ribbon tab
            // prefix match for the right-click path.
            System.Guid toolId = System.Guid.Empty;
            bool isRibbonTool = false;
            try
            {
                // Ribbon tool keys are a tab key followed by a Guid string. For tab key "Home",
                // Remove(0, 4) drops the prefix and leaves the Guid text. The first tab whose key
                // is a prefix wins. A failed TryParse sets toolId to Guid.Empty, so the full-key
                // parse below still runs.
                if (toolbarsManager.Ribbon.Visible)
                {
                    for (int tabIndex = 0; tabIndex < toolbarsManager.Ribbon.Tabs.Count; tabIndex++)
                    {
                        Infragistics.Win.UltraWinToolbars.RibbonTab tab = toolbarsManager.Ribbon.Tabs[tabIndex];
                        if (clickedTool.Key.StartsWith(tab.Key))
                        {
                            isRibbonTool = true;
                            System.Guid.TryParse(clickedTool.Key.Remove(0, tab.Key.Length), out toolId);
                            break;
                        }
                    }
                }
                // Covers non-ribbon tools and ribbon keys whose suffix did not parse. The Guid
                // constructor throws FormatException for a key that is not a Guid string, and that
                // click is then dropped without a message.
                if (toolId == System.Guid.Empty)
                    toolId = new System.Guid(clickedTool.Key);
            }
            catch (System.FormatException)
            {
                return;
            }
            catch (System.Exception ex)
            {
                // Any other failure, such as a null key, is shown to the user, and the click is
                // abandoned.
                System.Windows.Forms.MessageBox.Show(ex.Message);
                return;
            }
            // The search results, from outermost to innermost: the category, a top-level tool in
            // its CategoryTools, a child of that tool in SubOrHowTools, and a grandchild one level
            // further down. Which of them end up non-null decides the handler that runs and the
            // parent Guid it receives.
            Torvolio.CyCore.PlugIn.CategoryToolsData category = null;
            Torvolio.CyCore.PlugIn.ToolsData toolData = null;
            Torvolio.CyCore.PlugIn.ToolsData subToolData = null;
            Torvolio.CyCore.PlugIn.ToolsData howToolData = null;
            // Right clicks only run handlers. Nothing below in this branch changes toolbar
            // visibility.
            if (button == System.Windows.Forms.MouseButtons.Right)
            {
                // A direct hit on a category id runs the category's right-click handler, if any,
                // with no tool data.
                category = categoriesById[toolId] as Torvolio.CyCore.PlugIn.CategoryToolsData;
                if (null != category)
                {
                    if (null != category.CategoryToolRightClickHandler)
                        this.InvokeToolClick(category.CategoryToolRightClickHandler, activeView, System.Guid.Empty, category, null);
                }
                else if (toolbarsManager.Ribbon.Visible && isRibbonTool)
                {
                    // For a ribbon tool inside a menu, the lookup uses the menu instead. The last
                    // 36 characters of the owning menu's key (the length of a hyphenated Guid
                    // string) replace toolId. A failed parse sets toolId to Guid.Empty.
                    if (null != tool.OwningMenu)
                    {
                        System.Guid.TryParse(tool.OwningMenu.Key.Remove(0, tool.OwningMenu.Key.Length - 36), out toolId);
                    }
                    // Stops at the first category whose CategoryTools holds toolId. If none does,
                    // toolData stays null and category is left holding the value of the last entry
                    // enumerated.
                    foreach (object entry in categoriesById)
                    {
                        category = ((System.Collections.DictionaryEntry)entry).Value as Torvolio.CyCore.PlugIn.CategoryToolsData;
                        if (null != category && null != category.CategoryTools)
                        {
                            toolData = category.CategoryTools[toolId];
                            if (null != toolData)
                            {
                                break;
                            }
                        }
                    }
                    // popupMenu is non-null only when the clicked tool is itself a popup menu.
                    Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenu = clickedTool as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
                    // The Guid in the last 36 characters of the clicked tool's key is compared
                    // with each child's ToolID. A match runs that child's right-click handler with
                    // the category but no tool data, and ends the method.
                    if (null != toolData && null != toolData.SubOrHowTools)
                    foreach (var subTool in toolData.SubOrHowTools)
                    {
                        bool parsed = System.Guid.TryParse(tool.Key.Remove(0, tool.Key.Length - 36), out var subToolId);
                        if (subTool.ToolID == subToolId)
                        {
                            if (null != subTool.ToolRightClickHandler)
                                this.InvokeToolClick(subTool.ToolRightClickHandler, activeView, System.Guid.Empty, category, null);
                            else
                                this.ShowRightClickError(subTool, category);
                            return;
                        }
                    }
                    // When the clicked tool is a popup, each child popup's key suffix is parsed
                    // and looked up among toolData's children. The first child found gets its
                    // handler called, with itself as the tool data.
                    if (null != popupMenu && null != toolData)
                    foreach (Infragistics.Win.UltraWinToolbars.ToolBase childTool in popupMenu.Tools)
                    {
                        if (childTool is Infragistics.Win.UltraWinToolbars.PopupMenuTool childPopup)
                        {
                            string childKey = childPopup.Key.Substring(childPopup.Key.Length - 36);
                            System.Guid childId;
                            bool childParsed = System.Guid.TryParse(childKey, out childId);
                            if (childParsed)
                            {
                                subToolData = null != toolData.SubOrHowTools ? toolData.SubOrHowTools[childId] : null;
                                if (null != subToolData)
                                {
                                    if (null != subToolData.ToolRightClickHandler)
                                        this.InvokeToolClick(subToolData.ToolRightClickHandler, activeView, System.Guid.Empty, category, subToolData);
                                    else
                                        this.ShowRightClickError(subToolData, category);
                                    return;
                                }
                            }
                        }
                    }
                    // If no child matched, the top-level tool's own right-click handler runs, or
                    // the error is shown.
                    if (null != toolData)
                    {
                        if (null != toolData.ToolRightClickHandler)
                            this.InvokeToolClick(toolData.ToolRightClickHandler, activeView, System.Guid.Empty, category, toolData);
                        else
                            this.ShowRightClickError(toolData, category);
                    }
                }
                else if (null != ownerToolbar && ownerToolbar.Key == "What")
                {
                    // For the toolbar keyed "What", toolId is looked up only among top-level
                    // tools. Categories are scanned in enumeration order until a handler runs or
                    // an error is shown.
                    foreach (object entry in categoriesById)
                    {
                        category = ((System.Collections.DictionaryEntry)entry).Value as Torvolio.CyCore.PlugIn.CategoryToolsData;
                        if (null != category && null != category.CategoryTools)
                        {
                            toolData = category.CategoryTools[toolId];
                            if (null != toolData)
                            {
                                // These three tool types handle the right click themselves, with
                                // their own data passed along.
                                if (toolData.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.ToolsOnly || toolData.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.FormOnly || toolData.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Tool)
                                {
                                    if (null != toolData.ToolRightClickHandler)
                                        this.InvokeToolClick(toolData.ToolRightClickHandler, activeView, System.Guid.Empty, category, toolData);
                                    else
                                        this.ShowRightClickError(toolData, category);
                                    return;
                                }
                                else if (toolData.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Category || IsPopUpMenu(toolData.ToolType))
                                {
                                    // Category and popup-menu types hand the right click to a
                                    // child. The clicked tool must be a popup, and its checked
                                    // state button names that child. A non-popup click ends the
                                    // method without any handler.
                                    if (!(clickedTool is Infragistics.Win.UltraWinToolbars.PopupMenuTool categoryPopup))
                                        return;
                                    foreach (Infragistics.Win.UltraWinToolbars.ToolBase childTool in categoryPopup.Tools)
                                    {
                                        if (childTool is Infragistics.Win.UltraWinToolbars.StateButtonTool stateButton && stateButton.Checked)
                                        {
                                            System.Guid checkedId;
                                            try
                                            {
                                                // The checked button's key must be a Guid string. If
                                                // it is not, the failure is logged at Debug level
                                                // and the whole method returns.
                                                checkedId = new System.Guid(stateButton.Key);
                                            }
                                            catch (System.Exception ex)
                                            {
                                                Torvolio.PrilaZo.Logging.Log(this, "CategoryToolClick", ex.Message, Torvolio.PrilaZo.LoggingType.Debug);
                                                return;
                                            }
                                            // If the checked id is not one of toolData's children,
                                            // the scan moves on to the next checked button. After
                                            // the last one it moves on to the next category.
                                            subToolData = null != toolData.SubOrHowTools ? toolData.SubOrHowTools[checkedId] : null;
                                            if (null != subToolData)
                                            {
                                                if (null != subToolData.ToolRightClickHandler)
                                                    this.InvokeToolClick(subToolData.ToolRightClickHandler, activeView, System.Guid.Empty, category, subToolData);
                                                else
                                                    this.ShowRightClickError(subToolData, category);
                                                return;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else if (null != ownerToolbar && ownerToolbar.Key == "How")
                {
                    // For the toolbar keyed "How", toolId is searched one and two levels below
                    // each top-level tool. A match one level down passes categoryTool.ToolID as
                    // the parent. A match two levels down passes howTool.ToolID, and in both cases
                    // howTool is the tool data handed over.
                    foreach (object entry in categoriesById)
                    {
                        category = ((System.Collections.DictionaryEntry)entry).Value as Torvolio.CyCore.PlugIn.CategoryToolsData;
                        if (null != category && null != category.CategoryTools)
                        {
                            foreach (Torvolio.CyCore.PlugIn.ToolsData categoryTool in category.CategoryTools)
                            {
                                if (null != categoryTool && null != categoryTool.SubOrHowTools)
                                {
                                    foreach (Torvolio.CyCore.PlugIn.ToolsData howTool in categoryTool.SubOrHowTools)
                                    {
                                        if (null != howTool)
                                        {
                                            // A direct match on a child of a top-level tool ends
                                            // the search whether or not a handler is set.
                                            if (howTool.ToolID == toolId)
                                            {
                                                if (null != howTool.ToolRightClickHandler)
                                                    this.InvokeToolClick(howTool.ToolRightClickHandler, activeView, categoryTool.ToolID, category, howTool);
                                                else
                                                    this.ShowRightClickError(howTool, category);
                                                return;
                                            }
                                            else if (null != howTool.SubOrHowTools)
                                            {
                                                // Otherwise the child's own children are checked. A
                                                // nested match reports the nested tool's handler,
                                                // but passes howTool as the tool data.
                                                foreach (Torvolio.CyCore.PlugIn.ToolsData nestedTool in howTool.SubOrHowTools)
                                                {
                                                    if (null != nestedTool && nestedTool.ToolID == toolId)
                                                    {
                                                        if (null != nestedTool.ToolRightClickHandler)
                                                            this.InvokeToolClick(nestedTool.ToolRightClickHandler, activeView, howTool.ToolID, category, howTool);
                                                        else
                                                            this.ShowRightClickError(nestedTool, category);
                                                        return;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Left click on a category id: the tools shown on mainToolbar2 are swapped for
                // this category's tools.
                category = categoriesById[toolId] as Torvolio.CyCore.PlugIn.CategoryToolsData;
                if (null != category)
                {
                    // updateState keeps BeginToolbarUpdate's result so the finally block can pass
                    // it to EndToolbarUpdate, even when an exception was logged. If
                    // BeginToolbarUpdate itself throws, true is passed.
                    bool updateState = true;
                    try
                    {
                        updateState = BeginToolbarUpdate();
                        // categoryToolbarTools holds the tools shown for the previous category.
                        // They are hidden and the list is cleared, so afterwards it names only the
                        // tools shown for this category.
                        foreach (object item in categoryToolbarTools)
                        {
                            if (item is Infragistics.Win.UltraWinToolbars.ToolBase visibleTool)
                                visibleTool.InstanceProps.Visible =
                                    Infragistics.Win.DefaultableBoolean.False;
                        }
                        categoryToolbarTools.Clear();
                        foreach (Torvolio.CyCore.PlugIn.ToolsData categoryTool in category.CategoryTools)
                        {
                            // Tools.Exists guards the indexer, and category tools with no matching
                            // tool on mainToolbar2 are skipped.
                            Infragistics.Win.UltraWinToolbars.ToolBase toolbarTool = mainToolbar2.Tools.Exists(categoryTool.ToolID.ToString()) ? mainToolbar2.Tools[categoryTool.ToolID.ToString()] : null;
                            if (null != toolbarTool)
                            {
                                toolbarTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                toolbarTool.SharedProps.Enabled = true;
                                categoryToolbarTools.Add(toolbarTool);
                            }
                        }
                    }
                    catch (System.Exception ex)
                    {
                        Torvolio.PrilaZo.Logging.Log(this, ex);
                    }
                    finally
                    {
                        EndToolbarUpdate(updateState);
                    }

                    // The category's handler runs only after the toolbar update is closed, and
                    // selection mode is switched off after it.
                    if (null != category.CategoryToolClickHandler)
                        this.InvokeToolClick(category.CategoryToolClickHandler, activeView, System.Guid.Empty, category, null);
                    SetSelectionMode(false);
                }
                else
                {
                    // toolId is searched at three depths inside each category, and the first hit
                    // stops every loop through the breaks below. A top-level hit sets toolData. A
                    // child hit sets subToolData and its parent as toolData. A grandchild hit sets
                    // howToolData, its parent as subToolData and its grandparent as toolData. For
                    // example, grandchild G under child S under top-level T ends with toolData =
                    // T, subToolData = S and howToolData = G.
                    foreach (object entry in categoriesById)
                    {
                        category = ((System.Collections.DictionaryEntry)entry).Value as Torvolio.CyCore.PlugIn.CategoryToolsData;
                        if (null != category && null != category.CategoryTools)
                        {
                            toolData = category.CategoryTools[toolId];
                            if (null != toolData)
                            {
                                break;
                            }
                            // subToolData is reassigned from each lookup, so after a category with
                            // no match it is null again.
                            foreach (Torvolio.CyCore.PlugIn.ToolsData categoryTool in category.CategoryTools)
                            {
                                if (null == categoryTool.SubOrHowTools)
                                    continue;
                                subToolData = categoryTool.SubOrHowTools[toolId];
                                if (null != subToolData)
                                {
                                    toolData = categoryTool;
                                    break;
                                }
                                foreach (Torvolio.CyCore.PlugIn.ToolsData subTool in categoryTool.SubOrHowTools)
                                {
                                    if (null == subTool.SubOrHowTools)
                                        continue;
                                    howToolData = subTool.SubOrHowTools[toolId];
                                    if (null != howToolData)
                                    {
                                        toolData = categoryTool;
                                        subToolData = subTool;
                                        break;
                                    }
                                }
                                // A grandchild hit breaks the loop over top-level tools. The check
                                // at the end of the category then breaks the loop over categories.
                                if (null != toolData && null != subToolData && null != howToolData)
                                {
                                    break;
                                }

                            }
                            if (null != subToolData)
                            {
                                break;
                            }
                        }
                    }

                    // A grandchild click runs only the grandchild's click handler, with
                    // subToolData as the tool data. Nothing is shown or hidden.
                    if (null != howToolData)
                    {
                        if (null != howToolData.ToolClickHandler)
                        {
                            System.Guid parentId = System.Guid.Empty;
                            // Without the ribbon, the parent Guid is the key of the checked state
                            // button inside T's popup on mainToolbar2. With the ribbon, it is the
                            // Guid after the tab key prefix of the popup that owns the clicked
                            // tool. When no popup owns the tool, it comes from the first tool of
                            // the "ToolStackMenu" in the QuickAccessToolbar. parentId stays or
                            // becomes Guid.Empty when none of these yields a Guid.
                            if (null != toolData)
                            {
                                if (!toolbarsManager.Ribbon.Visible)
                                {
                                    if (mainToolbar2.Tools[toolData.ToolID.ToString()] is Infragistics.Win.UltraWinToolbars.PopupMenuTool parentPopup)
                                    {
                                        foreach (Infragistics.Win.UltraWinToolbars.ToolBase childTool in parentPopup.Tools)
                                        {
                                            if (childTool is Infragistics.Win.UltraWinToolbars.StateButtonTool stateButton && stateButton.Checked)
                                            {
                                                parentId = new System.Guid(stateButton.Key);
                                                break;
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    if (clickedTool.Owner is Infragistics.Win.UltraWinToolbars.PopupMenuTool ownerPopup)
                                    {
                                        foreach (Infragistics.Win.UltraWinToolbars.RibbonTab ribbonTab in toolbarsManager.Ribbon.Tabs)
                                        {
                                            if (ownerPopup.Key.StartsWith(ribbonTab.Key))
                                            {
                                                System.Guid.TryParse(ownerPopup.Key.Remove(0, ribbonTab.Key.Length), out parentId);
                                                break;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        Infragistics.Win.UltraWinToolbars.PopupMenuTool toolStackMenu = (Infragistics.Win.UltraWinToolbars.PopupMenuTool)toolbarsManager.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"];
                                        if (toolStackMenu.Tools.Count > 0)
                                        {
                                            // Only a Tag that is a List<string> of exactly two
                                            // entries is used, and its second entry is parsed as
                                            // the parent Guid.
                                            if (toolStackMenu.Tools[0].SharedProps.Tag is System.Collections.Generic.List<string> tagValues && tagValues.Count == 2)
                                                System.Guid.TryParse(tagValues[1], out parentId);
                                        }
                                    }
                                }
                            }
                            else if (null != subToolData)
                            {
                                // With no top-level tool, the child itself serves as the parent.
                                parentId = subToolData.ToolID;
                            }
                            this.InvokeToolClick(howToolData.ToolClickHandler, activeView, parentId, category, subToolData);
                        }
                    }
                    else if (null != subToolData)
                    {
                        // A child click shows the child's own children on secondaryToolbar. It
                        // then runs the handlers of those that are checked state buttons, and
                        // finally the child's handler.
                        if (null != subToolData.SubOrHowTools)
                        {
                            bool updateState = true;
                            try
                            {
                                // HideTemporaryTools is called before any tool is shown. Each tool
                                // made visible is then added to hiddenTools.
                                updateState = BeginToolbarUpdate();
                                HideTemporaryTools();
                                foreach (Torvolio.CyCore.PlugIn.ToolsData howTool in subToolData.SubOrHowTools)
                                {
                                    // Children marked IsHiddenByDefault stay hidden and are also
                                    // skipped when handlers are run below.
                                    if (null == howTool || howTool.IsHiddenByDefault)
                                        continue;
                                    Infragistics.Win.UltraWinToolbars.ToolBase toolbarTool = secondaryToolbar.Tools[howTool.ToolID.ToString()];
                                    if (null != toolbarTool)
                                    {
                                        toolbarTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                        toolbarTool.SharedProps.Enabled = true;
                                        hiddenTools.Add(toolbarTool);
                                    }
                                }
                            }
                            catch (System.Exception ex)
                            {
                                Torvolio.PrilaZo.Logging.Log(this, ex);
                            }
                            finally
                            {
                                EndToolbarUpdate(updateState);
                            }

                            // Handlers run in a second pass, after the toolbar update is closed.
                            // Only checked state buttons trigger a handler here, and tools missing
                            // from secondaryToolbar are skipped.
                            foreach (Torvolio.CyCore.PlugIn.ToolsData howTool in subToolData.SubOrHowTools)
                            {
                                if (null == howTool || howTool.IsHiddenByDefault || !secondaryToolbar.Tools.Exists(howTool.ToolID.ToString()))
                                    continue;

                                if (secondaryToolbar.Tools[howTool.ToolID.ToString()] is Infragistics.Win.UltraWinToolbars.StateButtonTool stateButton)
                                {
                                    if (stateButton.Checked)
                                    {
                                        if (null != howTool.ToolClickHandler)
                                        {
                                            System.Guid parentId = System.Guid.Empty;
                                            if (null != toolData)
                                            {
                                                // The parent Guid is taken from the checked state
                                                // button in the top-level tool's popup on
                                                // mainToolbar2. It stays Guid.Empty if that tool is
                                                // not a popup or nothing is checked.
                                                Infragistics.Win.UltraWinToolbars.PopupMenuTool parentPopup = mainToolbar2.Tools[toolData.ToolID.ToString()] as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
                                                if (null != parentPopup)
                                                {
                                                    foreach (Infragistics.Win.UltraWinToolbars.ToolBase childTool in parentPopup.Tools)
                                                    {
                                                        if (childTool is Infragistics.Win.UltraWinToolbars.StateButtonTool checkedButton && checkedButton.Checked)
                                                        {
                                                            parentId = new System.Guid(checkedButton.Key);
                                                            break;
                                                        }
                                                    }
                                                }
                                            }
                                            else if (null != subToolData)
                                            {
                                                parentId = subToolData.ToolID;
                                            }
                                            this.InvokeToolClick(howTool.ToolClickHandler, activeView, parentId, category, subToolData);
                                        }
                                    }
                                }
                            }
                        }
                        // The child's own handler runs last, with the top-level tool's id as
                        // parent, or Guid.Empty when toolData is null.
                        if (null != subToolData.ToolClickHandler)
                        {
                            System.Guid parentId = null != toolData ? toolData.ToolID : System.Guid.Empty;
                            this.InvokeToolClick(subToolData.ToolClickHandler, activeView, parentId, category, subToolData);
                        }
                    }
                    else if (null != toolData)
                    {
                        // A top-level category or popup-menu tool whose key equals its ToolID
                        // string is resolved through its checked child. Guid.ToString gives the
                        // lowercase hyphenated form, and == compares ordinally, so the key must be
                        // written exactly that way.
                        if (null == subToolData && (toolData.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Category || IsPopUpMenu(toolData.ToolType))
                            && toolData.ToolID.ToString() == clickedTool.Key && null != toolData.SubOrHowTools)
                        {
                            // selectedId comes from the first checked state button in the clicked
                            // popup. A button whose key fails to parse is logged and the scan
                            // continues. With no usable button, the lookup below uses the default
                            // Guid.
                            System.Guid selectedId = default;
                            if (clickedTool is Infragistics.Win.UltraWinToolbars.PopupMenuTool categoryPopup)
                            {
                                foreach (Infragistics.Win.UltraWinToolbars.ToolBase childTool in categoryPopup.Tools)
                                {
                                    if (childTool is Infragistics.Win.UltraWinToolbars.StateButtonTool stateButton)
                                    {
                                        if (stateButton.Checked)
                                        {
                                            try
                                            {
                                                selectedId = new System.Guid(stateButton.Key);
                                                break;
                                            }
                                            catch (System.Exception ex)
                                            {
                                                Torvolio.PrilaZo.Logging.Log(this, ex);
                                            }
                                        }
                                    }
                                }
                            }
                            // When the selected child has children, they are shown and their
                            // handlers run as in the child-click branch. Each handler call here
                            // sits in its own try block that logs failures at Debug level.
                            subToolData = toolData.SubOrHowTools[selectedId];
                            if (null != subToolData && null != subToolData.SubOrHowTools)
                            {
                                bool updateState = true;
                                try
                                {
                                    updateState = BeginToolbarUpdate();
                                    HideTemporaryTools();
                                    foreach (Torvolio.CyCore.PlugIn.ToolsData howTool in subToolData.SubOrHowTools)
                                    {
                                        if (null == howTool || howTool.IsHiddenByDefault)
                                            continue;
                                        Infragistics.Win.UltraWinToolbars.ToolBase toolbarTool = secondaryToolbar.Tools[howTool.ToolID.ToString()];
                                        if (null != toolbarTool)
                                        {
                                            toolbarTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                            toolbarTool.SharedProps.Enabled = true;
                                            hiddenTools.Add(toolbarTool);
                                        }
                                    }
                                }
                                catch (System.Exception ex)
                                {
                                    Torvolio.PrilaZo.Logging.Log(this, ex);
                                }
                                finally
                                {
                                    EndToolbarUpdate(updateState);
                                }

                                foreach (Torvolio.CyCore.PlugIn.ToolsData howTool in subToolData.SubOrHowTools)
                                {
                                    if (null == howTool || howTool.IsHiddenByDefault)
                                        continue;
                                    try
                                    {
                                        if (secondaryToolbar.Tools[howTool.ToolID.ToString()] is Infragistics.Win.UltraWinToolbars.StateButtonTool stateButton)
                                        {
                                            if (stateButton.Checked)
                                            {
                                                if (null != howTool.ToolClickHandler)
                                                {
                                                    System.Guid parentId = System.Guid.Empty;
                                                    if (null != toolData)
                                                    {
                                                        Infragistics.Win.UltraWinToolbars.PopupMenuTool parentPopup = mainToolbar2.Tools[toolData.ToolID.ToString()] as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
                                                        if (null != parentPopup)
                                                        {
                                                            foreach (Infragistics.Win.UltraWinToolbars.ToolBase childTool in parentPopup.Tools)
                                                            {
                                                                if (childTool is Infragistics.Win.UltraWinToolbars.StateButtonTool checkedButton && checkedButton.Checked)
                                                                {
                                                                    parentId = new System.Guid(checkedButton.Key);
                                                                    break;
                                                                }
                                                            }
                                                        }
                                                    }
                                                    else if (null != subToolData)
                                                    {
                                                        parentId = subToolData.ToolID;
                                                    }
                                                    this.InvokeToolClick(howTool.ToolClickHandler, activeView, parentId, category, subToolData);
                                                }
                                            }
                                        }
                                    }
                                    catch (System.Exception ex)
                                    {
                                        Torvolio.PrilaZo.Logging.Log(this, "CategoryToolClick", ex.Message, Torvolio.PrilaZo.LoggingType.Debug);
                                    }
                                }
                            }
                            // A found child's handler runs and the method returns, so toolData's
                            // own children and handler below are skipped. With no child found,
                            // control falls through to the general top-level handling.
                            if (null != subToolData)
                            {
                                if (null != subToolData.ToolClickHandler)
                                {
                                    System.Guid parentId = null != toolData ? toolData.ToolID : System.Guid.Empty;
                                    this.InvokeToolClick(subToolData.ToolClickHandler, activeView, parentId, category, subToolData);
                                }
                                return;
                            }
                        }
                        // The top-level tool's visible children are shown on secondaryToolbar and
                        // recorded in hiddenTools, again after HideTemporaryTools.
                        if (null != toolData.SubOrHowTools)
                        {
                            bool updateState = true;
                            try
                            {
                                updateState = BeginToolbarUpdate();
                                HideTemporaryTools();
                                foreach (Torvolio.CyCore.PlugIn.ToolsData subTool in toolData.SubOrHowTools)
                                {
                                    if (null == subTool || subTool.IsHiddenByDefault || !secondaryToolbar.Tools.Exists(subTool.ToolID.ToString()))
                                        continue;
                                    Infragistics.Win.UltraWinToolbars.ToolBase toolbarTool = secondaryToolbar.Tools[subTool.ToolID.ToString()];
                                    if (null != toolbarTool)
                                    {
                                        toolbarTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                                        toolbarTool.SharedProps.Enabled = true;
                                        hiddenTools.Add(toolbarTool);
                                    }
                                }
                            }
                            catch (System.Exception ex)
                            {
                                Torvolio.PrilaZo.Logging.Log(this, ex);
                            }
                            finally
                            {
                                EndToolbarUpdate(updateState);
                            }

                            // Second pass over the shown children. A state button triggers its
                            // handler only when checked, while any other tool type always triggers
                            // it. The parent Guid is rebuilt from toolData.ToolID's string and
                            // equals that id. Each call's failure is logged without stopping the
                            // loop.
                            foreach (Torvolio.CyCore.PlugIn.ToolsData subTool in toolData.SubOrHowTools)
                            {
                                if (null == subTool || subTool.IsHiddenByDefault || !secondaryToolbar.Tools.Exists(subTool.ToolID.ToString()))
                                    continue;
                                try
                                {
                                    if (secondaryToolbar.Tools[subTool.ToolID.ToString()] is Infragistics.Win.UltraWinToolbars.StateButtonTool stateButton)
                                    {
                                        if (stateButton.Checked)
                                        {
                                            if (null != subTool.ToolClickHandler)
                                            {
                                                System.Guid parentId = System.Guid.Empty;
                                                if (null != toolData)
                                                    parentId = new System.Guid(toolData.ToolID.ToString());
                                                this.InvokeToolClick(subTool.ToolClickHandler, activeView, parentId, category, subTool);
                                            }
                                        }
                                    }
                                    else
                                    {
                                        if (null != subTool.ToolClickHandler)
                                        {
                                            System.Guid parentId = System.Guid.Empty;
                                            if (null != toolData)
                                                parentId = new System.Guid(toolData.ToolID.ToString());
                                            this.InvokeToolClick(subTool.ToolClickHandler, activeView, parentId, category, subTool);
                                        }
                                    }
                                }
                                catch (System.Exception ex)
                                {
                                    Torvolio.PrilaZo.Logging.Log(this, ex);
                                }
                            }
                        }
                        // Last, the top-level tool's own handler runs, with Guid.Empty as parent
                        // and the tool itself as the tool data.
                        if (null != toolData.ToolClickHandler)
                        {
                            this.InvokeToolClick(toolData.ToolClickHandler, activeView, System.Guid.Empty, category, toolData);
                        }
                    }
                }
            }
        }

    }
}
