/*
 * Keeps the main window's toolbar, ribbon and menu tool states in step with the active 3D view and
 * the application settings, and sets up the status bar panels, tabbed MDI and object catalog
 * folders. Where checked states are set from code, ToolClick events are switched off around the
 * writes so the ToolClick handlers do not run for them, and switched back on in a finally block.
 * UpdateViewMenuState and CheckExclusiveTool both follow one pattern: check the state button that
 * matches the current choice, then copy its small image onto the owning popup so the collapsed
 * popup shows that choice. SetToolStateRecursive walks popup menus depth first to enable, disable,
 * show or hide whole tool trees, with an allow list that can exempt tools by key.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Infragistics.Win;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinToolbars;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
    {
        #region Methods

        /// <summary>
        /// Enables or disables every DisplayToolbar tool and both "adjust 3D view" entries (view
        /// menu and ribbon). Only when enabling with a non-null view does it also copy the view's
        /// display mode, ortho flag, internal lights and background mode onto the buttons. When
        /// disabling, or when viewMap is null, checked states and popup images are left as they
        /// were.
        /// </summary>
        private void UpdateViewMenuState(bool enabled, ViewMap3D viewMap)
        {
            // Switched off without looking at its state on entry, and the finally block switches
            // it back on in every case.
            ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);

            try
            {
                // Covers every tool on the toolbar, including the DisplayMode and BackgroundMode
                // popups that are synced below.
                foreach (ToolBase toolBase in DisplayToolbar.Tools)
                    toolBase.SharedProps.Enabled = enabled;

                // Any exception from the menu and ribbon lookups is swallowed, so the enabled
                // state of the DisplayToolbar above and the state sync below still happen.
                try
                {
                    if (ViewToolbar.Tools["ViewMenu"] is PopupMenuTool popupViewMenu)
                    {
                        var view3DMenu = popupViewMenu.Tools["Adjust3DView"];

                        if (view3DMenu != null)
                            view3DMenu.SharedProps.Enabled = enabled;
                    }

                    ToolbarsManager.Ribbon.Tabs["RibbonView"].Groups["ViewNew"].Tools["AdjustView3D"].SharedProps.Enabled = enabled;
                }
                catch
                {
                    // ignored
                }

                // The checked states are read from the view only here, so a disabled toolbar keeps
                // showing its last state.
                if (enabled && viewMap != null)
                {
                    if (DisplayToolbar.Tools["DisplayMode"] is PopupMenuTool)
                    {
                        // Each case checks the matching button inside the DisplayMode popup and
                        // copies that button's small image to the popup. For example, Wire checks
                        // "DispWire" and the popup then shows the wire icon. If a mode has no
                        // case, or its key is missing or is not a state button, nothing changes.
                        switch (viewMap.DisplayMode)
                        {
                            case CyVisu.Public.DisplayMode.Wire:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).Tools["DispWire"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            case CyVisu.Public.DisplayMode.Inklinig:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).Tools["DispInklined"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            case CyVisu.Public.DisplayMode.FullFeatured:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).Tools["DispFullFeatured"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            case CyVisu.Public.DisplayMode.FastGouraud:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).Tools["DispGTex"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            case CyVisu.Public.DisplayMode.HiddenLine:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).Tools["DispHiddenLine"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["DisplayMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                        }
                    }

                    // Mirrors the view's orthographic flag on the toggle button, so it can be set
                    // to unchecked as well as checked.
                    if (DisplayToolbar.Tools["ViewOrtho"] is StateButtonTool stateButtonTool)
                    {
                        stateButtonTool.Checked = viewMap.IsOrtho;
                    }

                    // Mirrors the view's internal lights flag, checked or unchecked, on this
                    // toggle.
                    if (DisplayToolbar.Tools["InternalLights"] is StateButtonTool)
                    {
                        var stateButtonTool1 = (StateButtonTool) DisplayToolbar.Tools["InternalLights"];
                        stateButtonTool1.Checked = viewMap.InternalLightsOn;
                    }

                    if (DisplayToolbar.Tools["BackgroundMode"] is PopupMenuTool)
                    {
                        // Same pattern for the background popup. For example, Gradient checks
                        // "BackGradient" and the popup takes its image.
                        switch (viewMap.BackgroundMode)
                        {
                            case CyVisu.Public.BackgroundMode.Color:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["BackgroundMode"]).Tools["BackColor"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["BackgroundMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            case CyVisu.Public.BackgroundMode.Gradient:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["BackgroundMode"]).Tools["BackGradient"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["BackgroundMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            // Tool keys do not match the enum names here: Flat maps to "BackPic",
                            // Proport to "BackPicTile", Resized to "BackPicCenter". A renamed key
                            // has to be changed in the matching case.
                            case CyVisu.Public.BackgroundMode.Flat:
                            {
                                if (((PopupMenuTool) DisplayToolbar.Tools["BackgroundMode"]).Tools["BackPic"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) DisplayToolbar.Tools["BackgroundMode"]).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }

                            case CyVisu.Public.BackgroundMode.Proport:
                            {
                                if (((PopupMenuTool) (DisplayToolbar.Tools["BackgroundMode"])).Tools["BackPicTile"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) (DisplayToolbar.Tools["BackgroundMode"])).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            case CyVisu.Public.BackgroundMode.Resized:
                            {
                                if (((PopupMenuTool) (DisplayToolbar.Tools["BackgroundMode"])).Tools["BackPicCenter"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) (DisplayToolbar.Tools["BackgroundMode"])).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                            case CyVisu.Public.BackgroundMode.Environment:
                            {
                                if (((PopupMenuTool) (DisplayToolbar.Tools["BackgroundMode"])).Tools["BackPicEnvironment"] is StateButtonTool toolButton)
                                {
                                    toolButton.Checked = true;
                                    ((PopupMenuTool) (DisplayToolbar.Tools["BackgroundMode"])).SharedProps.AppearancesSmall.Appearance.Image = toolButton.SharedProps.AppearancesSmall.Appearance.Image;
                                }

                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                // Runs even if a lookup above throws, so ToolClick handling always comes back on.
                ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
            }
        }

        /// <summary>
        /// Copies the five grid, snap, object snap, line width and guide flags from
        /// Application.Settings onto the SnapToolbar toggle buttons. Tools that are missing or are
        /// not state buttons are skipped by the pattern tests.
        /// </summary>
        private void SyncSettingsToolbar()
        {
            // Records the state on entry. A caller that has already switched ToolClick off keeps
            // it off after this returns, because the finally block only turns it back on if it was
            // on at entry.
            var toolClickEnabled = ToolbarsManager.EventManager.IsEnabled(ToolbarEventIds.ToolClick);

            try
            {
                if (toolClickEnabled) ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);

                if (SnapToolbar.Tools["Grid"] is StateButtonTool gridButton)
                    gridButton.Checked = Application.Settings.Grid.Enabled;

                if (SnapToolbar.Tools["Snap"] is StateButtonTool snapButton)
                    snapButton.Checked = Application.Settings.Snap.Enabled;

                if (SnapToolbar.Tools["SnapOnObjects"] is StateButtonTool snapOnObj)
                    snapOnObj.Checked = Application.Settings.SnapOnObjects.Enabled;

                if (SnapToolbar.Tools["ShowLineWidth"] is StateButtonTool showLineWidthButton)
                    showLineWidthButton.Checked = Application.Settings.Common.ShowLineWidth;

                if (SnapToolbar.Tools["ShowGuides"] is StateButtonTool showGuidesButton)
                    showGuidesButton.Checked = Application.Settings.Common.ShowGuides;
            }
            finally
            {
                if (toolClickEnabled) ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
            }
        }

        /// <summary>
        /// Radio-style selection: checks tool and unchecks every other state button in the parent
        /// toolbar and, if tool sits in a menu, in that menu too. The popup then takes the chosen
        /// tool's image and caption. When sharedEnableChanged is true, only tools whose instance
        /// Visible is exactly True are touched, so Default or False tools keep their Checked value.
        /// It does not switch ToolClick events off itself.
        /// </summary>
        private static void CheckExclusiveTool(ToolBase tool, UltraToolbar parent, bool sharedEnableChanged)
        {
            foreach (ToolBase t in parent.Tools)
            {
                if (sharedEnableChanged)
                {
                    if (t.InstanceProps.Visible != DefaultableBoolean.True)
                        continue;
                }

                // Reference comparison: only the instance passed in ends up checked, and every
                // other state button is set to unchecked.
                if (t is StateButtonTool tool1)
                    tool1.Checked = tool1 == tool;
            }

            // For a tool that is not in a menu the method ends after the toolbar pass, and no
            // popup caption or image is changed.
            if (!tool.OwnerIsMenu) 
                return;

            var popup = tool.OwningMenu;

            if (popup == null)
                return;

            // Same rule as the toolbar pass, applied to the items of the owning popup.
            foreach (ToolBase t in popup.Tools)
            {
                if (sharedEnableChanged)
                {
                    if (t.InstanceProps.Visible != DefaultableBoolean.True)
                        continue;
                }

                if (t is StateButtonTool tool1)
                    tool1.Checked = tool1 == tool;
            }

            // Makes the collapsed popup show the chosen tool's icon and caption, as
            // UpdateViewMenuState does for the display and background modes.
            popup.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
            popup.SharedProps.Caption = tool.SharedProps.Caption;
        }

        /// <summary>
        /// Points the object catalog at GlobalConfig.CatalogPath and its folders. Each folder comes
        /// from the default path item registered for its file type in IOManager.IORegistry,
        /// resolved against the catalog path with GetSubPath. The AEC folder instead comes from
        /// GlobalConfig.AECPaths.
        /// </summary>
        private void ApplyCatalogPaths()
        {
            // Called before any directory is reassigned, so it runs while the catalog still holds
            // its previous paths.
            ObjectCatalog.UpdateCategoryMenus(false);

            ObjectCatalog.RootDirectory = GlobalConfig.CatalogPath;
            // Each of these lines indexes the registry by file type, so every type used here has
            // to be registered or the indexer call may fail.
            ObjectCatalog.ObjectsDirectory = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
            ObjectCatalog.TexturesDirectory = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
            ObjectCatalog.MaterialsDirectory = IOManager.IORegistry[CyFileType.Material].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
            ObjectCatalog.Graphics2DDirectory = IOManager.IORegistry[CyFileType.Graphics2D].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
            ObjectCatalog.ObjectGroupsDirectory = IOManager.IORegistry[CyFileType.ObjGroup].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
            ObjectCatalog.AECDirectory = GlobalConfig.AECPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
        }

        /// <summary>
        /// Appends four status bar panels in order: one spring panel that takes the width left
        /// over, then three fixed panels 80 pixels wide. References are kept in FillerPanel and the
        /// three info panel properties. Each call appends four more panels and replaces the stored
        /// references.
        /// </summary>
        private void CreateStatusPanels()
        {
            var panel = StatusBar.Panels.Add(PanelStyle.Default);
            // Spring sizing lets this first panel take up any spare width in the bar.
            panel.SizingMode = PanelSizingMode.Spring;

            FillerPanel = panel;

            panel = StatusBar.Panels.Add(PanelStyle.Default);
            panel.SizingMode = PanelSizingMode.Fixed;
            panel.Width = 80;

            FirstInfoPanel = panel;

            panel = StatusBar.Panels.Add(PanelStyle.Default);
            panel.SizingMode = PanelSizingMode.Fixed;
            panel.Width = 80;

            SecondInfoPanel = panel;

            panel = StatusBar.Panels.Add(PanelStyle.Default);
            panel.SizingMode = PanelSizingMode.Fixed;
            panel.Width = 80;

            ThirdInfoPanel = panel;
        }

        /// <summary>
        /// Caps tab width at 150 with ellipsis trimming and uses a borderless 3-pixel splitter. It
        /// then turns tabbed MDI on or off to match the "TabbedMDI" state button. If that tool is
        /// missing or is not a state button, Enabled is left as it was.
        /// </summary>
        private void ConfigureTabbedMdi()
        {
            TabbedMdiManager.TabGroupSettings.MaxTabWidth = 150;
            TabbedMdiManager.TabSettings.TabAppearance.TextTrimming = TextTrimming.EllipsisCharacter;
            TabbedMdiManager.SplitterBorderStyle = UIElementBorderStyle.None;
            TabbedMdiManager.SplitterWidth = 3;

            if (ToolbarsManager.Tools["TabbedMDI"] is StateButtonTool stateButtonTool)
                TabbedMdiManager.Enabled = stateButtonTool.Checked;
        }

        /// <summary>
        /// Applies enableTablesNote and visibleTablesNote to a tool and, for popup menus, to all
        /// nested tools, depth first. If the tool's key matches an entry in allowTools (compared by
        /// ToString), the tool is only enabled and the method returns. For an allowed popup this
        /// means its children are not visited.
        /// </summary>
        private void SetToolStateRecursive(ToolBase buttonBase, bool tablesNoteExistInit, bool enableTablesNote, bool visibleTablesNote, bool enableTablesNoteExist, ArrayList allowTools)
        {
            try
            {
                if (allowTools != null)
                    for (var i = 0; i < allowTools.Count; i++)
                    {
                        // A linear scan of the allow list. A null list skips it, and an empty list
                        // matches nothing.
                        if (buttonBase.Key != allowTools[i].ToString())
                            continue;

                        buttonBase.SharedProps.Enabled = true;
                        return;
                    }

                // UI for ToolBase is PopupMenuTool
                if (buttonBase is PopupMenuTool toolBases)
                {
                    // A popup's own enabled and visible state changes only when
                    // enableTablesNoteExist is true. Its children are still visited either way.
                    if (enableTablesNoteExist)
                    {
                        // When tablesNoteExistInit is true, tools whose instance Visible is
                        // explicitly False are left alone. For example, a hidden child stays
                        // hidden and disabled-as-is, while a tool whose Visible is Default gets
                        // the new values.
                        if (buttonBase.InstanceProps.Visible != DefaultableBoolean.False || !tablesNoteExistInit)
                        {
                            buttonBase.SharedProps.Enabled = enableTablesNote;
                            buttonBase.InstanceProps.Visible = visibleTablesNote ? DefaultableBoolean.True : DefaultableBoolean.False;
                        }
                    }

                    // Each child gets its own call and its own try block, so an exception in one
                    // child is reported and its siblings are still processed.
                    foreach (ToolBase toolBase in toolBases.Tools)
                        SetToolStateRecursive(toolBase, tablesNoteExistInit, enableTablesNote, visibleTablesNote, enableTablesNoteExist, allowTools);
                }

                // UI for ToolBase is Not PopupMenuTool
                else
                {
                    // Same visibility guard as for popups, but here it applies without checking
                    // enableTablesNoteExist.
                    if (buttonBase.InstanceProps.Visible != DefaultableBoolean.False || !tablesNoteExistInit)
                    {
                        buttonBase.SharedProps.Enabled = enableTablesNote;
                        buttonBase.InstanceProps.Visible = visibleTablesNote ? DefaultableBoolean.True : DefaultableBoolean.False;
                    }
                }
            }
            catch (Exception ex)
            {
                // Reports the failure in a message box instead of passing it up. Work already done
                // on this tool before the exception is not undone.
                MessageBox.Show(ex.Message);
            }
        }

        #endregion
    }
}
