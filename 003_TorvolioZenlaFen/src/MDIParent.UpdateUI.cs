/*
 * Keeps the main window's toolbars, ribbon, category tools and docked toolbox panes in step with
 * the open documents. UpdateUI works from whether any document is open. It collects the keys of
 * tools that stay usable without a document and hands each toolbar's tools, with such a key list,
 * to ApplyToolStateRecursive. It then selects a category tool and clicks it. UpdateDocumentUI
 * refills the view point combo from the active document, the toolbox methods manage panes in the
 * dock manager by key or control, and the category methods register category tools and keep
 * sibling tools' checked state in line. Work touching many tools runs between BeginToolbarUpdate
 * and EndToolbarUpdate, whose result is handed back in a finally block.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabbedMdi;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.PlugIn;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen
{
	public partial class MDIParent
	{
		#region Implementation of IMDIParent

		#region Methods to handle the UI state completely

		/// <summary>
		/// Tools, Ribbon und wichtige Stati updatten
		/// Alles UI relevante wird hier behandelt
		/// Wird von diversen Funktionen benutzt bzw. aufgerufen
		/// </summary>
		public void UpdateUI()
		{
			// Starts as true so the finally block has a value to pass to EndToolbarUpdate even if
			// BeginToolbarUpdate itself throws.
			bool suspended = true;
			try
			{
				// The result of BeginToolbarUpdate goes back to EndToolbarUpdate in the finally
				// block, so every begin is matched by an end even when a later step throws.
				suspended = BeginToolbarUpdate();
				bool anyDocuments = (Application.DocList.Count > 0);
				if (!anyDocuments)
				{
					// With nothing open, the selection mode button is unchecked both through
					// SetCheckedTool on mainToolbar2 and directly. It is checked again below only
					// for exactly one document with exactly one view.
					SetCheckedTool(selectionModeButton, mainToolbar2, false);
					selectionModeButton.Checked = false;
				}

				// Keys of tools that stay active without a document. It stays empty while
				// documents are open until the ribbon group pass below adds entries that are not
				// document related.
				ArrayList alwaysActiveEntry = new ArrayList();
				if (!anyDocuments)
				{
					alwaysActiveEntry.Add("Open");
					alwaysActiveEntry.Add("New");
					alwaysActiveEntry.Add("Licensing");
					alwaysActiveEntry.Add("Exit");
					alwaysActiveEntry.Add("StatusBar");
					alwaysActiveEntry.Add("MRUFiles");
					alwaysActiveEntry.Add("HelpContent");
					alwaysActiveEntry.Add("HelpIndex");
					alwaysActiveEntry.Add("HelpFind");
					alwaysActiveEntry.Add("HelpInfo");
					alwaysActiveEntry.Add("TrainingVideos");
					alwaysActiveEntry.Add("UIRibbon");
					alwaysActiveEntry.Add("UIToolBars");
					alwaysActiveEntry.Add("ViewToolbars");
					// Each tool under the Language popup is added by key, if that popup exists.
					var popUpMenuTool = toolbarsManager.Tools["Language"] as PopupMenuTool;
					if (popUpMenuTool != null)
					{
						foreach (ToolBase tb in popUpMenuTool.Tools)
						{
							alwaysActiveEntry.Add(tb.Key);
						}
					}
					// Plug-in entries of the file, view, settings and help menus join the list
					// only when their Activate is MenuEntryActivation.Active. Null menu
					// collections and entries that are not PlugInMenuEntry are skipped.
					if (fileMenuEntries != null)
					{
						foreach (StringObjectPair entryPair in fileMenuEntries)
						{
							var entry = entryPair.Value as PlugInMenuEntry;
							if ((entry != null) && (entry.Activate == MenuEntryActivation.Active))
								alwaysActiveEntry.Add(entry.Key);
						}
					}
					if (viewMenuEntries != null)
					{
						foreach (StringObjectPair entryPair in viewMenuEntries)
						{
							var entry = entryPair.Value as PlugInMenuEntry;
							if ((entry != null) && (entry.Activate == MenuEntryActivation.Active))
								alwaysActiveEntry.Add(entry.Key);
						}
					}
					if (settingsMenuEntries != null)
					{
						foreach (StringObjectPair entryPair in settingsMenuEntries)
						{
							var entry = entryPair.Value as PlugInMenuEntry;
							if ((entry != null) && (entry.Activate == MenuEntryActivation.Active))
								alwaysActiveEntry.Add(entry.Key);
						}
					}
					if (helpMenuEntries != null)
					{
						foreach (StringObjectPair entryPair in helpMenuEntries)
						{
							var entry = entryPair.Value as PlugInMenuEntry;
							if ((entry != null) && (entry.Activate == MenuEntryActivation.Active))
								alwaysActiveEntry.Add(entry.Key);
						}
					}
				}

				// Each toolbar is walked tool by tool and passed to ApplyToolStateRecursive with
				// anyDocuments and a key list. The other flag arguments differ from toolbar to
				// toolbar.
				if (mainToolbar != null)
				{
					foreach (ToolBase tool in mainToolbar.Tools)
					{
						ApplyToolStateRecursive(tool, false, anyDocuments, true, false, alwaysActiveEntry);
					}
				}

				if (snapToolbar != null)
				{
					foreach (ToolBase tool in snapToolbar.Tools)
					{
						// Undo and Redo get false instead of anyDocuments when their history list
						// is empty. For example, with two documents open and undoList empty, Undo
						// goes down the first branch and is treated like the no-document case.
						if ((tool.Key == "Undo" && undoList.Items.Count == 0) ||
							(tool.Key == "Redo" && redoList.Items.Count == 0))
						{
							ApplyToolStateRecursive(tool, true, false, true, false, alwaysActiveEntry);
						}
						else
						{
							ApplyToolStateRecursive(tool, true, anyDocuments, true, false, alwaysActiveEntry);
						}
					}

					// SyncSnapToolStates runs only when documents exist, after the snap tools have
					// received their state.
					if (anyDocuments) SyncSnapToolStates();
				}

				if (viewToolbar != null)
				{
					foreach (ToolBase tool in viewToolbar.Tools)
					{
						// One view tool, identified by a fixed GUID key, is always passed true in
						// place of anyDocuments. All other view tools get no key list.
						if (tool.Key == new Guid("{10B2936B-B8B9-45B0-B339-241F221F117F}").ToString())
						{
							ApplyToolStateRecursive(tool, false, true, false, false, alwaysActiveEntry);
						}
						else
						{
							ApplyToolStateRecursive(tool, true, anyDocuments, true, false, null);
						}
					}
				}

				if (mainToolbar2 != null)
				{
					// On mainToolbar2 only the "Tools" key is kept active when no document is
					// open.
					var alwaysActiveEntryViewMenu = new ArrayList();
					if (!anyDocuments) alwaysActiveEntryViewMenu.Add("Tools");
					foreach (ToolBase tool in mainToolbar2.Tools)
					{
						ApplyToolStateRecursive(tool, true, anyDocuments, true, true, alwaysActiveEntryViewMenu);
					}
				}

				if (secondaryToolbar != null)
				{
					foreach (ToolBase tool in secondaryToolbar.Tools)
					{
						ApplyToolStateRecursive(tool, true, anyDocuments, false, true, null);
					}

					hiddenTools.Clear();
				}

				// Checks the selection mode button only for one document holding one view. With
				// two views or two documents, the button keeps whatever state it had before.
				if (anyDocuments && Application.DocList.Count == 1)
				{
					var singleDocument = Application.DocList[0] as Document;
					if ((singleDocument != null) && (singleDocument.Views.Count == 1))
					{
						selectionModeButton.Checked = true;
					}
				}

				// Runs whether or not documents are open. It adds the ribbon menu entries that are
				// not document related (skipping keys already present) and every tool of each
				// group that is not document related. The ribbon tab pass below uses these keys.
				foreach (RibbonGroupData groupData in ribbonGroups)
				{
					foreach (MenuEntry menuEntry in groupData.MenuEntries)
					{
						if (!menuEntry.DocumentRelated && !alwaysActiveEntry.Contains(menuEntry.EntryID))
							alwaysActiveEntry.Add(menuEntry.EntryID);
					}

					if (!groupData.DocumentRelated)
					{
						foreach (ToolsData groupToolData in groupData.ToolsDataList)
						{
							alwaysActiveEntry.Add(groupToolData.ToolID.ToString());
						}
					}
				}

				if (categoryToolbar != null)
				{
					// With no documents, gathers the ID of each category not flagged
					// DocumentRelated, its tools and their sub or how tools. While documents exist
					// the list stays empty.
					var activeCategoryTools = new ArrayList();
					if (!anyDocuments)
					{
						foreach (var toolsData in categoriesById.Values)
						{
							var data = toolsData as CategoryToolsData;
							if (data == null) continue;
							if (data.DocumentRelated) continue;

							activeCategoryTools.Add(data.CategoryID.ToString());
							if (data.CategoryTools != null)
							foreach (var toolData in data.CategoryTools)
							{
								activeCategoryTools.Add(toolData.ToolID.ToString());
								if (toolData.SubOrHowTools != null)
								{
									foreach (var subOrHow in toolData.SubOrHowTools)
									{
										activeCategoryTools.Add(subOrHow.ToolID.ToString());
									}
								}
							}
						}
					}

					foreach (ToolBase tool in categoryToolbar.Tools)
					{
						ApplyToolStateRecursive(tool, true, anyDocuments, true, true, activeCategoryTools);
					}

					// Ribbon tools are checked against both lists combined, so a ribbon tool stays
					// active if it is either a general entry or belongs to a category that is not
					// document related.
					var alwaysActiveModificationHow = new ArrayList();
					alwaysActiveModificationHow.AddRange(alwaysActiveEntry);
					alwaysActiveModificationHow.AddRange(activeCategoryTools);
					foreach (RibbonTab ribbonTab in toolbarsManager.Ribbon.Tabs)
					{
						foreach (RibbonGroup ribbonGroup in ribbonTab.Groups)
						{
							foreach (ToolBase tool in ribbonGroup.Tools)
							{
								ApplyToolStateRecursive(tool, true, anyDocuments, true, true, alwaysActiveModificationHow);
							}
						}
					}

					// Chooses the category to select. Without documents it is the first collected
					// category ID; otherwise, or if that lookup yields null, it is the first tool
					// on the category toolbar.
					ToolBase tb = null;
					if (!anyDocuments && (activeCategoryTools.Count > 0))
						tb = categoryToolbar.Tools[activeCategoryTools[0] as string];
					if ((tb == null) && (categoryToolbar.Tools.Count > 0))
						tb = categoryToolbar.Tools[0];

					if (tb != null)
					{
						// The chosen tool is checked on both toolbars, and its image and caption
						// are copied onto firstViewMenu. Temporary tools are then hidden and a
						// left click is passed to HandleToolClick, as a user click on the category
						// would be.
						SetCheckedTool(tb, categoryToolbar, false);
						SetCheckedTool(tb, mainToolbar2, false);
						firstViewMenu.SharedProps.AppearancesSmall.Appearance.Image =
							tb.SharedProps.AppearancesSmall.Appearance.Image;
						firstViewMenu.SharedProps.Caption = tb.SharedProps.Caption;
						HideTemporaryTools();
						HandleToolClick(tb, MouseButtons.Left);
					}
				}

				if (documentToolbar != null)
				{
					// Document toolbar tools follow anyDocuments directly, with no list of
					// exceptions.
					foreach (ToolBase tb in documentToolbar.Tools)
					{
						tb.SharedProps.Enabled = anyDocuments;
					}
				}

				if (mainMenubar != null)
				{
					// SetDocumentToolsEnabled is called only when the main menu bar exists.
					SetDocumentToolsEnabled(anyDocuments);
				}
			}
			finally
			{
				EndToolbarUpdate(suspended);
			}
		}

		/// <summary>
		/// Update des Title Bars an Hand des aktuellen Dokuments
		/// </summary>
		public void UpdateTitleBar()
		{
			// The title is the caption alone without an active document. Otherwise it is the
			// caption, " - ", and the file name, or the document name while no file name is set.
			Document doc = Application.ActiveDocument;
			if (doc == null)
			{
				Text = VersionResources.Caption;
			}
			else
			{
				if (string.IsNullOrEmpty(doc.DocumentFileName))
					Text = string.Format("{0} - {1}", VersionResources.Caption, doc.DocumentName);
				else
					Text = string.Format("{0} - {1}", VersionResources.Caption, doc.DocumentFileName);
			}
		}

		/// <summary>
		/// Update der Ansichtsliste des aktuellen Dokuments
		/// </summary>
		public void UpdateDocumentUI()
		{
			bool suspended = true;
			try
			{
				// Paired with EndToolbarUpdate in the finally block, as in UpdateUI.
				suspended = BeginToolbarUpdate();
				Document document = Application.ActiveDocument;
				if (document != null)
				{
					// Update ViewList
					BFoilInternal internalFoil = null;
					// The view points live in the first BFoilInternal of the document group. A
					// document without one throws, and the finally block still ends the toolbar
					// update.
					foreach (BaseObject groupObject in document.DocumentGroup.BaseObjectList)
					{
						internalFoil = groupObject as BFoilInternal;
						if (internalFoil != null) break;
					}

					if (internalFoil == null)
						throw new BaseNullReferenceException("UpdateDocumentUI: internalFoil is null!");

					ValueList list = viewPointCombo.ValueList;
					// The combo list is cleared and rebuilt with one item per BViewPoint. Each
					// item shows the view point's object name and carries the view point itself as
					// its data value.
					list.ValueListItems.Clear();
					ValueListItem firstItem = null;
					// build in view list
					foreach (BaseObject obj in internalFoil.BaseObjectList)
					{
						var viewPoint = obj as BViewPoint;
						if (viewPoint != null)
						{
							var listItem = new ValueListItem {DataValue = viewPoint, DisplayText = viewPoint.Props.ObjectName};
							list.ValueListItems.Add(listItem);
						}
					}

					if (firstItem != null) viewPointCombo.SelectedItem = firstItem;
				}
				else
				{
					var list = viewPointCombo.ValueList;
					// Without an active document the list is only cleared.
					list.ValueListItems.Clear();
				}

				// update View toolbar
				viewPointCombo.Text = (viewPointCombo as ToolBase).SharedProps.ToolTipText;
				// Both branches end here: the combo text is reset to its tool tip text and the
				// modification how buttons are refreshed with false.
				UpdateModificationHowButtons(false);
			}
			finally
			{
				EndToolbarUpdate(suspended);
			}
		}

		/// <summary>
		/// Add new tool to toolbox dock
		/// </summary>
		/// <param name="itemData"></param>
		public void AddToolboxItem(ToolboxItemData itemData)
		{
			// Nothing happens without a dock area, without itemData, or when itemData has no
			// control. Panes always go into the first dock area.
			if ((dockManager.DockAreas.Count == 0) || (itemData == null)) return;
			DockAreaPane pane = dockManager.DockAreas[0];
			if ((pane != null) && (itemData.Control != null))
			{
				// A key already present in that area is logged at debug level and ignored, so the
				// existing pane stays as it is.
				int index = pane.Panes.IndexOf(itemData.Key);
				if (index >= 0)
				{
					Logging.Log(this, "AddToolboxItem", string.Format("Key {0} already exists.", itemData.Key),
						LoggingType.Debug);
					return;
				}
				// The item's ImageKey is looked up only when an Image is set. A missing key or
				// missing image falls back to "imgReplacement"; if that is absent too, the index
				// stays -1.
				int imgNo = -1;
				if (itemData.Image != null)
					imgNo = dockManager.ImageList.Images.IndexOfKey(itemData.ImageKey);
				if (imgNo < 0) imgNo = dockManager.ImageList.Images.IndexOfKey("imgReplacement");
				var dockPane = new DockableControlPane(itemData.Key, itemData.Text, itemData.Control)
				{
					FlyoutSize = new System.Drawing.Size(195, -1),
					Size = new System.Drawing.Size(177, 455)
				};
				// Failures while adding, styling or closing the pane are caught and ignored. An
				// item marked not visible is added and then closed, so ShowToolboxItem can bring
				// it back by key.
				try
				{
					pane.Panes.Add(dockPane);
					dockPane.Settings.Appearance.Image = imgNo;
					if (!itemData.Visible) dockPane.Close();
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Hide toolbox item
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public bool HideToolboxItem(string key)
		{
			// Searches all control panes of the dock manager, not only the first area. It returns
			// false for an unknown key.
			int index = dockManager.ControlPanes.IndexOf(key);
			if (index > -1)
			{
				dockManager.ControlPanes[index].Close();
				return true;
			}

			return false;
		}

		/// <summary>
		/// Show (visible) toolbox item
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public bool ShowToolboxItem(string key)
		{
			// Same lookup as HideToolboxItem; Show makes a closed pane visible again.
			int index = dockManager.ControlPanes.IndexOf(key);
			if (index > -1)
			{
				dockManager.ControlPanes[index].Show();
				return true;
			}

			return false;
		}

		/// <summary>
		/// Activate the toolbox item
		/// </summary>
		/// <param name="control"></param>
		public void ActivateToolboxItemDocViewer()
		{
			ActivateToolboxItem(documentViewer);
		}

		public void ShowCatalogPage()
		{
			ActivateToolboxItem(catalog);
		}

		public object CategoryGetToolObject(Guid guid)
		{
			// Tool keys are GUID strings in the default format, matching the keys CategoryAddTools
			// builds with CategoryID.ToString().
			string toolKey = guid.ToString();
			return toolbarsManager.Tools.Exists(toolKey) ? toolbarsManager.Tools[toolKey] : null;
		}

		public void MainToolbarsManager_ActivatePluginTools(object toolObj)
		{
			// Only StateButtonTool objects are handled; anything else returns without effect.
			StateButtonTool categoryTool = toolObj as StateButtonTool;
			if (categoryTool == null) return;
			// Checked and its tools shown as a click on it does: while a command runs (File > New) the window
			// raises no click of its own for the check.
			bool suspended = BeginToolbarUpdate();
			SetCheckedTool(categoryTool, categoryToolbar, false);
			EndToolbarUpdate(suspended);
			// The toolbar update ends before HandleToolClick, so the click handling runs with
			// updates no longer suspended.
			HandleToolClick(categoryTool, MouseButtons.Left);
		}

		public void ActivateToolboxItem(Control control)
		{
			DockableControlPane toActivate = null;
			DockAreaPane pane = dockManager.DockAreas[0];
			if ((pane != null) && (control != null))
			{
				// The loop does not stop at a match, so if several panes host the same control the
				// last one is used. Finding none is logged at debug level, with a separate message
				// for a null control.
				foreach (DockableControlPane dockPane in pane.Panes)
				{
					if ((dockPane != null) && (dockPane.Control == control))
						toActivate = dockPane;
				}
			}

			if (toActivate != null)
			{
				toActivate.Activate();
			}
			else
			{
				if (control != null)
					Logging.Log(this, "ActivateToolboxItem", string.Format("ToolboxItem with {0} not found.", control),
						LoggingType.Debug);
				else Logging.Log(this, "ActivateToolboxItem", "Delivered null reference.", LoggingType.Debug);
			}
		}

		/// <summary>
		/// Remove toolbox item
		/// </summary>
		/// <param name="control"></param>
		public void RemoveToolboxItem(Control control)
		{
			DockableControlPane toRemove = null;
			DockAreaPane pane = dockManager.DockAreas[0];
			if ((pane != null) && (control != null))
			{
				// Same search as ActivateToolboxItem. A null or unknown control removes nothing.
				foreach (DockableControlPane dockPane in pane.Panes)
				{
					if ((dockPane != null) && (dockPane.Control == control))
						toRemove = dockPane;
				}
			}

			if (toRemove != null) pane.Panes.Remove(toRemove);
		}

		/// <summary>
		/// Get the checked state of a tool, if it is checked
		/// </summary>
		/// <param name="toolKey"></param>
		/// <returns></returns>
		public bool GetToolCheckedState(string toolKey)
		{
			// A null or empty key and a key that does not resolve to a StateButtonTool both read
			// as unchecked.
			if (string.IsNullOrEmpty(toolKey)) return false;
			var tool = FindStateButtonTool(toolbarsManager.Tools, toolKey);
			if (tool != null) return tool.Checked;
			return false;
		}

		/// <summary>
		/// Set the checked state of a tool
		/// </summary>
		/// <param name="toolKey"></param>
		/// <param name="checkedState"></param>
		public void SetToolCheckedState(string toolKey, bool checkedState)
		{
			if (string.IsNullOrEmpty(toolKey)) return;
			try
			{
				// ToolValueChanged events are turned off while Checked is set, so the change
				// raises no value-changed handling. The finally block turns them back on even if
				// the lookup throws.
				toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, false);
				var tool = FindStateButtonTool(toolbarsManager.Tools, toolKey);
				if (tool != null) tool.Checked = checkedState;
			}
			finally
			{
				toolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, true);
			}
		}

		/// <summary>
		/// Find the tool at the main area of UIManager
		/// </summary>
		/// <param name="toolId">ToolId as a string representation</param>
		/// <returns>ToolBase or null</returns>
		public ToolBase FindMainToolbarToolById(string toolId)
		{
			// An unknown id yields null rather than going through the indexer.
			if (toolbarsManager.Tools.Exists(toolId))
				return toolbarsManager.Tools[toolId];

			return null;
		}

		#endregion
		#endregion
		/// <summary>
		/// Add tool within category
		/// </summary>
		/// <param name="ribbonGroupKey"></param>
		/// <param name="ribbonTab"></param>
		/// <param name="categoryToolData"></param>
		public void CategoryAddTools(CategoryToolsData categoryToolData, ApplicationRibbonTabs ribbonTab = ApplicationRibbonTabs.None, string ribbonGroupKey = null)
		{
			bool suspended = true;
			try
			{
				suspended = BeginToolbarUpdate();
				// The category is recorded first, so UpdateUI and CategoryUpdateTool can reach its
				// data by CategoryID.
				categoriesById.Add(categoryToolData.CategoryID, categoryToolData);
				// The category's own tool is keyed by its CategoryID string and uses the image at
				// CategoryImageIndex. It is added to the manager and then referenced from
				// firstViewMenu and, if present, the category toolbar.
				var categoryTool = new StateButtonTool(categoryToolData.CategoryID.ToString());
				var appearance = new Infragistics.Win.Appearance
				{
					Image = categoryToolData.CategoryAndToolsImageList.Images[categoryToolData.CategoryImageIndex]
				};
				categoryTool.SharedProps.AppearancesSmall.Appearance.Image = appearance.Image;
				categoryTool.SharedProps.Caption = categoryToolData.CategoryName;
				categoryTool.SharedProps.CustomizerCaption = categoryToolData.CategoryName;
				toolbarsManager.Tools.Add(categoryTool);
				firstViewMenu.Tools.AddTool(categoryTool.Key);
				if (categoryToolbar != null) categoryToolbar.Tools.AddTool(categoryTool.Key);

				// A category without tools stops here, once its own tool is in place. The finally
				// block still ends the update.
				if (categoryToolData.CategoryTools == null) return;
				// Passed by reference, so a change AddRibbonTool makes while adding one tool
				// carries over to the next call.
				bool firstCategoryToolForGroup = true;
				foreach (var toolData in categoryToolData.CategoryTools)
				{
					AddRibbonTool(ref firstCategoryToolForGroup, categoryToolData.CategoryAndToolsImageList, toolData,
						ribbonTab, ribbonGroupKey);
				}
			}
			finally
			{
				EndToolbarUpdate(suspended);
			}
		}

		/// <summary>
		/// Update an existing tool
		/// </summary>
		/// <param name="toolsData"></param>
		public void CategoryUpdateTool(ToolsData toolsData)
		{
			if (toolsData == null) return;
			// Ends up holding the sibling list that contains the match. Lists are searched at
			// three levels: category tools, their sub or how tools, and the tools below those. A
			// second-level entry that has its own sub tools is not compared itself; only its
			// children are.
			ToolsDataList found = null;
			foreach (var tag in categoriesById.Values)
			{
				var data = tag as CategoryToolsData;
				if ((data == null) || (data.CategoryTools == null)) continue;
				foreach (var td in data.CategoryTools)
				{
					if (td.ToolID.Equals(toolsData.ToolID))
					{
						// The stored entry is updated in place, and the breaks at each level stop
						// the search at the first match.
						td.UpdateToolsData(toolsData);
						found = data.CategoryTools;
						break;
					}
					if (td.SubOrHowTools != null)
					{
						foreach (var tdL2 in td?.SubOrHowTools)
						{
							if (tdL2.SubOrHowTools != null)
							{
								foreach (var tdL3 in tdL2.SubOrHowTools)
								{
									if (tdL3.ToolID.Equals(toolsData.ToolID))
									{
										tdL3.UpdateToolsData(toolsData);
										found = tdL2.SubOrHowTools;
										break;
									}
								}

								if (found != null)
								{
									break;
								}
							}
							else
							{
								if (tdL2.ToolID.Equals(toolsData.ToolID))
								{
									tdL2.UpdateToolsData(toolsData);
									found = td.SubOrHowTools;
									break;
								}
							}
						}
					}

					if (found != null)
					{
						break;
					}
				}

				if (found != null)
				{
					break;
				}
			}

			if (found != null)
			{
				// The sibling to check is the updated tool, or the first sibling when the updated
				// tool is hidden by default. With siblings A, B, C and a visible B updated, B is
				// checked and A and C are unchecked.
				var toolsDataToChecked = toolsData.IsHiddenByDefault ? found[0] : toolsData;
				foreach (var toolData in found)
				{
					// Siblings hidden by default, and those with no StateButtonTool on the
					// secondary toolbar, are left untouched.
					if ((toolData == null) || toolData.IsHiddenByDefault) continue;
					var toolById = secondaryToolbar.Tools[toolData.ToolID.ToString()] as StateButtonTool;
					if (toolById != null)
					{
						if (toolData.ToolID.Equals(toolsDataToChecked.ToolID)) toolById.Checked = true;
						else toolById.Checked = false;
					}
				}
			}
		}
	}
}
