using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Brivelin.CyCore;
using Brivelin.CyCore.PlugIn;
using Brivelin.PrilaZo;
using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;

namespace Brivelin.ZenlaFen
{

	/// <summary>
	///   Main Form : MDI-Parent.
	/// </summary>
	public partial class MDIParent : System.Windows.Forms.Form, Brivelin.CyCore.IMDIParent
	{
		#region Member variables

		internal bool _allowUIUpdate { get; }

		#endregion



		#region Update UI - of Menues, Buttons, etc.



		/// <summary>
		///   Updates the User-Interface, i.e. Menues, Buttons, etc.
		/// </summary>
		/// <returns>void</returns>
		public void UpdateUI()
		{
			// Toolbar changes are batched between BeginUpdate and EndUpdate so the toolbars redraw
			// once. BeginUpdate is skipped if an update is already running, and the finally block
			// ends the update on every path, including exceptions.
			try
			{
				// Set Bypassing the system-generated events.  
				if (!MainToolbarsManager.IsUpdating)
				{
					// Sets the current view to redraw = false. This is used only when the #Begin/EndUpdate pair is used. 
					MainToolbarsManager.BeginUpdate();
				}
				// The enabling and disabling below can collapse or expand categories. That event
				// is switched off for the whole pass and switched back on in the finally block, so
				// those changes do not reach the category handlers.
				MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.AfterCategoryCollapsedChanged, false);

				// Every toolbar below is enabled or disabled on this one flag: whether at least
				// one document is open.
				bool IsDocument = (Brivelin.CyCore.Application.DocList.Count > 0);

				// Toolbar Button : Pick Criterion
				if (!IsDocument)
				{
					// With no document, the Pick Criterion button is disabled and unchecked.
					// Further down it is rechecked only in the single-document, single-view case.
					ToolEnableHelper(co, cj, false);
					co.Checked = false;
				}

				// Build ArrayList of All Tool keys
				ArrayList arrAll = new ArrayList();
				// These keys are collected only when no document is open. With a document, arrAll
				// stays empty and is still passed to the calls below.
				if (!IsDocument)
				{
					arrAll.Add("SUBMENU_KEY_01");
					arrAll.Add("SUBMENU_KEY_02");
					arrAll.Add("SUBMENU_KEY_03");
					arrAll.Add("SUBMENU_KEY_04");
					arrAll.Add("SUBMENU_KEY_05");
					arrAll.Add("SUBMENU_KEY_06");
					arrAll.Add("SUBMENU_KEY_07");
					arrAll.Add("SUBMENU_KEY_08");
					arrAll.Add("SUBMENU_KEY_09");
					arrAll.Add("SUBMENU_KEY_10");
					arrAll.Add("SUBMENU_KEY_11");
					arrAll.Add("SUBMENU_KEY_12");
					arrAll.Add("SUBMENU_KEY_13");

					// The popup menu is looked up by key. If no popup has that key, its child keys
					// are not added and the rest of the update still runs.
					PopupMenuTool popupMenu = MainToolbarsManager.Tools["POPUP_MENU_KEY"] as PopupMenuTool;
					if (null != popupMenu)
					{
						foreach (ToolBase tool in popupMenu.Tools) // For All Tools in Popup
						{
							arrAll.Add(tool.Key);
						} // foreach tool
					}
				}

				if (null != this.cf)
				{
					foreach (ToolBase tool in this.cf.Tools) // For All Tools in Toolbar
					{
						ToolEnableAllMenuesAndButtons(tool, false, IsDocument, true, false, arrAll);
					} // foreach tool
				}

				if (null != this.cg)
				{
					foreach (ToolBase tool in this.cg.Tools) // For All Tools in Toolbar
					{
						// The pick list and resource tools are passed false instead of the
						// document flag when their drop-down lists are empty, even if a document
						// is open.
						if ((tool.Key == "TOOL_KEY_PICK_LIST" && dj.Items.Count == 0) ||
							(tool.Key == "TOOL_KEY_RESOURCE" && dn.Items.Count == 0))
						{
							ToolEnableAllMenuesAndButtons(tool, true, false, true, false, arrAll);
						}
						else
						{
							ToolEnableAllMenuesAndButtons(tool, true, IsDocument, true, false, arrAll);
						}
					} // foreach tool
					
					// Restore Update State
					if(IsDocument) RestoreToolSaveEnabled();
				}

				if (null != this.ch)
				{
					foreach (ToolBase tool in this.ch.Tools) // For All Tools in Toolbar
					{
						ToolEnableAllMenuesAndButtons(tool, true, IsDocument, true, false, null);
					} // foreach tool
				}

				if (null != this.cj)
				{
					ArrayList arrCategoryKeys = new ArrayList();
					// Without a document, the category key is the only entry in the list for this
					// toolbar. With a document, the list is empty.
					if (!IsDocument)
					{
						arrCategoryKeys.Add("CATEGORY_KEY");
					}

					foreach (ToolBase tool in this.cj.Tools) // For All Tools in Toolbar
					{
						ToolEnableAllMenuesAndButtons(tool, true, IsDocument, true, true, arrCategoryKeys);
					} // foreach tool
				}

				if (null != this.ck)
				{
					foreach (ToolBase tool in this.ck.Tools) // For All Tools in Toolbar
					{
						ToolEnableAllMenuesAndButtons(tool, true, IsDocument, false, true, null);
					} // foreach tool
					// au is cleared after this toolbar's tools are re-enabled, on every call where
					// the toolbar exists.
					au.Clear();
				}

				if (IsDocument)
				{
					// The criterion button is checked only when exactly one document is open and
					// that document has exactly one view. Two documents, or one document with two
					// views, leave it as set above.
					if (1 == Brivelin.CyCore.Application.DocList.Count)
					{
						Brivelin.CyCore.Document doc = Brivelin.CyCore.Application.DocList[0] as Brivelin.CyCore.Document;
						if ((null != doc) && 1 == doc.Views.Count)
						{
							co.Checked = true;
						}
					}
				} // if (IsDocument)

				if (null != this.cl) // Toolbar : CurrentCategories
				{
					ArrayList arrCurrentCategoriesKeys = new ArrayList();
					// Copy all current category keys for updating not existing ones to the list
					if (!IsDocument)
					{
						// Without a document, only categories that are not document related are
						// gathered. The first one gathered becomes the active category popup.
						foreach (object o in ay.Values)
						{
							CategoryToolsData ctd = o as CategoryToolsData;
							if (null != ctd)
							{
								// Document related categories are disabled if no document exists
                                if (!ctd.DocumentRelated)
                                {
                                    arrCurrentCategoriesKeys.Add(ctd.CategoryID.ToString());
                                }
								
							} // if (null != ctd)
						} // foreach (object o in ay.Values)
					} // if (!IsDocument)

					// Update All Current Category Toolbar Tools
					foreach (ToolBase tool in this.cl.Tools) // For All Tools in Toolbar
					{
						ToolEnableAllMenuesAndButtons(tool, true, IsDocument, true, true, arrCurrentCategoriesKeys);
					} // foreach tool

					ToolBase toolActivePopup = null;
					if (!IsDocument)
					{
						if (arrCurrentCategoriesKeys.Count > 0)
						{
							// The key is the category GUID string. That matches the key
							// CategoryAddTools gives each category button, so the indexer finds
							// the same tool.
							toolActivePopup = this.cl.Tools[arrCurrentCategoriesKeys[0] as string];
						}
					}

					// This is the fallback when a document is open or no category qualified. The
					// first tool on the toolbar is used, and if the toolbar is empty nothing is
					// activated.
					if (null == toolActivePopup)
					{
						if (this.cl.Tools.Count > 0)
						{
							toolActivePopup = this.cl.Tools[0];
						} // if
					} // if (null == toolActivePopup)

					if (null != toolActivePopup)
					{
						ToolEnableHelper(toolActivePopup, this.cl, false);
						ToolEnableHelper(toolActivePopup, this.cj, false);

						// Tool menu button image activation
						this.cp.SharedProps.AppearancesSmall.Appearance.Image
							= toolActivePopup.SharedProps.AppearancesSmall.Appearance.Image;
						this.cp.SharedProps.AppearancesLarge.Appearance.Image
							= toolActivePopup.SharedProps.AppearancesLarge.Appearance.Image;
						this.cp.SharedProps.Caption
							= toolActivePopup.SharedProps.Caption;

						UpdateCategoryButtons();

						// A simulated left click activates the chosen category through the normal
						// click path.
						ToolClick(toolActivePopup, MouseButtons.Left);
					} // if (null != toolActivePopup)
				} // if toolbar CurrentCategories

				if (null != this.cm)
				{
					foreach (ToolBase tool in this.cm.Tools) // For All Tools in Toolbar
					{
						tool.SharedProps.Enabled = IsDocument;
					} // foreach tool
				}

				if (null != this.cn)
				{
					UpdateToolbarEnabledState(IsDocument);
				}
			}
			finally
			{
				// Clear Bypassing the system-generated events.
				MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.AfterCategoryCollapsedChanged, true);
				
				if (MainToolbarsManager.IsUpdating)
				{
					MainToolbarsManager.EndUpdate();
				}
			}
		}



		/// <summary>
		///   Updates the User-Interface of the active document, i.e. Menues, Buttons, etc.
		/// </summary>
		/// <returns>void</returns>
		public void UpdateDocumentUI()
		{
			try
			{
				// Set Bypassing the system-generated events.  
				if (!MainToolbarsManager.IsUpdating)
				{
					// Sets the current view to redraw = false. This is used only when the #Begin/EndUpdate pair is used. 
					MainToolbarsManager.BeginUpdate();
				}

				// Update viewpoint
				Brivelin.CyCore.Document activeDoc = Brivelin.CyCore.Application.ActiveDocument;
				// With no active document, the viewpoint list is simply emptied.
				if (null != activeDoc)
				{
					BFoilInternal bfi = null;
					// Get BFoilInternal
					foreach (BaseObject bo in activeDoc.DocumentGroup.BaseObjectList)
					{
						// Only the first BFoilInternal in the document group is used. A document
						// without one is treated as an error and the exception propagates after
						// the finally block runs.
						bfi = bo as BFoilInternal;
						if (null != bfi)
						{
							break;
						}
					} // foreach (BaseObject bo in activeDoc.DocumentGroup.BaseObjectList)

					if (null == bfi)
					{
						throw new BaseNullReferenceException("Missing Base Foil Internal");
					}

					ValueList viewPointList = cv.ValueList;
					// The list is cleared before refilling, so it always mirrors the viewpoints of
					// the current active document.
					viewPointList.ValueListItems.Clear();
					ValueListItem selected = null;
					foreach (BaseObject bo in bfi.BaseObjectList)
					{
						Brivelin.CyCore.Graphics3D.BViewPoint bvp =
							bo as Brivelin.CyCore.Graphics3D.BViewPoint;
						if (bvp != null)
						{
							ValueListItem item = new ValueListItem();
							// Each item carries the viewpoint object itself as its value, and its
							// name as the text shown.
							item.DataValue = bvp;
							item.DisplayText = bvp.Props.ObjectName;
							int index = viewPointList.ValueListItems.Add(item);
						} // if (bvp != null)
					} // foreach (BaseObject bo in bfi.BaseObjectList)

					if (null != selected)
					{
						cv.SelectedItem = selected;
					}
				} // if (null != activeDoc)
				else
				{
					cv.ValueList.ValueListItems.Clear();
				} // else -> if (null != activeDoc)

				// The combo text is reset to the tooltip text, so no viewpoint appears selected
				// after a rebuild.
				cv.Text = cv.SharedProps.ToolTipText;
				UpdateModificationHowButtons(false);
			}
			finally
			{
				if (MainToolbarsManager.IsUpdating)
				{
					MainToolbarsManager.EndUpdate();
				}
			}
		} // public void UpdateDocumentUI()



		public void UpdateTitleBar()
		{
			this.Text = Brivelin.CyCore.Application.GetTitleBar;
		} // public void UpdateTitleBar()



		public void ShowCatalogPage()
		{
			ShowHideCatalogPage(false);
		} // public void ShowCatalogPage()



		/// <summary>
		///   Shows or hides the catalog pane.
		/// </summary>
		/// <param name="aShow"></param>
		private void ShowHideCatalogPage(bool aShow)
		{
			try
			{
				// With no dock area there is nothing to show or hide. Only the first dock area is
				// ever used.
				if (this.cy.DockAreas.Count == 0)
				{
					return;
				}
				Infragistics.Win.UltraWinDock.DockAreaPane tabGroupPane2 = cy.DockAreas[0];
				if (tabGroupPane2 != null)
				{
					if (aShow)
					{
						// Hiding works only if the catalog is the first pane. It is removed and
						// kept in bt so it can be restored later.
						Infragistics.Win.UltraWinDock.DockableControlPane dcp = tabGroupPane2.Panes[0] as Infragistics.Win.UltraWinDock.DockableControlPane;
						if (dcp != null)
						{
							if (dcp.Control is Brivelin.CyCatalog.Catalog)
							{
								bt = dcp;
								tabGroupPane2.Panes.RemoveAt(0);
							}
						} // if dcp
					} // if aShow

					// Restoring happens only when a catalog pane was hidden earlier. bt is cleared
					// after it is reinserted so the same pane is not added twice.
					if ((!aShow) && (bt != null))
					{
						if (tabGroupPane2.Panes.Count > 0)
						{
							Infragistics.Win.UltraWinDock.DockableControlPane dcp = tabGroupPane2.Panes[0] as Infragistics.Win.UltraWinDock.DockableControlPane;
							// The pane is reinserted at the front only if the front pane is not
							// already a catalog. Otherwise bt keeps the pane.
							if ((dcp != null) && !(dcp.Control is Brivelin.CyCatalog.Catalog))
							{
								tabGroupPane2.Panes.Insert(bt, 0);
								bt = null;
							}
						}
						else
						{
							int tab_ndx = tabGroupPane2.Panes.Add(bt);
							bt = null;
						}
					} // if(!aShow)
				} // if tabGroupPane2
			}
			catch (Exception ex)
			{
				// Errors are logged and swallowed, so a dock problem never escapes to the caller.
				Logging.Log(this, "ShowHidecatalogpage(): Error, can't show/hide catalog pane.", ex, LoggingType.Error);
			}
		} // void ShowHideCatalogPage(bool aShow)



		public void AddToolboxItem(Brivelin.CyCore.PlugIn.ToolboxItemData itemData)
		{
			// A null item, or a form without dock areas, is ignored without logging.
			if (this.cy.DockAreas.Count == 0 || itemData == null)
			{
				return;
			}

			Infragistics.Win.UltraWinDock.DockAreaPane tabGroupPane2 = cy.DockAreas[0];
			if (tabGroupPane2 != null)
			{
				if (itemData.Control != null)
				{
					// Pane keys must be unique within the area. A duplicate is logged as a warning
					// and not added.
					if (tabGroupPane2.Panes.IndexOf(itemData.Key) >= 0)
					{
						Logging.Log(this, "Add a toolbox item.", String.Format("Key '{0}' already exists.", itemData.Key), LoggingType.Warning);
						return;
					}

					int index = -1;
					if (itemData.Image != null)
					{
						// Magenta pixels in the supplied image become transparent. An index of -1
						// means no image was added.
						index = cy.ImageList.Images.Add(itemData.Image, System.Drawing.Color.Magenta);
					}

					Infragistics.Win.UltraWinDock.DockableControlPane dcp = new Infragistics.Win.UltraWinDock.DockableControlPane(itemData.Key, itemData.Text, itemData.Control);
					if (index >= 0)
					{
						Infragistics.Win.Appearance app = new Infragistics.Win.Appearance();
						app.Image = index;
						dcp.Settings.Appearance = app;
					}
					// Resize width of flyout
					dcp.FlyoutSize = new System.Drawing.Size(195, -1);

					// Size
					dcp.Size = new System.Drawing.Size(177, 455);

					tabGroupPane2.Panes.Add(dcp);
				}
			} // if (tabGroupPane2 != null)
		} // public void AddToolboxItem(Brivelin.CyCore.PlugIn.ToolboxItemData itemData)



		public void ActivateToolboxItem(System.Windows.Forms.Control control)
		{
			Infragistics.Win.UltraWinDock.DockableControlPane dcp = null;

			Infragistics.Win.UltraWinDock.DockAreaPane tgp = cy.DockAreas[0];

			if (tgp != null)
			{
				if (control != null)
				{
					// Every pane is compared, so if two panes host the same control, the last one
					// found wins.
					foreach(Infragistics.Win.UltraWinDock.DockableControlPane tmpDcp in tgp.Panes)
					{
						if (tmpDcp != null)
						{
							if (tmpDcp.Control == control)
							{
								dcp = tmpDcp;
							}
						}
					} // foreach(Infragistics.Win.UltraWinDock.DockableControlPane tmpDcp in tgp.Panes)
				} // if (control != null)
			} // if (tgp != null)

			if (dcp != null)
			{
				//Activates the specified tab
				#region Selecting (activating) the tab
				int index;

				index = tgp.Panes.IndexOf(dcp);

				if (index >= 0)
				{
					// The tab is selected before Activate so the pane's tab is brought to the
					// front.
					tgp.SelectedTabIndex = index;
				}
				#endregion

				Infragistics.Win.UltraWinDock.DockableControlPane pane = dcp;
				bool success = pane.Activate();
				return;
			}

			if (control != null)
			{
				Logging.Log(this, "Activate the specified toolbox item.", String.Format("Control for Pane '{0}' couldn't be found.", control), LoggingType.Warning);
				return;
			}
			Logging.Log(this, "Activate the specified toolbox item.", "Control is null.", LoggingType.Warning);
		} // public void ActivateToolboxItem(System.Windows.Forms.Control control)



		public void RemoveToolboxItem(System.Windows.Forms.Control control)
		{
			Infragistics.Win.UltraWinDock.DockableControlPane dcp = null;

			Infragistics.Win.UltraWinDock.DockAreaPane tgp = cy.DockAreas[0];
			if (tgp != null)
			{
				if (control != null)
				{
					foreach(Infragistics.Win.UltraWinDock.DockableControlPane tmpDcp in tgp.Panes)
					{
						if (tmpDcp != null)
						{
							if (tmpDcp.Control == control)
							{
								dcp = tmpDcp;
							}
						}
					} // foreach(Infragistics.Win.UltraWinDock.DockableControlPane tmpDcp in tgp.Panes)
				} // if (control != null)
			} // if (tgp != null)

			if (dcp != null)
			{
				tgp.Panes.Remove(dcp);
			} // if (dcp != null)
		} // public void RemoveToolboxItem(System.Windows.Forms.Control control)



		#endregion



		/// <summary>
		/// When the large image dictionary is missing, or has no entry for the index, the image
		/// comes from the index-only overload.
		/// </summary>
		internal Bitmap LargeImageForCategoryTool(CategoryToolsData.LargeImageDic aDic, int aIndex)
		{
			if (null == aDic)
			{
				return LargeImageForCategoryTool(aIndex);
			}
			if (false == aDic.ContainsKey(aIndex))
			{
				return LargeImageForCategoryTool(aIndex);
			}
			return aDic[aIndex];
		} // internal Bitmap LargeImageForCategoryTool(CategoryToolsData.LargeImageDic aDic, int aIndex)



		internal Bitmap LargeImageForCategoryTool(CategoryToolsData aCatTools)
		{
			return LargeImageForCategoryTool(aCatTools.CategoryAndToolsImageListLarge, aCatTools.CategoryImageIndex);
		} // internal Bitmap LargeImageForCategoryTool(CategoryToolsData aCatTools)



		public void CategoryAddTools(Brivelin.CyCore.PlugIn.CategoryToolsData categoryToolData)
		{
			try
			{
				// Set Bypassing the system-generated events.  
				if (!MainToolbarsManager.IsUpdating)
				{
					// Sets the current view to redraw = false. This is used only when the #Begin/EndUpdate pair is used. 
					MainToolbarsManager.BeginUpdate();
				}

				// The category is registered under its GUID. CategoryAddTool later looks it up by
				// that GUID, and UpdateUI reads it from here.
				ay.Add(categoryToolData.CategoryID, categoryToolData);

				// The button key is the category GUID string, so CategoryEnableTool can find it by
				// GUID.
				StateButtonTool tmpStateBtnTool = new StateButtonTool(categoryToolData.CategoryID.ToString());

				// Set small image of the button
				Infragistics.Win.Appearance appSmall = new Infragistics.Win.Appearance();
				appSmall.Image = categoryToolData.CategoryAndToolsImageList.Images[categoryToolData.CategoryImageIndex];
				tmpStateBtnTool.SharedProps.AppearancesSmall.Appearance.Image = appSmall.Image;

				// Set big button image
				tmpStateBtnTool.SharedProps.AppearancesLarge.Appearance.Image =
					LargeImageForCategoryTool(categoryToolData);

				// Set Tooltip of the button             
				tmpStateBtnTool.SharedProps.Caption					= categoryToolData.CategoryName;
				// Text to be show in the "Add or Remove Buttons"-context-menu item of the toolbar
				tmpStateBtnTool.SharedProps.CustomizerCaption       = categoryToolData.CategoryName   ;	

				// Add the current category tool button to the toolbar
                int toolIndex = MainToolbarsManager.Tools.Add(tmpStateBtnTool);

				// Add the PopupMenu of the current category to the Categories-Popup
				ToolBase popupMenuTool = this.cp.Tools.AddTool(tmpStateBtnTool.Key);
				if (null != this.cl)
				{
					// Copy to CurrentCategory toolbar
					this.cl.Tools.AddTool(tmpStateBtnTool.Key);
				}

				// Create categories and buttons and all its children menues and buttons
				if (null == categoryToolData.CategoryTools)
				{
					return;
				}

				// top is passed by reference so each call can change it and the next tool sees the
				// new value.
				bool top = true;
				foreach(ToolsData firstTd in categoryToolData.CategoryTools)
				{
					ToolsData td = firstTd;
					AddToolsDataToCategory(ref top, categoryToolData.CategoryAndToolsImageList, td, categoryToolData.CategoryAndToolsImageListLarge);
				}
			}
			finally
			{

				if (MainToolbarsManager.IsUpdating)
				{
					MainToolbarsManager.EndUpdate();
				}
			}
		} // public void CategoryAddTools(Brivelin.CyCore.PlugIn.CategoryToolsData categoryToolData)



		public void CategoryAddTool(System.Guid categoryID, System.Guid parentToolID,
			System.Windows.Forms.ImageList toolImages, Brivelin.CyCore.PlugIn.ToolsData toolData)
		{
			if ((toolImages == null) || (null == toolData))
			{
				return;
			}

			try
			{
				// Set Bypassing the system-generated events.  
				if (!MainToolbarsManager.IsUpdating)
				{
					// Sets the current view to redraw = false. This is used only when the #Begin/EndUpdate pair is used. 
					MainToolbarsManager.BeginUpdate();
				}

				// An unknown category is ignored. EndUpdate still runs in the finally block.
				CategoryToolsData categoryToolData = ay[categoryID] as CategoryToolsData;
				if (null == categoryToolData)
				{
					return;
				}

				// Copy image to list
				toolData.ToolImageIndex = categoryToolData.CategoryAndToolsImageList.Images.Add(
					toolImages.Images[toolData.ToolImageIndex], toolImages.TransparentColor);

				// Copy child images to list
				if (null != toolData.SubOrHowTools)
				{
					foreach (ToolsData td in toolData.SubOrHowTools)
					{
						td.ToolImageIndex = categoryToolData.CategoryAndToolsImageList.Images.Add(
							toolImages.Images[td.ToolImageIndex], toolImages.TransparentColor);
						if (null != td.SubOrHowTools)
						{
							foreach (ToolsData tdSub in td.SubOrHowTools)
							{
								tdSub.ToolImageIndex = categoryToolData.CategoryAndToolsImageList.Images.Add(
									toolImages.Images[tdSub.ToolImageIndex], toolImages.TransparentColor);
							} // foreach (ToolsData tdSub in td.SubOrHowTools)
						} // if (null != td.SubOrHowTools)
					} // foreach (ToolsData td in toolData.SubOrHowTools)
				} // if (null != toolData.SubOrHowTools)

				bool top = false;

				if (null == categoryToolData.CategoryTools)
				{
					categoryToolData.CategoryTools = new ToolsDataList(1);
				}

				// Add the tool
				if (Guid.Empty == parentToolID)
				{
					int toolIndex = categoryToolData.CategoryTools.Add(toolData);

					top = false;
					AddToolsDataToCategory(ref top, categoryToolData.CategoryAndToolsImageList, toolData, null);
					return;
				}

				// Add child tool to a tool of top category
				// Get parent tool in top category list
				ToolsData parent = categoryToolData.CategoryTools[parentToolID];

				if (null == parent)
				{
					// Get parent tool in sub category list
					foreach (ToolsData tdParentTmp in categoryToolData.CategoryTools)
					{
						if (null != tdParentTmp.SubOrHowTools)
						{
							parent = tdParentTmp.SubOrHowTools[parentToolID];
							if (null != parent)
							{
								break;
							} // if (null != parent)
						} // if (null != tdParentTmp.SubOrHowTools)
					} // foreach (ToolsData tdParentTmp in categoryToolData.CategoryTools)
				} // if (null == parent)

				if (null == parent)
				{
					return;
				}

				// topAdd records that this is the parent's first child, since the list was just
				// created with capacity 1.
				bool topAdd = false;
				if (null == parent.SubOrHowTools)
				{
					topAdd = true;
					parent.SubOrHowTools = new ToolsDataList(1);
				}

				int subIndex = parent.SubOrHowTools.Add(toolData);

				if (parent.ToolType == ToolsData.TypeOfTool.Popup)
				{
					// Popup parents get a new toolbar tool wired in directly. Other parent types
					// are handed to AddToolsDataToCategory.
					ToolBase tool = this.cj.Tools[parentToolID.ToString()];
					ToolBase newTool = null;
					Infragistics.Win.Appearance app = new Infragistics.Win.Appearance();

					// Add the additional child tool to the parent-menu
					if (toolData.ToolType == ToolsData.TypeOfTool.ToggleSingle)
					{
						newTool = new StateButtonTool(toolData.ToolID.ToString());
					}
					else if (toolData.ToolType == ToolsData.TypeOfTool.Simple)
					{
						newTool = new ButtonTool(toolData.ToolID.ToString());
					}
					else if (toolData.ToolType == ToolsData.TypeOfTool.Popup)
					{
						//Creates a new descendent of the ToolBase class.
						newTool = new PopupMenuTool(toolData.ToolID.ToString());
					}
					else
					{
						// Tool types other than toggle, simple or popup are skipped. By this point
						// the tool data is already in the parent's list.
						return;
					}
					app.Image = categoryToolData.CategoryAndToolsImageList.Images[toolData.ToolImageIndex];
					newTool.SharedProps.AppearancesSmall.Appearance = app;
					newTool.SharedProps.Caption = toolData.ToolName;
					// Text to be show in the "Add or Remove Buttons"-context-menu item of the toolbar
					newTool.SharedProps.CustomizerCaption = toolData.ToolName;

					// The first tool of a new group shall be set to Toggle and checked
					if ((toolData == parent.SubOrHowTools[0]) && (newTool is StateButtonTool))
					{
						((StateButtonTool) newTool).Checked = true;
					}

					int index = this.MainToolbarsManager.Tools.Add(newTool);

					// Add tools to parent popup tool
					ToolBase newToolOfParent = ((PopupMenuTool) tool).Tools.AddTool(newTool.Key);
					if (null != newToolOfParent)
					{
						if (toolData.FirstInGroup)
						{
							newToolOfParent.InstanceProps.IsFirstInGroup = true;
						} // if (toolData.FirstInGroup)
					} // if (null != newToolOfParent)

					// Subtools of this tool?
					if (null != toolData.SubOrHowTools)
					{
						AddToolsDataToCategory(categoryToolData.CategoryAndToolsImageList, toolData, null);
						return;
					}
				}
				else
				{
					AddToolsDataToCategory(categoryToolData.CategoryAndToolsImageList, toolData, topAdd, null);
				} // if (parent.ToolType == ToolsData.TypeOfTool.Popup)
			}
			finally
			{
				// The collapse event is re-enabled here even though this method never disables it,
				// which leaves it on after any call.
				this.MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.AfterCategoryCollapsedChanged, true);
				
				if (MainToolbarsManager.IsUpdating)
				{
					MainToolbarsManager.EndUpdate();
				}
			}
		} // public void CategoryAddTool(System.Guid categoryID, System.Guid parentToolID, System.Windows.Forms.ImageList toolImages, Brivelin.CyCore.PlugIn.ToolsData toolData)



		public void CategoryEnableTool(Guid guid, bool enable)
		{
			if (Guid.Empty == guid)
			{
				// An empty GUID is rejected before any lookup. A GUID with no matching tool is
				// ignored.
				throw new BaseArgumentOutOfRangeException("No guid");
			}
			string key = guid.ToString();
			ToolBase tool = this.MainToolbarsManager.Tools[key];
			if (null != tool)
			{
				tool.SharedProps.Enabled = enable;
			} // if (null != tool)
		} // public void CategoryEnableTool(Guid guid, bool enable)
	}
 
}
