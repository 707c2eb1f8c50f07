/*
 * Keeps the form's tools, ribbon, title bar and docked panes in step with the open documents and
 * the registered category tools. UpdateUI and UpdateDocumentUI run between LockUpdateUI and
 * UnlockUpdateUI, and UpdateUI hands SetToolEnabledState lists of tool keys that are filled mostly
 * when no document is open. CategoryAddTools stores category data in cs keyed by category ID.
 * UpdateUI reads cs back to pick a default category tool, and CategoryUpdateTool searches it by
 * tool ID to set which state button in a tool group is checked. The toolbox methods add, activate
 * and remove panes in the first dock area of fe: adding matches panes by key, the other two by the
 * hosted control.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Brivelin.CyAEC;
using Brivelin.ZenlaFen;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.CyVisu;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinToolbars;
using Application = Brivelin.CyCore.Application;

namespace Brivelin.ZenlaFen
{
	public partial class MDIParent : Form, IMDIParent
	{
		#region UpdateUI

		public void UpdateUI()
		{
			// Starts as true so the finally block still has a value to pass to UnlockUpdateUI if
			// LockUpdateUI itself throws.
			var updateUILocked = true;
			try
			{
				updateUILocked = LockUpdateUI();
				var docCount = Application.DocList.Count;
				if ( docCount <= 0 )	{ // kein Dokument geöffnet - disable irrelevant tools
					SetToolEnabled(ej, ee, false);
					ej.Checked = false;
				}
				// Collects keys of tools that are handled separately when no document is open. The
				// ribbon-group loop further down also adds IDs of entries that are not document
				// related, whether or not a document is open.
				var updateOnlyTools = new ArrayList();
				if ( docCount <= 0 )	{ // kein Dokument geöffnet - disable irrelevant tools
					updateOnlyTools.Add("Open");
					updateOnlyTools.Add("New");
					updateOnlyTools.Add("Licensing");
					updateOnlyTools.Add("Exit");
					updateOnlyTools.Add("StatusBar");
					updateOnlyTools.Add("MRUFiles");
					updateOnlyTools.Add("HelpContent");
					updateOnlyTools.Add("HelpIndex");
					updateOnlyTools.Add("HelpFind");
					updateOnlyTools.Add("HelpInfo");
					updateOnlyTools.Add("TrainingVideos");
					updateOnlyTools.Add("UIRibbon");
					updateOnlyTools.Add("UIToolBars");
					updateOnlyTools.Add("ViewToolbars");
					// Each child of the Language popup is added by key, so every language choice
					// joins the no-document set.
					var aLanguageTool = fn.Tools["Language"] as PopupMenuTool;
					if ( aLanguageTool != null ) {
						foreach ( var aTool in aLanguageTool.Tools )
							updateOnlyTools.Add(aTool.Key);
					}
					// The same filter runs over cv, cw, cx and cz: only plug-in entries activated
					// OnClick are added, and entries with any other activation mode are left out.
					if ( cv != null ) {
						foreach ( StringObjectPair aPair in cv ) {
							var aPlugInMenuEntry = aPair.Value as PlugInMenuEntry;
							if ( aPlugInMenuEntry != null && aPlugInMenuEntry.Activate == MenuEntryActivation.OnClick ) 
								updateOnlyTools.Add(aPlugInMenuEntry.Key);
						}
					}
					if ( cw != null ) {
						foreach ( StringObjectPair aPair in cw ) {
							var aPlugInMenuEntry = aPair.Value as PlugInMenuEntry;
							if ( aPlugInMenuEntry != null && aPlugInMenuEntry.Activate == MenuEntryActivation.OnClick )
								updateOnlyTools.Add(aPlugInMenuEntry.Key);
						}
					}
					if ( cx != null ) {
						foreach ( StringObjectPair aPair in cx ) {
							var aPlugInMenuEntry = aPair.Value as PlugInMenuEntry;
							if ( aPlugInMenuEntry != null && aPlugInMenuEntry.Activate == MenuEntryActivation.OnClick )
								updateOnlyTools.Add(aPlugInMenuEntry.Key);
						}
					}
					if ( cz != null ) {
						foreach ( StringObjectPair aPair in cz ) {
							var aPlugInMenuEntry = aPair.Value as PlugInMenuEntry;
							if ( aPlugInMenuEntry != null && aPlugInMenuEntry.Activate == MenuEntryActivation.OnClick )
								updateOnlyTools.Add(aPlugInMenuEntry.Key);
						}
					}
				}
				// Standard Tools
				{
					if ( ea != null ) {
						foreach ( var tool in ea.Tools ) 
							SetToolEnabledState(tool, false, docCount > 0, true, false, updateOnlyTools);
					}
					// Edit Tools
					if ( eb != null ) {
						foreach ( var tool in eb.Tools ) {
							// && binds tighter than ||, so this reads as Undo with ex empty or
							// Redo with fb empty. Those two tools get false as the third argument
							// even when a document is open.
							if ( tool.Key == "Undo" && ex.Items.Count == 0 || tool.Key == "Redo" && fb.Items.Count == 0 )
								SetToolEnabledState(tool, true, false, true, false, updateOnlyTools);
							else
								SetToolEnabledState(tool, true, docCount > 0, true, false, updateOnlyTools);
						}
						if ( docCount > 0 ) 
							UpdateEditToolbar();
					}
					//Cluster-Tools
					if ( ec != null ) {
						// A null list is passed here, so no cluster tool is singled out by key.
						foreach ( var tool in ec.Tools ) 
							SetToolEnabledState(tool, true, docCount > 0, true, false, null);
					}
					//Manipulate-Tools
					if ( ee != null ) {
						// With no document the list holds only "Tools". With documents it stays
						// empty.
						var aIdentifierList = new ArrayList();
						if ( docCount <= 0 ) 
							aIdentifierList.Add("Tools");
						foreach ( var tool in ee.Tools ) 
							SetToolEnabledState(tool, true, docCount > 0, true, true, aIdentifierList);
					}
					//View-Tools
					if ( ef != null ) {
						foreach ( var tool in ef.Tools ) 
							SetToolEnabledState(tool, true, docCount > 0, false, true, null);
						co.Clear();
					}
				}
				// ej is checked only for exactly one document that has exactly one view. For
				// example, one document with two views leaves ej untouched here.
				if ( docCount > 0 && Application.DocList.Count == 1 ) {
					var singleDocument = Application.DocList[0] as Document;
					if ( singleDocument != null && singleDocument.Views.Count == 1 )
						ej.Checked = true;
				}
				//RibbonGroup Tools
				{
					// Entries that are not document related are added once, guarded by Contains. A
					// group's ToolsDataList IDs are added only when the group itself is not
					// document related, and without a duplicate check.
					foreach ( var myRibbonGroupData in ds ) {
						foreach ( MenuEntry myPlugInMenuEntry in myRibbonGroupData.MenuEntries ) {
							if ( myPlugInMenuEntry.DocumentRelated )
								continue;
							if ( !updateOnlyTools.Contains(myPlugInMenuEntry.EntryID) )
								updateOnlyTools.Add(myPlugInMenuEntry.EntryID);
						}
						if ( myRibbonGroupData.DocumentRelated )
							continue;
						foreach ( ToolsData myToolsData in myRibbonGroupData.ToolsDataList ) {
							updateOnlyTools.Add(myToolsData.ToolID.ToString());
						}
					}
					// Category-Tools
					if ( eg != null ) {
						var idList = new ArrayList();
						// With no document open, idList gathers, as strings matching tool keys,
						// the ID of each category that is not document related, its tools and one
						// level of their sub tools.
						if ( docCount <= 0 ) {
							ICollection myColl = cs.Values;
							foreach ( var obj in myColl ) {
								var myCategoryToolsData = obj as CategoryToolsData;
								if ( myCategoryToolsData != null && myCategoryToolsData.DocumentRelated == false ) {
									idList.Add(myCategoryToolsData.CategoryID.ToString());
									if ( myCategoryToolsData.CategoryTools != null )
									foreach ( ToolsData toolsData in myCategoryToolsData.CategoryTools ) {
										idList.Add(toolsData.ToolID.ToString());
										foreach ( ToolsData mySubOrHowTool in toolsData.SubOrHowTools ) {
											idList.Add(mySubOrHowTool.ToolID.ToString());
										}
									}
								}
							}
						}
						foreach ( var tool in eg.Tools ) {
							SetToolEnabledState(tool, true, docCount > 0, true, true, idList);
						}
						// Ribbon-Tools id's
						var ribbonIdList = new ArrayList();
						// The ribbon tools are checked against both sets of keys, the general ones
						// and the category ones.
						ribbonIdList.AddRange(updateOnlyTools);
						ribbonIdList.AddRange(idList);
						// Ribbon-Gruppentools mit id's
						foreach ( RibbonTab ribbonTab in fn.Ribbon.Tabs ) {
							foreach ( RibbonGroup ribbonGroup in ribbonTab.Groups ) {
								foreach ( var tool in ribbonGroup.Tools ) {
									SetToolEnabledState(tool, true, docCount > 0, true, true, ribbonIdList);
								}
							}
						}
						// With no document, the tool keyed by the first collected ID, a category
						// ID, is chosen. If that gives null or documents are open, the first tool
						// of eg is used.
						ToolBase activeTool = null;
						if ( !(docCount > 0) && idList.Count > 0 )
							activeTool = eg.Tools[idList[0] as string];
						if ( activeTool == null && eg.Tools.Count > 0 )
							activeTool = eg.Tools[0];
						if ( activeTool != null ) {
							SetToolEnabled(activeTool, eg, false);
							SetToolEnabled(activeTool, ee, false);
							// The chosen tool's small image and caption are copied onto ek before
							// the action bar is refreshed and the tool becomes the default for the
							// left mouse button.
							ek.SharedProps.AppearancesSmall.Appearance.Image = activeTool.SharedProps.AppearancesSmall.Appearance.Image;
							ek.SharedProps.Caption = activeTool.SharedProps.Caption;
							UpdateActionBarUI();
							SetDefaultCategoryTool(activeTool, MouseButtons.Left);
						}
					}
					if ( eh != null ) {
						foreach ( var myToolBase in eh.Tools ) {
							// These tools are switched directly on the document count and do not
							// go through SetToolEnabledState.
							myToolBase.SharedProps.Enabled = docCount > 0;
						}
					}
					//ShowHideBoard
					if ( ei != null )
						UpdateShowHideBoardTools(docCount > 0);
				}
			}
			finally
			{
				UnlockUpdateUI(updateUILocked);
			}
		}

		/// <summary>
		/// Refills eq's value list with one item for each BViewPoint found in the active document's
		/// internal foil. With no active document the list is only cleared.
		/// </summary>
		public void UpdateDocumentUI()
		{
			var updateUILocked = true;
			try
			{
				updateUILocked = LockUpdateUI();
				var activeDoc = Application.ActiveDocument;
				if ( activeDoc != null )	{
					// interne Folie finden
					BFoilInternal internalFoil = null;

					// Takes the first BFoilInternal in the document group. The cast to BaseObject
					// throws for any element of another type.
					foreach ( var baseObject in activeDoc.DocumentGroup.BaseObjectList )	{
						var bObj = (BaseObject)baseObject;
						internalFoil = bObj as BFoilInternal;
						if ( internalFoil != null )
							break;
					}
					// An active document without an internal foil raises an exception here. The
					// finally block still unlocks.
					if ( internalFoil == null )
						throw new BaseNullReferenceException("UpdateDocumentUI: internalFoil is null!");
					var aValueList = eq.ValueList;
					// Cleared before refilling so repeated calls do not accumulate items.
					aValueList.ValueListItems.Clear();
					ValueListItem myActivated = null;
					// alle Viewpoints durchgehen
					foreach ( var baseObject in internalFoil.BaseObjectList ) {
						var bObj = (BaseObject)baseObject;
						var aBViewPoint = bObj as BViewPoint;
						if ( aBViewPoint == null )
							continue;
						// The item carries the viewpoint itself as its data value and shows its
						// ObjectName.
						var itemViewpoint = new ValueListItem { DataValue = aBViewPoint, DisplayText = aBViewPoint.Props.ObjectName };
						aValueList.ValueListItems.Add(itemViewpoint);
					}
					if ( myActivated != null )
						eq.SelectedItem = myActivated;
				}
				else	{
					var aValueList = eq.ValueList;
					aValueList.ValueListItems.Clear();
				}
				// Runs in both branches, resetting the displayed text to the tooltip text.
				eq.Text = eq.SharedProps.ToolTipText;
				UpdateModificationHowButtons(false);
			}
			finally
			{
				UnlockUpdateUI(updateUILocked);
			}
		}

		/// <summary>
		/// The caption alone shows when no document is active. Otherwise "Caption - name" shows,
		/// and the file name wins over DocumentName, so an unsaved document with an empty file name
		/// shows its DocumentName.
		/// </summary>
		public void UpdateTitleBar()
		{
			var activeDoc = Application.ActiveDocument;
			if ( activeDoc == null ) {
				Text = VersionResources.Caption;
				return;
			}
			if ( String.IsNullOrEmpty(activeDoc.DocumentFileName) )
				Text = String.Format("{0} - {1}", VersionResources.Caption, activeDoc.DocumentName);
			else
				Text = String.Format("{0} - {1}", VersionResources.Caption, activeDoc.DocumentFileName);
		}

		#endregion

		#region Toolbox

		public void AddToolboxItem(ToolboxItemData itemData)
		{
			// Returns without logging when there is no dock area or no item data. The next check
			// does the same for a null first area or a null control.
			if ( fe.DockAreas.Count == 0 || itemData == null ) 
				return;
			var paneGroup = fe.DockAreas[0];
			if ( paneGroup == null || itemData.Control == null ) 
				return;
			{
				// A key that already names a pane is logged at debug level, and the existing pane
				// is kept.
				var index = paneGroup.Panes.IndexOf(itemData.Key);
				if ( index >= 0 ) {
					Logging.Log(this, "AddToolboxItem", String.Format("Key {0} already exists.", itemData.Key), LoggingType.Debug);
					return;
				}
			}
			{
				var index = -1;
				if ( itemData.Image != null )
					index = fe.ImageList.Images.Add(itemData.Image, Color.Magenta);
				var pane = new DockableControlPane(itemData.Key, itemData.Text, itemData.Control);
				if ( index >= 0 )	{
					var appearance = new Appearance { Image = index };
					pane.Settings.Appearance = appearance;
				}
				pane.FlyoutSize = new Size(195, -1);
				pane.Size = new Size(177, 455);
				try {
					paneGroup.Panes.Add(pane);
				} catch {
				}
			}
		}

		/// <summary>
		/// Finds the pane by reference equality with its hosted control. The loop does not break,
		/// so if several panes host the same control the last one is activated.
		/// </summary>
		public void ActivateToolboxItem(Control control)
		{
			DockableControlPane dockPane = null;
			var paneGroup = fe.DockAreas[0];
			if ( paneGroup != null && control != null ) {
				foreach ( var basePane in paneGroup.Panes ) {
					var currentPane = (DockableControlPane)basePane;
					if ( currentPane != null && ReferenceEquals(currentPane.Control, control) )
						dockPane = currentPane;
				}
			}
			// A control that is not found and a null argument log different debug messages.
			if ( dockPane != null )
				dockPane.Activate();
			else if ( control != null )
				Logging.Log(this, "ActivateToolboxItem", String.Format("ToolboxItem with {0} not found.", control), LoggingType.Debug);
			else
				Logging.Log(this, "ActivateToolboxItem", "Delivered null reference.", LoggingType.Debug);
		}

		public void RemoveToolboxItem(Control control)
		{
			// Uses the same search as ActivateToolboxItem. If no pane hosts the control, nothing
			// is removed and nothing is logged.
			DockableControlPane dockPane = null;
			var paneGroup = fe.DockAreas[0];
			if ( paneGroup != null && control != null ) {
				foreach ( var basePane in paneGroup.Panes ) {
					var currentPane = (DockableControlPane)basePane;
					if ( currentPane != null && ReferenceEquals(currentPane.Control, control) )
						dockPane = currentPane;
				}
			}
			if ( dockPane != null )
				paneGroup.Panes.Remove(dockPane);
		}

		#endregion

		#region Tools

		public bool GetToolCheckedState(string toolKey)
		{
			// A null or empty key, or a key with no matching state button, reads as unchecked.
			if ( String.IsNullOrEmpty(toolKey) )
				return false;
			var checkTool = FindStateButtonTool(fn.Tools, toolKey);
			return checkTool != null && checkTool.Checked;
		}

		public void SetToolCheckedState(string toolKey, bool checkedState)
		{
			if ( String.IsNullOrEmpty(toolKey) )
				return;
			try
			{
				// ToolValueChanged events are switched off while Checked is set, so the
				// programmatic change does not reach value-changed handlers. The finally block
				// sets them back to enabled even if the lookup throws.
				fn.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, false);
				var checkTool = FindStateButtonTool(fn.Tools, toolKey);
				if ( checkTool != null )
					checkTool.Checked = checkedState;
			}
			finally
			{
				fn.EventManager.SetEnabled(ToolbarEventIds.ToolValueChanged, true);
			}
		}

		/// <summary>
		/// Registers the category in cs under its ID and creates a state button keyed by the ID
		/// string. It adds that button to fn.Tools before placing it by key in ek and, if present,
		/// eg, then adds each category tool.
		/// </summary>
		public void CategoryAddTools(CategoryToolsData categoryToolData, ApplicationRibbonTabs ribbonTab, string ribbonGroupKey)
		{
			var updateUILocked = true;
			try
			{
				updateUILocked = LockUpdateUI();
				cs.Add(categoryToolData.CategoryID, categoryToolData);
				// ActionBar-Main-Tool hinzufuegen
				{
					var aActionBarMainTool = new StateButtonTool(categoryToolData.CategoryID.ToString());
					// The category image comes from the shared image list at CategoryImageIndex.
					var aAppearance = new Appearance { Image = categoryToolData.CategoryAndToolsImageList.Images[categoryToolData.CategoryImageIndex] };
					aActionBarMainTool.SharedProps.AppearancesSmall.Appearance.Image = aAppearance.Image;
					aActionBarMainTool.SharedProps.Caption = categoryToolData.CategoryName;
					aActionBarMainTool.SharedProps.CustomizerCaption = categoryToolData.CategoryName;
					fn.Tools.Add(aActionBarMainTool);
					// dynamisch einfuegen
					ek.Tools.AddTool(aActionBarMainTool.Key);
					if ( eg != null )
						eg.Tools.AddTool(aActionBarMainTool.Key);
					// Returning here still runs the finally block, so the lock is released when a
					// category has no tools.
					if ( categoryToolData.CategoryTools == null )
						return;
				}
				// ActionBar-Tools zuordnen
				var firstTool = true;
				// firstTool is passed by reference, so all AddToolToUI calls for this category
				// share one flag.
				foreach ( var myToolsData in categoryToolData.CategoryTools ) 
					AddToolToUI(ref firstTool, categoryToolData.CategoryAndToolsImageList, myToolsData, ribbonTab, ribbonGroupKey);
			}
			finally
			{
				UnlockUpdateUI(updateUILocked);
			}
		}

		public void CategoryUpdateTool(ToolsData toolsData)
		{
			// Searches every category in cs for a tool with the same ToolID, at three levels:
			// category tools, their sub tools, and those sub tools' own lists. Each level hands
			// its list over to the group update below.
			if ( toolsData == null )
				return;
			// SubOrHowToolList von Tool wird in Abhaengigkeit von IsHiddenByDefault ersetzt
			// wenn Tool "versteckt" ist, wird der erste Eintrag von myToolList verwendet
			// wenn Tool "nicht versteckt" ist, wird das angegebene ToolsData-Objekt in myToolList verwendet
			ToolsDataList myToolList = null;
			foreach ( var obj in cs.Values ) {
				var myCategoryToolsData = obj as CategoryToolsData;
				if ( myCategoryToolsData == null || myCategoryToolsData.CategoryTools == null )
					continue;
				foreach ( var myToolsData in myCategoryToolsData.CategoryTools ) {
					if ( myToolsData.ToolID == toolsData.ToolID ) {
						// Tool with requested ID found
						myToolsData.UpdateToolsData(toolsData);
						myToolList = myCategoryToolsData.CategoryTools;
						break;
					}
					// check SubOrHowTools
					foreach ( var mySubOrHowTool in myToolsData.SubOrHowTools ) {
						// SubOrHowToolList
						if ( mySubOrHowTool.SubOrHowTools != null ) {
							// weitere SubOrHowToolList -> 3. Stufe
							foreach ( var myHowTool in mySubOrHowTool.SubOrHowTools ) {
								if ( myHowTool.ToolID == toolsData.ToolID ) {
									// Tool with requested ID found
									myHowTool.UpdateToolsData(toolsData);
									myToolList = mySubOrHowTool.SubOrHowTools;
									// This break leaves only the innermost loop. The checks on
									// myToolList after each loop carry the stop outward, so the
									// first match ends the whole search.
									break;
								}
							}
							if ( myToolList != null )
								break;
						}
						else {
							// kein SubOrHowListeintrag -> wie Tool behandeln
							if ( mySubOrHowTool.ToolID == toolsData.ToolID ) {
								// Tool with requested ID found
								mySubOrHowTool.UpdateToolsData(toolsData);
								myToolList = myToolsData.SubOrHowTools;
								break;
							}
						}
					}
					if ( myToolList != null )
						break;
				}
				if ( myToolList != null )
					break;
			}
			// Checks exactly one visible state button in ef for the matched list. For an update
			// marked IsHiddenByDefault the list's first entry is the active one, otherwise the
			// updated tool is. Null entries, entries hidden by default and keys that are not state
			// buttons are skipped.
			if ( myToolList != null ) {
				ToolsData activeTool;
				if ( toolsData.IsHiddenByDefault )
					activeTool = myToolList[0];
				else
					activeTool = toolsData;
				foreach ( var myToolBase in myToolList ) {
					if ( myToolBase == null || myToolBase.IsHiddenByDefault ) 
						continue;
					var checkTool = ef.Tools[myToolBase.ToolID.ToString()] as StateButtonTool;
					if ( checkTool != null )  {
						if ( myToolBase.ToolID == activeTool.ToolID ) 
							checkTool.Checked = true;
						else
							checkTool.Checked = false;
					}
				}
			}
		}

		#endregion
	}
}
