/*
 * Adds, removes, enables and shows tools in the form's Infragistics toolbars, popup menus and
 * ribbon for callers that describe tools with ToolsData descriptors. Tools created here are keyed
 * by the string form of a Guid; each is added to the Tools collection of fn first and then placed
 * by key onto a toolbar, popup menu or ribbon group. ToolbarAddTool and its popup helper also
 * record each descriptor in di under that key. ToolbarAddTools flattens a descriptor tree's images
 * into one list depth-first, and ToolbarAddPopupToolSubTools hands them out in that same order.
 * Toolbar edits run between BeginSerenityUpdate and EndSerenityUpdate, and errors inside their try
 * blocks are logged, while the argument checks before those blocks throw.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinStatusBar;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : System.Windows.Forms.Form, Torvolio.CyCore.IMDIParent
    {
        /// <summary>
        /// Changes a tool found by key in fn.Tools and ignores keys that are not there. Disabled
        /// and Enabled set only the Enabled flag, and Hidden and Visible set only the Visible flag,
        /// so a hidden tool keeps its enabled state and the reverse. Any other state value does
        /// nothing. SharedProps are shared by all instances of the tool, so every toolbar, menu or
        /// ribbon copy changes together.
        /// </summary>
        public void EditToolButtonState(string key, Torvolio.CyPlugIn.ToolButtonState buttonState)
        {
            if (this.fn.Tools.Exists(key))
            {
                if (buttonState == Torvolio.CyPlugIn.ToolButtonState.Disabled)
                {
                    this.fn.Tools[key].SharedProps.Enabled = false;
                }
                else if (buttonState == Torvolio.CyPlugIn.ToolButtonState.Enabled)
                {
                    this.fn.Tools[key].SharedProps.Enabled = true;
                }
                else if (buttonState == Torvolio.CyPlugIn.ToolButtonState.Hidden)
                {
                    this.fn.Tools[key].SharedProps.Visible = false;
                }
                else if (buttonState == Torvolio.CyPlugIn.ToolButtonState.Visible)
                {
                    this.fn.Tools[key].SharedProps.Visible = true;
                }
            }
        }

        #region Interface implementation: IMainWorkSpace

        /// <summary>
        /// Builds one image list per top-level descriptor and adds that tool to the application
        /// toolbar named in toolbarToolsData. A failure on one tool is logged and the loop moves on
        /// to the next. The outer catch only sees errors raised while enumerating ToolbarTools.
        /// </summary>
        public void ToolbarAddTools(Torvolio.CyCore.PlugIn.ToolbarToolsData toolbarToolsData)
        {
            try
            {
                foreach (Torvolio.CyCore.PlugIn.ToolsData toolDescriptor in toolbarToolsData.ToolbarTools)
                {
                    // Index 0 of this list must be the tool's own image, because ToolbarAddTool
                    // uses toolImages[0] for the top-level tool and starts sub tools at offset 1.
                    List<Image> toolImages = new List<Image>();
                    if (toolbarToolsData.ToolbarToolsImageList != null && toolDescriptor.ToolImageIndex >= 0 && toolDescriptor.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count)
                    {
                        toolImages.Add(toolbarToolsData.ToolbarToolsImageList.Images[toolDescriptor.ToolImageIndex]);
                    }
                    
                    // For a submenu, the images of up to three nested levels are appended
                    // depth-first: each sub tool, then its how tools, then their sub tools.
                    // Example: a parent with index 2 whose sub tool A has index 0 with child B at
                    // index 5, followed by sub tool C at index 1, gives [img2, img0, img5, img1].
                    if (toolDescriptor.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Submenu)
                    {
                        if (toolDescriptor.SubOrHowTools != null && toolbarToolsData.ToolbarToolsImageList != null)
                        {
                            foreach (Torvolio.CyCore.PlugIn.ToolsData subTool in toolDescriptor.SubOrHowTools)
                            {
                                // Sub images are added only while the parent's own index is in
                                // range, so a submenu whose own image is missing gets an empty
                                // list and fails in ToolbarAddTool. A sub tool whose own index is
                                // out of range adds no image here.
                                if (toolDescriptor.ToolImageIndex >= 0 && toolDescriptor.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count && subTool.ToolImageIndex >= 0 && subTool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count) toolImages.Add(toolbarToolsData.ToolbarToolsImageList.Images[subTool.ToolImageIndex]);
                                if (subTool.SubOrHowTools != null)
                                {
                                    foreach (Torvolio.CyCore.PlugIn.ToolsData howTool in subTool.SubOrHowTools)
                                    {                                      
                                        if (toolDescriptor.ToolImageIndex >= 0 && toolDescriptor.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count && howTool.ToolImageIndex >= 0 && howTool.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count) toolImages.Add(toolbarToolsData.ToolbarToolsImageList.Images[howTool.ToolImageIndex]);
                                        if (howTool.SubOrHowTools != null)
                                        {
                                            foreach (Torvolio.CyCore.PlugIn.ToolsData subTool2 in howTool.SubOrHowTools)
                                            {                                              
                                                if (toolDescriptor.ToolImageIndex >= 0 && toolDescriptor.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count && subTool2.ToolImageIndex >= 0 && subTool2.ToolImageIndex < toolbarToolsData.ToolbarToolsImageList.Images.Count) toolImages.Add(toolbarToolsData.ToolbarToolsImageList.Images[subTool2.ToolImageIndex]);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // ToolbarAddTool throws when toolImages is empty, which happens when the image
                    // list is null or the tool's own index is out of range. The catch around the
                    // call logs it and the loop goes on with the next tool. Position -1
                    // appends.
                    try
                    {
                        // Position -1 always takes the append branch in ToolbarAddTool.
                        this.ToolbarAddTool(toolbarToolsData.ApplicationToolbar, toolImages, toolDescriptor, -1);
                    }
                    catch (Exception toolExp)
                    {
                        Torvolio.PrilaZo.Logging.Log(this, toolExp);
                    }
                }
            }
            catch (Exception exp)
            {
                Torvolio.PrilaZo.Logging.Log(this, exp);
            }
        }

        /// <summary>
        /// With checkUserSettings set, the request is dropped when it differs from the Visible
        /// option stored in the user config under "MDIParent" and then "Toolbar:" plus the enum's
        /// integer value. For example, value 3 reads "Toolbar:3". A missing option counts as false,
        /// so a request to show that toolbar is ignored. When the category itself is absent, the
        /// request goes through.
        /// </summary>
        public void ToolbarSetVisibility(Torvolio.CyCore.ApplicationToolbars toolbar, bool visible, bool checkUserSettings)
        {
            if (checkUserSettings)
            {
                Torvolio.PrilaZo.Configuration.CyConfigCategory cyConfigCategory = Torvolio.PrilaZo.GlobalConfig.UserConfig.Categories["MDIParent", false];
                if (cyConfigCategory != null)
                {
                    string categoryName = "Toolbar:" + ((int)toolbar).ToString();
                    if (cyConfigCategory.Categories != null && cyConfigCategory.Categories[categoryName] != null)
                    {
                        // The option value is cast straight to bool, so a stored value of any
                        // other type throws here.
                        bool toolbarVisible = cyConfigCategory.Categories[categoryName].Options["Visible"] != null && (bool)cyConfigCategory.Categories[categoryName].Options["Visible"].Value;
                        if (visible != toolbarVisible) return;
                    }
                }
            }
            this.dr = true;
            // The toolbar key is the enum member's own name, unlike ToolbarAddTool, which maps
            // members to fixed keys. A name with no matching toolbar is ignored.
            string toolbarName = toolbar.ToString();
            if (this.fn.Toolbars.Exists(toolbarName)) this.fn.Toolbars[toolbarName].Visible = visible;
            this.dr = false;
        }

        /// <summary>
        /// Creates one tool from a descriptor, registers it and places it on the chosen toolbar.
        /// The argument checks throw before the try block, so they reach the caller instead of the
        /// log.
        /// </summary>
        public void ToolbarAddTool(Torvolio.CyCore.ApplicationToolbars toolBar, List<Image> toolImages, Torvolio.CyCore.PlugIn.ToolsData toolDescriptor, int position)
        {
            if (toolImages.Count == 0) throw new Torvolio.PrilaZo.BaseArgumentNullException("toolImages");
            if (toolDescriptor == null) throw new Torvolio.PrilaZo.BaseArgumentNullException("toolDescriptor");
            if (toolDescriptor.ToolID == Guid.Empty) throw new Torvolio.PrilaZo.BaseArgumentException("toolDescriptor.ToolID is empty Guid!");

            // Starts as true so that the finally block has a value to restore even if
            // BeginSerenityUpdate itself throws.
            bool oldUpdateState = true;

            try
            {
                oldUpdateState = this.BeginSerenityUpdate();

                // Only Standard, Window, ToolBar3G, Taskbar and SimplePlugIn map to a toolbar. Any
                // other value returns with no change, and the finally block still restores the
                // update state.
                UltraToolbar toolbar = null;
                if (toolBar == Torvolio.CyCore.ApplicationToolbars.Standard)
                {
                    toolbar = this.fn.Toolbars["Standard"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.Window)
                {
                    toolbar = this.fn.Toolbars["Window"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.ToolBar3G)
                {
                    toolbar = this.fn.Toolbars["View3D"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.Taskbar)
                {
                    toolbar = this.fn.Toolbars["Taskbar"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.SimplePlugIn)
                {
                    toolbar = this.fn.Toolbars["SimplePlugIn"];
                }
                if (toolbar == null) return;

                // Only StateButton, Button and Submenu descriptors produce a tool; any other type
                // returns before anything is registered.
                ToolBase newTool = null;
                if (toolDescriptor.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.StateButton)
                {
                    newTool = new StateButtonTool(toolDescriptor.ToolID.ToString());
                }
                else if (toolDescriptor.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Button)
                {
                    newTool = new ButtonTool(toolDescriptor.ToolID.ToString());
                }
                else if (toolDescriptor.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.Submenu)
                {
                    newTool = new PopupMenuTool(toolDescriptor.ToolID.ToString());

                    // Starts at 1 because toolImages[0] is the popup's own image. The counter is
                    // passed by reference so that every level of recursion consumes the list in
                    // the same depth-first order ToolbarAddTools built it.
                    int initialOffsetToolImageIndex = 1;
                    this.ToolbarAddPopupToolSubTools(newTool, toolDescriptor.SubOrHowTools, toolImages, ref initialOffsetToolImageIndex);
                }

                if (newTool == null) return;

                Infragistics.Win.Appearance newToolAppearance = new Infragistics.Win.Appearance();
                // Cannot be out of range, because an empty list was rejected at the top of the
                // method.
                newToolAppearance.Image = toolImages[0];

                newTool.SharedProps.AppearancesSmall.Appearance = newToolAppearance;
                newTool.SharedProps.Caption = toolDescriptor.ToolName;
                newTool.SharedProps.CustomizerCaption = toolDescriptor.ToolName;

                if (toolDescriptor.DisplayStyle == Torvolio.CyCore.PlugIn.ToolsData.ToolStyle.ImageAndText)
                    newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;

                // Recorded under the Guid key, the same key ToolbarRemoveTool later matches when
                // it removes the entry.
                this.di.Add(new KeyValuePair<string, Torvolio.CyCore.PlugIn.ToolsData>(newTool.Key, toolDescriptor));

                // The tool must be in fn.Tools before this point, because the toolbar below adds
                // its entry by key.
                this.fn.Tools.Add(newTool);

                // The tool is inserted only when position lies within the current tool count;
                // otherwise it is appended. For example, with 5 tools, position 2 inserts at index
                // 2, while -1 or 7 appends as the sixth entry.
                UltraToolbarToolBase ultraToolbarToolBase = position >= 0 && position < toolbar.Tools.Count ? toolbar.Tools.InsertTool(position, newTool.Key) : toolbar.Tools.AddTool(newTool.Key);
                // InstanceProps marks only this toolbar instance as the start of a group, not
                // copies of the tool elsewhere.
                if (ultraToolbarToolBase != null && toolDescriptor.FirstInGroup) ultraToolbarToolBase.InstanceProps.IsFirstInGroup = true;
            }
            catch (Exception exp)
            {
                Torvolio.PrilaZo.Logging.Log(this, "ToolbarAddTool", exp, Torvolio.PrilaZo.LoggingType.Debug);
            }
            finally
            {
                this.EndSerenityUpdate(oldUpdateState);
            }
        }

        /// <summary>
        /// Places tools already in fn.Tools onto the Taskbar or SimplePlugin toolbar and/or a
        /// ribbon group. Any other toolbar value and any unmapped ribbon value simply skip that
        /// target.
        /// </summary>
        public void ToolbarAddExistingTools(List<string> toolkeys, Torvolio.CyCore.ApplicationToolbars toolbar, Torvolio.CyCore.ApplicationRibbonTabs ribbon, string ribbonGroupKey)
        {
            string toolbarName = null;
            switch (toolbar)
            {
                case Torvolio.CyCore.ApplicationToolbars.Taskbar: toolbarName = "Taskbar"; break;
                case Torvolio.CyCore.ApplicationToolbars.SimplePlugIn: toolbarName = "SimplePlugin"; break;
            }

            UltraToolbar toolbar0 = !string.IsNullOrEmpty(toolbarName) ? this.fn.Toolbars[toolbarName] : null;
            RibbonTab ribbonTab = GetRibbon(ribbon);
            // Uses the group named by ribbonGroupKey when the key is given and exists, otherwise
            // the tab's first group, and null for a tab with no groups or no tab at all.
            RibbonGroup ribbonGroup = ribbonTab == null ? null : (!string.IsNullOrEmpty(ribbonGroupKey) && ribbonTab.Groups.Exists(ribbonGroupKey) ? ribbonTab.Groups[ribbonGroupKey] : (ribbonTab.Groups.Count > 0 ? ribbonTab.Groups[0] : null));
            foreach (string toolKey in toolkeys)
            {
                if (this.fn.Tools.Exists(toolKey))
                {
                    if (toolbar0 != null) toolbar0.Tools.Add(this.fn.Tools[toolKey]);
                    // The tool goes into the group named by ribbonGroupKey, or the first group of
                    // the tab when that key is not found; a tab without groups gets nothing.
                    // Keys not in fn.Tools are skipped silently.
                    if (ribbonGroup != null) ribbonGroup.Tools.Add(this.fn.Tools[toolKey]);
                }
                // Once the toolbar holds at least one tool, it is listed for the user; this is
                // checked after every key, including skipped ones.
                if (toolbar0 != null && toolbar0.Tools.Count > 0) toolbar0.ShowInToolbarList = true;
            }
        }

        /// <summary>
        /// The value "None" means no ribbon placement. Otherwise the tab and group are created if
        /// needed before the tool is checked, so they exist even when toolKey is not in fn.Tools.
        /// </summary>
        public void RibbonTabAddExistingTool(string toolKey, string ribbonTabKey, string ribbonGroupKey)
        {
            if (ribbonTabKey == "None") return;

            RibbonTab ribbonTab; RibbonGroup ribbonGroup;
            CreateRibbonIfMissed(out ribbonTab, out ribbonGroup, ribbonTabKey, ribbonGroupKey);

            if (this.fn.Tools.Exists(toolKey))
            {
                // After CreateRibbonIfMissed the group exists, so this check passes whenever the
                // key could be created.
                if (ribbonTab.Groups.Exists(ribbonGroupKey))
                {
                    ribbonTab.Groups[ribbonGroupKey].Tools.Add(this.fn.Tools[toolKey]);
                }
            }
        }

        /// <summary>
        /// Returns on "None" like the public overload and then forwards to it.
        /// </summary>
        private void RibbonTabAddExistingTool(string toolKey, string ribbonTabKey, string ribbonGroupKey, Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool)
        {
            if (ribbonTabKey == "None") return;
            RibbonTabAddExistingTool(toolKey, ribbonTabKey, ribbonGroupKey);
        }

        /// <summary>
        /// Adds a group only to a tab that already exists; a missing tab is never created here. A
        /// group whose GroupId already exists is left as it is, caption included.
        /// </summary>
        public void RibbonTabAddGroup(string ribbonTabKey, Torvolio.CyCore.PlugIn.RibbonGroupData newGroup, ImageList imageList)
        {
            if (!this.fn.Ribbon.Tabs.Exists(ribbonTabKey)) return;
            RibbonTab ribbonTab = this.fn.Ribbon.Tabs[ribbonTabKey];
            RibbonGroup ribbonGroup = null;
            if (!ribbonTab.Groups.Exists(newGroup.GroupId))
            {
                ribbonGroup = new RibbonGroup(newGroup.GroupId);
                ribbonGroup.Caption = newGroup.GroupText;
                ribbonTab.Groups.Add(ribbonGroup);
            }
        }

        #region Helper

        /// <summary>
        /// Maps each listed ribbon enum value to its fixed tab key; any other value yields null
        /// without touching the Tabs collection.
        /// </summary>
        private RibbonTab GetRibbon(Torvolio.CyCore.ApplicationRibbonTabs ribbonToUse)
        {
            string ribbonTabKey = null;
            switch (ribbonToUse)
            {
                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonBUILDING:
                    ribbonTabKey = "RibbonBuilding";
                    break;

                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonCONSTRUCTION:
                    ribbonTabKey = "RibbonConstruction";
                    break;

                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonEDIT:
                    ribbonTabKey = "RibbonEdit";
                    break;

                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonHELP:
                    ribbonTabKey = "RibbonHelp";
                    break;

                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonLAYOUT:
                    ribbonTabKey = "RibbonLayout";
                    break;

                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonTERRAIN:
                    ribbonTabKey = "RibbonTerrain";
                    break;

                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonVIEW:
                    ribbonTabKey = "RibbonView";
                    break;

                case Torvolio.CyCore.ApplicationRibbonTabs.RibbonVIEW3D:
                    ribbonTabKey = "Ribbon3D";
                    break;
            }
            return string.IsNullOrEmpty(ribbonTabKey) ? null : this.fn.Ribbon.Tabs[ribbonTabKey];
        }

        /// <summary>
        /// Creates one menu entry per sub descriptor under a popup, registers it in fn.Tools and
        /// di, and recurses into its children. A descriptor with any children always becomes a
        /// PopupMenuTool, whatever its ToolType says. A CustomContainer becomes a popup hosting its
        /// ContainerControl, and everything else becomes a ButtonTool.
        /// </summary>
        private void ToolbarAddPopupToolSubTools(ToolBase parentPopupMenuTool, Torvolio.CyCore.PlugIn.ToolsDataList subTools, List<Image> toolImages, ref int offsetToolImageIndex)
        {

            // The parent is used only while subTools has entries. Leaves get a null or empty list,
            // so the recursion below never reaches the parent for a button or container.
            PopupMenuTool parentPopupMenu = parentPopupMenuTool as PopupMenuTool;

            if (subTools != null)
            {
                for (int subToolIndex = 0; subToolIndex < subTools.Count; subToolIndex++)
                {
                    Torvolio.CyCore.PlugIn.ToolsData subTool = subTools[subToolIndex];

                    ToolBase newTool;
                    if (subTool.SubOrHowTools != null && subTool.SubOrHowTools.Count > 0)
                        newTool = new PopupMenuTool(subTool.ToolID.ToString());
                    else if (subTool.ToolType == Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.CustomContainer)
                    {
                        newTool = new PopupControlContainerTool(subTool.ToolID.ToString());
                        (newTool as PopupControlContainerTool).Control = subTool.ContainerControl;
                    }
                    else
                        newTool = new ButtonTool(subTool.ToolID.ToString());

                    newTool.SharedProps.Caption = subTool.ToolName;
                    Infragistics.Win.Appearance newToolAppearance = new Infragistics.Win.Appearance();
                    // Takes the next image at the shared offset and advances it; once the list
                    // runs out, the remaining entries get no image. Continuing the example from
                    // ToolbarAddTools: A gets img0 (offset becomes 2), B gets img5 (3) and C gets
                    // img1 (4).
                    newToolAppearance.Image = toolImages.Count > offsetToolImageIndex ? toolImages[offsetToolImageIndex++] : null;
                    newTool.SharedProps.AppearancesSmall.Appearance = newToolAppearance;
                    newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;

                    this.di.Add(new KeyValuePair<string, Torvolio.CyCore.PlugIn.ToolsData>(newTool.Key, subTool));

                    this.fn.Tools.Add(newTool);

                    parentPopupMenu.Tools.Add(newTool);
                    // The recursive call runs before the next sibling, so images are assigned
                    // depth-first.
                    this.ToolbarAddPopupToolSubTools(newTool, subTool.SubOrHowTools, toolImages, ref offsetToolImageIndex);
                }
            }
        }

        #endregion

        /// <summary>
        /// Removes the sub tool from fn.Tools itself, not just from this popup's list, and only
        /// when toolID names an existing popup menu tool.
        /// </summary>
        public void PopupToolRemoveSubTool(string toolID, string subToolId)
        {
            if (this.fn.Tools.Exists(toolID))
            {
                PopupMenuTool popupTool = this.fn.Tools[toolID] as PopupMenuTool;
                if (popupTool != null)
                {
                    if (this.fn.Tools.Exists(subToolId))
                    {
                        this.fn.Tools.Remove(this.fn.Tools[subToolId]);
                    }
                }
            }
        }

        /// <summary>
        /// Removes a tool from the Standard, Window or ToolBar3G toolbar, then from fn.Tools, then
        /// drops its di entry. An empty Guid throws before the try block; other toolbars return
        /// without change.
        /// </summary>
        public void ToolbarRemoveTool(Torvolio.CyCore.ApplicationToolbars toolBar, Guid toolGuid)
        {
            if (toolGuid == Guid.Empty) throw new Torvolio.PrilaZo.BaseArgumentException("toolGuid is empty Guid!");

            bool oldUpdateState = true;

            try
            {
                oldUpdateState = this.BeginSerenityUpdate();

                string toolKey = toolGuid.ToString();
                UltraToolbar toolbar = null;
                if (toolBar == Torvolio.CyCore.ApplicationToolbars.Standard)
                {
                    toolbar = this.fn.Toolbars["Standard"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.Window)
                {
                    toolbar = this.fn.Toolbars["Window"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.ToolBar3G)
                {
                    toolbar = this.fn.Toolbars["View3D"];
                }
                if (toolbar == null || string.IsNullOrEmpty(toolKey)) return;
                
                ToolBase toolbase = toolbar.Tools[toolKey];
                if (toolbase != null)
                {
                    toolbar.Tools.Remove(toolbase);
                    this.fn.Tools.Remove(toolbase);
                    // Removes only the di entry whose key matches and whose descriptor's ToolID
                    // string matches too; entries with a null descriptor are skipped.
                    foreach (KeyValuePair<string, Torvolio.CyCore.PlugIn.ToolsData> keyValuePair in this.di)
                    {
                        if (keyValuePair.Key != null && keyValuePair.Key == toolbase.Key)
                        {
                            Torvolio.CyCore.PlugIn.ToolsData toolsData = keyValuePair.Value;
                            if (toolsData == null || (toolsData.ToolID.ToString() != toolbase.Key))
                                continue;

                            this.di.Remove(keyValuePair);
                            // Leaves the loop right after Remove, so enumeration never continues
                            // over the changed collection.
                            break;
                        }
                    }
                }
            }
            catch (Exception exp)
            {
                Torvolio.PrilaZo.Logging.Log(this, exp);
            }
            finally
            {
                this.EndSerenityUpdate(oldUpdateState);
            }
        }

        /// <summary>
        /// Only the Standard, Window and ToolBar3G toolbars are searched. Because SharedProps is
        /// changed, the tool is enabled or disabled everywhere it appears, not only on that
        /// toolbar.
        /// </summary>
        public void ToolbarEnableTool(Torvolio.CyCore.ApplicationToolbars toolBar, Guid toolGuid, bool enable)
        {
            if (toolGuid == Guid.Empty) throw new Torvolio.PrilaZo.BaseArgumentException("toolGuid is empty Guid!");

            bool oldUpdateState = true;

            try
            {
                oldUpdateState = this.BeginSerenityUpdate();

                string toolKey = toolGuid.ToString();
                UltraToolbar toolbar = null;
                if (toolBar == Torvolio.CyCore.ApplicationToolbars.Standard)
                {
                    toolbar = this.fn.Toolbars["Standard"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.Window)
                {
                    toolbar = this.fn.Toolbars["Window"];
                }
                else if (toolBar == Torvolio.CyCore.ApplicationToolbars.ToolBar3G)
                {
                    toolbar = this.fn.Toolbars["View3D"];
                }
                if (toolbar == null || string.IsNullOrEmpty(toolKey)) return;

                ToolBase toolbase = toolbar.Tools[toolKey];
                if (toolbase != null)
                {
                    toolbase.SharedProps.Enabled = enable;
                }
            }
            catch (Exception exp)
            {
                Torvolio.PrilaZo.Logging.Log(this, "ToolbarEnableTool", exp, Torvolio.PrilaZo.LoggingType.Debug);
            }
            finally
            {
                this.EndSerenityUpdate(oldUpdateState);
            }
        }

        /// <summary>
        /// Inserts the tool just before the current last entry of the quick access toolbar. For
        /// example, with 4 entries it goes in at index 3, so the existing last entry stays last.
        /// </summary>
        public void QuickAccessToolBarAddExistingTools(Guid key)
        {
            int count = this.fn.Ribbon.QuickAccessToolbar.Tools.Count;
            ToolBase toolBar = this.fn.Tools[key.ToString()];
            if (toolBar != null) this.fn.Ribbon.QuickAccessToolbar.Tools.Insert(count - 1, toolBar);
        }
        #endregion

        #region Invoke Toolbar-/ Menu-Tool ClickEvent
        /// <summary>
        /// Finds the first tool with toolKey across all toolbars in fn.Toolbars, looking at each
        /// toolbar's direct tools first and then inside its popup menus. It then calls the form's
        /// own ToolClick handler as if the tool had been clicked. Nothing happens when no tool
        /// matches.
        /// </summary>
        public void InvokeToolClickEvent(string toolKey)
        {
            ToolBase toolBase = null;
            foreach (UltraToolbar toolbar in this.fn.Toolbars)
            {
                if (toolBase != null)
                    break;

                if (toolbar.Tools.Exists(toolKey))
                    toolBase = toolbar.Tools[toolKey];
                else
                {                  
                    foreach (ToolBase tool in toolbar.Tools)
                    {
                        PopupMenuTool popupMenuTool = tool as PopupMenuTool;
                        if (popupMenuTool != null) toolBase = this.SearchPopupMenuToolRecursiv(tool as PopupMenuTool, toolKey);                
                        if (toolBase != null)
                            break;
                    }
                }
            }

            if (toolBase != null)
                this.Toolbar_ToolClick(this.fn, new ToolClickEventArgs(toolBase, null));
        }


        /// <summary>
        /// Depth-first search: direct children first, then each child popup's own tools and
        /// descendants in order. Returns the first match or null.
        /// </summary>
        private ToolBase SearchPopupMenuToolRecursiv(PopupMenuTool popupMenuTool, string toolKey)
        {
            if (popupMenuTool == null) return null;

            if (popupMenuTool.Tools.Exists(toolKey))
                return popupMenuTool.Tools[toolKey];

            // Entries that are not ToolBase become null in the cast and are skipped.
            foreach (ToolBase popupTool in popupMenuTool.Tools.Cast<object>().Select(obj => obj as ToolBase))
            {
                if (popupTool == null)
                {
                    continue;
                }

                PopupMenuTool popupChild = popupTool as PopupMenuTool;
                if (popupChild != null)
                {
                    if (popupChild.Tools.Exists(toolKey))
                        return popupChild.Tools[toolKey];
                    ToolBase toolBase = this.SearchPopupMenuToolRecursiv(popupChild, toolKey);
                    if (toolBase != null)
                        return toolBase;
                }
            }
            return null;
        }
        #endregion

        #region Add Sub Tool's to a Popup Tool
        /// <summary>
        /// Always creates an imageless ButtonTool from the descriptor. It is added to fn.Tools even
        /// when toolID is not a popup menu tool, in which case it is placed on no menu.
        /// </summary>
        public void PopupToolAddSubTool(string toolID, Torvolio.CyCore.PlugIn.ToolsData subTool)
        {
            ToolBase newTool = new ButtonTool(subTool.ToolID.ToString());
            newTool.SharedProps.Caption = subTool.ToolName;
            Infragistics.Win.Appearance newToolAppearance = new Infragistics.Win.Appearance();
            newToolAppearance.Image = null;
            newTool.SharedProps.AppearancesSmall.Appearance = newToolAppearance;
            newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;

            this.fn.Tools.Add(newTool);

            PopupMenuTool popupTool = this.fn.Tools[toolID] as PopupMenuTool;
            if (popupTool != null)
            {
                // Added by key, so it relies on the Add to fn.Tools above.
                popupTool.Tools.AddTool(newTool.Key.ToString());
            }
        }
        #endregion

        #region Add TORVOLIO - "Anwendung" Toolbar-/ Menu-Button

        /// <summary>
        /// Adds a plug-in menu as a popup without a drop-down arrow, keyed by menuID. It is placed
        /// on ei, recorded in dh and, when both ribbon keys are given, put in that ribbon group. A
        /// menuID already in dh returns without change, so repeat calls are ignored.
        /// </summary>
        public void PlugInMenubarAddMenu(Guid menuID, string menuText, Image menuImage, string ribbonTabKey, string ribbonGroupKey)
        {
            if (menuID == Guid.Empty) throw new Torvolio.PrilaZo.BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
            if (string.IsNullOrEmpty(menuText)) throw new Torvolio.PrilaZo.BaseArgumentException("Menu-Text is missing", "menuText");

            foreach (ToolsPlugInMenuData tempData in this.dh)
            {
                if (tempData.menuID == menuID) return;
            }

            var newTool = new PopupMenuTool(menuID.ToString());
            newTool.DropDownArrowStyle = DropDownArrowStyle.None;

            Infragistics.Win.Appearance newToolAppearance = new Infragistics.Win.Appearance();
            newTool.SharedProps.AppearancesSmall.Appearance = newToolAppearance;
            newTool.SharedProps.Caption = menuText;
            newTool.SharedProps.CustomizerCaption = menuText;

            // With an image the menu shows image and text; without one it always shows text only.
            if (menuImage != null)
            {
                newToolAppearance.Image = menuImage;
                newTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
            }
            else
            {
                newTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
            }
            this.fn.Tools.Add(newTool);
            this.ei.Tools.AddTool(newTool.Key);

            ToolsPlugInMenuData toolsPlugInMenuData = new ToolsPlugInMenuData(menuID, menuText, newTool);
            this.dh.Add(toolsPlugInMenuData);

            // The tab and group are created on demand, so any non-empty pair of keys gets a place
            // in the ribbon.
            if (!string.IsNullOrEmpty(ribbonTabKey) && !string.IsNullOrEmpty(ribbonGroupKey))
            {
                RibbonTab ribbonTab; RibbonGroup ribbonGroup;
                CreateRibbonIfMissed(out ribbonTab, out ribbonGroup, ribbonTabKey, ribbonGroupKey);
                ribbonGroup.Tools.Add(newTool);
            }
        }
        /// <summary>
        /// Creates missing RibbonTab and RibbonGroup to a appropriate RibbonTool
        /// </summary>
        /// <param name="ribbonTab">RibbonTab in which the RibbonToll collects</param>
        /// <param name="ribbonGroup">RibbonGroup in which the RibbonTool collects</param>
        /// <param name="ribbonTabKey">RibbonTab key</param>
        /// <param name="ribbonGroupKey">RibbonGoup key</param>
        private void CreateRibbonIfMissed(out RibbonTab ribbonTab, out RibbonGroup ribbonGroup, string ribbonTabKey, string ribbonGroupKey)
        {
            // A missing tab or group is added first. Both out values are then read back from the
            // collections, so the caller always gets the instances held there.
            if (!this.fn.Ribbon.Tabs.Exists(ribbonTabKey))
            {
                ribbonTab = new RibbonTab(ribbonTabKey);
                this.fn.Ribbon.Tabs.Add(ribbonTab);
            }  
            ribbonTab = this.fn.Ribbon.Tabs[ribbonTabKey];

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
