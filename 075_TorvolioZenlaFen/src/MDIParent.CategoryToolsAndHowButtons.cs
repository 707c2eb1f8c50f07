/*
 * Registers plug-in tools under a category and puts them on the Infragistics menus and ribbon,
 * enables or disables tools by key, adds and removes temporary buttons, and updates the
 * selection-editing buttons to match the active document. Tools are keyed by their GUID string in
 * fn.Tools; ribbon copies use the tab key plus the GUID, and later lookups depend on these keys.
 * Most work runs between PauseUpdatingPropertyGrid and UnpauseUpdatingPropertyGrid, and the value
 * the first returns is passed back in finally. SetSelectionMode prepares the selection tools and
 * then calls UpdateModificationHowButtons, which shows or hides the edit-selection ribbon tab.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI;
using Torvolio.PrilaZo;
using Infragistics.Win.UltraWinToolbars;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
    {
        // Add an CyPlugIn.Tools to some category
        public void CategoryAddTool(Guid categoryID, Guid parentToolID, ImageList toolImages, ToolsData toolData, ApplicationRibbonTabs ribbon, string ribbonGroupKey)
        {
            // Missing images or tool data end the call before anything is paused, so there is
            // nothing to restore.
            if (toolImages == null || toolData == null) return;
            // If PauseUpdatingPropertyGrid throws, finally still runs and passes this initial
            // true.
            var disableUpdate = true;
            try
            {
                disableUpdate = PauseUpdatingPropertyGrid();
                // A category id that is not in cs, or whose entry is not a CategoryToolsData, ends
                // the call; finally still unpauses.
                var categoryPlugInsData = cs[categoryID] as CategoryToolsData;
                if (categoryPlugInsData == null) return;
                // store the images in the category image list
                toolData.ToolImageIndex = categoryPlugInsData.CategoryAndToolsImageList.Images.Add(toolImages.Images[toolData.ToolImageIndex], toolImages.TransparentColor);
                // The line above changes ToolImageIndex from an index into toolImages to an index
                // into the category list. For example, index 3 with 10 images already in the
                // category list copies image 3 to position 10 and stores 10. The same remap runs
                // two levels below the tool, so GUI code that reads the category list finds the
                // right images.
                if (toolData.SubOrHowTools != null)
                {
                    foreach (ToolsData toolData2 in toolData.SubOrHowTools)
                    {
                        toolData2.ToolImageIndex = categoryPlugInsData.CategoryAndToolsImageList.Images.Add(toolImages.Images[toolData2.ToolImageIndex], toolImages.TransparentColor);
                        if (toolData2.SubOrHowTools != null)
                        {
                            foreach (ToolsData toolData3 in toolData2.SubOrHowTools)
                            {
                                toolData3.ToolImageIndex = categoryPlugInsData.CategoryAndToolsImageList.Images.Add(toolImages.Images[toolData3.ToolImageIndex], toolImages.TransparentColor);
                            }
                        }
                    }
                }
                // A category registered without a tools list gets one with its first tool.
                if (categoryPlugInsData.CategoryTools == null) categoryPlugInsData.CategoryTools = new ToolsDataList(1);
                // An empty parent id makes this a main tool: it goes into CategoryTools and
                // CategoryAddMainToolToGui builds its GUI, with first passed by reference as
                // false.
                if (parentToolID == Guid.Empty)
                {
                    categoryPlugInsData.CategoryTools.Add(toolData);
                    var first = false;
                    CategoryAddMainToolToGui(ref first, categoryPlugInsData.CategoryAndToolsImageList, toolData, ribbon, ribbonGroupKey);

                }
                else // parent tool is not empty guid, find it and add tool to that parent
                {
                    // The lookup returns null when the id is not among the category's main tools.
                    // In that case the loop below searches one level down, and the first match
                    // wins.
                    ToolsData parentTool = categoryPlugInsData.CategoryTools[parentToolID];
                    // do not find for this category main tools child tool
                    if (parentTool == null)
                    {
                        // try finding this child tool in any category's tool child tools
                        foreach (ToolsData toolData2 in categoryPlugInsData.CategoryTools)
                        {
                            // Main tools without a sub-tool list are skipped so their list is
                            // never indexed.
                            if (toolData2.SubOrHowTools == null) continue;
                            parentTool = toolData2.SubOrHowTools[parentToolID];
                            if (parentTool != null)
                            {
                                break;
                            }
                        }
                    }
                    // if didnt find parent Tool error ? ignore
                    if (parentTool == null) return;
                    // flag2 records that the parent had no sub-tool list before this call. It is
                    // passed to the overload used for non-menu parents.
                    var flag2 = false;
                    if (parentTool.SubOrHowTools == null)
                    {
                        flag2 = true;
                        parentTool.SubOrHowTools = new ToolsDataList(1);
                    }
                    // get ribbon tab
                    var tabByKey = GetRibbonTab(ribbon);
                    // The tool joins the parent's data before any GUI work. This lets the
                    // SubOrHowTools[0] test below recognize the first child, and the data stays
                    // added even if the tool type has no GUI class.
                    parentTool.SubOrHowTools.Add(toolData);
                    if (parentTool.ToolType == ToolsData.TypeOfTool.MenuWithSubTools)
                    {
                        // The parent menu is found in ee.Tools by its GUID string; the code treats
                        // it as a PopupMenuTool when adding the child.
                        ToolBase tb2 = ee.Tools[parentToolID.ToString()];
                        ToolBase tb;
                        var appearance1 = new Infragistics.Win.Appearance();
                        // The tool type picks the Infragistics class. Any other type returns here,
                        // after the data was added but with no GUI tool.
                        if (toolData.ToolType == ToolsData.TypeOfTool.HowButton) tb = new StateButtonTool(toolData.ToolID.ToString());
                        else if (toolData.ToolType == ToolsData.TypeOfTool.ButtonWithImage) tb = new ButtonTool(toolData.ToolID.ToString());
                        else if (toolData.ToolType == ToolsData.TypeOfTool.MenuWithSubTools) tb = new PopupMenuTool(toolData.ToolID.ToString());
                        else return;
                        appearance1.Image = categoryPlugInsData.CategoryAndToolsImageList.Images[toolData.ToolImageIndex];
                        tb.SharedProps.AppearancesSmall.Appearance = appearance1;
                        tb.SharedProps.Caption = toolData.ToolName;
                        tb.SharedProps.CustomizerCaption = toolData.ToolName;
                        // Only the first child of the parent becomes checked, and only if it is a
                        // state button. The first how-button added to an empty parent is index 0
                        // and starts checked; a second one is index 1 and starts unchecked.
                        if (parentTool.SubOrHowTools != null && toolData == parentTool.SubOrHowTools[0] && tb is StateButtonTool)// select first by default
                            ((StateButtonTool)tb).Checked = true;
                        // The tool must be in fn.Tools before AddTool can place an instance of it
                        // by key in the parent menu. FirstInGroup is set on that instance only.
                        fn.Tools.Add(tb);
                        var popupMenuTool3 = (PopupMenuTool)tb2;
                        ToolBase toolBase1 = popupMenuTool3.Tools.AddTool(tb.Key);
                        if (toolBase1 != null && toolData.FirstInGroup)
                            toolBase1.InstanceProps.IsFirstInGroup = true;
                        // Nested children are added through the other overload with the category
                        // image list, because their indices were remapped into that list above.
                        if (toolData.SubOrHowTools != null)
                            CategoryAddTool(categoryPlugInsData.CategoryAndToolsImageList, toolData, null, ApplicationRibbonTabs.None, string.Empty);
                    }
                    else
                    {
                        // When the parent is not a menu, the other overload builds the GUI and
                        // receives flag2.
                        CategoryAddTool(categoryPlugInsData.CategoryAndToolsImageList, toolData, flag2, null, ApplicationRibbonTabs.None, null);
                    }
                    // The ribbon copy of the parent is looked up by tab key plus parent GUID. It
                    // is skipped when no ribbon tab was given or the lookup finds nothing.
                    if (parentTool.RibbonToolType == ToolsData.TypeOfTool.MenuWithSubTools)
                    {
                        ToolBase rt = (ribbon == ApplicationRibbonTabs.None) ? null : fn.Tools[tabByKey.Key + parentToolID];
                        if (rt != null) // add tool in gui
                        {
                            var groupTool = rt as PopupMenuTool;
                            if (groupTool != null)
                            {
                                // A tool with children gets its own ribbon popup, keyed by tab key
                                // plus tool GUID. The popup is filled with children already in
                                // fn.Tools under their GUID strings, and children not found there
                                // are left out.
                                if (toolData.SubOrHowTools != null && toolData.SubOrHowTools.Count > 0)
                                {
                                    var popupMenuTool2 = new PopupMenuTool(tabByKey.Key + toolData.ToolID);
                                    var appearance2 = new Infragistics.Win.Appearance();
                                    appearance2.Image = categoryPlugInsData.CategoryAndToolsImageList.Images[toolData.ToolImageIndex];
                                    popupMenuTool2.SharedProps.AppearancesSmall.Appearance = appearance2;
                                    popupMenuTool2.SharedProps.Caption = toolData.ToolName;
                                    popupMenuTool2.SharedProps.CustomizerCaption = toolData.ToolName;
                                    fn.Tools.Add(popupMenuTool2);
                                    groupTool.Tools.Add(popupMenuTool2);
                                    foreach (ToolsData toolData5 in toolData.SubOrHowTools)
                                    {
                                        if (fn.Tools.Exists(toolData5.ToolID.ToString()))
                                            popupMenuTool2.Tools.Add(fn.Tools[toolData5.ToolID.ToString()]);
                                    }
                                }
                                else
                                {
                                    // A tool without children reuses its existing fn.Tools
                                    // instance under its GUID string; if there is none, the ribbon
                                    // group is left unchanged.
                                    if (fn.Tools.Exists(toolData.ToolID.ToString()))
                                        groupTool.Tools.Add(fn.Tools[toolData.ToolID.ToString()]);
                                }
                            }

                        }
                    }
                }
            }
            finally
            {
                // The value from PauseUpdatingPropertyGrid goes back here on every path, including
                // the early returns above.
                UnpauseUpdatingPropertyGrid(disableUpdate);
            }
        }
        /// <summary> 
        /// Enables or disables a specified tool.
        /// </summary>
        public void CategoryEnableTool(Guid guid, bool enable)
        {
            // An empty GUID throws. A GUID with no matching tool in fn.Tools changes nothing.
            if (guid == Guid.Empty) throw new BaseArgumentOutOfRangeException("guid");
            var stristemp = guid.ToString();
            var toolsBase = fn.Tools[stristemp];
            if (toolsBase != null)
            {
                toolsBase.SharedProps.Enabled = enable;
            }
        }
        // disables or enables a tool by specifying main category GUID or tool GUID
        public void CategoryEnableTool(string guidString, bool enable)
        {
            // Only the exact empty string is rejected. The string is used as the key directly, so
            // a category GUID string or a tool GUID string both work.
            if (guidString == string.Empty) throw new BaseArgumentOutOfRangeException("guidString");
            ToolBase toolsBase = fn.Tools[guidString];
            if (toolsBase != null)
            {
                toolsBase.SharedProps.Enabled = enable;
            }
        }

        // Adds temporary How Button used for constructing
        public void AddTemporaryHowButton(ButtonDescriptor buttonDescriptor)
        {
            var appearance = new Infragistics.Win.Appearance();
            ToolBase tb2;
            // The descriptor's button type picks the tool class; an unlisted type returns without
            // adding anything.
            if (buttonDescriptor.ButtonType == ButtonType.HowButton) tb2 = new StateButtonTool(buttonDescriptor.ButtonGuid.ToString());
            else if (buttonDescriptor.ButtonType == ButtonType.ButtonWithImage) tb2 = new ButtonTool(buttonDescriptor.ButtonGuid.ToString());
            else if (buttonDescriptor.ButtonType == ButtonType.MenuWithSubTools) tb2 = new PopupMenuTool(buttonDescriptor.ButtonGuid.ToString());
            else return;
            appearance.Image = buttonDescriptor.ButtonImage;
            tb2.SharedProps.AppearancesSmall.Appearance = appearance;
            // The caption is "temp" followed by the tooltip, and it is also used as the customizer
            // caption.
            tb2.SharedProps.Caption = "temp" + buttonDescriptor.ToolTip;
            tb2.SharedProps.CustomizerCaption = tb2.SharedProps.Caption;
            tb2.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
            try
            {
                // A key that already exists is skipped, so adding the same GUID twice leaves the
                // first button in place. A new tool goes into fn.Tools first, then into ef.Tools
                // by key.
                if (!fn.Tools.Exists(tb2.Key))
                {
                    fn.Tools.Add(tb2);
                    ef.Tools.AddTool(tb2.Key);
                }
            }
            catch (Exception ex)
            {
                // Failures are shown to the user in a message box and are not rethrown.
                MessageBox.Show(ex.Message);
            }
        }
        // removes tool with this guid
        public void RemoveTemporaryHowButton(Guid guid)
        {
            // An empty GUID throws, the same as in CategoryEnableTool.
            if (guid == Guid.Empty)
                throw new BaseArgumentException("Empty Guid not accepted.", "guid");
            var key = guid.ToString();
            if (fn.Tools.Exists(key))
            {
                ToolBase toolsBase = fn.Tools[key];
                if (toolsBase != null)
                {
                    // The tool is removed from ef.Tools before fn.Tools, the reverse of the order
                    // AddTemporaryHowButton adds it.
                    ef.Tools.Remove(toolsBase);
                    fn.Tools.Remove(toolsBase);
                }
            }
        }
        // update graphics object modification buttons
        public void UpdateModificationHowButtons(bool updateToolbarsManager)
        {
            // With no active document, modifications stays 0, the selection list stays null and
            // oneGroup stays false. Every tool matched below is then disabled and the
            // edit-selection tab is hidden.
            var activeDocument = Torvolio.CyCore.Application.ActiveDocument;

            BaseObjectCollList baseObjectCollList = null;
            // Zero means no modification flags, and the tab logic below tests modifications
            // against it.
            Modifications modifications = 0;
            var oneGroup = false;
            if (activeDocument != null)
            {
                modifications = activeDocument.GetSelectedObjectsModifications(true);
                baseObjectCollList = activeDocument.SelectedObjects;
                oneGroup = activeDocument.SelectedObjectsAreOneGroup;
            }

            var disableUpdate = true;
            try
            {
                disableUpdate = PauseUpdatingPropertyGrid();
                foreach (ToolBase toolBase in ef.Tools)
                {
                    // Each known key in ef.Tools is matched to a flag mask passed to
                    // FlagSet.AnyFlagsSet; keys not listed are left alone. The X, Y and Z axis
                    // tools are matched to RotatablePlaneRZ, RX and RY in that order. Some tools
                    // also depend on selection size. GroupObjects is enabled for three loose
                    // objects but not for one object or an existing single group. The copy, assign
                    // and mirror-at-center tools need exactly one object, and the axis mirror
                    // tools only need a non-null list.
                    if (toolBase.Key == "MoveSelection" || toolBase.Key == "MoveSelectionPoint")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.Movable | Modifications.Rotatable));
                    else if (toolBase.Key == "RotateSelectionViewPlane" || toolBase.Key == "RotateSelectionPointViewPlane")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.RotatableViewPlane));
                    else if (toolBase.Key == "RotateSelectionXAxis" || toolBase.Key == "RotateSelectionXPointAxis")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.RotatablePlaneRZ));
                    else if (toolBase.Key == "RotateSelectionYAxis" || toolBase.Key == "RotateSelectionYPointAxis")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.RotatablePlaneRX));
                    else if (toolBase.Key == "RotateSelectionZAxis" || toolBase.Key == "RotateSelectionZPointAxis")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.RotatablePlaneRY));
                    else if (toolBase.Key == "DrawingPriorityMax" || toolBase.Key == "DrawingPriorityMin" || toolBase.Key == "DrawingPriorityUp" || toolBase.Key == "DrawingPriorityDown")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.CanChangePriority));
                    else if (toolBase.Key == "GroupObjects")
                        SetModificationToolEnabled(toolBase, baseObjectCollList != null && baseObjectCollList.Count > 1 && !oneGroup);
                    else if (toolBase.Key == "UngroupObjects")
                        SetModificationToolEnabled(toolBase, oneGroup);
                    else if (toolBase.Key == "MultiCopySelection")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.CanCopy)
                            && baseObjectCollList != null && baseObjectCollList.Count == 1);
                    else if (toolBase.Key == "CopySelectionPoint")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.Movable | Modifications.Rotatable)
                            && FlagSet.AnyFlagsSet(modifications, Modifications.IsVectorObject | Modifications.CanCopy));
                    else if (toolBase.Key == "AssignProperties")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.CanChangeProperties)
                            && baseObjectCollList != null && baseObjectCollList.Count == 1);
                    else if (toolBase.Key == "MirrorAxis")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.CanBeMirrored)
                            && baseObjectCollList != null);
                    else if (toolBase.Key == "MirrorAtCenter")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.CanBeMirrored)
                            && baseObjectCollList != null && baseObjectCollList.Count == 1);
                    else if (toolBase.Key == "MirrorCopyCenter")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.CanBeMirrored)
                            && baseObjectCollList != null && baseObjectCollList.Count == 1);
                    else if (toolBase.Key == "MirrorCopyAxis")
                        SetModificationToolEnabled(toolBase, FlagSet.AnyFlagsSet(modifications, Modifications.CanBeMirrored)
                            && baseObjectCollList != null);
                }

                // dv keeps the last selected tab that is not the edit-selection tab. For example,
                // selecting an object while on tab X stores X in dv, then shows and selects the
                // edit-selection tab; clearing the selection hides it and selects X again.
                if (fn.Ribbon.Tabs.Exists("RibbonEditSelection"))
                {
                    if (fn.Ribbon.SelectedTab.Key != "RibbonEditSelection") dv = fn.Ribbon.SelectedTab.Key;
                    fn.Ribbon.Tabs["RibbonEditSelection"].Visible = modifications > 0;
                    if (modifications > 0)
                    {
                        fn.Ribbon.SelectedTab = fn.Ribbon.Tabs["RibbonEditSelection"];
                    }
                    else
                    {
                        fn.Ribbon.SelectedTab = fn.Ribbon.Tabs[dv];
                    }
                }


            }
            finally
            {
                UnpauseUpdatingPropertyGrid(disableUpdate);
            }
        }
        // Sets the initial selection mode
        public void SetSelectionMode(bool updateToolbarsManager)
        {
            var disableUpdate = true;
            try
            {
                disableUpdate = PauseUpdatingPropertyGrid();
                // Forms, toolbar check state and the ribbon edit tab are prepared before the
                // selection tool is chosen.
                PopulateFormsMgr();
                CheckToolbarsTool(ej, ee, false);
                ArrangeRibbonEditTab();
                foreach (ToolBase ts in ef.Tools)
                {
                    // Only the first SelectHow1 in ef.Tools is handled: it is made visible and
                    // enabled, added to co, and checked as a state button.
                    if (ts.Key == "SelectHow1")
                    {
                        ts.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                        ts.SharedProps.Enabled = true;
                        co.Add(ts);
                        ((StateButtonTool)ts).Checked = true;
                        break;
                    }
                }
                // The modification buttons are then refreshed for the current selection while
                // updates are still paused.
                UpdateModificationHowButtons(false);
            }
            finally
            {
                UnpauseUpdatingPropertyGrid(disableUpdate);
            }
        }
    }
}
