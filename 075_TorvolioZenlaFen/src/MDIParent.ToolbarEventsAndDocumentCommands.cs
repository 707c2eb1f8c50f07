/*
 * Handles the MDI parent's toolbar and ribbon events and routes document commands to the
 * application's document manager. toolbarsManager_ToolClick handles a few reserved keys directly.
 * For any other tool it locks the menus, keeps checked states in step across toolbars, and then
 * dispatches the tool through hr or a button descriptor's click handler, with the
 * suppressedToolbarEvent id disabled while it does so. addRecent keeps a quick-access stack of up
 * to ten recent tools. toggleUI switches between ribbon and toolbar layouts, and it holds dr true
 * so that toolbarsManager_ToolbarModified ignores the changes it makes; that handler otherwise
 * stores or restores toolbar layouts per configuration category. The handle* methods wrap single
 * DocManager calls and log failures, and enableMDIs fills cr with child form properties on enable
 * and restores them on disable.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTabbedMdi;
using Torvolio.CyCore;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Base;
using Torvolio.CyCore.Controls.ZenlaFen;
using Torvolio.CyCore.Controls.Controls;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.Controls;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo;
using Torvolio.DalbeNia;
using Torvolio.CyMath;
using Torvolio.CaltaRa;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Visu3D;

namespace Torvolio.ZenlaFen
{
	/// <summary>
	/// Implements the parent form for an MDI application.
	/// </summary>
	public partial class MDIParent : System.Windows.Forms.Form, IMDIParent
	{
		#region MDIParent Constants

		/// <summary>
		/// Event id that the click and right-click handlers disable on fn's event manager before
		/// dispatching a tool, and enable again in a finally block.
		/// </summary>
		private const ToolbarEventIds suppressedToolbarEvent = (ToolbarEventIds)17;

		/// <summary>
		/// These are the change types toolbarsManager_ToolbarModified reacts to: a dock change
		/// stores and then restores the layout, the others only restore it, and any other type is
		/// ignored.
		/// </summary>
		private const ToolbarChangeType dockStatusChange = (ToolbarChangeType)2;
		private const ToolbarChangeType visibleChange = (ToolbarChangeType)3;
		private const ToolbarChangeType settingsRestoredChange = (ToolbarChangeType)4;
		private const ToolbarChangeType settingsResetChange = (ToolbarChangeType)5;
		private const ToolbarChangeType propertyChange = (ToolbarChangeType)6;
		private const ToolbarChangeType deletedChange = (ToolbarChangeType)8;

		#endregion

		#region Private Functions

		/// <summary>
		/// Puts the tool at the top of the ToolStackMenu popup; nothing happens when dm is false.
		/// Each entry's Tag is a list whose first item is the source tool key, plus du as a second
		/// item when du is not empty.
		/// </summary>
		private void addRecent(ToolBase tool)
		{
			if (this.dm == false)
				return;

			PopupMenuTool recentTool = (PopupMenuTool)this.fn.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"];
			string caption = string.Empty;

			if (tool.OwningMenu != null)
			{
				caption = tool.OwningMenu.SharedProps.Caption;
			}
			else if (tool.OwningRibbonGroup != null)
			{
				caption = tool.OwningRibbonGroup.Caption;
			}
			// Builds the entry caption: a tool "Line" under an owner caption "Draw" becomes "Draw
			// - Line". When the two captions are equal, or there is no owner caption, only the
			// tool caption is kept.
			string extCaption = tool.SharedProps.Caption == caption ? tool.SharedProps.Caption : (caption != string.Empty ? caption + " - " : string.Empty) + tool.SharedProps.Caption;

			// A tool with this key is never added to the recents.
			if (tool.Key == "be556621-0999-4459-87d1-b2b834912d68")
				return;

			// Check if tool is already in recents
			List<string> tagStringList = new List<string>();
			tagStringList.Add(tool.Key);
			if (this.du != string.Empty)
				tagStringList.Add(this.du);
			// Entries are matched by the first Tag item, so a repeated tool moves to index 0
			// instead of being added twice, and each tool key appears at most once.
			for (int i = 0; i < recentTool.Tools.Count; i++)
			{
				ButtonTool t = (ButtonTool)recentTool.Tools[i];
				List<string> tags = (List<string>)t.SharedProps.Tag;
				if (t.SharedProps.Tag != null && tags[0].ToString() == tool.Key)
				{
					recentTool.Tools.Remove(t);
					recentTool.Tools.InsertTool(0, t.Key);
					return;
				}
			}

			// Add new tool to tools of recent tool
			if (recentTool.Tools.Count < 10)
			{
				// A new entry's key is "Recent" plus the tool key. It is added to fn's root tools
				// only when that key is not registered yet, then inserted at the top of the popup.
				ButtonTool t = new ButtonTool("Recent" + tool.Key);
				Infragistics.Win.Appearance a = new Infragistics.Win.Appearance();
				a.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
				t.SharedProps.AppearancesSmall.Appearance = a;
				t.SharedProps.Tag = tagStringList;
				t.SharedProps.Caption = extCaption;
				
				if (fn.Tools.Exists(t.Key) == false)
					fn.Tools.Add(t);

				recentTool.Tools.InsertTool(0, t.Key);
				fn.Tools[t.Key].Tag = t.Tag;
			}
			else
			{
				// With ten or more entries, the last one is taken out, given the new tool's tag,
				// image and caption, and reinserted at the top. Its key therefore stays "Recent"
				// plus the key of the tool it showed before.
				ButtonTool t = (ButtonTool)recentTool.Tools[recentTool.Tools.Count - 1];
				recentTool.Tools.Remove(t);
				t.SharedProps.Tag = tagStringList;
				t.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
				t.SharedProps.Caption = extCaption;
				recentTool.Tools.InsertTool(0, t.Key);
			}
		}

		/// <summary>
		/// Reserved keys and recent-stack entries are handled first. Any other tool goes through
		/// two guarded phases, synchronization and dispatch, so an exception in the first is logged
		/// and does not skip the second.
		/// </summary>
		void toolbarsManager_ToolClick(object sender, ToolClickEventArgs e)
		{
			if (e.Tool == null)
				return;

			// The key goes to ShowHtmlHelp before any branch, so this runs for every non-null
			// tool, reserved ones included.
			Torvolio.CyCore.Application.ShowHtmlHelp(e.Tool.Key, true);

			if (e.Tool.Key == "Tools")
			{
				// Nothing to do here. Main menu reserved. Only possibility to get here if clicked is the expanded ribbon area
				// where the buttons of the popup will be shown but not on their own place or at leas on their own area.
			}
			else if (e.Tool.Key == "EditProperties")
			{
				if (Torvolio.CyCore.Application.ActiveDocument != null)
					Torvolio.CyCore.Application.ActiveDocument.PropertiesDialog(Torvolio.CyCore.Application.ActiveView.ViewMap);
			}
			else if (e.Tool.Key == "UIRibbon")
			{
				// Ignored while dk is set or while toggleUI runs (dr). A checked UIRibbon sets dt
				// to true before the layout is rebuilt.
				if (this.dk == false && this.dr == false)
				{
					if (((StateButtonTool)e.Tool).Checked == true && this.dt == false)
						this.dt = !this.dt;
					toggleUI(true);
				}
			}
			else if (e.Tool.Key == "UIToolBars")
			{
				if (this.dk == false && this.dr == false)
				{
					// This is the mirror case: a checked UIToolBars sets dt to false before the
					// layout is rebuilt.
					if (((StateButtonTool)e.Tool).Checked == true && this.dt == true)
						this.dt = !this.dt;
					toggleUI(true);
				}
			}
			else if (e.Tool.OwningMenu == this.fn.Ribbon.QuickAccessToolbar.Tools["ToolStackMenu"])
			{
				// The first Tag item of a recent entry is the source tool key; the click is
				// forwarded to hr with that tool from fn's tools.
				List<string> recentTags = e.Tool.SharedProps.Tag as List<string>;
				if (recentTags != null && recentTags.Count > 0)
					hr(this.fn.Tools[recentTags[0].ToString()], MouseButtons.Left);
			}
			else
			{
				ButtonDescriptor recentButtonTool = null;
				bool menusLocked = true;
				try
				{
					// Whatever lockMenus returns is passed back to unlockMenus in the finally
					// block, even when a step below throws.
					menusLocked = lockMenus();

					// Starting a section view turns off viewing modes and unchecks every state
					// button in ee before activating it, then checks the clicked tool.
					if (e.Tool.Key == "NewSectionView")
					{
						deactivateViewingModes();
						foreach (ToolBase tool in this.ee.Tools)
						{
							StateButtonTool stateTool = tool as StateButtonTool;
							if (stateTool != null)
								stateTool.Checked = false;
						}
						activateSectionView();

						StateButtonTool un = e.Tool as StateButtonTool;
						if (un != null)
							un.Checked = true;
					}
					else if (e.Tool.Key != "SectionViewHow1" && e.Tool.Key != "SectionViewHow2")
					{
						// Find tool class
						StateButtonTool stateButtonTool2 = findRibbonToolByTag(this.ec.Tools, "NewSectionView");
						// Any click other than the two SectionViewHow tools unchecks the
						// NewSectionView tool found in ec.
						if (stateButtonTool2 != null && stateButtonTool2.Checked == true)
							stateButtonTool2.Checked = false;
					}

					ToolBase tool2 = e.Tool;
					UltraToolbar toolBar = tool2.OwningToolbar;
					// A tool in nested menus has no toolbar of its own, so the loop climbs
					// OwningMenu until it reaches a menu not owned by another menu and takes that
					// menu's toolbar. For example, a button in a submenu of a popup on the How
					// toolbar resolves to How.
					if (toolBar == null && tool2.OwnerIsMenu)
					{
						ToolBase subTool = tool2;
						do
						{
							subTool = subTool.OwningMenu;
						} while (subTool != null && subTool.OwnerIsMenu);
						if (subTool != null)
							toolBar = subTool.OwningToolbar;
					}

					if (toolBar != null)
					{
						// The toolbar key decides the synchronization. What is mirrored into eh,
						// and PlugIn and Modification into ee. How syncs only within itself and
						// looks in cq for a descriptor with the tool's Guid. MainMenu, Standard
						// and Window need nothing.
						switch (toolBar.Key)
						{
						case "MainMenu":
							break;
						case "Standard":
							break;
						case "Window":
							break;
						case "What":
							synchronizeToolbars(tool2, toolBar, false);
							synchronizeToolbars(tool2, this.eh, false);
							break;
						case "How":
							synchronizeToolbars(tool2, toolBar, true);
							// If several descriptors in cq match, the last one wins, because the
							// loop does not stop at a match.
							foreach (object obj in this.cq)
							{
								ButtonDescriptor desc = obj as ButtonDescriptor;
								if (desc != null && desc.ButtonGuid.ToString() == tool2.Key)
									recentButtonTool = desc;
							}
							break;
						case "PlugIn":
							synchronizeToolbars(tool2, toolBar, false);
							synchronizeToolbars(tool2, this.ee, false);
							// The PlugIn case also copies the clicked tool's small image and
							// caption onto ek.
							this.ek.SharedProps.AppearancesSmall.Appearance.Image = tool2.SharedProps.AppearancesSmall.Appearance.Image;
							this.ek.SharedProps.Caption = tool2.SharedProps.Caption;
							break;
						case "Modification":
							synchronizeToolbars(tool2, toolBar, false);
							synchronizeToolbars(tool2, this.ee, false);
							// Viewing modes are turned off only for tools in el's menu, while
							// selection mode is switched off for every Modification tool.
							if (tool2.OwnerIsMenu && tool2.Owner == this.el)
								deactivateViewingModes();
							SetSelectionMode(false);
							break;
						}
					}
					else
					{
						// Tools with no toolbar that sit in a popup whose key starts with "Ribbon"
						// behave as a radio group: only the clicked state button stays checked.
						PopupMenuTool popup = tool2.OwningMenu;
						if (popup != null)
						{
							if (popup.Key.StartsWith("Ribbon"))
							{
								foreach (ToolBase i in popup.Tools)
								{
									StateButtonTool b = i as StateButtonTool;
									if (b != null)
										b.Checked = (b == tool2);
								}
							}
						}
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
				finally
				{
					unlockMenus(menusLocked);
				}


				try
				{
					this.fn.EventManager.SetEnabled(suppressedToolbarEvent, false);
					// A How descriptor with a click handler is called with its Guid instead of hr;
					// every other tool goes to hr with the left button.
					if (recentButtonTool != null && recentButtonTool.ClickHandler != null)
					{
						recentButtonTool.ClickHandler(recentButtonTool.ButtonGuid, null);
					}
					else
					{
						hr(e.Tool, MouseButtons.Left);
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
				finally
				{
					this.fn.EventManager.SetEnabled(suppressedToolbarEvent, true);
				}
			}
		}

		/// <summary>
		/// Rebuilds the layout from dt. When dt is true, the ribbon is shown and every toolbar
		/// except the main menu bar is hidden. When dt is false, non-empty toolbars are shown and
		/// their layout is stored. dr stays true for the whole run so handlers ignore the toolbar
		/// changes made here.
		/// </summary>
		private void toggleUI(bool autoSwitch)
		{
			this.dr = true;
			// If the ribbon is already visible in ribbon mode, clearing autoSwitch skips restoring
			// the saved toolbars.
			if (this.dt && this.fn.Ribbon.Visible)
				autoSwitch = false;
			else
				this.fn.Ribbon.Visible = this.dt;

			this.fn.HideToolbars = this.dt;
			this.fn.Toolbars["MainMenubar"].IsMainMenuBar = !this.dt;

			// Refresh configuration data
			Torvolio.PrilaZo.Configuration.CyConfigCategory category = Torvolio.PrilaZo.GlobalConfig.Categories[this.MDIParentPath, true];

			if (this.fn.Tools["UIRibbon"] is StateButtonTool)
				((StateButtonTool)this.fn.Tools["UIRibbon"]).InitializeChecked(this.dt);
			if (this.fn.Tools["UIToolbars"] is StateButtonTool)
				((StateButtonTool)this.fn.Tools["UIToolbars"]).Checked = !this.dt;

			if (this.dt == false)
			{
				foreach (UltraToolbar everyToolbar in this.fn.Toolbars)
				{
					if (everyToolbar.Tools.Count > 0)
						everyToolbar.Visible = true;
				}

				// Toolbar mode saves the layout into the MDIParentPath category; ribbon mode
				// restores from it only while autoSwitch is still set.
				storeToolbars(category);
			}
			else
			{
				if (autoSwitch == true)
					restoreToolbars(category);
			}

			// Main menu always visible (at least the acutal old main menu)
			if (this.dt)
			{
				foreach (UltraToolbar t in this.fn.Toolbars)
				{
					if (!t.IsMainMenuBar)
						t.Visible = false;
				}
			}
			else
			{
				// Toolbars that are still visible get hidden if they hold no tools, so an empty
				// toolbar never stays on screen.
				foreach (UltraToolbar u in this.fn.Toolbars)
				{
					if (u.Visible)
						u.Visible = u.Tools.Count > 0;
				}
			}
			this.dr = false;
		}

		private void toolbarsManager_ToolbarClosed(object sender, ToolEventArgs e)
		{

		}

		/// <summary>
		/// Toolbar and lock items appear in the list only when dt is false. Once an active tool
		/// exists, the dropdown is cancelled. For the Tools menu, the checked state button whose
		/// key parses as a Guid selects plug-in data in cs, and that data's right-click handler
		/// runs before the tool goes to hr with the right button.
		/// </summary>
		private void toolbarsManager_BeforeToolbarListDropdown(object sender, Infragistics.Win.UltraWinToolbars.BeforeToolbarListDropdownEventArgs e)
		{
			UltraToolbarsManager manager = sender as UltraToolbarsManager;

			e.ShowToolbarMenuItems = !this.dt;
			e.ShowLockToolbarsMenuItem = !this.dt;

			if (manager == null || manager.ActiveTool == null)
				return;

			Torvolio.CyCore.PlugIn.CategoryToolsData plugInRightClickData = null;

			bool menusLocked = true;
			try
			{
				menusLocked = lockMenus();

				e.Cancel = true;

				if (manager.ActiveTool.Key == "Tools")
				{
					PopupMenuTool pl = manager.ActiveTool as PopupMenuTool;
					if (pl != null)
					{
						foreach (ToolBase t in pl.Tools)
						{
							StateButtonTool mainMenuTool = t as StateButtonTool;
							if (mainMenuTool != null && mainMenuTool.Checked == true)
							{
								Guid mainToolGuid;
								try
								{
									// Keys that are not Guid strings throw here; the exception is
									// logged and the next tool is tried.
									mainToolGuid = new Guid(mainMenuTool.Key);
								}
								catch (Exception ex)
								{
									Logging.Log(this, ex);
									continue;
								}
								Torvolio.CyCore.PlugIn.CategoryToolsData data = this.cs[mainToolGuid] as Torvolio.CyCore.PlugIn.CategoryToolsData;
								// The search stops at the first checked tool that has category
								// data, even when that data has no right-click handler.
								if (data != null)
								{
									if (data.CategoryToolRightClickHandler != null)
										plugInRightClickData = data;
									break;
								}
							}
						}
					}
				}
			}
			finally
			{
				unlockMenus(menusLocked);
			}


			try
			{
				this.fn.EventManager.SetEnabled(suppressedToolbarEvent, false);

				if (plugInRightClickData != null)
				{
					callPlugIn(plugInRightClickData.CategoryToolRightClickHandler, this.ActiveMdiChild as Torvolio.CyCore.IView, Guid.Empty, plugInRightClickData, null);
				}

				hr(manager.ActiveTool, MouseButtons.Right);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			finally
			{
				this.fn.EventManager.SetEnabled(suppressedToolbarEvent, true);
			}
		}

		/// <summary>
		/// Applies the viewpoint picked in ViewPointCombo to the active 3D child, using the
		/// selected index only when it is in range. Afterwards the combo's selection is cleared and
		/// it shows its tooltip text again, so it keeps no selection.
		/// </summary>
		private void ultraToolbarsManager_ToolValueChanged(object sender, ToolEventArgs e)
		{
			UltraToolbarsManager manager = sender as UltraToolbarsManager;
			if (manager != null)
			{
				if (manager.ActiveTool != null)
				{
					switch (manager.ActiveTool.Key)
					{
						case "ViewPointCombo":
							if (this.ActiveMdiChild is View3D)
							{
								View3D active3DChildView = (View3D)this.ActiveMdiChild;
								if (active3DChildView.ViewMap is ViewMap3D)
								{
									ViewMap3D active3DChildViewMap = (ViewMap3D)active3DChildView.ViewMap;

									ValueList combo = this.eq.ValueList;
									if (combo.SelectedIndex >= 0 && combo.SelectedIndex < combo.ValueListItems.Count)
									{
										BViewPoint viewPoint = combo.ValueListItems[combo.SelectedIndex].DataValue as BViewPoint;
										if (viewPoint != null)
											active3DChildViewMap.SetViewpoint(viewPoint);
										this.eq.SelectedItem = null;
										this.eq.Text = this.eq.SharedProps.ToolTipText;
									}
								}
							}
							break;
					}
				}
			}
		}

		/// <summary>
		/// Does nothing in ribbon mode or while toggleUI runs. The ToolbarMenu state button for the
		/// toolbar follows its visibility, and a failed lookup is only logged. Toolbars whose
		/// getRibbonTab category is null are not persisted.
		/// </summary>
		private void toolbarsManager_ToolbarModified(object sender, ToolbarModifiedEventArgs e)
		{
			if (this.dt || this.dr)
				return;

			StateButtonTool stateMenu = null;
			try
			{
				if (e.Toolbar.Key != "MainMenubar")
					stateMenu = this.fn.Tools["ToolbarMenu" + e.Toolbar.Key] as StateButtonTool;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
			if (stateMenu != null)
				stateMenu.Checked = e.Toolbar.Visible;

			Torvolio.PrilaZo.Configuration.CyConfigCategory category = getRibbonTab(e.Toolbar, true);
			if (category == null)
				return;

			switch (e.ToolbarChangeType)
			{
				case dockStatusChange:
					storeToolbars(e.Toolbar, category, true);
					restoreToolbars(e.Toolbar, category, true);
					break;

				case visibleChange:
				case settingsRestoredChange:
				case settingsResetChange:
				case propertyChange:
				case deletedChange:
					restoreToolbars(e.Toolbar, category, false);
					break;
			}

		}

		/// <summary>
		/// Each handle* method makes one DocManager call and logs any exception instead of passing
		/// it on to the caller. Creating a new document also activates the toolbox item ev.
		/// </summary>
		private void handleNewDocument()
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.NewDocument();
				ActivateToolboxItem(this.ev);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleOpenDocument()
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.OpenDocument(this);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleSaveDocument(bool format)
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.SaveDocument(this, format);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleSaveDocuments()
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.SaveAllDocuments(this);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleCloseDocument()
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.CloseDocument(this);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleNew2DView()
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.New2DView();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleNew3DView()
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.New3DView();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleNew3DFullscreenView()
		{
			try
			{
				Torvolio.CyCore.Application.DocManager.New3DFullscreenView();
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		private void handleMDIChildren()
		{
			// The MDI children command only turns off viewing modes.
			deactivateViewingModes();
		}

		/// <summary>
		/// MDI 3D child views are switched between OpenGL and GDI+ engine.
		/// Leaving Auto TORVOLIO will also disable MDI 3D childs for a while.
		/// </summary>
		/// <param name="state">Boolean telling if MDI childs should be enabled for the MDI parent.</param>
		private void enableMDIs(bool state)
		{
			try
			{
				// new children or enable after Auto TORVOLIO
				if (state == true)
				{
                    // Enabling first records each MDIChild's form properties in cr under its
                    // ViewGuid, then enables es.
                    foreach (System.Windows.Forms.Form form in this.MdiChildren)
					{
						MDIChild ch = form as MDIChild;
						if (ch != null)
						{
							this.cr.Add(ch.ViewGuid, ch.FormProps.FormProps);
						}
					}

					this.es.Enabled = state;
					foreach (System.Windows.Forms.Form child in this.MdiChildren)
					{
						View3D view3D = child as View3D;
						if (view3D != null)
						{
							ViewMap3D viewMap = view3D.ViewMap as ViewMap3D;
							if (viewMap != null)
							{
								// In both branches, each 3D view's world view is detached and then
								// attached to its window again, after es has changed state.
								viewMap.DetachWorldViewFromHandle();
								viewMap.AttachWorldViewToWindow();
							}
						}
					}
				}
				else
				{
					try
					{
						this.es.Enabled = state;
						foreach (System.Windows.Forms.Form child in this.MdiChildren)
						{
							MDIChild ch = child as MDIChild;
							if (ch != null)
							{
								ICyPersistFormProps props = ch.FormProps;
								// Disabling puts back the properties saved for each child; a child
								// with no entry in cr keeps its current ones.
								object objFormProps = this.cr[ch.ViewGuid];
								if (objFormProps != null)
								{
									props.FormProps = (CyFormProps)objFormProps;
								}
							}
							View3D view3D = child as View3D;
							if (view3D != null)
							{
								ViewMap3D viewMap = view3D.ViewMap as ViewMap3D;
								if (viewMap != null)
								{
									viewMap.DetachWorldViewFromHandle();
									viewMap.AttachWorldViewToWindow();
								}
							}
						}
					}
					finally
					{
						// cr is cleared in finally, so the next enable starts from an empty
						// snapshot even if restoring failed.
						this.cr.Clear();
					}
				}
			}
			catch (Exception ex)
			{
				// An error in either branch is shown to the user in a message box rather than
				// logged.
				MessageBox.Show(ex.Message);
			}
		}

		#endregion
	}
}
