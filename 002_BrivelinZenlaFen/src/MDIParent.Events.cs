/*
 * Routes every toolbar, menu and ribbon tool click to its action by matching the tool's Key
 * string, with the mouse button choosing between the main action (usually left) and a popup or
 * settings dialog (usually right). Parent tools such as Measuring, Guides, Measurement and Text
 * first reveal their "How" sub-tools from m_dropdownToolbarsManager. They do this between
 * LockMainWindowDrawing and UnlockMainWindowDrawing, record the revealed tools in m_guiToolbars,
 * then jump with goto case to whichever sub-tool is checked. The shared field m_lastSubGuidesTool
 * carries the guide or measurement kind from a parent case into its sub-tool cases. Keys with no
 * case of their own go through a chain of plug-in, state, catalog, AEC, library and tool-stack
 * handlers, and otherwise start a creation tool. A click that leaves the switch through break then
 * updates the tool state of any non-popup tool; a return skips that update.
 */
using System;
using System.IO;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinDock;

using Brivelin.PrilaZo;
using Brivelin.CyMath.Util;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Extensions.Plugins;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Editing.AssignProperties;
using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.Guides;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.Measurement;
using Brivelin.CyCore.Measuring;
using Brivelin.CyCore.Sections;
using Brivelin.CyCore.Settings;
using Brivelin.CyCore.Text;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Tools.MultiCopy;

using Application = Brivelin.CyCore.Application;
using DisplayMode = Brivelin.CyVisu.Public.DisplayMode;
using BackgroundMode = Brivelin.CyVisu.Public.BackgroundMode;


namespace Brivelin.ZenlaFen
{
	/// <summary>
	/// MDIParent
	/// </summary>
	public partial class MDIParent
	{
		#region Event Handlers

		/// <summary>
		/// Handles a click on a toolbar or menu tool
		/// </summary>
		private void OnToolClick(ToolBase tool, MouseButtons mouseButton)
		{
			// determine view etc.
			IView view = ActiveMdiChild as IView;
            // doc stays null whenever the active MDI child is not an IView. Cases that test doc
            // instead of view rely on this, and each case must guard one or the other before
            // touching the document.
            Document doc = (view != null) ? view.Document : null;
			// The guide kind a guide case stores: the clicked tool, or the checked sub button when
			// the Guides popup jumps to its case.
			ToolBase guideTool = tool;

			// Each case string must equal the Key given to the tool in the toolbar manager. A key
			// with no case drops into default, where it is offered to the fallback handlers and,
			// failing those, treated as a creation tool.
			switch (tool.Key) {

			//- File Toolbar & File Menu -----------------------------------
			// New
			case "New":
				// The file commands act on a left click only; a click with any other button falls
				// through to the break with no effect.
				if (mouseButton == MouseButtons.Left) {
					OnNewDocument();
				}
				break;
			// Open
			case "Open":
				if (mouseButton == MouseButtons.Left) {
					OnOpenDocument();
				}
				break;
			// Save
			case "Save":
				if (mouseButton == MouseButtons.Left) {
					// Save and Save As share SaveDocument and differ only in the flag: false here,
					// true for the SaveAs key.
					SaveDocument(false);
				}
				break;
			// Close
			case "Close":
				if (mouseButton == MouseButtons.Left) {
					OnCloseCurrentDocument();
				}
				break;
			// Save As
			case "SaveAs":
				if (mouseButton == MouseButtons.Left) {
					SaveDocument(true);
				}
				break;
			// Save All
			case "SaveAll":
				if (mouseButton == MouseButtons.Left) {
					OnSaveAllDocuments();
				}
				break;
			// Licensing
			case "Licensing": {
				// No mouse-button test guards this case, so any button opens the licensing dialog
				// modally, owned by the main window.
				var rhinoDialog = new RhinoPlugInDialog();
				rhinoDialog.ShowDialog(this);
				break;
			}
			// Document Properties
			case "DocumentProperties":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
						// The document's own properties dialog opens modally with the main window
						// as owner. Only the active view's document is affected.
						view.Document.ShowDialog(this);
					}
				}
				break;
			// Print
			case "Print":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
                        // 3D-printing not supported
                        if (view.ViewMap.ViewMan is ViewMan3D) {
                            MessageBox.Show(ResourceHelper.GetString("msgNo3DPrinting"));
                            break;
                        }
                        // print
						IViewMap viewMap = view.ViewMap;
						if (viewMap != null) {
							// Printing goes through the active view's map. A view with no map
							// skips printing silently.
							viewMap.Print();
						}
					}
				}
				break;
			// Printer Setup
			case "PrinterSetup":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
						// The print dialog comes from the m_viewmanager field, not from the active
						// view. The view check only requires that some document window is active.
						if (m_viewmanager != null) {
							m_viewmanager.ShowPrintDialog();
						}
					}
				}
				break;
			// Exit
			case "Exit":
				// Closes the MDI parent for any mouse button, with no left-click test.
				Close();
				break;
			// MRU Files
			case "MRUFiles": {
				ListTool listTool = tool as ListTool;
				if (listTool != null) {
					// The MRU list keeps the file path in each item's Key. A missing selection, or
					// a null or empty key, leaves the handler without opening anything.
					ListToolItem selEntry = listTool.SelectedItem;
					if (selEntry != null) {
						string fileName = selEntry.Key;
						if (fileName != null && fileName.Length > 0) {
							// Opens the file through the application's document manager, using the
							// path taken from the list item.
							Application.DocManager.OpenDocument(fileName);
						}
					}
				}
				break;
			}
			// These keys belong to menus, popups and headers that carry no action of their own.
			// Listing them here keeps them out of default, which would otherwise try the fallback
			// handlers and start a creation tool for them.
			case "MDIWindowList":
			case "FileMenu":
			case "PrintPreview":
			case "EditMenu":
			case "ViewMenu":
			case "ZoomMenu":
			case "Settings":
			case "Customize":
			case "WindowMenu":
			case "SectionViewHow2":
			case "HelpMenu":
			case "Tools":
				break;


			//- Edit Toolbar -----------------------------------------------
			// Undo
			case "Undo":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
						// Undo and Redo act on the active document's DocUndoManager, so each
						// document keeps its own history.
						view.Document.DocUndoManager.Undo();
					}
				}
				break;
			// Redo
			case "Redo":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
						view.Document.DocUndoManager.Redo();
					}
				}
				break;
			// Cut
			case "Cut":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
						// Cut and Copy act on the document's current selection; the view is only
						// needed to reach the document.
						view.Document.CutSelection();
					}
				}
				break;
			// Copy
			case "Copy":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
						view.Document.CopySelection();
					}
				}
				break;
			// Paste
			case "Paste":
				if (view != null) {
					if (mouseButton == MouseButtons.Left) {
						// The plain Paste passes false. CopySelectionPoint further down calls the
						// same method with true right after copying.
						view.Document.Paste(view, false);
					}
				}
				break;
			// Delete
			case "Delete": {
				// Deletion runs only when nothing outside the drawing area holds focus. The checks
				// below look at owned ToolOptionsWindow forms, the panes of the dock area and the
				// type of the active child.
				bool fromOptionsWindow = false;

				Form[] ownedForms = this.OwnedForms;
				// Only forms owned by this window are scanned; a ToolOptionsWindow blocks deletion
				// only while it contains the focus.
				for (int i = 0; i < ownedForms.Length; i++) {
					Form form = ownedForms[i];
					if (form is ToolOptionsWindow && form.ContainsFocus) {
						fromOptionsWindow = true;
						break;
					}
				}

				bool fromDockingWindow = false;

				// Only the first dock area is inspected, so panes docked in any other area do not
				// block deletion. The index assumes at least one dock area exists.
				DockAreaPane dockAreaPane = m_dockManager.DockAreas[0];
				if (dockAreaPane != null) {
					foreach (DockableControlPane dockPane in dockAreaPane.Panes) {
						if (dockPane != null && dockPane.Control != null && dockPane.Control.ContainsFocus) {
							fromDockingWindow = true;
							break;
						}
					}
				}

				// Despite its name this is a type test on the active MDI child, not a focus test.
				// Any CyBaseChild as the active child blocks deletion whatever has focus.
				bool cyChildContainsFocus = (ActiveMdiChild is CyBaseChild);
				
				// ignore if any window from docking area has focus
				if (!fromOptionsWindow && !fromDockingWindow && !cyChildContainsFocus && view != null) {
					if (mouseButton == MouseButtons.Left) {
						// Reached only when all three blockers are false and a view is active; the
						// delete then acts on the document's selected objects.
						view.Document.DeleteSelectedObjects();
					}
				}
				break;
			}
			// Styles Toolbar -----------------------------------------------
			// Status Bar
			case "StatusBar": {
				// The cast fails for a tool of another type, and the case then does nothing.
				StateButtonTool button = tool as StateButtonTool;
				if (button == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// Status bar visibility follows the button's Checked state as read when the
					// click arrives, so the bar and the button stay in step.
					m_ultraStatusBar.Visible = button.Checked;
				}
				break;
			}


			//- View Menu --------------------------------------------------
			// Tool Tips
			case "ToolTips": {
				StateButtonTool button = tool as StateButtonTool;
				if (button == null) {
					break;
				}
				// store switch state
				if (mouseButton == MouseButtons.Left) {
					// The tooltip switch is only stored in m_showToolTips here; this handler
					// applies nothing to the toolbars directly.
					m_showToolTips = button.Checked;
				}
				break;
			}
			// Zoom Area
			case "ZoomRect":
				if (mouseButton == MouseButtons.Left) {
					if (view != null && doc != null) {
						// Starts a rectangle zoom by pushing a ToolRectZoom for the active foil
						// onto the document's tool stack. It needs both a view and a document.
						ToolRectZoom zooming = new ToolRectZoom(doc, view.ActiveFoil);
						doc.ToolStack.Push(zooming, true);
					}
				}
				break;
			// Zoom In
			case "ZoomIn":
				if (view != null) {
					// Zoom in, out and all only work when the view map implements IViewMapGeo;
					// other maps make these tools do nothing.
					IViewMapGeo viewMap = view.ViewMap as IViewMapGeo;
					if (viewMap != null) {
						if (mouseButton == MouseButtons.Left) {
							viewMap.ZoomIn();
						}
					}
				}
				break;
			// Zoom Out
			case "ZoomOut":
				if (view != null) {
					IViewMapGeo viewMap = view.ViewMap as IViewMapGeo;
					if (viewMap != null) {
						if (mouseButton == MouseButtons.Left) {
							viewMap.ZoomOut();
						}
					}
				}
				break;
			// Zoom All
			case "ZoomAll":
				if (view != null) {
					IViewMapGeo viewMap = view.ViewMap as IViewMapGeo;
					if (viewMap != null) {
						if (mouseButton == MouseButtons.Left) {
							viewMap.ZoomAll();
						}
					}
				}
				break;
			// Refresh View
			case "RefreshView": {
				// Uses Application.ActiveView, not ActiveMdiChild, and takes no account of the
				// mouse button. A missing view or view map ends the case quietly.
				IView activeView = Application.ActiveView;
				if (activeView == null || activeView.ViewMap == null) {
					break;
				}
				// Asks for a complete redraw, passing no extra argument.
				activeView.ViewMap.UpdateView(ViewUpdateReason.UpdateCompletely, null);
				break;
			}


			//- Settings ---------------------------------------------------

			// Common Settings
			case "CommonSettings":
				if (mouseButton == MouseButtons.Left) {
					// ShowCommon picks which part of the settings dialog is shown: true here,
					// false for AppSettings. CheckAllSettingsTools runs after the modal dialog
					// closes, so toolbar check states reflect any changes made in it.
					Application.Settings.ShowCommon = true;
					Application.Settings.ShowDialog(this, DialogCreateFlags.Default);
					CheckAllSettingsTools();
				}
				break;
			// Application Settings
			case "AppSettings":
				if (mouseButton == MouseButtons.Left) {
					// The same dialog with ShowCommon set to false, followed by the same
					// resynchronising of the settings tools.
					Application.Settings.ShowCommon = false;
					Application.Settings.ShowDialog(this, DialogCreateFlags.Default);
					CheckAllSettingsTools();
				}
				break;
			// Visu Settings
			case "VisuSettings":
				if (mouseButton == MouseButtons.Left) {
					// The visualisation settings dialog is a separate object from
					// Application.Settings and needs no tool resync afterwards.
					Application.VisuSettings.ShowDialog(this, DialogCreateFlags.Default);
				}
				break;
			// Switch Grid
			case "Grid":
				if (mouseButton == MouseButtons.Left) {
					// A left click flips Grid.Enabled and raises a Changed event so listeners
					// react. It then sets the menu bar's Grid button to the new value. Example: a
					// grid that was enabled becomes disabled, and the button ends unchecked.
					Application.Settings.Grid.Enabled = !Application.Settings.Grid.Enabled;
					Application.Settings.Grid.InvokeEvent(DialogDataEventType.Changed, Application.Settings, null);
					// The button is looked up on m_menuBar by key rather than taken from the
					// clicked tool, so the menu bar copy is updated whichever toolbar raised the
					// click.
					StateButtonTool buttonTool = m_menuBar.Tools["Grid"] as StateButtonTool;
					if (buttonTool == null) {
						break;
					}
					buttonTool.Checked = Application.Settings.Grid.Enabled;
				}
				else if (mouseButton == MouseButtons.Right) {
					Application.Settings.ShowCommon = true;
					// A right click opens the common settings with the extra argument 1, where
					// Snap passes 3, then resynchronises the settings tools.
					Application.Settings.ShowDialog(this, DialogCreateFlags.Default, 1);
					CheckAllSettingsTools();
				}
				break;
			// Switch Snap
			case "Snap":
				if (mouseButton == MouseButtons.Left) {
					// Snap flips its flag and updates the menu bar button the same way as Grid,
					// but raises no Changed event.
					Application.Settings.Snap.Enabled = !Application.Settings.Snap.Enabled;
					StateButtonTool buttonTool = m_menuBar.Tools["Snap"] as StateButtonTool;
					if (buttonTool == null) {
						break;
					}
					buttonTool.Checked = Application.Settings.Snap.Enabled;
				}
				else if (mouseButton == MouseButtons.Right) {
					Application.Settings.ShowCommon = true;
					Application.Settings.ShowDialog(this, DialogCreateFlags.Default, 3);
					CheckAllSettingsTools();
				}
				break;
			// Switch Line Widths
			case "ShowLineWidth":
				if (mouseButton == MouseButtons.Left) {
					// Line-width display flips Common.ShowLineWidth, raises Changed on the common
					// settings and then mirrors the value onto the menu bar button.
					Application.Settings.Common.ShowLineWidth = !Application.Settings.Common.ShowLineWidth;
					Application.Settings.Common.InvokeEvent(DialogDataEventType.Changed, Application.Settings.Common, null);
					StateButtonTool buttonTool = m_menuBar.Tools["ShowLineWidth"] as StateButtonTool;
					if (buttonTool == null) {
						break;
					}
					buttonTool.Checked = Application.Settings.Common.ShowLineWidth;
				}
				break;
			// Switch Guides
			case "ShowGuides":
				if (mouseButton == MouseButtons.Left) {
					// Guide display follows the same pattern as line widths, using
					// Common.ShowGuides.
					Application.Settings.Common.ShowGuides = !Application.Settings.Common.ShowGuides;
					Application.Settings.Common.InvokeEvent(DialogDataEventType.Changed, Application.Settings.Common, null);
					StateButtonTool buttonTool = m_menuBar.Tools["ShowGuides"] as StateButtonTool;
					if (buttonTool == null) {
						break;
					}
					buttonTool.Checked = Application.Settings.Common.ShowGuides;
				}
				break;


			//- Window Menu ------------------------------------------------
			// New 2D View
			case "New2DView":
				if (mouseButton == MouseButtons.Left) {
					// The new-view commands act on a left click only.
					OnNew2DView();
				}
				break;
			// New 3D View
			case "New3DView":
				if (mouseButton == MouseButtons.Left) {
					OnNew3DView();
				}
				break;
			// New Sectional View 
			case "NewSectionView":
				if (mouseButton == MouseButtons.Left) {
					// redraw starts as true, so if LockMainWindowDrawing throws, the finally block
					// still calls UnlockMainWindowDrawing(true).
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						// The toolbar area is locked before SectionViewHow1 is made visible and
						// added to m_guiToolbars. This is the same reveal pattern the measure,
						// guide and text parents use further down.
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "SectionViewHow1") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						// Any failure while revealing is logged against this form and does not
						// stop the section tool from being tried below.
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
					// Reads the sub-tool through the indexer after drawing is unlocked. The
					// straight section tool starts only if that sub-tool is enabled.
					ToolBase sectionTool = m_dropdownToolbarsManager.Tools["SectionViewHow1"];
					if (sectionTool.SharedProps.Enabled) {
						// The active child is passed as an IView and may be null when the active
						// child is not a view.
						Sections.StartStraightSectionTool(this.ActiveMdiChild as IView);
					}
				}
				else if (mouseButton == MouseButtons.Right) {
					// A right click on either section key opens the section dialog, owned by the
					// main window.
					Sections.ShowSectionDialog(this);
				}
				break;
			// Section View How 1
			case "SectionViewHow1":
				if (mouseButton == MouseButtons.Left) {
					Sections.StartStraightSectionTool(this.ActiveMdiChild as IView);
				}
				else if (mouseButton == MouseButtons.Right) {
					Sections.ShowSectionDialog(this);
				}
				break;
			// FullscreenWalkthrough
			case "FullscreenWalkthrough":
				if (mouseButton == MouseButtons.Left) {
					OnFullscreenWalkthrough();
				}
				break;
			// TabbedMDI
			case "TabbedMDI":
				if (mouseButton == MouseButtons.Left) {
					StateButtonTool button = tool as StateButtonTool;
					if (button == null) {
						break;
					}
					// Tabbed MDI follows the Checked state of the clicked state button; a tool of
					// any other type is ignored.
					SetTabbedMDI(button.Checked);
				}
				break;
			// MDILayoutArrangeIcons
			case "MDILayoutArrangeIcons":
				if (mouseButton == MouseButtons.Left) {
					// The four layout keys map directly onto the WinForms MdiLayout values.
					LayoutMdi(MdiLayout.ArrangeIcons);
				}
				break;
			// MDILayoutCascade
			case "MDILayoutCascade":
				if (mouseButton == MouseButtons.Left) {
					LayoutMdi(MdiLayout.Cascade);
				}
				break;
			// MDILayoutHorizontalTile
			case "MDILayoutHorizontalTile":
				if (mouseButton == MouseButtons.Left) {
					LayoutMdi(MdiLayout.TileHorizontal);
				}
				break;
			// MDILayoutVerticalTile
			case "MDILayoutVerticalTile":
				if (mouseButton == MouseButtons.Left) {
					LayoutMdi(MdiLayout.TileVertical);
				}
				break;


			//- Help Menu --------------------------------------------------

			// Help Content
			case "HelpContent":
				if (mouseButton == MouseButtons.Left) {
					// All three help entries open GlobalConfig.HelpFilePath, each at a different
					// HelpNavigator target. Find passes an empty parameter.
					Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.TableOfContents);
				}
				break;
			// Help Index
			case "HelpIndex":
				if (mouseButton == MouseButtons.Left) {
					Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Index);
				}
				break;
			// Help Find
			case "HelpFind":
				if (mouseButton == MouseButtons.Left) {
					Help.ShowHelp(this, GlobalConfig.HelpFilePath, HelpNavigator.Find, "");
				}
				break;
			// Training Videos
			case "TrainingVideos":
                try {
                    // Starts a process whose FileName is the training videos address from
                    // VersionResources. There is no mouse-button test.
                    System.Diagnostics.Process webProcess = new System.Diagnostics.Process();
                    webProcess.StartInfo.FileName = VersionResources.TrainingVideosUrl;
                    webProcess.Start();
				} catch (System.Exception ex) {
					// Failures are logged with no owner object and are not shown to the user.
					Logging.Log(null, ex);
				}
				break;
			// Help Info
			case "HelpInfo":
				if (mouseButton == MouseButtons.Left) {
					AboutBoxData dlg = new AboutBoxData();
					// The about box is shown modally with DialogCreateFlags.None.
					dlg.ShowDialog(this, DialogCreateFlags.None);
				}
				break;


			//- Tools Bar (normal) -----------------------------------------
			// Select
			case "Select":
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						// OnSelect runs before the reveal. Only the first tool keyed SelectHow1 is
						// shown, enabled and checked; the loop then breaks.
						OnSelect();
                        
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "SelectHow1") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								toolBase.SharedProps.Enabled = true;
								m_guiToolbars.Add(toolBase);
								// A direct cast: if SelectHow1 is not a StateButtonTool, the cast
								// throws, and the catch logs the exception while the finally still
								// unlocks drawing.
								StateButtonTool buttonhow1Tool = (StateButtonTool)toolBase;
								buttonhow1Tool.Checked = true;
								break;
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
				}
				break;
			// Select How1
			case "SelectHow1":
				if (mouseButton == MouseButtons.Left) {
					// A direct click on the sub-tool runs OnSelectHow1 without the reveal step.
					OnSelectHow1();
				}
				break;


			//- Measure Toolbar --------------------------------------------
			// Measure (Ribbon)
			case "RibbonMeasureMenu":
				// The ribbon measure menu reacts only to a right click. goto case keeps
				// mouseButton as Right, so MeasuringDistance runs its right-click branch and opens
				// the measuring popup.
				if (mouseButton == MouseButtons.Right) {
					goto case "MeasuringDistance";
				}
				break;
			// Measuring
			case "Measuring":
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						// Reveals the four measuring sub-tools in the dropdown toolbar and records
						// each in m_guiToolbars.
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "MeasuringDistance"
								|| toolBase.Key == "MeasuringLinePoint"
								|| toolBase.Key == "MeasuringDistancePolygon"
								|| toolBase.Key == "MeasuringAngle") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked measuring mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "MeasuringDistance") {
								// goto case leaves the loop and carries the left click into the
								// target case, which runs that mode's left-click action.
								goto case "MeasuringDistance";
							}
							if (buttonTool.Key == "MeasuringLinePoint") {
								goto case "MeasuringLinePoint";
							}
							if (buttonTool.Key == "MeasuringDistancePolygon") {
								goto case "MeasuringDistancePolygon";
							}
							if (buttonTool.Key == "MeasuringAngle") {
								goto case "MeasuringAngle";
							}
						}
					}
				}
				else if (mouseButton == MouseButtons.Right) {
					// A right click on the parent opens the same measuring popup as a right click
					// on any measuring sub-tool.
					Measuring.OnMeasuringRightClick(view);
				}
				break;
			// Measuring Distance
			case "MeasuringDistance":
				if (mouseButton == MouseButtons.Left) {
					// The four measuring sub-tools map to the How1 to How4 handlers: distance to
					// How1, line point to How2, distance polygon to How3 and angle to How4.
					Measuring.OnMeasuringHow1Click(view);
				}
				// show popup menu
				else if (mouseButton == MouseButtons.Right) {
					Measuring.OnMeasuringRightClick(view);
				}
				break;
			// Measuring Line Point
			case "MeasuringLinePoint":
				if (mouseButton == MouseButtons.Left) {
					Measuring.OnMeasuringHow2Click(view);
				}
				// show popup menu
				else if (mouseButton == MouseButtons.Right) {
					Measuring.OnMeasuringRightClick(view);
				}
				break;
			// Measuring Distance Polygon
			case "MeasuringDistancePolygon":
				if (mouseButton == MouseButtons.Left) {
					Measuring.OnMeasuringHow3Click(view);
				}
				// show popup menu
				else if (mouseButton == MouseButtons.Right) {
					Measuring.OnMeasuringRightClick(view);
				}
				break;
			// Measuring Angle
			case "MeasuringAngle":
				if (mouseButton == MouseButtons.Left) {
					Measuring.OnMeasuringHow4Click(view);
				}
				// show popup menu
				else if (mouseButton == MouseButtons.Right) {
					Measuring.OnMeasuringRightClick(view);
				}
				break;

			
			//- Guide Lines Toolbars ---------------------------------------
			// Guide Line 2D
			case "GuideLine2D":
				// A right click is forwarded to GuideLine with guideTool still equal to this tool.
				// That case stores "GuideLine2D" in m_lastSubGuidesTool and, having no right-click
				// branch, does nothing more.
				if (mouseButton == MouseButtons.Right) {
					goto case "GuideLine";
				}
				break;
			// Guides
			case "Guides": {
				// The Guides popup acts through whichever of its sub buttons are checked. A left
				// click jumps to the case for the first recognised checked key, after setting
				// guideTool so the target stores the sub button's key.
				PopupMenuTool popupTool = tool as PopupMenuTool;
				if (popupTool == null) {
					break;
				}
				foreach (ToolBase subTool in popupTool.Tools) {
					StateButtonTool subButton = subTool as StateButtonTool;
					if (subButton != null && subButton.Checked) {
						if (mouseButton == MouseButtons.Left) {

							// standard functionality (definition of user start point of guide polygon etc.)
							if (subButton.Key == "GuideLine") {
								guideTool = subButton;
								goto case "GuideLine";
							}
							else if (subButton.Key == "GuideRange") {
								guideTool = subButton;
								goto case "GuideLine";
							}
							else if (subButton.Key == "GuideRect") {
								guideTool = subButton;
								goto case "GuideRect";
							}
							else if (subButton.Key == "GuideCircle") {
								guideTool = subButton;
								goto case "GuideCircle";
							}
							else if (subButton.Key == "GuideEllipse") {
								guideTool = subButton;
								goto case "GuideEllipse";
							}
							else if (subButton.Key == "GuideLine3D") {
								guideTool = subButton;
								goto case "GuideLine3D";
							}

							// A checked sub button with an unrecognised key is passed over, and
							// the loop goes on to later sub buttons.
							continue;
						}
						else if (mouseButton == MouseButtons.Right) {
							// A right click does not leave the loop, so the guide right-click
							// handler runs once for every checked sub button.
							Guides.OnGuidesRightClick(view, subButton.Key);
						}
					}
				}
				break;
			}
			// GuideLine
			// GuideLineRange
			case "GuideLine":
			case "GuideRange":
				// Runs before the mouse-button test, so even a right click records the guide kind.
				// Example: with GuideRange checked under Guides, guideTool is that sub button and
				// m_lastSubGuidesTool becomes "GuideRange"; a direct click on GuideLine stores
				// "GuideLine".
				m_lastSubGuidesTool = guideTool.Key;

				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							// Reveals the eight GuideHow creation modes for line-type guides and
							// records them in m_guiToolbars.
							if (toolBase.Key == "GuideHow1"
								|| toolBase.Key == "GuideHow2"
								|| toolBase.Key == "GuideHow3"
								|| toolBase.Key == "GuideHow4"
								|| toolBase.Key == "GuideHow5"
								|| toolBase.Key == "GuideHow6"
								|| toolBase.Key == "GuideHow7"
								|| toolBase.Key == "GuideHow8") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked creation mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "GuideHow1") {
								goto case "GuideHow1";
							}
							if (buttonTool.Key == "GuideHow2") {
								goto case "GuideHow2";
							}
							if (buttonTool.Key == "GuideHow3") {
								goto case "GuideHow3";
							}
							if (buttonTool.Key == "GuideHow4") {
								goto case "GuideHow4";
							}
							if (buttonTool.Key == "GuideHow5") {
								goto case "GuideHow5";
							}
							if (buttonTool.Key == "GuideHow6") {
								goto case "GuideHow6";
							}
							if (buttonTool.Key == "GuideHow7") {
								goto case "GuideHow7";
							}
							if (buttonTool.Key == "GuideHow8") {
								goto case "GuideHow8";
							}
						}
					}
				}
				break;
			// GuideHow1
			case "GuideHow1":
                // When the clicked tool's owning menu key starts with "Ribbon", the guide kind is
                // taken from that key with "Ribbon" removed. Example: a menu key "RibbonGuideLine"
                // gives "GuideLine". Otherwise the value set by the parent case is kept. On a jump
                // from GuideLine, tool is still the parent tool, so the parent's menu is tested.
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
				if (mouseButton == MouseButtons.Left) {
					// The stored guide kind tells the shared How handler which kind of guide to
					// create.
					Guides.OnGuideHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					// A right click passes the How key explicitly along with the guide kind, so
					// one handler serves every How variant.
					Guides.OnGuidesHowRightClick(view, "GuideHow1", m_lastSubGuidesTool);
				}
				break;
			// GuideHow2
			case "GuideHow2":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideHow2Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideHow2", m_lastSubGuidesTool);
				}
				break;
			// GuideHow3
			case "GuideHow3":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideHow3Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideHow3", m_lastSubGuidesTool);
				}
				break;
			// GuideHow4
			case "GuideHow4":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideHow4Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideHow4", m_lastSubGuidesTool);
				}
				break;
			// GuideHow5
			case "GuideHow5":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideHow5Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideHow5", m_lastSubGuidesTool);
				}
				break;
			// GuideHow6
			case "GuideHow6":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideHow6Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideHow6", m_lastSubGuidesTool);
				}
				break;
			// GuideHow7
			case "GuideHow7":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideHow7Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideHow7", m_lastSubGuidesTool);
				}
				break;
			// GuideHow8
			case "GuideHow8":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideHow8Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideHow8", m_lastSubGuidesTool);
				}
				break;
            // MultiGuides
            case "MultiGuides":
                if (tool.OwningMenu != null && tool.OwningMenu.Key.StartsWith("Ribbon")) {
                    m_lastSubGuidesTool = tool.OwningMenu.Key.Replace("Ribbon", string.Empty);
                }
                if (mouseButton == MouseButtons.Left) {
                    // MultiGuides uses the How9 handler and passes the key "GuideHow9" on a right
                    // click, although no case carries that key.
                    Guides.OnGuideHow9Click(view, m_lastSubGuidesTool);
                }
                else if (mouseButton == MouseButtons.Right) {
                    Guides.OnGuidesHowRightClick(view, "GuideHow9", m_lastSubGuidesTool);
                }
                break;
			// GuideRect
			case "GuideRect":
				// A rectangle guide offers a single creation mode, so a left click reveals
				// GuideRectHow1 and always jumps to it.
				m_lastSubGuidesTool = guideTool.Key;
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						// A lookup by key through the indexer; a missing tool is skipped, and the
						// jump below still runs.
						ToolBase toolBase = toolbarsMan.Tools["GuideRectHow1"];   // only line creation is possible
						if (toolBase != null) {
							toolBase.InstanceProps.Visible = DefaultableBoolean.True;
							m_guiToolbars.Add(toolBase);
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
					goto case "GuideRectHow1";
				}
				break;
			// GuideRectHow1
			case "GuideRectHow1":
				if (mouseButton == MouseButtons.Left) {
					// Unlike the GuideHow cases, this case derives nothing from a ribbon menu and
					// relies on the kind stored by GuideRect or an earlier click.
					Guides.OnGuideRectHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideRectHow1", m_lastSubGuidesTool);
				}
				break;
			// GuideCircle
			case "GuideCircle":
				// Circle guides reveal six creation modes, then continue with the first checked
				// one.
				m_lastSubGuidesTool = guideTool.Key;
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "GuideCircleHow1"
								|| toolBase.Key == "GuideCircleHow2"
								|| toolBase.Key == "GuideCircleHow3"
								|| toolBase.Key == "GuideCircleHow4"
								|| toolBase.Key == "GuideCircleHow5"
								|| toolBase.Key == "GuideCircleHow6") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked creation mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "GuideCircleHow1") {
								goto case "GuideCircleHow1";
							}
							if (buttonTool.Key == "GuideCircleHow2") {
								goto case "GuideCircleHow2";
							}
							if (buttonTool.Key == "GuideCircleHow3") {
								goto case "GuideCircleHow3";
							}
							if (buttonTool.Key == "GuideCircleHow4") {
								goto case "GuideCircleHow4";
							}
							if (buttonTool.Key == "GuideCircleHow5") {
								goto case "GuideCircleHow5";
							}
							if (buttonTool.Key == "GuideCircleHow6") {
								goto case "GuideCircleHow6";
							}
						}
					}
				}
				break;
			// GuideCircleHow1
			case "GuideCircleHow1":
				if (mouseButton == MouseButtons.Left) {
					// Each circle mode has its own left-click handler but shares the right-click
					// handler, which receives the mode key.
					Guides.OnGuideCircleHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideCircleHow1", m_lastSubGuidesTool);
				}
				break;
			// GuideCircleHow2
			case "GuideCircleHow2":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideCircleHow2Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideCircleHow2", m_lastSubGuidesTool);
				}
				break;
			// GuideCircleHow3
			case "GuideCircleHow3":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideCircleHow3Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideCircleHow3", m_lastSubGuidesTool);
				}
				break;
			// GuideCircleHow4
			case "GuideCircleHow4":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideCircleHow4Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideCircleHow4", m_lastSubGuidesTool);
				}
				break;
			// GuideCircleHow5
			case "GuideCircleHow5":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideCircleHow5Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideCircleHow5", m_lastSubGuidesTool);
				}
				break;
			// GuideCircleHow6
			case "GuideCircleHow6":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideCircleHow6Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideCircleHow6", m_lastSubGuidesTool);
				}
				break;
			// GuideEllipse
			case "GuideEllipse":
				// Ellipse guides follow the same pattern with three modes.
				m_lastSubGuidesTool = guideTool.Key;
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "GuideEllipseHow1"
								|| toolBase.Key == "GuideEllipseHow2"
								|| toolBase.Key == "GuideEllipseHow3") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked creation mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "GuideEllipseHow1") {
								goto case "GuideEllipseHow1";
							}
							if (buttonTool.Key == "GuideEllipseHow2") {
								goto case "GuideEllipseHow2";
							}
							if (buttonTool.Key == "GuideEllipseHow3") {
								goto case "GuideEllipseHow3";
							}
						}
					}
				}
				break;
			// GuideEllipseHow1
			case "GuideEllipseHow1":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideEllipseHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideEllipseHow1", m_lastSubGuidesTool);
				}
				break;
			// GuideEllipseHow2
			case "GuideEllipseHow2":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideEllipseHow2Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideEllipseHow2", m_lastSubGuidesTool);
				}
				break;
			// GuideEllipseHow3
			case "GuideEllipseHow3":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideEllipseHow3Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "GuideEllipseHow3", m_lastSubGuidesTool);
				}
				break;
			// GuideLine3DTool
			case "GuideLine3D":
				// 3D guide lines reveal twelve modes keyed Guide3DHow1 to Guide3DHow12.
				m_lastSubGuidesTool = guideTool.Key;
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "Guide3DHow1"
								|| toolBase.Key == "Guide3DHow2"
								|| toolBase.Key == "Guide3DHow3"
								|| toolBase.Key == "Guide3DHow4"
								|| toolBase.Key == "Guide3DHow5"
								|| toolBase.Key == "Guide3DHow6"
								|| toolBase.Key == "Guide3DHow7"
								|| toolBase.Key == "Guide3DHow8"
								|| toolBase.Key == "Guide3DHow9"
								|| toolBase.Key == "Guide3DHow10"
								|| toolBase.Key == "Guide3DHow11"
								|| toolBase.Key == "Guide3DHow12") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked creation mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "Guide3DHow1") {
								goto case "Guide3DHow1";
							}
							if (buttonTool.Key == "Guide3DHow2") {
								goto case "Guide3DHow2";
							}
							if (buttonTool.Key == "Guide3DHow3") {
								goto case "Guide3DHow3";
							}
							if (buttonTool.Key == "Guide3DHow4") {
								goto case "Guide3DHow4";
							}
							if (buttonTool.Key == "Guide3DHow5") {
								goto case "Guide3DHow5";
							}
							if (buttonTool.Key == "Guide3DHow6") {
								goto case "Guide3DHow6";
							}
							if (buttonTool.Key == "Guide3DHow7") {
								goto case "Guide3DHow7";
							}
							if (buttonTool.Key == "Guide3DHow8") {
								goto case "Guide3DHow8";
							}
							if (buttonTool.Key == "Guide3DHow9") {
								goto case "Guide3DHow9";
							}
							if (buttonTool.Key == "Guide3DHow10") {
								goto case "Guide3DHow10";
							}
							if (buttonTool.Key == "Guide3DHow11") {
								goto case "Guide3DHow11";
							}
							if (buttonTool.Key == "Guide3DHow12") {
								goto case "Guide3DHow12";
							}
						}
					}
				}
				break;
			// Guide3DHow1
			case "Guide3DHow1":
				if (mouseButton == MouseButtons.Left) {
					// The 3D mode handlers follow the naming OnGuideGuide3DHowNClick, one per mode
					// number.
					Guides.OnGuideGuide3DHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow1", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow2
			case "Guide3DHow2":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow2Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow2", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow3
			case "Guide3DHow3":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow3Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow3", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow4
			case "Guide3DHow4":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow4Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow4", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow5
			case "Guide3DHow5":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow5Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow5", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow6
			case "Guide3DHow6":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow6Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow6", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow7
			case "Guide3DHow7":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow7Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow7", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow8
			case "Guide3DHow8":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow8Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow8", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow9
			case "Guide3DHow9":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow9Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow9", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow10
			case "Guide3DHow10":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow10Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow10", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow11
			case "Guide3DHow11":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow11Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow11", m_lastSubGuidesTool);
				}
				break;
			// Guide3DHow12
			case "Guide3DHow12":
				if (mouseButton == MouseButtons.Left) {
					Guides.OnGuideGuide3DHow12Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Guides.OnGuidesHowRightClick(view, "Guide3DHow12", m_lastSubGuidesTool);
				}
				break;


			//- Measure Toolbar (Normal) -----------------------------------
			// Measurement (Ribbon)
			case "RibbonMeasure":
				// A right click on the ribbon entry is forwarded to SingleMeasurement, whose
				// right-click branch opens the measure popup for "SingleMeasurement".
				if (mouseButton == MouseButtons.Right) {
					goto case "SingleMeasurement";
				}
				break;
			// Measurement
			case "Measurement": {
				// Jumps to the case of the first checked sub button among the six known keys.
				// Unlike Guides, the mouse button is not tested here, so a right click reaches the
				// target's right-click branch.
				PopupMenuTool popupTool = tool as PopupMenuTool;
				if (popupTool == null) {
					break;
				}

				foreach (ToolBase subTool in popupTool.Tools) {
					StateButtonTool subButton = subTool as StateButtonTool;
					if (subButton != null && subButton.Checked) {
						if (subTool.Key == "SingleMeasurement") {
							goto case "SingleMeasurement";
						}
						if (subTool.Key == "MultiMeasurement") {
							goto case "MultiMeasurement";
						}
						if (subTool.Key == "MeasurementHeight1") {
							goto case "MeasurementHeight1";
						}
						if (subTool.Key == "MeasurementHeight2") {
							goto case "MeasurementHeight2";
						}
						if (subTool.Key == "CumulativeMeasurement") {
							goto case "CumulativeMeasurement";
						}
						if (subTool.Key == "AngleMeasurement") {
							goto case "AngleMeasurement";
						}
					}
				}
				break;
			}
			// AngleMeasurement
			case "AngleMeasurement":
				// AngleMeasurement leaves m_lastSubGuidesTool alone; AngleMeasurementHow1, reached
				// through the jump, sets it to "AngleMeasurement".
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						ToolBase toolBase = toolbarsMan.Tools["AngleMeasurementHow1"];
						if (toolBase != null) {
							toolBase.InstanceProps.Visible = DefaultableBoolean.True;
							m_guiToolbars.Add(toolBase);
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
					goto case "AngleMeasurementHow1";
				}
				else if (mouseButton == MouseButtons.Right) {
					// show right click popup menu
					Measures.OnMeasureRightClick(view, "AngleMeasurement");
				}
				break;
			// SingleMeasurement
			case "SingleMeasurement":
				if (mouseButton == MouseButtons.Left) {
					// m_lastSubGuidesTool also carries the measurement kind, so it is set before
					// the How cases read it.
					m_lastSubGuidesTool = "SingleMeasurement";
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						// insert menu entries in dynamic ribbon
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "SingleMeasurementHow1"
								|| toolBase.Key == "SingleMeasurementHow2"
								|| toolBase.Key == "SingleMeasurementHow3"
								|| toolBase.Key == "SingleMeasurementHow4"
								|| toolBase.Key == "SingleMeasurementHow5") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked measurement mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "SingleMeasurementHow1") {
								goto case "SingleMeasurementHow1";
							}
							if (buttonTool.Key == "SingleMeasurementHow2") {
								goto case "SingleMeasurementHow2";
							}
							if (buttonTool.Key == "SingleMeasurementHow3") {
								goto case "SingleMeasurementHow3";
							}
							if (buttonTool.Key == "SingleMeasurementHow4") {
								goto case "SingleMeasurementHow4";
							}
							if (buttonTool.Key == "SingleMeasurementHow5") {
								goto case "SingleMeasurementHow5";
							}
						}
					}
				}
				else if (mouseButton == MouseButtons.Right) {
					// show right click popup menu
					Measures.OnMeasureRightClick(view, "SingleMeasurement");
				}
				break;
			// MultiMeasurement
			case "MultiMeasurement":
				if (mouseButton == MouseButtons.Left) {
					// Multi measurement reveals three modes and records its kind in the same
					// shared field.
					m_lastSubGuidesTool = "MultiMeasurement";
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "MultiMeasurementHow1"
								|| toolBase.Key == "MultiMeasurementHow2"
								|| toolBase.Key == "MultiMeasurementHow3") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked measurement mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "MultiMeasurementHow1") {
								goto case "MultiMeasurementHow1";
							}
							if (buttonTool.Key == "MultiMeasurementHow2") {
								goto case "MultiMeasurementHow2";
							}
							if (buttonTool.Key == "MultiMeasurementHow3") {
								goto case "MultiMeasurementHow3";
							}
						}
					}
				}
				else if (mouseButton == MouseButtons.Right) {
					// show right click popup menu
					Measures.OnMeasureRightClick(view, "MultiMeasurement");
				}
				break;
			// MeasurementHeight1
			case "MeasurementHeight1":
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						// Height measurement has a single mode, so the left click always jumps to
						// MeasurementHeight1How1 after the reveal.
						ToolBase toolBase = toolbarsMan.Tools["MeasurementHeight1How1"]; // only line creation is possible
						if (toolBase != null) {
							toolBase.InstanceProps.Visible = DefaultableBoolean.True;
							m_guiToolbars.Add(toolBase);
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
					goto case "MeasurementHeight1How1";
				}
				else if (mouseButton == MouseButtons.Right) {
					// show right click popup menu
					Measures.OnMeasureRightClick(view, "MeasurementHeight1");
				}
				break;
			// MeasurementHeight2
			case "MeasurementHeight2":
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						// The second height measurement likewise offers one mode and jumps to
						// MeasurementHeight2How1.
						ToolBase toolBase = toolbarsMan.Tools["MeasurementHeight2How1"]; // only line creation is possible
						if (toolBase != null) {
							toolBase.InstanceProps.Visible = DefaultableBoolean.True;
							m_guiToolbars.Add(toolBase);
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
					goto case "MeasurementHeight2How1";
				}
				else if (mouseButton == MouseButtons.Right) {
					// show right click popup menu
					Measures.OnMeasureRightClick(view, "MeasurementHeight2");
				}
				break;
			// CumulativeMeasurement
			case "CumulativeMeasurement":
				if (mouseButton == MouseButtons.Left) {
					// Cumulative measurement reveals two modes and then continues with the checked
					// one.
					m_lastSubGuidesTool = "CumulativeMeasurement";
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						foreach (ToolBase toolBase in toolbarsMan.Tools) {
							if (toolBase.Key == "CumulativeMeasurementHow1"
								|| toolBase.Key == "CumulativeMeasurementHow2") {
								toolBase.InstanceProps.Visible = DefaultableBoolean.True;
								m_guiToolbars.Add(toolBase);
							}
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}

					// continue with the checked measurement mode
					foreach (object item in m_guiToolbars) {
						StateButtonTool buttonTool = item as StateButtonTool;
						if (buttonTool != null && buttonTool.Checked) {
							if (buttonTool.Key == "CumulativeMeasurementHow1") {
								goto case "CumulativeMeasurementHow1";
							}
							if (buttonTool.Key == "CumulativeMeasurementHow2") {
								goto case "CumulativeMeasurementHow2";
							}
						}
					}
				}
				else if (mouseButton == MouseButtons.Right) {
					// show right click popup menu
					Measures.OnMeasureRightClick(view, "CumulativeMeasurement");
				}
				break;
			// SingleMeasurementHows
			case "SingleMeasurementHow1":
				// Each How case sets the kind again, so a direct click on a sub-tool works even
				// when its parent was never clicked.
				m_lastSubGuidesTool = "SingleMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow1RightClick(view, m_lastSubGuidesTool);
				}
				break;
			// Single How2 and How3 follow How1, with their own left and right handlers.
			case "SingleMeasurementHow2":
				m_lastSubGuidesTool = "SingleMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow2Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow2RightClick(view, m_lastSubGuidesTool);
				}
				break;
			case "SingleMeasurementHow3":
				m_lastSubGuidesTool = "SingleMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow3Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow3RightClick(view, m_lastSubGuidesTool);
				}
				break;
			// How4 and How5 have a left-click action only; a right click on them does nothing.
			case "SingleMeasurementHow4":
				m_lastSubGuidesTool = "SingleMeasurement";
                if (mouseButton == MouseButtons.Left) {
                    Measures.OnMeasureHow4Click(view, m_lastSubGuidesTool);
                }
                break;
			case "SingleMeasurementHow5":
				m_lastSubGuidesTool = "SingleMeasurement";
                if (mouseButton == MouseButtons.Left) {
                    Measures.OnMeasureHow5Click(view, m_lastSubGuidesTool);
                }
                break;
            // MultiMeasurementHows
            case "MultiMeasurementHow1":
				// Multi measurement reuses the How1 to How3 handlers of single measurement. The
				// kind string passed in tells them which measurement type is meant.
				m_lastSubGuidesTool = "MultiMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow1RightClick(view, m_lastSubGuidesTool);
				}
				break;
			case "MultiMeasurementHow2":
				m_lastSubGuidesTool = "MultiMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow2Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow2RightClick(view, m_lastSubGuidesTool);
				}
				break;
			case "MultiMeasurementHow3":
				m_lastSubGuidesTool = "MultiMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow3Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow3RightClick(view, m_lastSubGuidesTool);
				}
				break;
			// AngleMeasurementHow1
			case "AngleMeasurementHow1":
				// The angle mode passes "AngleMeasurement" as the kind to the How1 handlers.
				m_lastSubGuidesTool = "AngleMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow1RightClick(view, m_lastSubGuidesTool);
				}
				break;
			// HeightMeasurement2
			case "MeasurementHeight2How1":
				// The kind passed is "HeightMeasurement2", with the words in the reverse order of
				// the case key. The Measures handlers receive that exact string.
				m_lastSubGuidesTool = "HeightMeasurement2";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow1RightClick(view, m_lastSubGuidesTool);
				}
				break;
			// CumulativeMeasurementHow
			case "CumulativeMeasurementHow1":
				// The two cumulative modes pass "CumulativeMeasurement" to the How1 and How2
				// handlers.
				m_lastSubGuidesTool = "CumulativeMeasurement";
				if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow1RightClick(view, m_lastSubGuidesTool);
				}
				break;
			case "CumulativeMeasurementHow2":
				m_lastSubGuidesTool = "CumulativeMeasurement";
                if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow2Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow2RightClick(view, m_lastSubGuidesTool);
				}
				break;
			// HeightMeasurement1
			case "MeasurementHeight1How1":
				// The first height mode passes "HeightMeasurement1" in the same way.
				m_lastSubGuidesTool = "HeightMeasurement1";
                if (mouseButton == MouseButtons.Left) {
					Measures.OnMeasureHow1Click(view, m_lastSubGuidesTool);
				}
				else if (mouseButton == MouseButtons.Right) {
					Measures.OnMeasureHow1RightClick(view, m_lastSubGuidesTool);
				}
				break;


			//- Text Toolbar -----------------------------------------------
			// Text
			case "Text": {
				// Jumps to TextTool or TextLabelTool, whichever is checked first in the popup,
				// keeping the original mouse button.
				PopupMenuTool popupTool = tool as PopupMenuTool;
				if (popupTool == null) {
					break;
				}

				foreach (ToolBase subTool in popupTool.Tools) {
					StateButtonTool subButton = subTool as StateButtonTool;
					if (subButton != null && subButton.Checked) {
						if (subTool.Key == "TextTool") {
							goto case "TextTool";
						}
						if (subTool.Key == "TextLabelTool") {
							goto case "TextLabelTool";
						}
					}
				}
				break;
			}
			// TextTool
			case "TextTool":
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						// Text offers one creation mode, so after revealing TextHow1 the left
						// click always continues there.
						ToolBase toolBase = toolbarsMan.Tools["TextHow1"];    // only one object creation is possible
						if (toolBase != null) {
							toolBase.InstanceProps.Visible = DefaultableBoolean.True;
							m_guiToolbars.Add(toolBase);
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
					goto case "TextHow1";
				}
				else if (mouseButton == MouseButtons.Right) {
					// TextTool here is also the name of the class whose static methods handle the
					// text clicks, besides being a case key.
					TextTool.OnTextRightClick(view);
				}
				break;
			// TextHow1
			case "TextHow1":
				if (mouseButton == MouseButtons.Left) {
					TextTool.OnTextHow1Click(view);
				}
				else if (mouseButton == MouseButtons.Right) {
					TextTool.OnTextRightClick(view);
				}
				break;
			// TextLabelTool
			case "TextLabelTool":
				if (mouseButton == MouseButtons.Left) {
					bool redraw = true;
					try {
						redraw = LockMainWindowDrawing();
						LockGuiToolbars();
						// insert menu entries in dynamic ribbon
						UltraToolbarBase toolbarsMan = m_dropdownToolbarsManager;
						// Labels offer one creation mode, so the case reveals TextLabelHowLine and
						// continues there.
						ToolBase toolBase = toolbarsMan.Tools["TextLabelHowLine"];    // only one kind of label object creation possible
						if (toolBase != null) {
							toolBase.InstanceProps.Visible = DefaultableBoolean.True;
							m_guiToolbars.Add(toolBase);
						}
					} catch (Exception ex) {
						Logging.Log(this, ex);
					} finally {
						UnlockMainWindowDrawing(redraw);
					}
					goto case "TextLabelHowLine";
				}
				else if (mouseButton == MouseButtons.Right) {
					TextLabelTool.OnTextLabelRightClick(view);
				}
				break;
			// TextLabelHowLine
			case "TextLabelHowLine":
				if (mouseButton == MouseButtons.Left) {
					// The line label handler receives only the view; no kind string is passed.
					TextLabelTool.OnTextLabelHowLineClick(view);
				}
				else if (mouseButton == MouseButtons.Right) {
					TextLabelTool.OnTextLabelRightClick(view);
				}
				break;


			//- Edit Properties Toolbar ------------------------------------
			// Move Selection
			case "MoveSelection":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						// The move and rotate commands come in pairs: false for the plain command
						// and true for its "Point" variant.
						doc.MoveSelection(view, false);
					}
				}
				break;
			// Move Selection Point
			case "MoveSelectionPoint":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.MoveSelection(view, true);
					}
				}
				break;
			// Rotate Selection View Plane
			case "RotateSelectionViewPlane":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						// Rotation in the view plane uses its own document method; the axis
						// rotations below pass AxisType X, Y or Z.
						doc.RotateSelectionInViewPlane(view, false);
					}
				}
				break;
			// Rotate Selection Point View Plane
			case "RotateSelectionPointViewPlane":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.RotateSelectionInViewPlane(view, true);
					}
				}
				break;
			// Rotate Selection X-Axis
			case "RotateSelectionXAxis":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.RotateSelection(view, AxisType.X, false);
					}
				}
				break;
			// Rotate Selection X-Point Axis
			case "RotateSelectionXPointAxis":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.RotateSelection(view, AxisType.X, true);
					}
				}
				break;
			// Rotate Selection Y-Axis
			case "RotateSelectionYAxis":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.RotateSelection(view, AxisType.Y, false);
					}
				}
				break;
			// Rotate Selection Y-Point Axis
			case "RotateSelectionYPointAxis":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.RotateSelection(view, AxisType.Y, true);
					}
				}
				break;
			// Rotate Selection Z-Axis
			case "RotateSelectionZAxis":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.RotateSelection(view, AxisType.Z, false);
					}
				}
				break;
			// Rotate Selection Z-Point Axis
			case "RotateSelectionZPointAxis":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.RotateSelection(view, AxisType.Z, true);
					}
				}
				break;
			// Drawing Priority to max
			case "DrawingPriorityMax":
				if (mouseButton == MouseButtons.Left) {
					if (doc == null) {
						break;
					}

					// Priority commands act only when a document exists and something is selected;
					// an empty or null selection ends the case.
					BaseObjectCollList objects = doc.SelectedObjects;
					if (objects == null || objects.Count <= 0) {
						break;
					}

					foreach (IBaseObject obj in objects) {
						// Each object is taken out of the view manager before its priority changes
						// and put back afterwards, so the change always happens while the object
						// is out of it. The cast yields null for objects that are not BaseObject.
						doc.ViewManRemove(obj as BaseObject, true);
						// Max sets the priority to 20 and Min sets it to 0. Up and Down step by
						// one with no bound applied here; for example, 20 becomes 21 after Up.
						obj.DrawingPriority = 20;
						doc.ViewManInsert(obj as BaseObject, true);
					}
				}
				break;
			// Drawing Priority to min
			case "DrawingPriorityMin":
				if (mouseButton == MouseButtons.Left) {
					if (doc == null) {
						break;
					}

					BaseObjectCollList objects = doc.SelectedObjects;
					if (objects == null || objects.Count <= 0) {
						break;
					}

					foreach (IBaseObject obj in objects) {
						doc.ViewManRemove(obj as BaseObject, true);
						obj.DrawingPriority = 0;
						doc.ViewManInsert(obj as BaseObject, true);
					}
				}
				break;
			// Drawing Priority up
			case "DrawingPriorityUp":
				if (mouseButton == MouseButtons.Left) {
					if (doc == null) {
						break;
					}

					BaseObjectCollList objects = doc.SelectedObjects;
					if (objects == null || objects.Count <= 0) {
						break;
					}

					foreach (IBaseObject obj in objects) {
						doc.ViewManRemove(obj as BaseObject, true);
						obj.DrawingPriority += 1;
						doc.ViewManInsert(obj as BaseObject, true);
					}
				}
				break;
			// Drawing Priority down
			case "DrawingPriorityDown":
				if (mouseButton == MouseButtons.Left) {
					if (doc == null) {
						break;
					}

					BaseObjectCollList objects = doc.SelectedObjects;
					if (objects == null || objects.Count <= 0) {
						break;
					}

					foreach (IBaseObject obj in objects) {
						doc.ViewManRemove(obj as BaseObject, true);
						obj.DrawingPriority -= 1;
						doc.ViewManInsert(obj as BaseObject, true);
					}
				}
				break;
			// Group Objects
			case "GroupObjects":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						// Grouping and ungrouping act on the current selection and receive the
						// view.
						doc.GroupSelectedObjects(view);
					}
				}
				break;
			// Ungroup Objects
			case "UngroupObjects":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.UngroupSelectedObjects(view);
					}
				}
				break;
			// Multi Copy Selection
			case "MultiCopySelection":
				if (mouseButton == MouseButtons.Left) {
					if (doc == null) {
						break;
					}

					// Multi copy reads the first selected object. A null entry leaves through
					// return, which also skips the tool state update at the end.
					IBaseObject obj = doc.SelectedObjects[0];
					if (obj == null) {
						return;
					}

                    // The ToolMultiCopy is pushed with false, where the other tools in this
                    // handler pass true.
                    doc.ToolStack.Push(new ToolMultiCopy(doc, view.ActiveFoil), false);
				}
				break;
			// Copy Selection Point
			case "CopySelectionPoint":
				if (mouseButton == MouseButtons.Left) {
					if (doc != null) {
						doc.CopySelection();
						// Copying to a point copies the selection, then pastes it with true, where
						// the plain Paste passes false.
						doc.Paste(view, true);
					}
				}
				break;
			// Assign Properties
			case "AssignProperties":
				if (mouseButton == MouseButtons.Left) {
                    if (doc == null) {
                        break;
                    }

					// Property assignment takes the first selected object as its source.
					AssignProperties.AssignObjectProperties(doc.SelectedObjects[0]);
				}
				break;


			//- 3D View Toolbar --------------------------------------------
			// DispWire
			case "DispWire": {
				// Each 3D display case needs the active child to be a View3D whose map is a
				// ViewMap3D. Otherwise it does nothing.
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// After the mode is set, a tool inside a menu copies its small image onto the
					// owning menu, so the dropdown shows the current mode.
					viewMap3D.DisplayMode = DisplayMode.Wireframe;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// DispInklined
			case "DispInklined": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.DisplayMode = DisplayMode.Inklined;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// DispFullFeatured
			case "DispFullFeatured": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.DisplayMode = DisplayMode.FullFeatured;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// DispGTex
			case "DispGTex": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.DisplayMode = DisplayMode.Texture;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// DispHiddenLine
			case "DispHiddenLine": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.DisplayMode = DisplayMode.HiddenLine;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// ViewOrtho
			case "ViewOrtho": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					StateButtonTool button = tool as StateButtonTool;
					if (button == null) {
						break;
					}
					// Orthographic projection follows the Checked state of the clicked state
					// button.
					viewMap3D.IsOrtho = button.Checked;
				}
				break;
			}
			// InternalLight
			case "InternalLights": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					StateButtonTool button = tool as StateButtonTool;
					if (button == null) {
						break;
					}
					// A left click turns the internal lights on or off to match the button. A
					// right click opens the sun-and-moon settings of the view foil and applies
					// them to the map only when the dialog returns OK.
					viewMap3D.InternalLightsOn = button.Checked;
				}
				// show preferences
				else if (mouseButton == MouseButtons.Right) {
					BView3D bView = viewMap3D.ViewFoil as BView3D;
					if (bView == null) {
						break;
					}
					SunAndMoonData lightPrefs = bView.SunAndMoonProps;
					if (lightPrefs == null || lightPrefs.ShowDialog() != DialogResult.OK) {
						break;
					}
					lightPrefs.ApplyToViewMap(viewMap3D);
				}
				break;
			}
			// BackPic
			case "BackPic": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// The background modes mirror the display modes: set the mode on the map, then
					// copy the tool image onto the owning menu.
					viewMap3D.BackgroundMode = BackgroundMode.Picture;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// BackPicTile
			case "BackPicTile": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.BackgroundMode = BackgroundMode.PictureTile;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// BackPicCenter
			case "BackPicCenter": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.BackgroundMode = BackgroundMode.PictureCenter;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// BackPicEnvironment
			case "BackPicEnvironment": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.BackgroundMode = BackgroundMode.PictureEnvironment;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// BackColor
			case "BackColor": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.BackgroundMode = BackgroundMode.Color;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
			// BackGradient
			case "BackGradient": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					viewMap3D.BackgroundMode = BackgroundMode.Gradient;
					if (tool.OwnerIsMenu && tool.OwningMenu != null) {
						tool.OwningMenu.SharedProps.AppearancesSmall.Appearance.Image = tool.SharedProps.AppearancesSmall.Appearance.Image;
					}
				}
				break;
			}
            // DisplayMode
			case "DisplayMode":
				if (mouseButton == MouseButtons.Left) {
					PopupMenuTool popup = tool as PopupMenuTool;
					if (popup == null) {
						break;
					}
					// A left click opens the popup in code. A right click edits the foil's
					// visualisation settings and applies them on OK.
					popup.ShowPopup();
				}
				// show visualisation preferences
				else if (mouseButton == MouseButtons.Right) {
					View3D view3D = ActiveMdiChild as View3D;
					if (view3D == null) {
						break;
					}
					// ViewMap is used here without a null check, unlike the tool cases above that
					// test the map first.
					BView3D bView = view3D.ViewMap.ViewFoil as BView3D;
					if (bView == null) {
						break;
					}
					ViewSettings visuProps = bView.VisuProps;
					if (visuProps == null || visuProps.ShowDialog() != DialogResult.OK) {
						break;
					}
					visuProps.ApplyToViewMap(view3D.ViewMap as ViewMap3D);
				}
				break;
			// BackgroundMode 
			case "BackgroundMode":
				if (mouseButton == MouseButtons.Left) {
					PopupMenuTool popup = tool as PopupMenuTool;
					if (popup == null) {
						break;
					}
					popup.ShowPopup();
				}
				// show visualisation preferences
				else if (mouseButton == MouseButtons.Right) {
					View3D view3D = ActiveMdiChild as View3D;
					if (view3D == null) {
						break;
					}
					BView3D bView = view3D.ViewMap.ViewFoil as BView3D;
					if (bView == null) {
						break;
					}
					ViewSettings visuProps = bView.VisuProps;
					if (visuProps == null || visuProps.ShowDialog() != DialogResult.OK) {
						break;
					}
					visuProps.ApplyToViewMap(view3D.ViewMap as ViewMap3D);
				}
				break;
			// ViewPointCombo
			case "ViewPointCombo":
				// A right click on the viewpoint combo is forwarded to AddViewpointButton with the
				// right mouse button, which opens the viewpoint manager.
				if (mouseButton == MouseButtons.Right) {
					// continue with AddViewpointButton
					goto case "AddViewpointButton";
				}
				break;
			// AddViewpointButton
			case "AddViewpointButton": {
				// show menu
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// A left click captures a viewpoint from the current map and shows its dialog.
					// UpdateDocumentUI runs only when that dialog returns OK.
					BViewPoint viewPoint = viewMap3D.ExtractViewPoint();
					if (viewPoint == null || viewPoint.ShowDialog(this) != DialogResult.OK) {
						break;
					}
					UpdateDocumentUI();
				}
				else if (mouseButton == MouseButtons.Right) {
					// The viewpoint manager works on the 3D view's document, and the UI is updated
					// only on OK.
					ViewPointsHandler dlg = new ViewPointsHandler(view3D.Document);
					if (dlg.ShowDialog() != DialogResult.OK) {
						break;
					}
					UpdateDocumentUI();
				}
				break;
			}
			// SetPointOfView
			case "SetPointOfView":
				// activate Tool (if "active" option is set)
				if (mouseButton == MouseButtons.Left) {
					// The point-of-view tool needs a graphic view and a document. It is pushed as
					// an exclusive tool with a resource title.
					if (view == null || !view.IsGraphicView) {
						break;
					}
					if (doc == null) {
						break;
					}

					ToolPOV toolPov = new ToolPOV(doc, view.ActiveFoil, ResourceHelper.GetString("strPlacingPOV"), null, Tool.ExclusiveMode.Exclusive);
					view.Document.ToolStack.Push(toolPov, true);
				}
				break;
			// RaytraceSection
			case "RaytraceSection":
				if (mouseButton == MouseButtons.Left) {
					// Section raytracing runs only in a View3D. A right click is forwarded to
					// Raytrace, which opens the raytrace settings.
					if (view == null || doc == null || !(view is View3D)) {
						break;
					}

					// start raytrace section calculation
					ToolRectRender toolEntity = new ToolRectRender(doc, view.ActiveFoil);
					doc.ToolStack.Push(toolEntity, true);
				}
				// show calculation preferences
				else if (mouseButton == MouseButtons.Right) {
					goto case "Raytrace";
				}
				break;
			// Raytrace
			case "Raytrace": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// A left click raytraces the whole map. A right click opens the foil's
					// raytrace settings without applying any result here.
					viewMap3D.Raytrace();
				}
				// show calculation preferences
				else if (mouseButton == MouseButtons.Right) {
					BView3D bView = viewMap3D.ViewFoil as BView3D;
					if (bView == null) {
						break;
					}
					RaytraceSettings raytraceProps = bView.RaytraceProps;
					if (raytraceProps == null) {
						break;
					}
					raytraceProps.ShowDialog();
				}
				break;
			}
			// Walkthrough
			case "WalkthroughMode": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// A left click starts walkthrough on the map, and a right click opens the
					// foil's walkthrough settings.
					viewMap3D.Walkthrough();
				}
				// activate walkthrough properties
				else if (mouseButton == MouseButtons.Right) {
					BView3D bView = viewMap3D.ViewFoil as BView3D;
					if (bView == null) {
						break;
					}
					WalkthroughSettings walkthroughProps = bView.WalkthroughProps;
					if (walkthroughProps == null) {
						break;
					}
					walkthroughProps.ShowDialog();
				}
				break;
			}
			// SavePicture
			case "SavePicture": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					// With no 3D view, a 2D view gets the bitmap save dialog; with neither, the
					// case ends. Both branches use the same dialog flags.
					View2D view2D = ActiveMdiChild as View2D;
					if (view2D == null) {
						break;
					}

					if (mouseButton == MouseButtons.Left) {
						SaveBitmapHandler dlg = new SaveBitmapHandler(view2D);
						dlg.ShowDialog(this, DialogCreateFlags.DontCancelChanges | DialogCreateFlags.RestrictToProject | DialogCreateFlags.ShowFileDialog);
					}
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// A 3D view saves through a RenderHandler built on the document of the map's
					// view.
					RenderHandler renderer = new RenderHandler(viewMap3D.View.Document);
					renderer.ShowDialog(this, DialogCreateFlags.DontCancelChanges | DialogCreateFlags.RestrictToProject | DialogCreateFlags.ShowFileDialog);
				}
				break;
			}
			// ShadowSim
			case "ShadowSim":
				if (mouseButton == MouseButtons.Left) {
					if (view == null || doc == null || !(view is View3D)) {
						break;
					}

					// start shadow simulation
					ShadowSimTool toolEntity = new ShadowSimTool(doc, view, view.ActiveFoil);
					// The shadow simulation tool is created first and pushed only when it reports
					// valid data. A right click is forwarded to the light settings of
					// InternalLights.
					if (!toolEntity.HasValidData) {
						break;
					}
					doc.ToolStack.Push(toolEntity, true);
				}
				// show light preferences
				else if (mouseButton == MouseButtons.Right) {
					goto case "InternalLights";
				}
				break;
			// ReplaceMaterial
			case "ReplaceMaterial": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
					// Material and texture replacement share ToolReplaceMaterial and differ only
					// in the title string and the final flag: false here, true for ReplaceTexture.
					ToolReplaceMaterial toolEntity = new ToolReplaceMaterial(view3D.Document, view3D.ActiveFoil,
                        Brivelin.CyCore.ResourceHelper.GetString("strReplaceMaterial"), null, Tool.ExclusiveMode.Exclusive, false);
					view3D.Document.ToolStack.Push(toolEntity, true);
				}
				break;
			}
			// ReplaceTexture
			case "ReplaceTexture": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
                    ToolReplaceMaterial toolEntity = new ToolReplaceMaterial(view3D.Document, view3D.ActiveFoil,
                        ResourceHelper.GetString("strReplaceTexture"), null, Tool.ExclusiveMode.Exclusive, true);
					view3D.Document.ToolStack.Push(toolEntity, true);
				}
				break;
			}
			// EditMaterial
			case "EditMaterial": {
				View3D view3D = ActiveMdiChild as View3D;
				if (view3D == null) {
					break;
				}
				ViewMap3D viewMap3D = view3D.ViewMap as ViewMap3D;
				if (viewMap3D == null) {
					break;
				}
				if (mouseButton == MouseButtons.Left) {
                    // Material editing pushes an exclusive ToolEditMaterial with a resource title
                    // onto the 3D document's tool stack.
                    ToolEditMaterial toolEntity = new ToolEditMaterial(view3D.Document, view3D.ActiveFoil,
                        ResourceHelper.GetString("strEditMaterial"), null, Tool.ExclusiveMode.Exclusive);
					view3D.Document.ToolStack.Push(toolEntity, true);
				}
				break;
			}

			// all other tools
			default:
				// Unmatched keys are offered to each handler in turn; the first that reports true
				// ends the method through return, which skips the tool state update. The order
				// decides which handler wins a key that several could accept.
				if (HandlePlugInToolClick(tool, mouseButton)) {
					return;
				}
				if (HandleStateButtonClick(tool as StateButtonTool)) {
					return;
				}
				if (HandleCatalogToolClick(tool)) {
					return;
				}
				if (HandleAecToolClick(tool, mouseButton)) {
					return;
				}
				if (HandleLibraryToolClick(tool)) {
					return;
				}
				if (HandleToolStackClick(tool)) {
					return;
				}
				// The tool stack menu itself has no action and leaves without starting a creation
				// tool.
				if (tool.Key == "ToolStackMenu") {
					return;
				}
				if (tool.OwnerIsMenu) {
					// When the tool sits in a menu, its owner is cast to PopupMenuTool. Right
					// clicks on entries of the ToolStackMenu or GuideLine2D menus are ignored.
					string ownerKey = ((PopupMenuTool)tool.Owner).Key;
					if (ownerKey == "ToolStackMenu" || ownerKey == "GuideLine2D") {
						if (mouseButton == MouseButtons.Right) {
							return;
						}
					}
				}
				// m_lastToolKey is cleared before every creation tool starts from this path.
				m_lastToolKey = string.Empty;
				StartCreationTool(tool, mouseButton);
				break;
			}

			// Every tool that leaves the switch through break, except popup menus, gets its state
			// updated. Paths that return never reach this call.
			if (!(tool is PopupMenuTool)) {
				UpdateToolState(tool);
			}
		}
		#endregion
	}
}
