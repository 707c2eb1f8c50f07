/*
 * Extends the MDI parent form with the plug-in facing toolbar operations. It registers category
 * tools into the Infragistics toolbars manager and ribbon, enables tools by id, adds and removes
 * temporary buttons on the secondary toolbar, and shows or hides the modification buttons for the
 * active document's selection. Methods that change several tools wrap their work in
 * BeginToolbarUpdate/EndToolbarUpdate inside try/finally, so the flag returned by Begin reaches
 * End even on an early return or exception. Root tools are keyed by the string form of their Guid,
 * and ribbon copies by the ribbon tab key followed by that string.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Security.Policy;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI;
using Torvolio.CyPlugIn;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;

using Appearance = Infragistics.Win.Appearance;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen
{
    /// <summary>
    /// MDIParent is the parent window for all documents and contains a ToolbarManager.
    /// </summary>
    public partial class MDIParent : System.Windows.Forms.Form, Torvolio.CyCore.IMDIParent
    {
        #region Public methods
        #region Plug-In IMDIParent implementation

        /// <summary>
        /// Adds toolData to the category registered under categoryID, either as a top-level
        /// category tool when parentToolID is empty, or under an existing parent tool found among
        /// the category tools or one level of their sub tools. Images are copied from toolImages
        /// into the category's image list, and each ToolImageIndex is rewritten to its new
        /// position. After the call the indexes refer to the category list, not to toolImages. The
        /// method returns silently on null images or data, an unknown category or a parent that
        /// cannot be found.
        /// </summary>
        public void CategoryAddTool(Guid categoryID, Guid parentToolID, System.Windows.Forms.ImageList toolImages, ToolsData toolData, ApplicationRibbonTabs ribbon, string ribbonGroupKey)
        {
            // This check runs before BeginToolbarUpdate, so no toolbar update is opened for
            // rejected input.
            if (toolImages == null || toolData == null)
                return;

            // Preset so the finally block has a value to pass to EndToolbarUpdate even if
            // BeginToolbarUpdate throws before assigning it.
            bool appInit = true;
            try
            {
                appInit = BeginToolbarUpdate();
                // The as-cast yields null when the stored entry is not a CategoryToolsData; the
                // return below still runs EndToolbarUpdate through finally.
                CategoryToolsData categoryToolData = categoriesById[categoryID] as CategoryToolsData;
                if (categoryToolData == null)
                    return;

                // add the new tool to the end of image list and retreive its new index
                toolData.ToolImageIndex = categoryToolData.CategoryAndToolsImageList.Images.Add(toolImages.Images[toolData.ToolImageIndex], toolImages.TransparentColor);
                // Copying covers three levels: the tool, its sub tools and their how tools.
                // Example: if the category list already holds 10 images, a tool whose image was at
                // index 2 in toolImages gets ToolImageIndex 10, its first sub tool 11, and so on
                // in visiting order.
                if (toolData.SubOrHowTools != null)
                {
                    foreach (ToolsData subTool in toolData.SubOrHowTools)
                    {
                        subTool.ToolImageIndex = categoryToolData.CategoryAndToolsImageList.Images.Add(toolImages.Images[subTool.ToolImageIndex], toolImages.TransparentColor);
                        if (subTool.SubOrHowTools != null)
                        {
                            foreach (ToolsData howTool in subTool.SubOrHowTools)
                            {
                                howTool.ToolImageIndex = categoryToolData.CategoryAndToolsImageList.Images.Add(toolImages.Images[howTool.ToolImageIndex], toolImages.TransparentColor);
                            }
                        }
                    }
                }

                // A category registered without a tools list gets one with its first tool.
                if (categoryToolData.CategoryTools == null)
                    categoryToolData.CategoryTools = new ToolsDataList(1);
                // An empty parent Guid means a top-level category tool that goes straight onto the
                // ribbon.
                if (parentToolID == Guid.Empty)
                {
                    // add the new tool to category tools
                    categoryToolData.CategoryTools.Add(toolData);
                    // AddRibbonTool takes this flag by ref; its value afterwards is not read here.
                    bool menuAdded = false;
                    AddRibbonTool(ref menuAdded, categoryToolData.CategoryAndToolsImageList, toolData, ribbon, ribbonGroupKey);
                }
                else
                {
                    // find the parent tool
                    ToolsData parentToolData = categoryToolData.CategoryTools[parentToolID];
                    // The Guid indexer checks only top-level tools. When it yields null, the loop
                    // searches each top-level tool's SubOrHowTools, so the parent can be at most
                    // two levels deep.
                    if (parentToolData == null)
                    {
                        // search its sub tools
                        foreach (ToolsData subToolsData in categoryToolData.CategoryTools)
                        {
                            if (subToolsData.SubOrHowTools == null)
                                continue;
                            parentToolData = subToolsData.SubOrHowTools[parentToolID];
                            if (parentToolData != null)
                                break;
                        }
                    }
                    // Parent not found at either level: the tool is not added to any list or
                    // toolbar.
                    if (parentToolData == null)
                        return;

                    bool menuAdded = false;
                    // menuAdded is true only when this is the parent's first child, because its
                    // list had to be created; that flag is passed on to AddRibbonSubTool.
                    if (parentToolData.SubOrHowTools == null)
                    {
                        menuAdded = true;
                        parentToolData.SubOrHowTools = new ToolsDataList(1);
                    }

                    // get the ribbon tab and add the new tool data to the parent tool's sub tools
                    RibbonTab parentRibbonTab = GetRibbonTab(ribbon);
                    // The tool joins the parent's list before its toolbar tool is built, so the
                    // check on SubOrHowTools[0] below can see it; when the list was just created,
                    // toolData is at index 0.
                    parentToolData.SubOrHowTools.Add(toolData);
                    // A menu parent gets a new root tool of the child's kind, inserted into the
                    // popup menu that mainToolbar2 holds under the parent's Guid key.
                    if (IsMenu(parentToolData.ToolType))
                    {
                        // adding a sub-tool to an existing menu
                        ToolBase menuTool = mainToolbar2.Tools[parentToolID.ToString()];
                        ToolBase subTool;
                        // The first matching type test wins, so a state-button type never reaches
                        // the plain button branch; any type that matches none of the three returns
                        // without creating a toolbar tool.
                        if (IsStateButton(toolData.ToolType))
                        {
                            subTool = new StateButtonTool(toolData.ToolID.ToString());
                        }
                        else if (IsButton(toolData.ToolType))
                        {
                            subTool = new ButtonTool(toolData.ToolID.ToString());
                        }
                        else if (IsMenu(toolData.ToolType))
                        {
                            subTool = new PopupMenuTool(toolData.ToolID.ToString());
                        }
                        else
                            return;
                        Appearance appearance2 = new Appearance();
                        appearance2.Image = categoryToolData.CategoryAndToolsImageList.Images[toolData.ToolImageIndex];
                        subTool.SharedProps.AppearancesSmall.Appearance = appearance2;
                        subTool.SharedProps.Caption = toolData.ToolName;
                        subTool.SharedProps.CustomizerCaption = toolData.ToolName;
                        // The child at position 0 of the parent's list starts checked when it is a
                        // state button; later siblings keep the default unchecked state.
                        if (parentToolData.SubOrHowTools != null && toolData == parentToolData.SubOrHowTools[0] && subTool is StateButtonTool)
                            ((StateButtonTool)subTool).Checked = true;

                        // The root tool must be registered with the manager first, because the
                        // menu's AddTool below creates an instance from that root tool's key.
                        this.toolbarsManager.Tools.Add(subTool);
                        // The cast relies on the parent having passed IsMenu, so its main-toolbar
                        // tool is expected to be a PopupMenuTool.
                        ToolBase menuSubTool = ((PopupMenuTool)menuTool).Tools.AddTool(subTool.Key);
                        // IsFirstInGroup on this instance starts a new group in the menu, drawn
                        // with a separator before it.
                        if (menuSubTool != null && toolData.FirstInGroup)
                            menuSubTool.InstanceProps.IsFirstInGroup = true;
                        // check if this tool has acctually any subtool (where then the last sub-tool is a leaf)
                        if (toolData.SubOrHowTools != null)
                            this.AddSubTools(categoryToolData.CategoryAndToolsImageList, toolData, null, ApplicationRibbonTabs.None, string.Empty);
                    }
                    else
                    {
                        // adding a sub-tool to an existing sub-tool
                        AddRibbonSubTool(categoryToolData.CategoryAndToolsImageList, toolData, menuAdded, null, ApplicationRibbonTabs.None, null);                        
                    }

                    // add ribbon button also to the parent's ribbon group, if parent is a popup menu
                    if (IsMenu(parentToolData.RibbonToolType))
                    {
                        // The ribbon copy of the parent is keyed by tab key concatenated directly
                        // with the parent Guid string; with no ribbon tab, the lookup is skipped
                        // and the ribbon part does nothing.
                        ToolBase parentTool = ribbon == ApplicationRibbonTabs.None ? null : this.toolbarsManager.Tools[parentRibbonTab.Key + parentToolID.ToString()];
                        if (parentTool != null)
                        {
                            PopupMenuTool parentRibbonMenu = parentTool as PopupMenuTool;
                            if (parentRibbonMenu != null)
                            {
                                // A new tool with children becomes its own ribbon popup menu,
                                // filled with those children that already have a root tool under
                                // their plain Guid key. A childless tool is added directly from
                                // its root tool.
                                if (toolData.SubOrHowTools != null && toolData.SubOrHowTools.Count > 0)
                                {
                                    ToolBase menuTool = new PopupMenuTool(parentRibbonTab.Key + toolData.ToolID.ToString());
                                    Appearance appearance2 = new Appearance();
                                    appearance2.Image = categoryToolData.CategoryAndToolsImageList.Images[toolData.ToolImageIndex];
                                    ((PopupMenuTool)menuTool).SharedProps.AppearancesSmall.Appearance = appearance2;
                                    menuTool.SharedProps.Caption = toolData.ToolName;
                                    menuTool.SharedProps.CustomizerCaption = toolData.ToolName;
                                    this.toolbarsManager.Tools.Add(menuTool);

                                    parentRibbonMenu.Tools.Add(menuTool);
                                    // add sub tools (leafs or ribbon popup group only not a popup menu)
                                    foreach (ToolsData howToolData in toolData.SubOrHowTools)
                                    {
                                        // Children without a registered root tool are skipped
                                        // rather than created here.
                                        if(this.toolbarsManager.Tools.Exists(howToolData.ToolID.ToString()))
                                            ((PopupMenuTool)menuTool).Tools.Add(this.toolbarsManager.Tools[howToolData.ToolID.ToString()]);
                                    }
                                }
                                else
                                {
                                    // add the tool directly
                                    if (this.toolbarsManager.Tools.Exists(toolData.ToolID.ToString()))
                                        parentRibbonMenu.Tools.Add(this.toolbarsManager.Tools[toolData.ToolID.ToString()]);
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                // Hands back exactly the flag this call's BeginToolbarUpdate returned, also after
                // the early returns above.
                EndToolbarUpdate(appInit);
            }
        }

        /// <summary>
        /// Sets Enabled on SharedProps, so every instance of the tool changes together. An empty
        /// Guid is rejected with an exception, and an id that FindMainToolbarToolById cannot find
        /// is a no-op.
        /// </summary>
        public void CategoryEnableTool(Guid guid, bool enable)
        {
            if (guid == Guid.Empty)
                throw new BaseArgumentOutOfRangeException("guid");

            ToolBase tool = FindMainToolbarToolById(guid.ToString());
            if (tool != null)
            {
                tool.SharedProps.Enabled = enable;
            }
        }

        /// <summary>
        /// Unlike the Guid overload, this reads the manager's root tools directly by key instead of
        /// going through FindMainToolbarToolById; only the empty string is rejected.
        /// </summary>
        public void CategoryEnableTool(string guidString, bool enable)
        {
            if (guidString == string.Empty)
                throw new BaseArgumentOutOfRangeException("guidString");

            ToolBase tool = toolbarsManager.Tools[guidString];
            if (tool != null)
            {
                tool.SharedProps.Enabled = enable;
            }
        }

        /// <summary>
        /// Builds a root tool keyed by ButtonGuid and places an instance on the secondary toolbar.
        /// An unknown ButtonType returns before anything is added. A key already present in the
        /// manager is left alone, so repeated calls with the same Guid add the button once.
        /// Exceptions while adding are shown in a message box instead of being thrown to the
        /// caller.
        /// </summary>
        public void AddTemporaryHowButton(ButtonDescriptor buttonDescriptor)
        {
            Appearance appearance2 = new Appearance();
            ToolBase tool;
            if (buttonDescriptor.ButtonType == ButtonType.StateButton)
            {
                tool = new StateButtonTool(buttonDescriptor.ButtonGuid.ToString());
            }
            else if (buttonDescriptor.ButtonType == ButtonType.Button)
            {
                tool = new ButtonTool(buttonDescriptor.ButtonGuid.ToString());
            }
            else if (buttonDescriptor.ButtonType == ButtonType.PopupMenu)
            {
                tool = new PopupMenuTool(buttonDescriptor.ButtonGuid.ToString());
            }
            else
                return;
            appearance2.Image = buttonDescriptor.ButtonImage;
            tool.SharedProps.AppearancesSmall.Appearance = appearance2;
            // Example: a tooltip of "Offset" gives the caption "tempOffset", which the customizer
            // caption then copies.
            tool.SharedProps.Caption = "temp" + buttonDescriptor.ToolTip;
            tool.SharedProps.CustomizerCaption = tool.SharedProps.Caption;
            tool.InstanceProps.Visible = DefaultableBoolean.True;
            try
            {
                if (!this.toolbarsManager.Tools.Exists(tool.Key))
                {
                    this.toolbarsManager.Tools.Add(tool);
                    this.secondaryToolbar.Tools.AddTool(tool.Key);
                }
            }
            catch (Exception e2)
            {
                MessageBox.Show(e2.Message);
            }
        }

        /// <summary>
        /// Removes the secondary-toolbar instance first and then the root tool from the manager. A
        /// Guid with no matching key is a no-op, and any root tool on that key is removed, whether
        /// or not AddTemporaryHowButton created it.
        /// </summary>
        public void RemoveTemporaryHowButton(Guid guid)
        {
            if (guid == Guid.Empty)
                throw new BaseArgumentException("Empty Guid not accepted.", "guid");

            string guidString = guid.ToString();
            if (this.toolbarsManager.Tools.Exists(guidString))
            {
                ToolBase tool = this.toolbarsManager.Tools[guidString];
                if (tool != null)
                {
                    this.secondaryToolbar.Tools.Remove(tool);
                    this.toolbarsManager.Tools.Remove(tool);
                }
            }
        }

        /// <summary>
        /// Reads the active document's modification flags, selected objects and single-group state,
        /// then sets the visibility of known secondary-toolbar buttons and of the edit-selection
        /// ribbon tab. With no active document, mods stays NoModification, selObjs stays null and
        /// singleGroup stays false.
        /// </summary>
        public void UpdateModificationHowButtons(bool updateToolbarsManager)
        {
            Document activeDoc = Application.ActiveDocument;
            BaseObjectCollList selObjs = null;
            Modifications mods = Modifications.NoModification;
            bool singleGroup = false;
            if (activeDoc != null)
            {
                mods = activeDoc.GetSelectedObjectsModifications();
                selObjs = activeDoc.SelectedObjects;
                singleGroup = activeDoc.SelectedObjectsAreOneGroup;
            }

            bool appInit = true;
            try
            {
                appInit = BeginToolbarUpdate();

                // Each tool is matched by key; tools whose key is not listed keep their current
                // visibility. The point variants share the condition of their plain counterparts.
                foreach (ToolBase t in this.secondaryToolbar.Tools)
                {
                    if (t.Key == "MoveSelection" || t.Key == "MoveSelectionPoint")
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.BasicModifyAble));
                    }
                    else if (t.Key == "RotateSelectionViewPlane" || t.Key == "RotateSelectionPointViewPlane") // rotate in view-plane
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.RotateViewPlaneAble));
                    }
                    else if (t.Key == "RotateSelectionXAxis" || t.Key == "RotateSelectionXPointAxis")  // rotate about x-axis
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.RotateXAble));
                    }
                    else if (t.Key == "RotateSelectionYAxis" || t.Key == "RotateSelectionYPointAxis")  // rotate about y-axis
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.RotateYAble));
                    }
                    else if (t.Key == "RotateSelectionZAxis" || t.Key == "RotateSelectionZPointAxis")  // rotate about z-axis
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.RotateZAble));
                    }
                    else if (t.Key == "DrawingPriorityMax" || t.Key == "DrawingPriorityMin" || t.Key == "DrawingPriorityUp" || t.Key == "DrawingPriorityDown")
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.PriorityAble));
                    }
                    else if (t.Key == "GroupObjects")
                    {
                        // Example: three selected objects that are not one group show
                        // GroupObjects. If those three form one group, GroupObjects is hidden and
                        // UngroupObjects is shown instead.
                        SetToolVisible(t, selObjs != null && selObjs.Count > 1 && !singleGroup);
                    }
                    else if (t.Key == "UngroupObjects")
                    {
                        SetToolVisible(t, singleGroup);
                    }
                    else if (t.Key == "MultiCopySelection")
                    {
                        // Multi-copy needs the copy flag and exactly one selected object.
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.CopyAble) && selObjs != null && selObjs.Count == 1);
                    }
                    else if (t.Key == "CopySelectionPoint")
                    {
                        // Both flags are required, so a selection that is modifiable but lacks a
                        // dynamic cut point hides this button.
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.BasicModifyAble) && FlagSet.AnyFlagsSet(mods, Modifications.DynamicCutPoint));
                    }
                    else if (t.Key == "AssignProperties")
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.AssignPropertiesAble) && selObjs != null && selObjs.Count == 1);
                    }
                    else if (t.Key == "MirrorAxis")
                    {
                        // The axis mirror only requires a selection list, while the center
                        // variants below also require exactly one object.
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.MirrorAble) && selObjs != null);
                    }
                    else if (t.Key == "MirrorAtCenter")
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.MirrorAble) && selObjs != null && selObjs.Count == 1);
                    }
                    else if (t.Key == "MirrorCopyCenter")
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.MirrorAble) && selObjs != null && selObjs.Count == 1);
                    }
                    else if (t.Key == "MirrorCopyAxis")
                    {
                        SetToolVisible(t, FlagSet.AnyFlagsSet(mods, Modifications.MirrorAble) && selObjs != null);
                    }
                }
                // The tab that was selected before is remembered unless it is the edit-selection
                // tab itself. Example: the user is on another tab and selects something
                // modifiable, so that tab's key is saved and the edit tab is shown and selected.
                // When a later selection has no modifications, the edit tab is hidden and the
                // saved tab is selected again.
                if (this.toolbarsManager.Ribbon.Tabs.Exists("RibbonEditSelection"))
                {
                    // save the current selected tab if it is not the edit selection one
                    if (toolbarsManager.Ribbon.SelectedTab.Key != "RibbonEditSelection")
                        previousRibbonTabKey = this.toolbarsManager.Ribbon.SelectedTab.Key;
                    // auto show/hide the edit selection ribbon tab
                    this.toolbarsManager.Ribbon.Tabs["RibbonEditSelection"].Visible = (int)mods > 0;
                    // select the appropriate tab page
                    if (mods > 0)
                    {
                        this.toolbarsManager.Ribbon.SelectedTab = this.toolbarsManager.Ribbon.Tabs["RibbonEditSelection"];
                    }
                    else
                    {
                        this.toolbarsManager.Ribbon.SelectedTab = this.toolbarsManager.Ribbon.Tabs[previousRibbonTabKey];
                    }
                }
            }
            finally
            {
                EndToolbarUpdate(appInit);
            }
        }

        /// <summary>
        /// Aborts the active tool, checks the selection-mode button on mainToolbar2, hides
        /// temporary tools, then shows, enables and checks the SelectHow1 button. It finishes by
        /// refreshing the modification buttons. That nested call opens its own toolbar update
        /// inside this one, and each call passes its own Begin result to its own End.
        /// </summary>
        public void SetSelectionMode(bool updateToolbarsManager)
        {
            bool appInit = true;
            try
            {
                appInit = BeginToolbarUpdate();

                // abort the active tool
                AbortActiveTool();

                // check the selection mode button on the main toolbar
                SetCheckedTool(selectionModeButton, mainToolbar2, false);

                // hide the temporary tools
                HideTemporaryTools();

                // show the selection how button
                foreach (ToolBase t in this.secondaryToolbar.Tools)
                {
                    // Only the first tool keyed SelectHow1 is handled, and the loop stops there;
                    // the cast assumes that tool is a StateButtonTool.
                    if (t.Key == "SelectHow1")
                    {
                        t.InstanceProps.Visible = DefaultableBoolean.True;
                        t.SharedProps.Enabled = true;
                        // The button is recorded in hiddenTools after it is made visible and
                        // enabled, and before it is checked.
                        this.hiddenTools.Add(t);
                        ((StateButtonTool)t).Checked = true;
                        break;
                    }
                }
                // update modification buttons
                UpdateModificationHowButtons(false);
            }
            finally
            {
                // Closes the update opened at the start of this method after the nested
                // modification-button refresh has closed its own.
                EndToolbarUpdate(appInit);
            }
        }

        #endregion
        #endregion

    }
}
