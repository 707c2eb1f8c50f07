using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
namespace Torvolio.ZenlaFen
{
    /// <summary>
    /// Implements IMDIParent
    /// </summary>
public partial class MDIParent : Form, IMDIParent
{
/// <summary>
/// Entry point for a click on a managed tool. The key of oTool must be either a bare GUID string or
/// a ribbon tab key followed by one. enMouseButtons chooses between the right-click path, which
/// always returns once its lookup is done, and the left-click path further down.
/// </summary>
private void OnToolBase_Click(ToolBase oTool, MouseButtons enMouseButtons)
        {
            // Clicks are ignored for a null tool and while m_blnIsToolValueChanged is set.
            if (oTool == null || m_blnIsToolValueChanged)
                return;

            ToolBase oMenu = oTool;
            // tb is null when the tool's owner is not an UltraToolbar; only the right-click path
            // reads it, to tell the "What" and "How" toolbars apart.
            UltraToolbar tb = oMenu.Owner as UltraToolbar;

            // oView is null when no MDI child is active or the active child is not an IView; it is
            // passed unchanged to every CallEventHandler call.
            IView oView = ActiveMdiChild as IView;
            Guid oCategoryID = Guid.Empty;
            // Set only when the clicked key began with a ribbon tab key; the right-click path uses
            // it to treat the tool as a ribbon menu item.
            bool fromRibbonToolsCollection = false;

            try
            {
                if (ultraToolbarsManager1.Ribbon.Visible)
                {
                    for (int count = 0; count < ultraToolbarsManager1.Ribbon.Tabs.Count; count++)
                    {
                        RibbonTab oTab = ultraToolbarsManager1.Ribbon.Tabs[count];
                        // Ribbon tool keys are a tab key with the tool GUID appended. For example,
                        // tab key "Main" and tool key "Main" followed by a 36-character GUID leave
                        // just the GUID after Remove. The first tab whose key is a prefix wins, so
                        // tab keys that prefix one another resolve to the earlier tab.
                        if (oTool.Key.StartsWith(oTab.Key))
                        {
                            fromRibbonToolsCollection = true;
                            // A failed TryParse leaves oCategoryID as Guid.Empty, which sends
                            // control on to the plain-GUID parse below instead of stopping here.
                            Guid.TryParse(oTool.Key.Remove(0, oTab.Key.Length), out oCategoryID);
                            break;
                        }
                    }
                }
                // A key outside the ribbon must be the GUID string itself; a key in neither form
                // makes the Guid constructor throw FormatException.
                if (oCategoryID == Guid.Empty)
                    oCategoryID = new Guid(oTool.Key);
            }
            catch (FormatException)
            {
                // A key that cannot be read as a GUID ends the click silently, with no message.
                return;
            }
            catch (Exception ex)
            {
                // Any other failure while reading the key is shown to the user in a message box
                // and also ends the click.
                MessageBox.Show(ex.Message);
                return;
            }

            // The lookups below fill these at up to three depths: oFirstLevelTool from a
            // category's CategoryTools, oTwoHowTool from a first-level tool's SubOrHowTools, and
            // oTwoWhatTool one level further down.
            CategoryToolsData oCategory = null;
            ToolsData oFirstLevelTool = null;
            ToolsData oTwoHowTool = null;
            ToolsData oTwoWhatTool = null;

            // Right-click path: every branch ends at the return at its end, so right clicks never
            // reach the left-click handling.
            if (enMouseButtons== MouseButtons.Right)
            {
                // A GUID that names a category directly takes precedence over the ribbon, What and
                // How lookups; that category's own right-click handler runs with no tool argument.
                oCategory = m_hasCTDCollection[oCategoryID] as CategoryToolsData;
                if (oCategory != null)
                {
                    if (oCategory.CategoryToolRightClickHandler != null)
                        CallEventHandler(oCategory.CategoryToolRightClickHandler, oView, Guid.Empty, oCategory, null);
                }
                else if (ultraToolbarsManager1.Ribbon.Visible && fromRibbonToolsCollection)
                {
                    // For a ribbon tool, the first-level tool is identified by its owning menu's
                    // key, whose last 36 characters must be a GUID. With no owning menu, the ID
                    // already parsed from the clicked key is used as it is.
                    if (oTool.OwningMenu != null)
                    {
                        // The parse result overwrites oCategoryID, and a failed parse sets it to
                        // Guid.Empty, so the search below then looks for Guid.Empty.
                        Guid.TryParse(oTool.OwningMenu.Key.Remove(0, oTool.OwningMenu.Key.Length - 36), out oCategoryID);
                    }
                    // Categories are scanned in the collection's enumeration order and the first
                    // whose CategoryTools holds the ID wins; oCategory stays on that category for
                    // the handler call.
                    foreach (DictionaryEntry de in m_hasCTDCollection)
                    {
                        oCategory = de.Value as CategoryToolsData;
                        if (oCategory != null && oCategory.CategoryTools != null)
                        {
                            oFirstLevelTool = oCategory.CategoryTools[oCategoryID];
                            if (oFirstLevelTool != null)
                            {
                                break;
                            }
                        }
                    }
                    // No category holds the ID, so the click is ignored.
                    if (oFirstLevelTool == null)
                        return;
                    PopupMenuTool popMenu = oTool as PopupMenuTool;
                    // First check whether the clicked tool is itself one of the first-level tool's
                    // second-level tools, by comparing the GUID in the last 36 characters of its
                    // key.
                    if (oFirstLevelTool.SubOrHowTools != null)
                    {
                        foreach (ToolsData oHowTool in oFirstLevelTool.SubOrHowTools)
                        {
                            Guid howToolID;
                            // The key is parsed again on each pass; a failed parse gives
                            // Guid.Empty, which matches only a child whose ToolID is empty.
                            bool bIsOk = Guid.TryParse(oTool.Key.Remove(0, oTool.Key.Length - 36), out howToolID);
                            if (oHowTool.ToolID == howToolID)
                            {
                                // This right-click handler receives null as its tool argument;
                                // without a handler, AppendPopUpByCat builds the default popup for
                                // the matched child.
                                if (oHowTool.ToolRightClickHandler != null)
                                    CallEventHandler(oHowTool.ToolRightClickHandler, oView, Guid.Empty, oCategory, null);
                                else
                                    AppendPopUpByCat(oHowTool, oCategory);
                                return;
                            }
                        }
                    }
                    // Next, when the clicked tool is a popup, its nested popup menus are matched
                    // against the second-level tools by the GUID at the end of their keys. The
                    // first nested menu that maps to a second-level tool handles the click.
                    if (popMenu != null)
                    {
                        foreach (ToolBase thirdMenu in popMenu.Tools)
                        {
                            PopupMenuTool thmenu = thirdMenu as PopupMenuTool;
                            if (thmenu != null)
                            {
                                // Taking the last 36 characters requires every nested popup key to
                                // be at least that long.
                                string strThmenuOTK = thmenu.Key.Substring(thmenu.Key.Length - 36);
                                Guid subToolID;
                                bool bIsOK = Guid.TryParse(strThmenuOTK, out subToolID);
                                if (bIsOK)
                                {
                                    // A first-level tool with no children skips the lookup and
                                    // leaves oTwoHowTool null.
                                    oTwoHowTool = ((oFirstLevelTool.SubOrHowTools != null) ? oFirstLevelTool.SubOrHowTools[subToolID] : null);
                                    if (oTwoHowTool != null)
                                    {
                                        if (oTwoHowTool.ToolRightClickHandler != null)
                                            CallEventHandler(oTwoHowTool.ToolRightClickHandler, oView, Guid.Empty, oCategory, oTwoHowTool);
                                        else
                                            AppendPopUpByCat(oTwoHowTool, oCategory);
                                        return;
                                    }
                                }
                            }
                        }
                    }
                    // Without a second-level match, the first-level tool handles the right click
                    // itself and is passed as the handler's tool argument or to AppendPopUpByCat.
                    if (oFirstLevelTool != null)
                    {
                        if (oFirstLevelTool.ToolRightClickHandler != null)
                            CallEventHandler(oFirstLevelTool.ToolRightClickHandler, oView, Guid.Empty, oCategory, oFirstLevelTool);
                        else
                            AppendPopUpByCat(oFirstLevelTool, oCategory);
                    }
                }
                else if (tb != null && tb.Key == "What")
                {
                    // On the "What" toolbar the clicked GUID is a first-level tool ID, and
                    // categories are scanned until one holds it.
                    foreach (DictionaryEntry de in m_hasCTDCollection)
                    {
                        oCategory = de.Value as CategoryToolsData;
                        if (oCategory != null && oCategory.CategoryTools != null)
                        {
                            oFirstLevelTool = oCategory.CategoryTools[oCategoryID];
                            if (oFirstLevelTool != null)
                            {
                                // Drop-down and popup tools handle their own right click and end
                                // the search.
                                if (oFirstLevelTool.ToolType == ToolsData.TypeOfTool.DropDown ||
                                    oFirstLevelTool.ToolType == ToolsData.TypeOfTool.Popup)
                                {
                                    if (oFirstLevelTool.ToolRightClickHandler != null)
                                        CallEventHandler(oFirstLevelTool.ToolRightClickHandler, oView, Guid.Empty, oCategory, oFirstLevelTool);
                                    else
                                        AppendPopUpByCat(oFirstLevelTool, oCategory);
                                    return;
                                }

                                // A state-button tool forwards the click to the second-level tool
                                // selected by the checked StateButtonTool inside the clicked
                                // popup. If none is checked or none maps to a second-level tool,
                                // the scan moves on to the next category.
                                if (oFirstLevelTool.ToolType == ToolsData.TypeOfTool.StateButton)
                                {
                                    PopupMenuTool backPopTool = oTool as PopupMenuTool;
                                    if (backPopTool == null)
                                        return;
                                    foreach (ToolBase t in backPopTool.Tools)
                                    {
                                        StateButtonTool oT = t as StateButtonTool;
                                        if (oT != null && oT.Checked)
                                        {
                                            Guid subToolID;
                                            try
                                            {
                                                // Checked state-button keys here must be bare GUID
                                                // strings; a malformed key is logged and ends the
                                                // click.
                                                subToolID = new Guid(oT.Key);
                                            }
                                            catch (Exception exp)
                                            {
                                                Logging.Log(this, "CategoryToolClick", exp.Message, LoggingType.Error);
                                                return;
                                            }

                                            oTwoHowTool = ((oFirstLevelTool.SubOrHowTools != null) ? oFirstLevelTool.SubOrHowTools[subToolID] : null);
                                            if (oTwoHowTool != null)
                                            {
                                                if (oTwoHowTool.ToolRightClickHandler != null)
                                                    CallEventHandler(oTwoHowTool.ToolRightClickHandler, oView, Guid.Empty, oCategory, oTwoHowTool);
                                                else
                                                    AppendPopUpByCat(oTwoHowTool, oCategory);
                                                return;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                else if (tb != null && tb.Key == "How")
                {
                    // On the "How" toolbar the clicked GUID may name a second- or third-level
                    // tool, so each category's tree is walked two levels down until an ID matches.
                    foreach (DictionaryEntry de in m_hasCTDCollection)
                    {
                        oCategory = de.Value as CategoryToolsData;
                        if (oCategory != null && oCategory.CategoryTools != null)
                        {
                            foreach (ToolsData tdData in oCategory.CategoryTools)
                            {
                                if (tdData != null && tdData.SubOrHowTools != null)
                                {
                                    foreach (ToolsData tdSubData in tdData.SubOrHowTools)
                                    {
                                        if (tdSubData != null)
                                        {
                                            // A second-level match passes its parent first-level
                                            // tool's ID as the GUID argument.
                                            if (tdSubData.ToolID == oCategoryID)
                                            {
                                                if (tdSubData.ToolRightClickHandler != null)
                                                    CallEventHandler(tdSubData.ToolRightClickHandler, oView, tdData.ToolID, oCategory,
                                                        tdSubData);
                                                else
                                                    AppendPopUpByCat(tdSubData, oCategory);
                                                return;
                                            }

                                            if (tdSubData.SubOrHowTools != null)
                                            {
                                                foreach (ToolsData tsds in tdSubData.SubOrHowTools)
                                                {
                                                    // A third-level match passes its second-level
                                                    // parent's ID and the parent tool itself to the
                                                    // right-click handler, while AppendPopUpByCat
                                                    // receives the third-level tool.
                                                    if (tsds != null && tsds.ToolID == oCategoryID)
                                                    {
                                                        if (tsds.ToolRightClickHandler != null)
                                                            CallEventHandler(tsds.ToolRightClickHandler, oView, tdSubData.ToolID,
                                                                oCategory, tdSubData);
                                                        else
                                                            AppendPopUpByCat(tsds, oCategory);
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
                return;
            }
            // Left-click path: a GUID that names a category switches the "What" toolbar to that
            // category's tools.
            oCategory = m_hasCTDCollection[oCategoryID] as CategoryToolsData;

            if (oCategory != null)
            {
                // Starts as true so that the finally block still has a value to pass if
                // _LockAndBeginUpdate throws; otherwise it passes back whatever the lock call
                // returned.
                bool bUpdateLocked = true;
                try
                {
                    bUpdateLocked = _LockAndBeginUpdate();
                    // Every tool shown for the previous category is hidden before the list is
                    // cleared, so only the new category's tools remain visible and tracked.
                    foreach (var oldTool in m_alWhatToolsCollection)
                    {
                        var oldToolBase = oldTool as ToolBase;
                        if (oldToolBase != null)
                            oldToolBase.InstanceProps.Visible = DefaultableBoolean.False;
                    }
                    m_alWhatToolsCollection.Clear();

                    foreach (var categoryTool in oCategory.CategoryTools)
                    {
                        // Category tools are matched to m_tbWhat by the string form of their
                        // ToolID; tools without an entry there are skipped and not tracked.
                        var toolBase = m_tbWhat.Tools.Exists(categoryTool.ToolID.ToString()) ? m_tbWhat.Tools[categoryTool.ToolID.ToString()] : null;
                        if (toolBase != null)
                        {
                            toolBase.InstanceProps.Visible = DefaultableBoolean.True;
                            toolBase.SharedProps.Enabled = true;
                            m_alWhatToolsCollection.Add(toolBase);

                        }
                    }

                }

                catch (Exception ex)
                {
                    // A failure while swapping tools is only logged; the category handler below
                    // still runs.
                    Logging.Log(this, ex);
                }
                finally
                {
                    _EndUpdateAndUnlock(bUpdateLocked);

                }
                // The category click handler runs after the toolbar update has ended, with an
                // empty GUID and no tool; selection mode is then switched off.
                if (oCategory.CategoryToolClickHandler != null)
                    CallEventHandler(oCategory.CategoryToolClickHandler,
                        oView, Guid.Empty, oCategory, null);
                SetSelectionMode(false);
            }
            else
            {
                // Not a category, so every category is searched for the clicked ID at three
                // depths. A first-level hit stops the search at once. A second-level hit also
                // records its parent as oFirstLevelTool. A third-level hit records both its
                // first-level and second-level ancestors.
                foreach (DictionaryEntry de in m_hasCTDCollection)
                {
                    oCategory = de.Value as CategoryToolsData;

                    // Find  top level tool from category
                    if (oCategory != null && oCategory.CategoryTools != null)
                    {
                        oFirstLevelTool = oCategory.CategoryTools[oCategoryID];
                        // A direct first-level hit ends the category scan with oTwoHowTool and
                        // oTwoWhatTool still null.
                        if (oFirstLevelTool != null)
                            break;

                        foreach (var tool in oCategory.CategoryTools)
                        {
                            if (tool.SubOrHowTools == null)
                                continue;
                            // oTwoHowTool is overwritten for each tool, so it stays non-null only
                            // once a second-level match has been found.
                            oTwoHowTool = tool.SubOrHowTools[oCategoryID];
                            if (oTwoHowTool != null)
                            {
                                oFirstLevelTool = tool;
                                break;
                            }

                            foreach (var howTool in tool.SubOrHowTools)
                            {
                                if (howTool.SubOrHowTools == null)
                                    continue;
                                // Also overwritten on each pass, so a value left over from a tool
                                // that did not match is never kept.
                                oTwoWhatTool = howTool.SubOrHowTools[oCategoryID];
                                if (oTwoWhatTool != null)
                                {
                                    oFirstLevelTool = tool;
                                    oTwoHowTool = howTool;
                                    break;
                                }
                            }
                            // A third-level hit leaves this loop here and leaves the category loop
                            // through the check below, because oTwoHowTool is then set as well.
                            if (oFirstLevelTool != null && oTwoHowTool != null && oTwoWhatTool != null)
                                break;
                        }
                        // Both second- and third-level hits set oTwoHowTool, so this ends the
                        // category scan for either.
                        if (oTwoHowTool != null)
                            break;
                    }
                }
                // Third-level tool clicked: only its own click handler runs. It needs the ID of
                // the second-level tool currently chosen, which is read from the toolbar or ribbon
                // state rather than from the tree.
                if (oTwoWhatTool != null)
                {
                    if (oTwoWhatTool.ToolClickHandler != null)
                    {
                        Guid oHowToolID = Guid.Empty;
                        if (oFirstLevelTool != null)
                        {
                            // Without the ribbon, the chosen second-level tool is the checked
                            // StateButtonTool in the first-level tool's popup on m_tbWhat, whose
                            // key is its GUID.
                            if (ultraToolbarsManager1.Ribbon.Visible == false)
                            {
                                var popMenu = m_tbWhat.Tools[oFirstLevelTool.ToolID.ToString()] as PopupMenuTool;

                                if (popMenu != null)
                                {
                                    foreach (var tool in popMenu.Tools)
                                    {
                                        StateButtonTool serTool = tool as StateButtonTool;
                                        if (serTool != null && serTool.Checked)
                                        {
                                            // Only the first checked state button counts; with
                                            // none checked, oHowToolID stays Guid.Empty.
                                            oHowToolID = new Guid(serTool.Key);
                                            break;
                                        }
                                    }
                                }
                               
                            }
                            else
                            {
                                // With the ribbon, the key of the clicked tool's owning popup is a
                                // tab key followed by the second-level GUID, parsed the same way
                                // as the clicked key at the top.
                                PopupMenuTool popMenu = oTool.Owner as PopupMenuTool;

                                if (popMenu != null)
                                {
                                    foreach (RibbonTab oTab in ultraToolbarsManager1.Ribbon.Tabs)
                                    {
                                        if (popMenu.Key.StartsWith(oTab.Key))
                                        {
                                            // The first tab whose key prefixes the popup key is
                                            // used; a failed parse leaves oHowToolID as
                                            // Guid.Empty.
                                            bool bIsOk = Guid.TryParse(popMenu.Key.Remove(0, oTab.Key.Length), out oHowToolID);
                                            break;
                                        }
                                    }
                                }
                                else
                                {
                                    // When the clicked tool has no popup owner, the ID comes from
                                    // the quick access toolbar's "ToolStackMenu". Its first
                                    // entry's Tag must be a two-string list whose second string is
                                    // the GUID; otherwise oHowToolID stays Guid.Empty.
                                    PopupMenuTool popMenu1 = (PopupMenuTool)ultraToolbarsManager1.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"];
                                    if (popMenu1.Tools.Count > 0)
                                    {
                                        List<string> GuidStringList = popMenu1.Tools[0].SharedProps.Tag as List<string>;
                                        if (GuidStringList != null && GuidStringList.Count == 2)
                                            Guid.TryParse(GuidStringList[1], out oHowToolID);
                                    }
                                }
                            }
                        }
                        else
                        {
                            if (oTwoHowTool != null)
                                oHowToolID = oTwoHowTool.ToolID;
                        }
                        // The handler receives the resolved second-level ID and the second-level
                        // tool found in the tree, whichever way the ID was obtained.
                        CallEventHandler(oTwoWhatTool.ToolClickHandler, oView, oHowToolID, oCategory, oTwoHowTool);
                    }
                }
                else
                {
                    // Second-level tool clicked: its children replace the current tools on
                    // m_tbHow, the checked children fire their click handlers, and the
                    // second-level tool's own handler runs last.
                    if (oTwoHowTool != null)
                    {
                        if (oTwoHowTool.SubOrHowTools != null)
                        {
                            bool bUpdateLocked = true;
                            try
                            {
                                bUpdateLocked = _LockAndBeginUpdate();

                                _ClearCurrentToolsCollection();
                                foreach (var item in oTwoHowTool.SubOrHowTools)
                                {
                                    // Children hidden by default, or without an entry on m_tbHow,
                                    // are neither shown nor added to m_alCurrentToolsCollection.
                                    if (item == null || item.IsHiddenByDefault)
                                        continue;

                                    ToolBase oTwoHowTool1 = m_tbHow.Tools[item.ToolID.ToString()];
                                    if (oTwoHowTool1 != null)
                                    {
                                        oTwoHowTool1.InstanceProps.Visible = DefaultableBoolean.True;
                                        oTwoHowTool1.SharedProps.Enabled = true;
                                        m_alCurrentToolsCollection.Add(oTwoHowTool1);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, ex);
                            }
                            finally
                            {
                                _EndUpdateAndUnlock(bUpdateLocked);

                            }
                            // Handlers run only after the update has ended, and only for children
                            // that are checked StateButtonTools on m_tbHow; any other tool type is
                            // skipped in this branch.
                            foreach (var oWhatTool in oTwoHowTool.SubOrHowTools)
                            {
                                if (oWhatTool == null || oWhatTool.IsHiddenByDefault || !m_tbHow.Tools.Exists(oWhatTool.ToolID.ToString()))
                                    continue;
                                StateButtonTool oT = m_tbHow.Tools[oWhatTool.ToolID.ToString()] as StateButtonTool;
                                if (oT != null)
                                {
                                    if (oT.Checked)
                                    {
                                        if (oWhatTool.ToolClickHandler != null)
                                        {
                                            Guid toolID1 = Guid.Empty;
                                            // The GUID argument is the key of the checked state
                                            // button in the first-level tool's popup on m_tbWhat,
                                            // or Guid.Empty when none there is checked.
                                            if (oFirstLevelTool != null)
                                            {
                                                PopupMenuTool popMenu = m_tbWhat.Tools[oFirstLevelTool.ToolID.ToString()] as PopupMenuTool;

                                                if (popMenu != null)
                                                {
                                                    foreach (var tool in popMenu.Tools)
                                                    {
                                                        StateButtonTool serTool = tool as StateButtonTool;
                                                        if (serTool != null && serTool.Checked)
                                                        {
                                                            toolID1 = new Guid(serTool.Key);
                                                            break;
                                                        }
                                                    }
                                                }
                                            }
                                            else if (oTwoHowTool != null)
                                            {
                                                toolID1 = oTwoHowTool.ToolID;
                                            }
                                            CallEventHandler(oWhatTool.ToolClickHandler, oView, toolID1, oCategory, oTwoHowTool);
                                        }
                                    }
                                }
                            }
                        }
                        // The second-level tool's own handler runs even when it has no children,
                        // receiving its first-level parent's ID.
                        if (oTwoHowTool.ToolClickHandler != null)
                        {
                            Guid toolID = oFirstLevelTool != null ? oFirstLevelTool.ToolID : Guid.Empty;
                            CallEventHandler(oTwoHowTool.ToolClickHandler, oView, toolID, oCategory, oTwoHowTool);
                        }
                    }
                    else
                    {
                        // First-level tool clicked. When nothing matched at all, oFirstLevelTool
                        // is null here and below, so no handler runs.
                        if (oFirstLevelTool != null)
                        {
                            // A state-button first-level tool clicked directly on m_tbWhat, where
                            // its key equals its bare ToolID string, forwards the click to the
                            // second-level tool picked by the checked entry in its popup.
                            if (oTwoHowTool == null && oFirstLevelTool.ToolType == ToolsData.TypeOfTool.StateButton &&
                                oFirstLevelTool.ToolID.ToString() == oTool.Key && oFirstLevelTool.SubOrHowTools != null)
                            {
                                // Stays Guid.Empty when no child is checked. A checked key that
                                // cannot be parsed is logged, and the scan goes on to the next
                                // child.
                                Guid tBase = new Guid();
                                PopupMenuTool popMenu = oTool as PopupMenuTool;
                                if (popMenu != null)
                                {
                                    foreach (var subTool in popMenu.Tools)
                                    {
                                        StateButtonTool oT = subTool as StateButtonTool;
                                        if (oT != null)
                                        {
                                            if (oT.Checked)
                                            {
                                                try
                                                {
                                                    tBase = new Guid(oT.Key);
                                                    break;
                                                }
                                                catch (Exception e)
                                                {
                                                    Logging.Log(this, e);
                                                }
                                            }
                                        }
                                    }

                                }
                                // When a second-level tool is resolved, this mirrors the
                                // second-level branch above: show its children on m_tbHow, fire
                                // the handlers of the checked ones, then its own handler, and
                                // return without running the first-level handler.
                                oTwoHowTool = oFirstLevelTool.SubOrHowTools[tBase];
                                if (oTwoHowTool != null && oTwoHowTool.SubOrHowTools != null)
                                {
                                    bool bUpdateLocked = true;
                                    try
                                    {
                                        bUpdateLocked = _LockAndBeginUpdate();

                                        _ClearCurrentToolsCollection();
                                        foreach (var item in oTwoHowTool.SubOrHowTools)
                                        {
                                            if (item == null || item.IsHiddenByDefault)
                                                continue;

                                            ToolBase oTwoHowTool1 = m_tbHow.Tools[item.ToolID.ToString()];
                                            if (oTwoHowTool1 != null)
                                            {
                                                oTwoHowTool1.InstanceProps.Visible = DefaultableBoolean.True;
                                                oTwoHowTool1.SharedProps.Enabled = true;
                                                m_alCurrentToolsCollection.Add(oTwoHowTool1);
                                            }
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        Logging.Log(this, ex);
                                    }
                                    finally
                                    {
                                        _EndUpdateAndUnlock(bUpdateLocked);

                                    }
                                    foreach (var oWhatTool in oTwoHowTool.SubOrHowTools)
                                    {
                                        if (oWhatTool == null || oWhatTool.IsHiddenByDefault)
                                            continue;

                                        // Each child is dispatched in its own try block, so a
                                        // failing key or handler is logged without stopping the
                                        // remaining children.
                                        try
                                        {
                                            StateButtonTool oT = m_tbHow.Tools[oWhatTool.ToolID.ToString()] as StateButtonTool;
                                            if (oT != null)
                                            {
                                                if (oT.Checked)
                                                {
                                                    if (oWhatTool.ToolClickHandler != null)
                                                    {
                                                        Guid toolID2 = Guid.Empty;
                                                        if (oFirstLevelTool != null)
                                                        {
                                                            PopupMenuTool whatMenu = m_tbWhat.Tools[oFirstLevelTool.ToolID.ToString()] as PopupMenuTool;

                                                            if (whatMenu != null)
                                                            {
                                                                foreach (var tool in whatMenu.Tools)
                                                                {
                                                                    StateButtonTool serTool = tool as StateButtonTool;
                                                                    if (serTool != null && serTool.Checked)
                                                                    {
                                                                        toolID2 = new Guid(serTool.Key);
                                                                        break;
                                                                    }
                                                                }
                                                            }
                                                        }
                                                        else if (oTwoHowTool != null)
                                                        {
                                                            toolID2 = oTwoHowTool.ToolID;
                                                        }
                                                        CallEventHandler(oWhatTool.ToolClickHandler, oView, toolID2, oCategory,
                                                            oTwoHowTool);
                                                    }
                                                }
                                            }
                                        }
                                        catch (Exception exp)
                                        {
                                            Logging.Log(this, "CategoryToolClick", exp.Message, LoggingType.Error);
                                        }
                                    }
                                }
                                if (oTwoHowTool != null)
                                {
                                    if (oTwoHowTool.ToolClickHandler != null)
                                    {
                                        Guid toolID = oFirstLevelTool != null ? oFirstLevelTool.ToolID : Guid.Empty;
                                        CallEventHandler(oTwoHowTool.ToolClickHandler, oView, toolID, oCategory, oTwoHowTool);
                                    }
                                    // Returning here skips the first-level children and the
                                    // first-level handler below.
                                    return;

                                }


                            }

                            // Otherwise the first-level tool's own children become the current
                            // tools on m_tbHow, shown and tracked the same way as above.
                            if (oFirstLevelTool.SubOrHowTools != null)
                            {
                                bool bUpdateLocked = true;
                                try
                                {
                                    bUpdateLocked = _LockAndBeginUpdate();

                                    _ClearCurrentToolsCollection();
                                    foreach (var item in oFirstLevelTool.SubOrHowTools)
                                    {
                                        if (item == null || item.IsHiddenByDefault || !m_tbHow.Tools.Exists(item.ToolID.ToString()))
                                            continue;

                                        ToolBase oTwoHowTool1 = m_tbHow.Tools[item.ToolID.ToString()];
                                        if (oTwoHowTool1 != null)
                                        {
                                            oTwoHowTool1.InstanceProps.Visible = DefaultableBoolean.True;
                                            oTwoHowTool1.SharedProps.Enabled = true;
                                            m_alCurrentToolsCollection.Add(oTwoHowTool1);
                                        }
                                    }
                                }
                                catch (Exception ex)
                                {
                                    Logging.Log(this, ex);
                                }

                                finally
                                {
                                    _EndUpdateAndUnlock(bUpdateLocked);

                                }
                                // Children that are StateButtonTools fire only when checked, while
                                // any other tool type on m_tbHow fires unconditionally. Every such
                                // handler gets the first-level ID and the child itself as its
                                // tool.
                                foreach (var oWhatTool in oFirstLevelTool.SubOrHowTools)
                                {
                                    if (oWhatTool == null || oWhatTool.IsHiddenByDefault || !m_tbHow.Tools.Exists(oWhatTool.ToolID.ToString()))
                                        continue;

                                    try
                                    {
                                        StateButtonTool oT = m_tbHow.Tools[oWhatTool.ToolID.ToString()] as StateButtonTool;
                                        if (oT != null)
                                        {
                                            if (oT.Checked)
                                            {
                                                if (oWhatTool.ToolClickHandler != null)
                                                {
                                                    Guid toolID = Guid.Empty;
                                                    // Rebuilding the GUID from the string form of ToolID
                                                    // gives the same value as ToolID.
                                                    if (oFirstLevelTool != null)
                                                        toolID = new Guid(oFirstLevelTool.ToolID.ToString());

                                                    CallEventHandler(oWhatTool.ToolClickHandler, oView, toolID, oCategory, oWhatTool);
                                                }
                                            }
                                        }
                                        else
                                        {
                                            if (oWhatTool.ToolClickHandler != null)
                                            {
                                                Guid toolID = Guid.Empty;
                                                if (oFirstLevelTool != null)
                                                    toolID = new Guid(oFirstLevelTool.ToolID.ToString());

                                                CallEventHandler(oWhatTool.ToolClickHandler, oView, toolID, oCategory, oWhatTool);
                                            }

                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        Logging.Log(this, ex);
                                    }
                                }
                            }
                        }
                        // The first-level handler runs after any child handlers, with Guid.Empty
                        // and the first-level tool. It is reached for state-button tools whose
                        // checked entry resolved no second-level tool, and for every other
                        // first-level tool.
                        if (oFirstLevelTool != null)
                        {
                            if (oFirstLevelTool.ToolClickHandler != null)
                            {
                                CallEventHandler(oFirstLevelTool.ToolClickHandler, oView, Guid.Empty, oCategory, oFirstLevelTool);
                            }
                        }
                    }
                }
            }
        }
    }
}
