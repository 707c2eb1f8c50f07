/*
 * Keeps the form's toolbar, menu and ribbon tools in step with whether any document is open, fills
 * the eq combo box with the active document's view points, sets the window caption, and adds,
 * shows, hides, activates and removes docked toolbox panes in fe. UpdateUI, UpdateDocumentUI and
 * CategoryAddTools put their work between SuspendValueChangedEvent and ResumeValueChangedEvent in
 * a try/finally, handing the suspend result back on resume even when an update throws. UpdateUI
 * builds lists of tool keys and hands one list, or null, to PlugIn_UpdateUI for each tool of a
 * group. Categories registered by CategoryAddTools are stored in cs, which UpdateUI and
 * CategoryUpdateTool later read back.
 */
#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;

using Torvolio.CyGUI.View;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CyGUI.Docs;
using Torvolio.CyCatalog;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Dialogs;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.FileLoader;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CaltaRa;

using Application = Torvolio.CyCore.Application;

#endregion Using Directives

namespace Torvolio.ZenlaFen
{
    /// <summary>
    /// 
    /// </summary>
    public partial class MDIParent : Form, IMDIParent
    {
        /// <summary>
        /// 
        /// </summary>
        public void UpdateUI()
        {
            // Starts as true so that, if SuspendValueChangedEvent throws before returning, the
            // finally block still passes a defined value to ResumeValueChangedEvent.
            bool valueChanged = true;

            try
            {
                // Suspending value change events
                valueChanged = SuspendValueChangedEvent();

                //
                bool isDocument = Application.DocList.Count > 0;

                //
                if (isDocument == false)
                {
                    // With no document, ej is unchecked twice: through the SetToolCheckedState
                    // overload that also takes ee, and directly. With documents open, ej keeps its
                    // old state unless the single-document, single-view case further down sets it.
                    SetToolCheckedState(ej, ee, false);
                    ej.Checked = false;
                }

                // save any opened tools that are not to be closed
                ArrayList saveToolsList = new ArrayList();

                // With a document open the list stays empty here and is only extended later from
                // ds, so every group handled before that loop receives an empty list.
                if (isDocument == false)
                {
                    // Tools that stay enabled without a document
                    saveToolsList.Add("Open");
                    saveToolsList.Add("New");
                    saveToolsList.Add("Licensing");
                    saveToolsList.Add("Exit");
                    saveToolsList.Add("StatusBar");
                    saveToolsList.Add("MRUFiles");

                    saveToolsList.Add("HelpContent");
                    saveToolsList.Add("HelpIndex");
                    saveToolsList.Add("HelpFind");
                    saveToolsList.Add("HelpInfo");
                    saveToolsList.Add("TrainingVideos");

                    saveToolsList.Add("UIRibbon");
                    saveToolsList.Add("UIToolBars");
                    saveToolsList.Add("ViewToolbars");

                    // Language popup menu
                    PopupMenuTool ptLanguage = fn.Tools["Language"] as PopupMenuTool;
                    // A missing Language popup is skipped; otherwise every tool key inside it is
                    // added, keeping each language entry in the list.
                    if (ptLanguage != null)
                    {
                        // Get tools from the popup menu
                        foreach (ToolBase tool in ptLanguage.Tools)
                            saveToolsList.Add(tool.Key);
                    }

                    // Get keys of plug-in menu entries
                    if (cv != null)
                    {
                        // Only entries whose value is a PlugInMenuEntry with Activate set to
                        // AfterDoubleClick are added; any other pair value is ignored. The same
                        // test is repeated for cw, cx and cz, each skipped when null.
                        foreach (StringObjectPair pair in cv)
                        {
                            PlugInMenuEntry plugInEntry = pair.Value as PlugInMenuEntry;
                            if (plugInEntry != null && 
                                plugInEntry.Activate == MenuEntryActivation.AfterDoubleClick)
                                saveToolsList.Add(plugInEntry.Key);
                        }
                    }

                    if (cw != null)
                    {
                        foreach (StringObjectPair pair in cw)
                        {
                            PlugInMenuEntry plugInEntry = pair.Value as PlugInMenuEntry;
                            if (plugInEntry != null &&
                                plugInEntry.Activate == MenuEntryActivation.AfterDoubleClick)
                                saveToolsList.Add(plugInEntry.Key);
                        }
                    }

                    if (cx != null)
                    {
                        foreach (StringObjectPair pair in cx)
                        {
                            PlugInMenuEntry plugInEntry = pair.Value as PlugInMenuEntry;
                            if (plugInEntry != null &&
                                plugInEntry.Activate == MenuEntryActivation.AfterDoubleClick)
                                saveToolsList.Add(plugInEntry.Key);
                        }
                    }

                    if (cz != null)
                    {
                        foreach (StringObjectPair pair in cz)
                        {
                            PlugInMenuEntry plugInEntry = pair.Value as PlugInMenuEntry;
                            if (plugInEntry != null &&
                                plugInEntry.Activate == MenuEntryActivation.AfterDoubleClick)
                                saveToolsList.Add(plugInEntry.Key);
                        }
                    }

                }

                // File menu
                if (ea != null)
                {
                    foreach (ToolBase tool in ea.Tools)
                    {
                        // Each tool of ea is passed false as the second argument, where the tools
                        // of eb, ee, ef and eg are passed true, together with the full saved list.
                        PlugIn_UpdateUI(tool, false, isDocument, true, false, saveToolsList);
                    }
                }

                // Edit menu
                if (eb != null)
                {
                    foreach (ToolBase tool in eb.Tools)
                    {
                        // Undo and Redo are passed false in place of isDocument when ex (for Undo)
                        // or fb (for Redo) has no items, so an empty ex or fb gives that tool the
                        // same call it gets with no document open.
                        if (tool.Key == "Undo" &&
                            ex.Items.Count == 0)
                        {
                            PlugIn_UpdateUI(tool, true, false, true, false, saveToolsList);
                        }
                        else
                        if (tool.Key == "Redo" &&
                            fb.Items.Count == 0)
                        {
                            PlugIn_UpdateUI(tool, true, false, true, false, saveToolsList);
                        }
                        else
                        {
                            // All other tools of eb follow isDocument. After the loop,
                            // UpdateUndoRedoCommandsToDo runs only with a document open, once
                            // every tool of eb has passed through PlugIn_UpdateUI.
                            PlugIn_UpdateUI(tool, true, isDocument, true, false, saveToolsList);
                        }
                    }

                    //
                    if (isDocument == true)
                        UpdateUndoRedoCommandsToDo();
                }

                // Tools menu
                if (ec != null)
                {
                    foreach (ToolBase tool in ec.Tools)
                    {
                        // The Guid is parsed from the literal on every pass and compared in its
                        // default ToString form, lowercase with hyphens and no braces. Only the
                        // matching tool gets true as the third argument regardless of isDocument,
                        // plus the saved list; every other tool of ec gets null as the list.
                        if (tool.Key == new Guid("{10B2936B-B8B9-45B0-B339-241F221F117F}").ToString())
                        {
                            PlugIn_UpdateUI(tool, false, true, false, false, saveToolsList);
                        }
                        else
                        {
                            PlugIn_UpdateUI(tool, true, isDocument, true, false, null);
                        }
                    }
                }

                if (ee != null)
                {
                    // With no document the only key passed along with ee's tools is Tools; with a
                    // document the list is empty.
                    ArrayList ribbonToolsList = new ArrayList();
                    if (!isDocument)
                        ribbonToolsList.Add("Tools");

                    foreach (ToolBase tool in ee.Tools)
                    {
                        PlugIn_UpdateUI(tool, true, isDocument, true, true, ribbonToolsList);
                    }
                }

                if (ef != null)
                {
                    foreach (ToolBase tool in ef.Tools)
                    {
                        // The tools of ef get false as the fourth argument and null as the list,
                        // and co is cleared once they are all done.
                        PlugIn_UpdateUI(tool, true, isDocument, false, true, null);
                    }
                    co.Clear();
                }

                //
                // A single document with a single view
                //
                if (isDocument && Application.DocList.Count == 1)
                {
                    // The as cast leaves document null when the first list entry is not a
                    // Document; in that case, or with more than one view, ej is left as it was.
                    Document document = Application.DocList[0] as Document;
                    if (document != null && document.Views.Count == 1)
                    {
                        ej.Checked = true;
                    }
                }

                //
                // Ribbon groups which are not document related
                //
                foreach (RibbonGroupData groupData in ds)
                {
                    // This loop runs whether or not a document is open. Its keys reach
                    // PlugIn_UpdateUI only through enabledToolsList below, because the groups
                    // above have already been processed. Menu entries are added only if not yet
                    // present, while tool IDs of groups that are not document related are appended
                    // without that check.
                    foreach (MenuEntry menuEntry in groupData.MenuEntries)
                    {
                        if (menuEntry.DocumentRelated == false && saveToolsList.Contains(menuEntry.EntryID) == false)
                            saveToolsList.Add(menuEntry.EntryID);
                    }

                    if (groupData.DocumentRelated == false)
                    {
                        foreach (ToolsData toolsData in groupData.ToolsDataList)
                            saveToolsList.Add(toolsData.ToolID.ToString());
                    }
                }

                //
                // Categories
                //
                if (eg != null)
                {
                    // Filled only when no document is open. For each category in cs that is not
                    // document related, it adds the category ID, then each tool ID, each followed
                    // by its direct sub tool IDs, all as strings. Example: a category whose first
                    // tool has one sub tool and which has a second tool gives four keys in the
                    // order category, first tool, sub tool, second tool.
                    ArrayList categoryToolsList = new ArrayList();
                    if (isDocument == false)
                    {
                        foreach (object entry in cs.Values)
                        {
                            CategoryToolsData categoryData = entry as CategoryToolsData;
                            if (categoryData != null && categoryData.DocumentRelated == false)
                            {
                                categoryToolsList.Add(categoryData.CategoryID.ToString());
                                if (categoryData.CategoryTools != null)
                                foreach (ToolsData toolsData in categoryData.CategoryTools)
                                {
                                    categoryToolsList.Add(toolsData.ToolID.ToString());
                                    if (toolsData.SubOrHowTools != null)
                                    {
                                        foreach (ToolsData subTool in toolsData.SubOrHowTools)
                                            categoryToolsList.Add(subTool.ToolID.ToString());
                                    }
                                }
                            }
                        }
                    }

                    foreach (ToolBase tool in eg.Tools)
                    {
                        PlugIn_UpdateUI(tool, true, isDocument, true, true, categoryToolsList);
                    }

                    // Ribbon tabs
                    ArrayList enabledToolsList = new ArrayList();
                    // AddRange copies the elements into a new list, so the ribbon tabs see the
                    // saved keys and the category keys together.
                    enabledToolsList.AddRange(saveToolsList);
                    enabledToolsList.AddRange(categoryToolsList);
                    // Every tool of every group on every ribbon tab is updated against the
                    // combined list. This happens only when eg is not null, because the loop sits
                    // inside that check.
                    foreach (RibbonTab tab in fn.Ribbon.Tabs)
                    {
                        foreach (RibbonGroup group in tab.Groups)
                        {
                            foreach (ToolBase tool in group.Tools)
                                PlugIn_UpdateUI(tool, true, isDocument, true, true, enabledToolsList);
                        }
                    }

                    ToolBase firstTool = null;
                    // With no document, the tool to select is looked up by the first category key,
                    // which is a category ID because IDs are added before their tools. With a
                    // document open, or if that lookup returns null, the first tool of eg is
                    // taken. If eg has no tools, nothing is selected.
                    if (isDocument == false && categoryToolsList.Count > 0)
                    {
                        firstTool = eg.Tools[categoryToolsList[0] as string];
                    }
                    if (firstTool == null && eg.Tools.Count > 0)
                    {
                        firstTool = eg.Tools[0];
                    }
                    if (firstTool != null)
                    {
                        // The chosen tool is passed to SetToolCheckedState with eg and then with
                        // ee. Its small image and caption are then copied onto ek.
                        // UpdateCategoryMenu runs after that copy, and the simulated left click
                        // comes last.
                        SetToolCheckedState(firstTool, eg, false);
                        SetToolCheckedState(firstTool, ee, false);

                        // Update the category popup menu
                        ek.SharedProps.AppearancesSmall.Appearance.Image = firstTool.SharedProps.AppearancesSmall.Appearance.Image;
                        ek.SharedProps.Caption = firstTool.SharedProps.Caption;

                        UpdateCategoryMenu();
                        PerformToolClick(firstTool, MouseButtons.Left);
                    }
                }
                //
                // Tools
                //
                if (eh != null)
                {
                    foreach (ToolBase tool in eh.Tools)
                    {
                        // Unlike the other groups, the tools of eh are enabled or disabled
                        // directly from isDocument without going through PlugIn_UpdateUI.
                        tool.SharedProps.Enabled = isDocument;
                    }
                }

                if (ei != null)
                {
                    // ei is only checked for null here; the update itself is left to
                    // UpdateAdditionalTools with the document flag.
                    UpdateAdditionalTools(isDocument);
                }
            }
            finally
            {
                // Activate value change event
                ResumeValueChangedEvent(valueChanged);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        public void UpdateDocumentUI()
        {
            // As in UpdateUI, the default lets the finally block resume events even if suspension
            // itself throws.
            bool valueChanged = true;

            try
            {
                // Suspending value change events
                valueChanged = SuspendValueChangedEvent();

                Document actDoc = Application.ActiveDocument;

                //
                if (actDoc != null)
                {
                    BFoilInternal internalFoil = null;

                    // Stops at the first entry of the active document's group that is a
                    // BFoilInternal. The hard cast to BaseObject comes before the as test, so
                    // every entry visited must be a BaseObject or an InvalidCastException is
                    // thrown.
                    foreach (IBaseObject baseObject in actDoc.DocumentGroup.BaseObjectList)
                    {
                        internalFoil = (BaseObject)baseObject as BFoilInternal;
                        if (internalFoil != null)
                            break;
                    }

                    // An active document without a BFoilInternal throws here, and the finally
                    // block still resumes value change events.
                    if (internalFoil == null)
                        throw new BaseNullReferenceException("UpdateDocumentUI: internalFoil is null!");

                    // Set values of comboBoxTool ViewPoints
                    Infragistics.Win.ValueList vl = eq.ValueList;
                    // The value list is cleared and rebuilt on every call, with one item per
                    // BViewPoint found directly in the foil's BaseObjectList. Each item's data
                    // value is the view point object and its display text is the object name.
                    // Nested groups inside the foil are not searched.
                    vl.ValueListItems.Clear();
                    Infragistics.Win.ValueListItem selectedItem = null;
                    foreach (IBaseObject baseObject in ((BGroup)internalFoil).BaseObjectList)
                    {
                        BaseObject bobj = (BaseObject)baseObject;
                        BViewPoint viewPoint = bobj as BViewPoint;
                        if (viewPoint != null)
                        {
                            Infragistics.Win.ValueListItem item = new Infragistics.Win.ValueListItem();
                            item.DataValue = viewPoint;
                            item.DisplayText = viewPoint.Props.ObjectName;
                            vl.ValueListItems.Add(item);
                        }
                    }
                    if (selectedItem != null)
                        eq.SelectedItem = selectedItem;
                }
                else
                {
                    // With no active document the combo box list is only emptied.
                    Infragistics.Win.ValueList vl = eq.ValueList;
                    vl.ValueListItems.Clear();
                }
                // In both branches the combo box text is reset to its tooltip text after the list
                // changes.
                eq.Text = eq.SharedProps.ToolTipText;

                // Runs inside the suspended section, so any value changes it causes happen while
                // value change events are suspended.
                UpdateModificationHowButtons(false);
            }
            finally
            {
                // Activate value change event
                ResumeValueChangedEvent(valueChanged);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        public void UpdateTitleBar()
        {
            // The caption is the version caption alone when there is no active document. Otherwise
            // the file name is appended, or the document name when the file name is null or empty.
            // Example: a document that has no file name yet shows Caption - DocumentName.
            Document actDoc = Application.ActiveDocument;

            //
            if (actDoc == null)
            {
                this.Text = VersionResources.Caption;
            }
            else
            {
                if (String.IsNullOrEmpty(actDoc.DocumentFileName))
                    this.Text = String.Format("{0} - {1}", VersionResources.Caption, actDoc.DocumentName);
                else
                    this.Text = String.Format("{0} - {1}", VersionResources.Caption, actDoc.DocumentFileName);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="itemData"></param>
        public void AddToolboxItem(ToolboxItemData itemData)
        {
            // When no dock area available just return 
            if (fe.DockAreas.Count == 0 || itemData == null)
                return;

            // Get the internal dock area
            DockAreaPane dockAreaPane = fe.DockAreas[0];

            // Check if the dock area and the item's control are available
            if (dockAreaPane != null && itemData.Control != null)
            {
                // Panes are looked up by key in the first dock area. An existing key is logged as
                // an error and the new item is dropped, so keys must be unique there.
                int index = dockAreaPane.Panes.IndexOf(itemData.Key);
                if (index >= 0)
                {
                    Logging.Log(this, "AddToolboxItem", String.Format("Key {0} already exists.", itemData.Key), LoggingType.Error);
                    return;
                }

                // The icon index is looked up by ImageKey only when an Image is set, and falls
                // back to the imgReplacement entry when that lookup fails. IndexOfKey returns -1
                // for an unknown key, so -1 still remains when imgReplacement is absent too.
                int toolboxIconIndex = -1;
                if (itemData.Image != null)
                    toolboxIconIndex = fe.ImageList.Images.IndexOfKey(itemData.ImageKey);

                if (toolboxIconIndex < 0)
                    toolboxIconIndex = fe.ImageList.Images.IndexOfKey("imgReplacement");

                // Create the pane with the key, caption and control of the item
                DockableControlPane pane = new DockableControlPane(itemData.Key, itemData.Text, itemData.Control);
                pane.FlyoutSize = new Size(195, -1);
                pane.Size = new Size(177, 455);

                // Add the toolbox pane to the dock area; exceptions are ignored
                try
                {
                    // The three steps share one try block, so the image is set and the pane closed
                    // only if Add succeeds. A pane marked not visible is first added and then
                    // closed, which keeps it in the dock area under its key.
                    dockAreaPane.Panes.Add(pane);
                    pane.Settings.Appearance.Image = toolboxIconIndex;
                    if (itemData.Visible == false)
                        pane.Close();
                }
                catch
                {
                }
            }
        } // AddToolboxItem()

        /// <summary>
        /// Closes/hides a tool box item.
        /// </summary>
        /// <param name="key">Key of the tool box item.</param>
        public bool HideToolboxItem(string key)
        {
            // Searches fe.ControlPanes by key and returns true only when a matching pane was found
            // and closed; an unknown key returns false without other effect.
            int itemIndex = fe.ControlPanes.IndexOf(key);
            if (itemIndex > -1)
            {
                fe.ControlPanes[itemIndex].Close();
                return (true);
            }
            else
                return (false);
        } // HideToolboxItem()

        /// <summary>
        /// Shows a tool box item.
        /// </summary>
        /// <param name="key">Key of the tool box item.</param>
        public bool ShowToolboxItem(string key)
        {
            // Counterpart of HideToolboxItem: a pane found by key is shown and true returned, an
            // unknown key gives false.
            int itemIndex = fe.ControlPanes.IndexOf(key);
            if (itemIndex > -1)
            {
                fe.ControlPanes[itemIndex].Show();
                return (true);
            }
            else
                return (false);
        } // ShowToolboxItem()

        /// <summary>
        /// Puts the toolbox item to the front and sets the focus to the provided control.
        /// </summary>
        /// <param name="control">Control.</param>
        public void ActivateToolboxItem(Control control)
        {
            // The pane is matched by Control reference in the first dock area. The loop does not
            // stop at a match, so if several panes hold the same control, the last one wins.
            DockableControlPane pane = null;

            // Get the internal dock area
            DockAreaPane dockAreaPane = fe.DockAreas[0];
            if (dockAreaPane != null && control != null)
            {
                foreach (DockableControlPane item in dockAreaPane.Panes)
                {
                    if (item != null && item.Control == control)
                        pane = item;
                }
            }

            if (pane != null)
            {
                pane.Activate();
            }
            else
            {
                // Both failures, an unknown control and a null control, are logged as errors and
                // nothing is thrown.
                if (control != null)
                    Logging.Log(this, "ActivateToolboxItem", String.Format("ToolboxItem with {0} not found.", control), LoggingType.Error);
                else
                    Logging.Log(this, "ActivateToolboxItem", String.Format("Delivered null reference."), LoggingType.Error);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="control"></param>
        public void RemoveToolboxItem(Control control)
        {
            // Uses the same reference lookup as ActivateToolboxItem, but a missing pane or null
            // control is ignored without logging. A found pane is removed from Panes rather than
            // closed.
            DockableControlPane pane = null;

            // Get the internal dock area
            DockAreaPane dockAreaPane = fe.DockAreas[0];
            if (dockAreaPane != null && control != null)
            {
                foreach (DockableControlPane item in dockAreaPane.Panes)
                {
                    if (item != null && item.Control == control)
                        pane = item;
                }
            }

            if (pane != null)
                dockAreaPane.Panes.Remove(pane);
        }

        /// <summary>
        /// Gets the checked state of a tool.
        /// Implementation of Interface method.
        /// </summary>
        /// <param name="toolKey"></param>
        /// <returns></returns>
        public bool GetToolCheckedState(string toolKey)
        {
            // A null or empty key, and a key for which FindButtonTool finds no state button in
            // fn.Tools, both return false, so false does not tell an unknown tool from an
            // unchecked one.
            if (String.IsNullOrEmpty(toolKey))
                return (false);

            StateButtonTool tool = FindButtonTool(fn.Tools, toolKey);
            if (tool != null)
                return (tool.Checked);

            return (false);
        } // GetToolCheckedState()

        /// <summary>
        /// Set the tool checked state.
        /// Implementation of Interface method.
        /// </summary>
        /// <param name="toolKey"></param>
        /// <param name="checkedState"></param>
        public void SetToolCheckedState(string toolKey, bool checkedState)
        {
            if (String.IsNullOrEmpty(toolKey))
                return;

            // BeforeToolCloseup events of fn are disabled around the change and re-enabled in
            // finally, so they are not fired while Checked is set and come back on even if the
            // setter throws.
            try
            {
                // ToolbarsManager BeforeToolCloseup
                fn.EventManager.SetEnabled(ToolbarEventIds.BeforeToolCloseup, false);

                // Find the button tool and set its checked state
                StateButtonTool tool = FindButtonTool(fn.Tools, toolKey);
                if (tool != null)
                    tool.Checked = checkedState;
            }
            finally
            {
                // ToolbarsManager BeforeToolCloseup
                fn.EventManager.SetEnabled(ToolbarEventIds.BeforeToolCloseup, true);
            }
        } // SetToolCheckedState()

        /// <summary>
        /// Finds and returns a tool by tool id.
        /// </summary>
        /// <param name="toolID"></param>
        /// <returns></returns>
        public ToolBase FindToolByID(string toolID)
        {
            // Find tools specified by its ID
            if (fn.Tools.Exists(toolID))
                return (fn.Tools[toolID]);
            else
                return null;
        } // FindToolByID()

        /// <summary>
        /// Called by PlugInManager when inserting the category and its included tools.
        /// </summary>
        /// <param name="categoryToolData"></param>
        /// <param name="ribbonTab"></param>
        /// <param name="ribbonGroupKey"></param>
        public void CategoryAddTools(CategoryToolsData categoryToolData, 
                                     ApplicationRibbonTabs ribbonTab,
                                     string ribbonGroupKey)
        {
            bool valueChanged = true;
            try
            {
                // Suspending value change events
                valueChanged = SuspendValueChangedEvent();

                // Insert category to the category hash list
                cs.Add(categoryToolData.CategoryID, categoryToolData);

                //
                // Category tool
                //
                // First entry: The Category Image
                StateButtonTool categoryTool = new StateButtonTool(categoryToolData.CategoryID.ToString());

                // Category image
                Infragistics.Win.Appearance app = new Infragistics.Win.Appearance();
                // The image is taken from the category's image list at CategoryImageIndex; the
                // Appearance object only carries it over to the tool's small appearance.
                app.Image = categoryToolData.CategoryAndToolsImageList.Images[categoryToolData.CategoryImageIndex];
                categoryTool.SharedProps.AppearancesSmall.Appearance.Image = app.Image;

                // Set text
                categoryTool.SharedProps.Caption = categoryToolData.CategoryName;
                categoryTool.SharedProps.CustomizerCaption = categoryToolData.CategoryName;

                // The root tool must be in fn.Tools before ek and eg add it by key with AddTool.
                fn.Tools.Add(categoryTool);

                // Insert the category menu item to the minimized popup list
                ek.Tools.AddTool(categoryTool.Key);

                // Insert catergory entries into the categories toolbar
                if (eg != null)
                    eg.Tools.AddTool(categoryTool.Key);

                // return if there are no tools
                if (categoryToolData.CategoryTools == null)
                    return;

                //
                // Tools of this category
                //
                bool isFirstTool = true;
                // isFirstTool is passed by ref so AddCategoryToolToUI can change it from one tool
                // to the next. When CategoryTools is null, the method has already returned after
                // registering the category tool, and the finally block still resumes events.
                foreach (ToolsData toolsData in categoryToolData.CategoryTools)
                {
                    AddCategoryToolToUI(ref isFirstTool, categoryToolData.CategoryAndToolsImageList, toolsData, ribbonTab, ribbonGroupKey);
                }
            }
            finally
            {
                // Activate value change event
                ResumeValueChangedEvent(valueChanged);
            }
        } // CategoryAddTools()

        /// <summary>
        /// Updates the data of a category tool.
        /// </summary>
        /// <param name="toolsData"></param>
        public void CategoryUpdateTool(ToolsData toolsData)
        {
            if (toolsData == null)
                return;

            // Search the tool within all category tools list
            ToolsDataList foundToolList = null;
            // Walks the categories in cs for the first tool whose ToolID equals the given one, at
            // three depths: a category tool, one of its sub tools, or a child of such a sub tool.
            // The match is updated in place, and foundToolList is set to the list that holds it.
            foreach (object entry in cs.Values)
            {
                CategoryToolsData cat = entry as CategoryToolsData;
                if (cat == null || cat.CategoryTools == null) continue;
                foreach (ToolsData ctd in cat.CategoryTools)
                {
                    if (ctd.ToolID.Equals(toolsData.ToolID))
                    {
                        ctd.UpdateToolsData(toolsData);
                        foundToolList = cat.CategoryTools;
                        break;
                    }
                    // sub tools
                    if (ctd.SubOrHowTools != null)
                    {
                        foreach (ToolsData ctdSot in ctd?.SubOrHowTools)
                        {
                            // A sub tool that has its own SubOrHowTools is never compared itself;
                            // only its children are. Example: category tool A has sub tool B with
                            // children C and D. An ID equal to B is not found, while one equal to
                            // C updates C and sets foundToolList to B's list.
                            if (ctdSot.SubOrHowTools != null)
                            {
                                foreach (ToolsData ctdSocSot in ctdSot.SubOrHowTools)
                                {
                                    if (ctdSocSot.ToolID.Equals(toolsData.ToolID))
                                    {
                                        ctdSocSot.UpdateToolsData(toolsData);
                                        foundToolList = ctdSot.SubOrHowTools;
                                        break;
                                    }
                                }
                                // This break and the checks below leave each enclosing loop in
                                // turn once foundToolList is set.
                                if (foundToolList != null)
                                    break;
                            }
                            else
                            {
                                if (ctdSot.ToolID.Equals(toolsData.ToolID))
                                {
                                    ctdSot.UpdateToolsData(toolsData);
                                    foundToolList = ctd.SubOrHowTools;
                                    break;
                                }
                            }
                        }
                    }
                    if (foundToolList != null)
                        break;
                }
                if (foundToolList != null)
                    break;
            }

            // Check the updated tool and uncheck the others of its list
            if (foundToolList != null)
            {
                ToolsData dataForCheck;
                // When the updated tool is hidden by default, the first entry of its list is
                // checked instead; otherwise the updated tool itself is. Null and hidden entries
                // are skipped. Each remaining entry found in ef as a StateButtonTool is checked
                // when its ToolID equals the chosen one and unchecked otherwise.
                if (toolsData.IsHiddenByDefault)
                    dataForCheck = foundToolList[0];
                else
                    dataForCheck = toolsData;

                foreach (ToolsData data in foundToolList)
                {
                    if (data == null || data.IsHiddenByDefault)
                        continue;

                    StateButtonTool tool = ef.Tools[data.ToolID.ToString()] as StateButtonTool;
                    if (tool != null)
                    {
                        if (data.ToolID.Equals(dataForCheck.ToolID))
                            tool.Checked = true;
                        else
                            tool.Checked = false;
                    }
                }
            }

        }
    } // class MDIParent
} // namespace Torvolio.ZenlaFen
