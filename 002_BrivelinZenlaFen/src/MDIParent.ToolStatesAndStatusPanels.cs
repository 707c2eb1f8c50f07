/*
 * Mirrors application and 3D-view state onto the form's Infragistics toolbar buttons, and sets up
 * the status bar panels, object catalog folders and tabbed MDI options. The toolbar sync methods
 * turn off the ToolClick event while they set Checked states, so click handlers don't run for
 * these changes. SetExclusiveToolChecked gives radio-button behaviour within a toolbar and the
 * tool's owning menu. ApplyToolStateRecursive sets enabled and visible state down through nested
 * popup menus.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.DalbeNia;
using Brivelin.CyCore;
using Brivelin.CyVisu;
using Brivelin.CyCatalog;
using Brivelin.BrasaVelLibrary.PrimitiveObjects;

namespace Brivelin.ZenlaFen
{
	public partial class MDIParent : Form, IMDIParent
	{
		#region Toolbar State

		/// <summary>
		/// Enables or disables every tool on ViewToolbar. Only when enabled and given a view does
		/// it also check the entries that match the view's current modes. With enabled false or a
		/// null view, Checked states are left as they were.
		/// </summary>
		private void UpdateViewButtons(bool enabled, ViewMap3D view)
		{
			// ToolClick is turned off here and turned back on in the finally block, even if it was
			// already off when the method was entered. SyncToolbarsWithSettings instead restores
			// the earlier state.
			ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);
			try
			{
				ToolBase tempTool;
				StateButtonTool subTool;
				PopupMenuTool popupTool;

				foreach (ToolBase tool in ViewToolbar.Tools)
				{
					tempTool = tool;
					tempTool.SharedProps.Enabled = enabled;
				}

				if (enabled && view != null)
				{
					popupTool = ViewToolbar.Tools["DisplayMode"] as PopupMenuTool;
					if (popupTool != null)
					{
						// Each display mode maps to one sub-tool key. For example, Planes selects
						// "DispInklined", which is checked and whose small image is copied onto
						// the popup so the popup shows the active mode. A mode with no branch
						// here, or a key that is missing or not a StateButtonTool, leaves the
						// popup unchanged.
						if (view.DisplayMode == Brivelin.CyVisu.Public.DisplayMode.Wireframe)
						{
							subTool = popupTool.Tools["DispWire"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.DisplayMode == Brivelin.CyVisu.Public.DisplayMode.Planes)
						{
							subTool = popupTool.Tools["DispInklined"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.DisplayMode == Brivelin.CyVisu.Public.DisplayMode.ShadePlanes)
						{
							subTool = popupTool.Tools["DispFullFeatured"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.DisplayMode == Brivelin.CyVisu.Public.DisplayMode.Texture)
						{
							subTool = popupTool.Tools["DispGTex"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.DisplayMode == Brivelin.CyVisu.Public.DisplayMode.HiddenLine)
						{
							subTool = popupTool.Tools["DispHiddenLine"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
					}

					// ViewOrtho and InternalLights sit directly on the toolbar, so they are set to
					// true or false from the view. The popup entries above are only ever set to
					// true.
					subTool = ViewToolbar.Tools["ViewOrtho"] as StateButtonTool;
					if (subTool != null)
					{
						subTool.Checked = view.IsOrtho;
					}

					subTool = ViewToolbar.Tools["InternalLights"] as StateButtonTool;
					if (subTool != null)
					{
						subTool.Checked = view.InternalLightsOn;
					}

					// Same pattern as the display mode popup: the branch picks the background
					// sub-tool for the view's mode, checks it and copies its image onto the popup.
					popupTool = ViewToolbar.Tools["BackgroundMode"] as PopupMenuTool;
					if (popupTool != null)
					{
						if (view.BackgroundMode == Brivelin.CyVisu.Public.BackgroundMode.SingleColor)
						{
							subTool = popupTool.Tools["BackColor"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.BackgroundMode == Brivelin.CyVisu.Public.BackgroundMode.VerticalGradient)
						{
							subTool = popupTool.Tools["BackGradient"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.BackgroundMode == Brivelin.CyVisu.Public.BackgroundMode.Picture)
						{
							subTool = popupTool.Tools["BackPic"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.BackgroundMode == Brivelin.CyVisu.Public.BackgroundMode.PictureTiled)
						{
							subTool = popupTool.Tools["BackPicTile"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.BackgroundMode == Brivelin.CyVisu.Public.BackgroundMode.PictureCentered)
						{
							subTool = popupTool.Tools["BackPicCenter"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
						else if (view.BackgroundMode == Brivelin.CyVisu.Public.BackgroundMode.PictureEnvironmentMapping)
						{
							subTool = popupTool.Tools["BackPicEnvironment"] as StateButtonTool;
							if (subTool != null)
							{
								subTool.Checked = true;
								popupTool.SharedProps.AppearancesSmall.Appearance.Image =
									subTool.SharedProps.AppearancesSmall.Appearance.Image;
							}
						}
					}
				}
			}
			finally
			{
				ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
			}
		}

		/// <summary>
		/// Copies the grid, snap, line-width and guides flags from the application settings into
		/// the matching GridToolbar state buttons. A key that is missing, or not a StateButtonTool,
		/// is skipped.
		/// </summary>
		private void SyncToolbarsWithSettings()
		{
			// The earlier state is saved so that ToolClick is switched back on in finally only if
			// it was on at entry. A caller that has already suppressed events keeps them
			// suppressed.
			bool eventEnabled = ToolbarsManager.EventManager.IsEnabled(ToolbarEventIds.ToolClick);
			try
			{
				if (eventEnabled)
				{
					ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);
				}

				StateButtonTool gridTool = GridToolbar.Tools["Grid"] as StateButtonTool;
				if (gridTool != null)
				{
					gridTool.Checked = Brivelin.CyCore.Application.Settings.Grid.Enabled;
				}

				StateButtonTool snapTool = GridToolbar.Tools["Snap"] as StateButtonTool;
				if (snapTool != null)
				{
					snapTool.Checked = Brivelin.CyCore.Application.Settings.Snap.Enabled;
				}

				StateButtonTool lineWidthTool = GridToolbar.Tools["ShowLineWidth"] as StateButtonTool;
				if (lineWidthTool != null)
				{
					lineWidthTool.Checked = Brivelin.CyCore.Application.Settings.Common.ShowLineWidth;
				}

				StateButtonTool guidesTool = GridToolbar.Tools["ShowGuides"] as StateButtonTool;
				if (guidesTool != null)
				{
					guidesTool.Checked = Brivelin.CyCore.Application.Settings.Common.ShowGuides;
				}
			}
			finally
			{
				if (eventEnabled)
				{
					ToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
				}
			}
		}

		/// <summary>
		/// Checks the given tool and unchecks every other StateButtonTool on the toolbar, comparing
		/// by reference. If the tool belongs to a menu, it does the same among the menu's tools. It
		/// does not suppress ToolClick itself.
		/// </summary>
		private static void SetExclusiveToolChecked(ToolBase tool, UltraToolbar toolbar, bool visibleOnly)
		{
			StateButtonTool stateTool;
			PopupMenuTool owningMenu;

			foreach (ToolBase tempTool in toolbar.Tools)
			{
				// With visibleOnly, only tools whose instance visibility is explicitly True are
				// touched, so tools left at Default are skipped as well as hidden ones.
				if (!visibleOnly || tempTool.InstanceProps.Visible == DefaultableBoolean.True)
				{
					stateTool = tempTool as StateButtonTool;
					if (stateTool != null)
					{
						stateTool.Checked = object.ReferenceEquals(stateTool, tool);
					}
				}
			}

			if (tool.OwnerIsMenu)
			{
				owningMenu = tool.OwningMenu;
				if (owningMenu != null)
				{
					foreach (ToolBase menuTool in owningMenu.Tools)
					{
						if (!visibleOnly || menuTool.InstanceProps.Visible == DefaultableBoolean.True)
						{
							stateTool = menuTool as StateButtonTool;
							if (stateTool != null)
							{
								stateTool.Checked = object.ReferenceEquals(stateTool, tool);
							}
						}
					}

					// Copying the chosen tool's image and caption makes the owning popup display
					// the current selection.
					owningMenu.SharedProps.AppearancesSmall.Appearance.Image =
						tool.SharedProps.AppearancesSmall.Appearance.Image;
					owningMenu.SharedProps.Caption = tool.SharedProps.Caption;
				}
			}
		}

		/// <summary>
		/// Sets Enabled and Visible on a tool and, for a popup menu, on every nested tool through
		/// recursion.
		/// </summary>
		private void ApplyToolStateRecursive(ToolBase tool, bool keepHidden, bool enabled, bool visible, bool includeMenus, ArrayList alwaysEnabledKeys)
		{
			try
			{
				// Keys are compared as strings via ToString. A match forces the tool enabled and
				// returns at once, so its visibility is left alone. For a popup, its children are
				// not visited.
				if (alwaysEnabledKeys != null)
				{
					for (int i = 0; i < alwaysEnabledKeys.Count; i++)
					{
						if (tool.Key == alwaysEnabledKeys[i].ToString())
						{
							tool.SharedProps.Enabled = true;
							return;
						}
					}
				}

				// The popup itself is changed only when includeMenus is set, but its children are
				// always visited.
				if (tool is PopupMenuTool)
				{
					if (includeMenus)
					{
						// With keepHidden, a tool whose visibility is explicitly False is skipped.
						// So passing visible true does not reveal it, while tools at Default or
						// True are updated.
						if (tool.InstanceProps.Visible != DefaultableBoolean.False || !keepHidden)
						{
							tool.SharedProps.Enabled = enabled;
							tool.InstanceProps.Visible = visible ? DefaultableBoolean.True : DefaultableBoolean.False;
						}
					}

					foreach (ToolBase subTool in ((PopupMenuTool)tool).Tools)
					{
						this.ApplyToolStateRecursive(subTool, keepHidden, enabled, visible, includeMenus, alwaysEnabledKeys);
					}
				}
				else
				{
					if (tool.InstanceProps.Visible != DefaultableBoolean.False || !keepHidden)
					{
						tool.SharedProps.Enabled = enabled;
						tool.InstanceProps.Visible = visible ? DefaultableBoolean.True : DefaultableBoolean.False;
					}
				}
			}
			catch (Exception ex)
			{
				// Any exception is shown in a message box and swallowed. Each recursive call has
				// its own handler, so a failure in one child does not stop its siblings.
				MessageBox.Show(ex.Message);
			}
		}

		#endregion

		#region Initialization

		/// <summary>
		/// Points the object catalog at the configured catalog root. Objects, textures, materials
		/// and 2D graphics use subfolders taken from each file type's default path entry, resolved
		/// against that root. The AEC folder comes from the separate AEC path list.
		/// </summary>
		private void ConfigureCatalogPaths()
		{
			ObjectCatalog.RootDirectory = GlobalConfig.CatalogPath;
			ObjectCatalog.ObjectsDirectory = IOManager.IORegistry[CyFileType.Object].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			ObjectCatalog.TexturesDirectory = IOManager.IORegistry[CyFileType.Texture].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			ObjectCatalog.MaterialsDirectory = IOManager.IORegistry[CyFileType.Material].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			ObjectCatalog.Graphics2DDirectory = IOManager.IORegistry[CyFileType.Graphic2D].DefaultPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
			ObjectCatalog.AECDirectory = GlobalConfig.AECPaths.GetDefaultPathListItem().GetSubPath(GlobalConfig.CatalogPath);
		}

		/// <summary>
		/// Panels appear in the order they are added. The message panel springs to fill the spare
		/// width, and the X, Y and Z coordinate panels follow at a fixed 80 pixels each. The panel
		/// references are stored for later updates.
		/// </summary>
		private void CreateStatusPanels()
		{
			UltraStatusPanel panel = StatusBar.Panels.Add(PanelStyle.Text);
			panel.SizingMode = PanelSizingMode.Spring;
			MessagePanel = panel;

			panel = StatusBar.Panels.Add(PanelStyle.Text);
			panel.SizingMode = PanelSizingMode.Fixed;
			panel.Width = 80;
			CoordinatePanelX = panel;

			panel = StatusBar.Panels.Add(PanelStyle.Text);
			panel.SizingMode = PanelSizingMode.Fixed;
			panel.Width = 80;
			CoordinatePanelY = panel;

			panel = StatusBar.Panels.Add(PanelStyle.Text);
			panel.SizingMode = PanelSizingMode.Fixed;
			panel.Width = 80;
			CoordinatePanelZ = panel;
		}

		/// <summary>
		/// Caps tab width at 150 and trims long titles with an ellipsis.
		/// </summary>
		private void ConfigureTabbedMdi()
		{
			TabbedMdiManager.TabGroupSettings.MaxTabWidth = 150;
			TabbedMdiManager.TabSettings.TabAppearance.TextTrimming = TextTrimming.EllipsisCharacter;
			TabbedMdiManager.SplitterBorderStyle = UIElementBorderStyle.None;
			TabbedMdiManager.SplitterWidth = 3;

			// Tabbed MDI is turned on or off to match the TabbedMDI toolbar button. If that tool
			// is missing or not a state button, the manager's Enabled setting is left unchanged.
			StateButtonTool tabbedTool = ToolbarsManager.Tools["TabbedMDI"] as StateButtonTool;
			if (tabbedTool != null)
			{
				TabbedMdiManager.Enabled = tabbedTool.Checked;
			}
		}

		#endregion
	}
}
