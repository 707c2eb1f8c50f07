/*
 * Registers plug-in tools into per-category image lists and tool trees, and mirrors them as
 * toolbar and ribbon tools on the main form. It also enables tools by Guid, adds and removes
 * temporary buttons, and refreshes selection-dependent buttons from the active document. Tools are
 * keyed by the text of their Guid, so lookups in fn's Tools collection, Exists checks and removal
 * all depend on that key. Each method that changes several tools takes a value from fu() first and
 * hands it back to fu in a finally block. SetSelectionMode ends by calling
 * UpdateModificationHowButtons, so the selection mode and the modification buttons are refreshed
 * together.
 */
using System;
using System.Windows.Forms;


namespace Brivelin.ZenlaFen {
    public partial class MDIParent : System.Windows.Forms.Form, Brivelin.CyCore.IMDIParent {
        
        /// <summary>
        /// Copies the images of toolData and of up to two nested levels of its children into the
        /// category's image list. It then attaches toolData either at the top level of the category
        /// or under a parent tool. The parent is searched for among the top-level tools and their
        /// direct children.
        /// </summary>
        public void CategoryAddTool(System.Guid categoryID, System.Guid parentToolID, System.Windows.Forms.ImageList toolImages, Brivelin.CyCore.PlugIn.ToolsData toolData, Brivelin.CyCore.ApplicationRibbonTabs ribbon, string ribbonGroupKey) {
            // A null image list or null tool data returns silently before anything is changed.
            if (((toolImages == null) 
                        || (toolData == null))) {
                return;
            }
            bool wasUpdateToolbarsManagerEnabled = true;
            try {
                // The value returned here is passed back to fu in the finally block, so it is
                // handed back on every path out, including the early returns and any exception.
                wasUpdateToolbarsManagerEnabled = this.fu();
                // An unknown category ID, or an entry that is not CategoryToolsData, makes the
                // `as` cast yield null, and the method returns without adding anything.
                Brivelin.CyCore.PlugIn.CategoryToolsData categoryToolsData = this.cs[categoryID] as Brivelin.CyCore.PlugIn.CategoryToolsData;
                if ((categoryToolsData == null)) {
                    return;
                }
                // The index is rewritten from toolImages' numbering to the category list's
                // numbering. For example, index 3 in toolImages, added to a category list that
                // already holds 5 images, returns 5, and ToolImageIndex becomes 5.
                toolData.ToolImageIndex = categoryToolsData.CategoryAndToolsImageList.Images.Add(toolImages.Images[toolData.ToolImageIndex], toolImages.TransparentColor);
                if ((toolData.SubOrHowTools != null)) {
                    // Only children and grandchildren are remapped here; any deeper level keeps
                    // the index it came with.
                    Brivelin.CyCore.PlugIn.IToolsDataEnumerator toolsDataEnumerator = toolData.SubOrHowTools.GetEnumerator();
                    try {
                        while (toolsDataEnumerator.MoveNext()) {
                            Brivelin.CyCore.PlugIn.ToolsData subHowToolData = toolsDataEnumerator.Current;
                            subHowToolData.ToolImageIndex = categoryToolsData.CategoryAndToolsImageList.Images.Add(toolImages.Images[subHowToolData.ToolImageIndex], toolImages.TransparentColor);
                            if ((subHowToolData.SubOrHowTools != null)) {
                                foreach (Brivelin.CyCore.PlugIn.ToolsData subSubHowToolData in subHowToolData.SubOrHowTools) {
                                    subSubHowToolData.ToolImageIndex = categoryToolsData.CategoryAndToolsImageList.Images.Add(toolImages.Images[subSubHowToolData.ToolImageIndex], toolImages.TransparentColor);
                                }
                            }
                        }
                    }
                    finally {
                        // Disposes the enumerator when it implements IDisposable, as a foreach
                        // loop would.
                        System.IDisposable disposable = (toolsDataEnumerator as System.IDisposable);
                        if ((disposable != null)) {
                            disposable.Dispose();
                        }
                    }
                }
                if ((categoryToolsData.CategoryTools == null)) {
                    // Created on first use, so every later path can Add to CategoryTools without a
                    // null check.
                    categoryToolsData.CategoryTools = new Brivelin.CyCore.PlugIn.ToolsDataList(1);
                }
                // Guid.Empty as parent ID means toolData becomes a top-level tool of the category.
                if ((parentToolID == System.Guid.Empty)) {
                    categoryToolsData.CategoryTools.Add(toolData);
                    bool ribbonToolAdded = false;
                    // ribbonToolAdded is passed by reference, but its value is not read after the
                    // call.
                    this.fs(ref ribbonToolAdded, categoryToolsData.CategoryAndToolsImageList, toolData, ribbon, ribbonGroupKey);
                }
                else {
                    Brivelin.CyCore.PlugIn.ToolsData parentToolData;
                    // Tries the top-level tools first; if that finds nothing, the loop below
                    // checks each top-level tool's direct children and stops at the first match.
                    parentToolData = categoryToolsData.CategoryTools[parentToolID];
                    if ((parentToolData == null)) {
                        Brivelin.CyCore.PlugIn.ToolsData categoryTool;
                        foreach (Brivelin.CyCore.PlugIn.ToolsData categoryTool_loopVariable in categoryToolsData.CategoryTools) {
                            categoryTool = categoryTool_loopVariable;
                            if ((categoryTool.SubOrHowTools != null)) {
                                parentToolData = categoryTool.SubOrHowTools[parentToolID];
                                if ((parentToolData != null)) {
                                    break;
                                }
                            }
                        }
                    }
                    // A parent not found at either level ends the method; images already appended
                    // to the category list remain there.
                    if ((parentToolData == null)) {
                        return;
                    }
                    bool createPressed = false;
                    // createPressed is true only when toolData is the parent's first child,
                    // because the child list is created just below; it is passed on in the
                    // non-popup branch.
                    if ((parentToolData.SubOrHowTools == null)) {
                        createPressed = true;
                        parentToolData.SubOrHowTools = new Brivelin.CyCore.PlugIn.ToolsDataList(1);
                    }
                    // Fetched before the branches because the ribbon mirror further down builds
                    // its keys from this tab's Key.
                    Infragistics.Win.UltraWinToolbars.RibbonTab ribbonTab = this.fs(ribbon);
                    // toolData joins the parent's data list before any GUI tool exists, so an
                    // unsupported tool type returning below still leaves it in the list.
                    parentToolData.SubOrHowTools.Add(toolData);
                    // A parent of type PopupMenu gets a GUI tool for toolData built and inserted
                    // here; other parent types are handled in the else branch.
                    if ((parentToolData.ToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.PopupMenu)) {
                        // The parent's GUI tool is found in ee by the parent Guid text and is
                        // later cast to PopupMenuTool, which throws if it is some other tool type.
                        Infragistics.Win.UltraWinToolbars.ToolBase guiParentTool = ee.Tools[parentToolID.ToString()];
                        Infragistics.Win.Appearance newToolAppearance = new Infragistics.Win.Appearance();
                        Infragistics.Win.UltraWinToolbars.ToolBase newTool;
                        // The new tool's key is toolData's Guid text, which is the same key that
                        // CategoryEnableTool and the Exists checks below use.
                        if ((toolData.ToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.State)) {
                            newTool = new Infragistics.Win.UltraWinToolbars.StateButtonTool(toolData.ToolID.ToString());
                        }
                        else if ((toolData.ToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.Action)) {
                            newTool = new Infragistics.Win.UltraWinToolbars.ButtonTool(toolData.ToolID.ToString());
                        }
                        else if ((toolData.ToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.PopupMenu)) {
                            newTool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(toolData.ToolID.ToString());
                        }
                        else {
                            // Any tool type other than State, Action or PopupMenu stops here
                            // without creating a GUI tool.
                            return;
                        }
                        // Uses the index that was remapped above, so the image comes from the
                        // category list and not from toolImages.
                        newToolAppearance.Image = categoryToolsData.CategoryAndToolsImageList.Images[toolData.ToolImageIndex];
                        newTool.SharedProps.AppearancesSmall.Appearance = newToolAppearance;
                        newTool.SharedProps.Caption = toolData.ToolName;
                        newTool.SharedProps.CustomizerCaption = toolData.ToolName;
                        // A state button is checked only when toolData is the first entry of its
                        // parent's SubOrHowTools list.
                        if (((parentToolData.SubOrHowTools != null) 
                                    && ((toolData == parentToolData.SubOrHowTools[0]) 
                                    && (newTool is Infragistics.Win.UltraWinToolbars.StateButtonTool)))) {
                            ((Infragistics.Win.UltraWinToolbars.StateButtonTool)(newTool)).Checked = true;
                        }
                        // The tool goes into fn's root collection first; AddTool then places an
                        // instance in the parent popup by key, and that key must already be
                        // present.
                        this.fn.Tools.Add(newTool);
                        Infragistics.Win.UltraWinToolbars.ToolBase newGUIPopupTool = ((Infragistics.Win.UltraWinToolbars.PopupMenuTool)(guiParentTool)).Tools.AddTool(newTool.Key);
                        // FirstInGroup is applied to this popup instance only, so the separator
                        // appears before it in this menu.
                        if (((newGUIPopupTool != null) 
                                    && toolData.FirstInGroup)) {
                            newGUIPopupTool.InstanceProps.IsFirstInGroup = true;
                        }
                        // A child that has children of its own is passed to fs with no ribbon and
                        // an empty group key.
                        if ((toolData.SubOrHowTools != null)) {
                            this.fs(categoryToolsData.CategoryAndToolsImageList, toolData, null, default(Brivelin.CyCore.ApplicationRibbonTabs), string.Empty);
                        }
                    }
                    else {
                        // Parents that are not popup menus pass createPressed to fs, with no
                        // ribbon and a null group key.
                        this.fs(categoryToolsData.CategoryAndToolsImageList, toolData, createPressed, null, default(Brivelin.CyCore.ApplicationRibbonTabs), null);
                    }
                    // The ribbon mirror is decided by RibbonToolType, separately from ToolType, so
                    // one parent can take either branch above and this one as well.
                    if ((parentToolData.RibbonToolType == Brivelin.CyCore.PlugIn.ToolsData.TypeOfTool.PopupMenu)) {
                        Infragistics.Win.UltraWinToolbars.ToolBase guiParentTool;
                        // Without a ribbon there is no ribbon parent. Otherwise the ribbon key is
                        // the tab key followed directly by the parent Guid text.
                        if ((ribbon != default(Brivelin.CyCore.ApplicationRibbonTabs))) {
                            guiParentTool = this.fn.Tools[(ribbonTab.Key + parentToolID)];
                        }
                        else {
                            guiParentTool = null;
                        }
                        if ((guiParentTool != null)) {
                            Infragistics.Win.UltraWinToolbars.PopupMenuTool guiPopupTool = (guiParentTool as Infragistics.Win.UltraWinToolbars.PopupMenuTool);
                            if ((guiPopupTool != null)) {
                                // A child that has at least one sub-tool becomes a nested ribbon
                                // popup keyed by the tab key plus its own ID. It is filled with
                                // the already existing tools whose keys match its children's IDs,
                                // and children with no such tool are skipped.
                                if (((toolData.SubOrHowTools != null) 
                                            && (toolData.SubOrHowTools.Count > 0))) {
                                    Infragistics.Win.UltraWinToolbars.PopupMenuTool newGUIPopupTool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(ribbonTab.Key + toolData.ToolID);
                                    Infragistics.Win.Appearance newToolAppearance = new Infragistics.Win.Appearance();
                                    newToolAppearance.Image = categoryToolsData.CategoryAndToolsImageList.Images[toolData.ToolImageIndex];
                                    newGUIPopupTool.SharedProps.AppearancesSmall.Appearance = newToolAppearance;
                                    newGUIPopupTool.SharedProps.Caption = toolData.ToolName;
                                    newGUIPopupTool.SharedProps.CustomizerCaption = toolData.ToolName;
                                    this.fn.Tools.Add(newGUIPopupTool);
                                    guiPopupTool.Tools.Add(newGUIPopupTool);
                                    Brivelin.CyCore.PlugIn.ToolsData subHowToolData;
                                    foreach (Brivelin.CyCore.PlugIn.ToolsData subHowToolData_loopVariable in toolData.SubOrHowTools) {
                                        subHowToolData = subHowToolData_loopVariable;
                                        if (this.fn.Tools.Exists(subHowToolData.ToolID.ToString())) {
                                            newGUIPopupTool.Tools.Add(this.fn.Tools[subHowToolData.ToolID.ToString()]);
                                        }
                                    }
                                }
                                else {
                                    // A child without sub-tools is placed in the ribbon popup only
                                    // if a tool keyed by its ID already exists.
                                    if (this.fn.Tools.Exists(toolData.ToolID.ToString())) {
                                        guiPopupTool.Tools.Add(this.fn.Tools[toolData.ToolID.ToString()]);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            finally {
                this.fu(wasUpdateToolbarsManagerEnabled);
            }
        }
        
        /// <summary>
        /// Toggles the Enabled state shared by all instances of the tool keyed by this Guid's text.
        /// Guid.Empty throws, and a lookup that yields null changes nothing.
        /// </summary>
        public void CategoryEnableTool(System.Guid guid, bool enable) {
            if ((guid == System.Guid.Empty)) {
                throw new Brivelin.PrilaZo.BaseArgumentOutOfRangeException("guid");
            }
            string toolID = guid.ToString();
            Infragistics.Win.UltraWinToolbars.ToolBase toolBase = this.fn.Tools[toolID];
            if ((toolBase != null)) {
                toolBase.SharedProps.Enabled = enable;
            }
        }
        
        /// <summary>
        /// Builds a state, action or popup button from the descriptor, keyed by its Guid, and adds
        /// it to fn's collection and to ef. An unknown ButtonType returns without adding anything.
        /// </summary>
        public void AddTemporaryHowButton(Brivelin.CyGUI.ButtonDescriptor buttonDescriptor) {
            Infragistics.Win.Appearance toolAppearance = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinToolbars.ToolBase tempHowTool;
            if ((buttonDescriptor.ButtonType == Brivelin.CyGUI.ButtonType.State)) {
                tempHowTool = new Infragistics.Win.UltraWinToolbars.StateButtonTool(buttonDescriptor.ButtonGuid.ToString());
            }
            else if ((buttonDescriptor.ButtonType == Brivelin.CyGUI.ButtonType.Action)) {
                tempHowTool = new Infragistics.Win.UltraWinToolbars.ButtonTool(buttonDescriptor.ButtonGuid.ToString());
            }
            else if ((buttonDescriptor.ButtonType == Brivelin.CyGUI.ButtonType.PopupMenu)) {
                tempHowTool = new Infragistics.Win.UltraWinToolbars.PopupMenuTool(buttonDescriptor.ButtonGuid.ToString());
            }
            else {
                return;
            }
            toolAppearance.Image = buttonDescriptor.ButtonImage;
            tempHowTool.SharedProps.AppearancesSmall.Appearance = toolAppearance;
            // The caption is "temp" followed directly by the tooltip; a tooltip "Trim" gives the
            // caption "tempTrim".
            tempHowTool.SharedProps.Caption = "temp" + buttonDescriptor.ToolTip;
            tempHowTool.SharedProps.CustomizerCaption = tempHowTool.SharedProps.Caption;
            tempHowTool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
            try {
                // A key that already exists is not added again, so calling twice with the same
                // Guid adds one button.
                if ((!this.fn.Tools.Exists(tempHowTool.Key))) {
                    this.fn.Tools.Add(tempHowTool);
                    this.ef.Tools.AddTool(tempHowTool.Key);
                }
            }
            catch (System.Exception ex) {
                // Any exception from adding the tool is shown in a message box rather than passed
                // to the caller.
                MessageBox.Show(ex.Message);
            }
        }
        
        /// <summary>
        /// Removes a temporary button by its Guid. Guid.Empty throws, and a Guid with no tool is
        /// ignored.
        /// </summary>
        public void RemoveTemporaryHowButton(System.Guid guid) {
            if ((guid == System.Guid.Empty)) {
                throw new Brivelin.PrilaZo.BaseArgumentException("Empty Guid not accepted.", "guid");
            }
            string toolID = guid.ToString();
            if (this.fn.Tools.Exists(toolID)) {
                Infragistics.Win.UltraWinToolbars.ToolBase toolBase = this.fn.Tools[toolID];
                if ((toolBase != null)) {
                    // The instance is removed from ef before the tool is removed from fn's root
                    // collection.
                    this.ef.Tools.Remove(toolBase);
                    this.fn.Tools.Remove(toolBase);
                }
            }
        }
        
        /// <summary>
        /// Reads the modification flags, the selection and the grouping state from the active
        /// document and passes each known tool in ef to fs along with a bool. With no active
        /// document, the flags stay at their default, the selection is null and grouping is false,
        /// so every mapped key gets false.
        /// </summary>
        public void UpdateModificationHowButtons(bool updateToolbarsManager) {
            Brivelin.CyCore.Document activeDocument = Brivelin.CyCore.Application.ActiveDocument;
            Brivelin.CyCore.Collections.BaseObjectCollList selectedObjects = null;
            Brivelin.CyCore.Modifications selectedObjectsModifications = default(Brivelin.CyCore.Modifications);
            bool selectedObjectsAreOneGroup = false;
            if ((activeDocument != null)) {
                selectedObjectsModifications = activeDocument.GetSelectedObjectsModifications();
                selectedObjects = activeDocument.SelectedObjects;
                selectedObjectsAreOneGroup = activeDocument.SelectedObjectsAreOneGroup;
            }
            bool wasUpdateToolbarsManagerEnabled = true;
            try {
                wasUpdateToolbarsManagerEnabled = this.fu();
                Infragistics.Win.UltraWinToolbars.ToolBase tool;
                Infragistics.Win.UltraWinToolbars.ToolEnumerator toolEnumerator = this.ef.Tools.GetEnumerator();
                try {
                    while (toolEnumerator.MoveNext()) {
                        tool = toolEnumerator.Current;
                        // Each pair of keys, the plain one and the Point variant, is tested
                        // against the same modification flag.
                        if (((tool.Key == "MoveSelection") 
                                    || (tool.Key == "MoveSelectionPoint"))) {
                            this.fs(tool, Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.MoveToViewXY));
                        }
                        else if (((tool.Key == "RotateSelectionViewPlane") 
                                    || (tool.Key == "RotateSelectionPointViewPlane"))) {
                            this.fs(tool, Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.RotateViewPlane));
                        }
                        else if (((tool.Key == "RotateSelectionXAxis") 
                                    || (tool.Key == "RotateSelectionXPointAxis"))) {
                            this.fs(tool, Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.RotateXAxis));
                        }
                        else if (((tool.Key == "RotateSelectionYAxis") 
                                    || (tool.Key == "RotateSelectionYPointAxis"))) {
                            this.fs(tool, Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.RotateYAxis));
                        }
                        else if (((tool.Key == "RotateSelectionZAxis") 
                                    || (tool.Key == "RotateSelectionZPointAxis"))) {
                            this.fs(tool, Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.RotateZAxis));
                        }
                        else if ((((tool.Key == "DrawingPriorityMax") 
                                    || ((tool.Key == "DrawingPriorityMin") 
                                    || ((tool.Key == "DrawingPriorityUp") 
                                    || (tool.Key == "DrawingPriorityDown")))))) {
                            this.fs(tool, Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.Draw));
                        }
                        else if ((tool.Key == "GroupObjects")) {
                            // True only for more than one selected object that is not already a
                            // single group. For example, 3 separate objects give true, and 1
                            // object or one group gives false.
                            this.fs(tool, (((selectedObjects != null) 
                                            && ((selectedObjects.Count > 1) 
                                            && (selectedObjectsAreOneGroup == false)))));
                        }
                        else if ((tool.Key == "UngroupObjects")) {
                            // Ungrouping follows the document's grouping flag alone, with no check
                            // on the count.
                            this.fs(tool, selectedObjectsAreOneGroup);
                        }
                        else if ((tool.Key == "MultiCopySelection")) {
                            // Needs the CopyToViewXY flag and exactly one selected object.
                            this.fs(tool, (Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.CopyToViewXY) 
                                            && ((selectedObjects != null) 
                                            && (selectedObjects.Count == 1))));
                        }
                        else if ((tool.Key == "CopySelectionPoint")) {
                            // Needs both the MoveToViewXY and the CopyToViewXY flags.
                            this.fs(tool, (Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.MoveToViewXY) 
                                            && Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.CopyToViewXY)));
                        }
                        else if ((tool.Key == "AssignProperties")) {
                            // Needs the Coordinates flag and exactly one selected object.
                            this.fs(tool, (Brivelin.PrilaZo.FlagSet.AnyFlagsSet(selectedObjectsModifications, Brivelin.CyCore.Modifications.Coordinates) 
                                            && ((selectedObjects != null) 
                                            && (selectedObjects.Count == 1))));
                        }
                    }
                }
                finally {
                    System.IDisposable disposable = (toolEnumerator as System.IDisposable);
                    if ((disposable != null)) {
                        disposable.Dispose();
                    }
                }
                // Before switching, dv stores the key of the current tab unless the selection tab
                // is the current one. For example, with tab A showing and a selection that has
                // flags, dv becomes A and the selection tab is shown and selected. When the flags
                // drop to zero, the selection tab is hidden and A is selected again.
                if (fn.Ribbon.Tabs.Exists("RibbonEditSelection")) {
                    if ((fn.Ribbon.SelectedTab.Key != "RibbonEditSelection")) {
                        dv = fn.Ribbon.SelectedTab.Key;
                    }
                    // The tab is visible only when the modification flags, read as an int, are
                    // greater than zero.
                    fn.Ribbon.Tabs["RibbonEditSelection"].Visible = ((int)(selectedObjectsModifications) > 0);
                    if (((int)(selectedObjectsModifications) > 0)) {
                        fn.Ribbon.SelectedTab = fn.Ribbon.Tabs["RibbonEditSelection"];
                    }
                    else {
                        this.fn.Ribbon.SelectedTab = this.fn.Ribbon.Tabs[dv];
                    }
                }
            }
            finally {
                fu(wasUpdateToolbarsManagerEnabled);
            }
        }
        
        /// <summary>
        /// Calls e, fs and E in that order, then marks the first tool keyed "SelectHow1" in ef as
        /// visible, enabled and checked, and adds it to co. The cast requires that tool to be a
        /// StateButtonTool, or it throws InvalidCastException.
        /// </summary>
        public void SetSelectionMode(bool updateToolbarsManager) {
            bool wasUpdateToolbarsManagerEnabled = true;
            try {
                wasUpdateToolbarsManagerEnabled = this.fu();
                this.e();
                this.fs(this.ej, this.ee, false);
                this.E();
                Infragistics.Win.UltraWinToolbars.ToolBase tool;
                Infragistics.Win.UltraWinToolbars.ToolEnumerator toolEnumerator = this.ef.Tools.GetEnumerator();
                try {
                    while (toolEnumerator.MoveNext()) {
                        tool = toolEnumerator.Current;
                        if ((tool.Key == "SelectHow1")) {
                            tool.InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True;
                            tool.SharedProps.Enabled = true;
                            this.co.Add(tool);
                            ((Infragistics.Win.UltraWinToolbars.StateButtonTool)(tool)).Checked = true;
                            // Only the first "SelectHow1" tool is handled; the loop stops there.
                            break;
                        }
                    }
                }
                finally {
                    System.IDisposable disposable = (toolEnumerator as System.IDisposable);
                    if ((disposable != null)) {
                        disposable.Dispose();
                    }
                }
                // This nested call takes and hands back its own fu value inside the outer one, and
                // the modification buttons are refreshed after the selection tool is checked.
                this.UpdateModificationHowButtons(false);
            }
            finally {
                fu(wasUpdateToolbarsManagerEnabled);
            }
        }
    }
}
