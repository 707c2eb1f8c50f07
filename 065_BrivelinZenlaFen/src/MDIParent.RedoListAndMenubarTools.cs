/*
 * Drives the redo drop-down, the recent-files list, a few document and keyboard events, and the
 * insertion of plug-in tools into the main menus and toolbars. The redo popup's handlers keep a
 * selection on dn that runs from the first row down to the row under the pointer, and a left click
 * replays that many redo steps on the active foil's document. Loading or saving a document moves
 * its path to the top of the recent-files list tool. MenuebarAddTool picks a tool class from the
 * descriptor's type and hands it to AddTool, which registers it with MainToolbarsManager and
 * places an instance in a menu or toolbar.
 */
using A;
using Brivelin.CyAEC;
using Brivelin.CyCore;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.Settings;
using Brivelin.DalbeNia.Forms;
using Brivelin.DalbeNia.PlugIn;
using Brivelin.DalbeNia.Tools;
using Brivelin.PrilaZo;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.UltraWinToolbars;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Brivelin.ZenlaFen {
	public partial class MDIParent : Form, IMDIParent {
		internal bool StateFlag {
			get;
		}

		/// <summary>
		/// Opening preselects the first row so the label describes a single redo step; with an
		/// empty list the label is cleared.
		/// </summary>
		private void OnRedoPopupOpening(object sender, EventArgs e) {
			dn.ClearSelected();
			if (dn.Items.Count > 0) {
				dn.SetSelected(0, true);
				dp.Text = ResourceHelper.GetString(A.TX.L(13122));
				return;
			}
			dp.Text = "";
		}

		private void OnRedoPopupClosed(object sender, EventArgs e) {
			dn.ClearSelected();
		}

		/// <summary>
		/// Only a left click acts: Redo runs SelectedIndices.Count + 1 times, so three selected
		/// rows give four Redo calls, and then the popup tool is closed.
		/// </summary>
		private void OnRedoListMouseUp(object sender, MouseEventArgs e) {
			if (e.Button != MouseButtons.Left) {
				return;
			}
			for (int count = dn.SelectedIndices.Count + 1, i = 0; i < count; i++) {
				((BaseObject)Brivelin.CyCore.Application.ActiveFoil).Document.DocUndoManager.Redo();
			}
			((PopupControlContainerTool)MainToolbarsManager.Tools[A.TX.L(8453)]).ClosePopup();
		}

		/// <summary>
		/// Rows are selected cumulatively from index 0 until the row under the pointer is reached,
		/// so pointing at the third row leaves rows 0 to 2 selected. If the pointer is below every
		/// row, all rows stay selected.
		/// </summary>
		private void OnRedoListMouseMove(object sender, MouseEventArgs e) {
			dn.ClearSelected();
			int index = 0;
			while (index < dn.Items.Count) {
				dn.SetSelected(index, true);
				if (dn.GetItemRectangle(index).Contains(e.X, e.Y)) {
					break;
				}
				index++;
			}
			// A single selection uses the fixed text, and any larger count is formatted into the
			// text together with a second resource string.
			if (dn.SelectedItems.Count == 1) {
				dp.Text = ResourceHelper.GetString(A.TX.L(13122));
				return;
			}
			dp.Text = string.Format(A.TX.L(13076), dn.SelectedItems.Count, ResourceHelper.GetString(A.TX.L(13155)));
		}

		/// <summary>
		/// Nothing is recorded when the document, its name or its file name is null. An existing
		/// entry for the same full path is removed before inserting at index 0, so the file moves
		/// to the top instead of appearing twice. The full path is the item key and the short file
		/// name is the shown text.
		/// </summary>
		private void AddToRecentFiles(Document document) {
			if (document != null) {
				string fileName = document.DocumentFileName;
				if (document.DocumentName != null && fileName != null) {
					try {
						FileInfo fileInfo = new FileInfo(fileName);
						if (MainToolbarsManager.Tools[A.TX.L(6036)] is ListTool listTool) {
							if (listTool.ListToolItems.Exists(fileInfo.FullName)) {
								int index = listTool.ListToolItems.IndexOf(fileInfo.FullName);
								if (index >= 0) {
									listTool.ListToolItems.RemoveAt(index);
								}
							}
							listTool.ListToolItems.Insert(0, fileInfo.FullName, fileInfo.Name);
						}
					} catch (Exception ex) {
						Logging.Log(this, A.TX.L(13186), ex.Message, LoggingType.Exception);
					}
				}
			}
		}

		/// <summary>
		/// After recording the file, the toolbox item for bs is activated and focus is given to the
		/// active MDI child, if there is one.
		/// </summary>
		private void OnDocumentLoaded(DocumentEventArgs e) {
			if (e == null) {
				return;
			}
			AddToRecentFiles(e.Document);
			ActivateToolboxItem(bs.documentViewer);
			if (ActiveMdiChild != null) {
				ActiveMdiChild.Focus();
			}
		}

		private void OnDocumentSaved(DocumentEventArgs e) {
			if (e == null) {
				return;
			}
			AddToRecentFiles(e.Document);
		}

		/// <summary>
		/// Any exception from the deletion is discarded, and the key is marked handled in every
		/// case.
		/// </summary>
		private void OnDeleteKeyDown(object sender, KeyEventArgs e) {
			if (e.KeyCode == Keys.Delete) {
				try {
					Brivelin.CyCore.Application.ActiveDocument.DeleteSelectedObjects();
				} catch {
				}
				e.Handled = true;
			}
		}

		/// <summary>
		/// setting is written only when KX.L returns an entry, and true is returned then; otherwise
		/// setting keeps its incoming value and false is returned, also after a logged exception.
		/// </summary>
		public bool FindToolInToolbarSettingMan(ToolBase tb, ref eToolBarSetting setting) {
			try {
				GX tbSetting = KX.L(tb);
				if (tbSetting != null) {
					setting = tbSetting.ep;
					return true;
				}
				return false;
			} catch (Exception x) {
				Logging.Log(null, x.StackTrace, LoggingType.Exception);
				return false;
			}
		}

		/// <summary>
		/// True means the tool is marked NotAvailable and the user has been told, using U's result
		/// as the message when it is a string.
		/// </summary>
		private bool HandleNotAvailableTool(ToolBase tool, MouseButtons button) {
			try {
				GX toolSetting = KX.L(tool);
				if (toolSetting != null && toolSetting.ep == eToolBarSetting.NotAvailable) {
					if (U(tool, button) is string message) {
						Document.ShowFunctionNotAvailable(message);
					}
					else {
						Document.ShowFunctionNotAvailable();
					}
					return true;
				}
				return false;
			} catch (Exception ex) {
				Logging.Log(this, ex.StackTrace, LoggingType.Exception);
				return false;
			}
		}

		/// <summary>
		/// Only the Tools menubar entry is handled; other values return early, and the finally
		/// block still ends the update.
		/// </summary>
		public void MenuebarAddTool(ApplicationMenubarEntry menubar, Image toolImage, ToolsData toolDescriptor, int position, Image largeImage = null) {
			try {
				if (!MainToolbarsManager.IsUpdating) {
					MainToolbarsManager.BeginUpdate();
				}
				PopupMenuTool popupMenuTool = null;
				if (menubar != ApplicationMenubarEntry.Tools) {
					return;
				}
				popupMenuTool = (cf.Tools[A.TX.L(11343)] as PopupMenuTool);
				if (popupMenuTool == null) {
					return;
				}
				ToolBase toolBase = null;
				Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
				// The descriptor's type picks the tool class, keyed by ToolID; any other type adds
				// nothing.
				if (toolDescriptor.ToolType == ToolsData.TypeOfTool.PopItem) {
					toolBase = new StateButtonTool(toolDescriptor.ToolID.ToString());
				}
				else if (toolDescriptor.ToolType == ToolsData.TypeOfTool.Normal) {
					toolBase = new ButtonTool(toolDescriptor.ToolID.ToString());
				}
				else if (toolDescriptor.ToolType == ToolsData.TypeOfTool.Dropdown) {
					toolBase = new PopupMenuTool(toolDescriptor.ToolID.ToString());
				}
				if (toolBase == null) {
					return;
				}
				AddToolToMenu(toolImage, toolDescriptor, position, popupMenuTool, toolBase, appearance, largeImage);
			} catch (Exception ex) {
				Logging.Log(this, ex.StackTrace, LoggingType.Exception);
			} finally {
				if (MainToolbarsManager.IsUpdating) {
					MainToolbarsManager.EndUpdate();
				}
			}
		}

		private void AddToolToMenu(Image image, ToolsData descriptor, int position, PopupMenuTool menu, ToolBase tool, Infragistics.Win.Appearance appearance, Image largeImage) {
			AddTool(image, descriptor, position, menu, null, tool, appearance, largeImage);
		}

		/// <summary>
		/// The descriptor is recorded in bm under the tool key, and the tool is added to the
		/// manager only if that key is new. A menu takes precedence over a toolbar when both are
		/// given.
		/// </summary>
		private void AddTool(Image image, ToolsData descriptor, int position, PopupMenuTool menu, UltraToolbar toolbar, ToolBase tool, Infragistics.Win.Appearance appearance, Image largeImage = null) {
			try {
				appearance.Image = image;
				tool.SharedProps.AppearancesSmall.Appearance = appearance;
				if (largeImage != null) {
					tool.SharedProps.AppearancesLarge.Appearance.Image = largeImage;
				}
				tool.SharedProps.Caption = descriptor.ToolName;
				tool.SharedProps.CustomizerCaption = descriptor.ToolName;
				bm.Add(new KeyValuePair<string, ToolsData>(tool.Key, descriptor));
				if (!MainToolbarsManager.Tools.Exists(tool.Key)) {
					_ = MainToolbarsManager.Tools.Add(tool);
				}
				ToolBase toolBase = null;
				if (menu != null) {
					// A negative position or one at or past the end appends, so position 5 on a
					// menu of three tools adds it last.
					if (position >= 0 && position < menu.Tools.Count) {
						toolBase = menu.Tools.InsertTool(position, tool.Key);
					}
					else {
						toolBase = menu.Tools.AddTool(tool.Key);
					}
				}
				else if (toolbar != null) {
					if (position >= 0 && position < toolbar.Tools.Count) {
						toolBase = toolbar.Tools.InsertTool(position, tool.Key);
					}
					else {
						toolBase = toolbar.Tools.AddTool(tool.Key);
					}
				}
				if (toolBase != null && descriptor.FirstInGroup) {
					toolBase.InstanceProps.IsFirstInGroup = true;
				}
			} catch (Exception ex) {
				Logging.Log(this, ex.StackTrace, LoggingType.Exception);
			}
		}

		private void AddToolToToolbar(Image image, ToolsData descriptor, int position, UltraToolbar toolbar, ToolBase tool, Infragistics.Win.Appearance appearance, Image largeImage = null) {
			AddTool(image, descriptor, position, null, toolbar, tool, appearance, largeImage);
		}

		/// <summary>
		/// If the embedded bitmap fails to load, bs is not replaced and no toolbox item is added;
		/// the error is only logged.
		/// </summary>
		private void CreateDrawManagerToolboxItem() {
			try {
				string value = ResourceHelper.GetString(A.TX.L(13211));
				Bitmap toolboxItemImage = new Bitmap(typeof(MDIParent), A.TX.L(13240));
				bs = new DrawManager();
				ToolboxItemData value2 = new ToolboxItemData(bs, value, toolboxItemImage);
				AddToolboxItem(value2);
			} catch (Exception x) {
				Logging.Log(this, x.StackTrace, LoggingType.Exception);
			}
		}
	}
}
