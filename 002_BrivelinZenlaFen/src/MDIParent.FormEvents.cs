/*
 * Handles the main frame window's events: startup loading, switching between child views,
 * post-startup work, closing, drag-and-drop opening, the undo/redo popup lists, the recent-files
 * list and forced memory cleanup. MDIParentLoad sets isInitializing for its whole run, so
 * MDIParentLayout ignores layout events until loading ends. The first later layout caused by a
 * Visible change then does the one-time startup work, guarded by isStarted. MDIParentDragEnter
 * stores dragDropFileName, which MDIParentDragDrop uses and then clears. Document open and
 * activate notifications move the file to the top of the recent-files list.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Timers;

using Infragistics.Win.UltraWinToolbars;

using Brivelin.CyCore;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.Update;
using Brivelin.DalbeNia;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Update;
using Brivelin.PrilaZo.Windows.Forms;
using Brivelin.CyVisu;

namespace Brivelin.ZenlaFen {
    /// <summary>
    /// Main window (frame) for the application.
    /// </summary>
    public partial class MDIParent : Form, IMDIParent {
        /// <summary>
        /// Loading runs in a fixed order: system config, core tools and plug-ins first, then
        /// toolbars, then global defaults and supported file types, which must be current before
        /// command-line files are checked. isInitializing is reset in the finally block even when a
        /// step throws, so later layout events are not blocked forever.
        /// </summary>
        void MDIParentLoad(object sender, EventArgs e) {
            isInitializing = true;
            SystemConfig.Initialize(this);
            CyCore.Application.InitializeCoreTools();
            CyCore.Application.InitializePlugIns();
            
            LoadToolbars();
            LoadCategoryToolbars();
            CyCore.Application.ReadGlobalDefaults();
            IOManager.UpdateSupportedFileTypes();
            SetupToolbarPanels();

            // When the first entry of the My Tools or View Tools menu is a state button, it is
            // checked so one item starts selected; the same variable is reused for both menus.
            StateButtonTool stateButtonTool = null;
            if (this.myToolsMenu != null &&
                this.myToolsMenu.Tools != null &&
                this.myToolsMenu.Tools.Count > 0) {
              stateButtonTool = this.myToolsMenu.Tools[0] as StateButtonTool;
              if (stateButtonTool != null) {
                stateButtonTool.Checked = true;
              }
            }
            if (this.viewToolsMenu != null &&
                this.viewToolsMenu.Tools != null &&
                this.viewToolsMenu.Tools.Count > 0) {
              stateButtonTool = this.viewToolsMenu.Tools[0] as StateButtonTool;
              if (stateButtonTool != null) {
                stateButtonTool.Checked = true;
              }
            }
            UpdateGroupSettings();
            // Toolbars left with no tools after group setup are hidden rather than shown empty.
            foreach (UltraToolbar toolbar in this.toolbarControl.Toolbars) {
                if (toolbar.Tools.Count == 0) {
                    toolbar.Visible = false;
                }
            }
            FinalizeRecentFiles();

            toolbarControl.Style = ToolbarStyle.Office2007;
            toolbarControl.ToolbarModified += new ToolbarModifiedEventHandler(ToolbarModified);

            // Failures in the command-line and ribbon steps are logged, not rethrown, so the
            // window still finishes loading.
            try {
                // Open any files specified on the command line.
                string[] args = Environment.GetCommandLineArgs();
                ArrayList filesToOpen = new ArrayList();
                // Keeps only arguments that are non-empty, do not start with '-' or '/', differ
                // from the executable path (case-insensitive) and name an existing file. With
                // arguments "app.exe -v file1", only file1 survives, and only if it exists.
                foreach (string arg in args) {
                    if ((arg.Length > 0) && (arg[0] != '-') && (arg[0] != '/') && // exclude empty arguments and switches
                        (string.Compare(arg, System.Windows.Forms.Application.ExecutablePath, true) != 0) && // exclude the executable
                        (File.Exists(arg))) {                              // include only existing files
                        filesToOpen.Add(arg);
                    }
                }

                string fileToOpen = null;

                // Only the first supported file is opened. If IOManager is not initialized the
                // search stops at once and fileToOpen stays null.
                foreach (object oFileToOpen in filesToOpen) {
                    if (!IOManager.IsInitialized) {
                        break;
                    }
                    if (IOManager.IORegistry[CyFileType.Any].IsSupportedFileType((string)oFileToOpen)) {
                        fileToOpen = (string)oFileToOpen;
                        break;
                    }
                }
                if (fileToOpen != null) {
                    // An open failure is logged here so that UpdateUI and the ribbon cleanup below
                    // still run.
                    try {
                        CyCore.Application.DocManager.OpenDocument(fileToOpen);
                    } catch (Exception ex) {
                        Logging.Log(this, ex);
                    }
                }
                UpdateUI();

                // Ribbon groups with no tools are hidden.
                foreach (RibbonTab ribbonTab in toolbarControl.Ribbon.Tabs) {
                    foreach (RibbonGroup ribbonGroup in ribbonTab.Groups) {
                        ribbonGroup.Visible = ribbonGroup.Tools.Count > 0;
                    }
                }
                CheckLaunchDashboardAvailability(false);
            } catch (Exception ex) {
                Logging.Log(this, ex);
            } finally {
                isInitializing = false;
            }
        }

        #region MDI Handling
        /// <summary>
        /// Sets tool states from the active child's type. A 3D view enables the turbulence parser
        /// tools with its map, disables NewSectionView and enables the 3D export submenu. A 2D view
        /// does the reverse. Any other child, or none, leaves these tools as they were, but the
        /// core is still told, possibly with a null view.
        /// </summary>
        void MDIParentMdiChildActivate(object sender, EventArgs e) {
            View3D view3D = this.ActiveMdiChild as View3D;
            ToolBase toolToDisable = SearchToolByKey(this.fileTasksToolbar.Tools, "NewSectionView");
            if (view3D != null) {
                // vm is null when the view's map is not a ViewMap3D.
                ViewMap3D vm = view3D.ViewMap as ViewMap3D;
                this.ActivateToolsTurbulenceParser(true, vm);
                if (toolToDisable != null) {
                    toolToDisable.SharedProps.Enabled = false;
                }
                PopupMenuTool exportMenu = this.mainMenuToolbar.Tools["OutputMenu"] as PopupMenuTool;
                if (exportMenu != null) {
                    PopupMenuTool export3DdataTool = exportMenu.Tools["3DOutput"] as PopupMenuTool;
                    if (export3DdataTool != null) {
                        export3DdataTool.SharedProps.Enabled = true;
                    }
                }
            } else if (this.ActiveMdiChild is View2D) {
                this.ActivateToolsTurbulenceParser(false, null);
                if (toolToDisable != null) {
                    toolToDisable.SharedProps.Enabled = true;
                }
                PopupMenuTool exportMenu = this.mainMenuToolbar.Tools["OutputMenu"] as PopupMenuTool;
                if (exportMenu != null) {
                    PopupMenuTool export3DdataTool = exportMenu.Tools["3DOutput"] as PopupMenuTool;
                    if (export3DdataTool != null) {
                        export3DdataTool.SharedProps.Enabled = false;
                    }
                }
            }
            CyCore.Application.OnMdiChildActivate(this.ActiveMdiChild as IView);
        }

        #endregion
        #region Form Handling
        /// <summary>
        /// Layout events fire often. The startup work runs only for the first Visible layout after
        /// loading. isStarted is set in finally, so it never repeats, even when a step throws.
        /// </summary>
        private void MDIParentLayout(object sender, System.Windows.Forms.LayoutEventArgs e) {
            if (isInitializing) {
                return;
            }
            if (!isStarted && e.AffectedProperty == "Visible") {
                try {
                    // The order matters: the splash is owned by and placed behind the activated
                    // frame, then closed. Plug-in load errors, expiry notices, news and startup
                    // plug-ins follow, so they appear once the splash is gone.
                    if (SplashScreen.SplashForm != null) {
                        SplashScreen.SplashForm.Owner = this;
                    }
                    this.Activate();
                    SplashScreen.CloseForm();
                    CyCore.Application.ReportPlugInsLoadErrors();
                    CyCore.Licensing.LicenseExpiredDialog.ReportPlugInsExpired();
                    // News is fetched only when some is available, and shown only if the options
                    // allow it after the check.
                    if (UpdateManager.NewsAvailable) {
                        UpdateManager.CheckForNews(/*startup*/ true);
                        if (UpdateManager.Options.ShouldShowNews) {
                            CyCore.Update.Updater.ShowNews(true);
                        }
                    }
                    CyCore.Application.ShowStartupPlugIns();
                } finally {
                    isStarted = true;
                }
            }
        }

        /// <summary>
        /// Plug-ins are asked first, with their own args. Any cancel is copied to e, and the core
        /// is then not consulted. Only when neither plug-ins nor core cancel does OnClosingParent
        /// run.
        /// </summary>
        void MDIParentClosing(object sender, CancelEventArgs e) {
            CancelEventArgs te = new CancelEventArgs(false);
            CyCore.Application.NotifyPlugInsApplicationClosing(te);
            if (te.Cancel) {
                e.Cancel = te.Cancel;
                return;
            }
            CyCore.Application.OnMdiParentClosing(e);
            if (e.Cancel) {
                return;
            }
            OnClosingParent();
        }

        void FileExitClick(object sender, EventArgs e) {
            System.Windows.Forms.Application.Exit();
        }
        #endregion
        #region Drag and Drop Handling
        /// <summary>
        /// The name is stored, and Copy allowed, only for a supported file type. If the support
        /// check throws, fileName is nulled and the finally block clears the stored name, so a
        /// later drop does nothing.
        /// </summary>
        private void MDIParentDragEnter(object sender, DragEventArgs e) {
            string fileName = Util.GetDragDropFileName(e.Data);
            try {
                if (IOManager.IORegistry[CyFileType.Any].IsSupportedFileType(fileName)) {
                    dragDropFileName = fileName;
                    e.Effect = DragDropEffects.Copy;
                } else {
                    e.Effect = DragDropEffects.None;
                }
            } catch {
                fileName = null;
            } finally {
                if (String.IsNullOrEmpty(fileName)) {
                    dragDropFileName = null;
                }
            }
        }

        /// <summary>
        /// The stored name is cleared in finally after the open attempt, so a stale name cannot be
        /// reopened by a later drop.
        /// </summary>
        private void MDIParentDragDrop(object sender, DragEventArgs e) {
            if (String.IsNullOrEmpty(dragDropFileName)) {
                return;
            }
            try {
                CyCore.Application.DocManager.OpenDocument(dragDropFileName);
            } catch (Exception ex) {
                Logging.Log(this, ex);
            } finally {
                dragDropFileName = null;
            }
        }
        #endregion
        #region Undo Redo
        /// <summary>
        /// When the popup opens, the top entry is preselected so the label reads as a single
        /// action. An empty list clears the label.
        /// </summary>
        private void undoScrollableControl1_PreviewControlVisibleChanged(object sender, EventArgs e) {
            this.undoListBox.ClearSelected();
            if (undoListBox.Items.Count > 0) {
                this.undoListBox.SetSelected(0, true);
                this.undoTextBox.Text = ResourceHelper.GetString("strUndoOneAction");
            } else {
                this.undoTextBox.Text = "";
            }
        }

        private void undoScrollableControl1_UnDockButtonPressed(object sender, EventArgs e) {
            this.undoListBox.ClearSelected();
        }

        /// <summary>
        /// Only the left button acts. Undo steps run on the active foil's document, then the popup
        /// is closed; the cast throws if the "undo" tool is not a PopupControlContainerTool.
        /// </summary>
        private void undoListBox_MouseDown(object sender, MouseEventArgs e) {
            if (e.Button != MouseButtons.Left) {
                return;
            }
            int co = undoListBox.SelectedIndices.Count + 1;
            for (int i = 0; i < co; i++) {
                CyCore.Application.ActiveFoil.Document.DocUndoManager.Undo();
            }
            ((PopupToolBase)(PopupControlContainerTool)this.toolbarControl.Tools["undo"]).ClosePopup();
        }

        /// <summary>
        /// Selects rows from the top down to the row under the cursor, so the selection is always a
        /// run starting at row 0. With the cursor on the third row, rows 0 to 2 are selected and
        /// the label reads "3 " plus the strUndoNActions text. Below the last row, all rows stay
        /// selected.
        /// </summary>
        private void undoListBox_MouseMove(object sender, MouseEventArgs e) {
            this.undoListBox.ClearSelected();
            for (int i = 0; i < this.undoListBox.Items.Count; i++) {
                this.undoListBox.SetSelected(i, true);
                if (this.undoListBox.GetItemRectangle(i).Contains(e.X, e.Y)) {
                    break;
                }
            }
            if (this.undoListBox.SelectedItems.Count == 1) {
                this.undoTextBox.Text = ResourceHelper.GetString("strUndoOneAction");
            } else {
                this.undoTextBox.Text = string.Format("{0} {1}",
                    this.undoListBox.SelectedItems.Count,
                    ResourceHelper.GetString("strUndoNActions"));
            }
        }

        /// <summary>
        /// Mirrors the undo popup: the top redo entry is preselected, and an empty list clears the
        /// label.
        /// </summary>
        private void redoScrollableControl1_PreviewControlVisibleChanged(object sender, EventArgs e) {
            this.redoListBox.ClearSelected();
            if (this.redoListBox.Items.Count > 0) {
                this.redoListBox.SetSelected(0, true);
                this.redoTextBox.Text = ResourceHelper.GetString("strRedoOneAction");
            } else {
                this.redoTextBox.Text = "";
            }
        }

        private void redoScrollableControl1_UnDockButtonPressed(object sender, EventArgs e) {
            this.redoListBox.ClearSelected();
        }

        /// <summary>
        /// The redo counterpart of undoListBox_MouseDown: redo steps on the active foil's document,
        /// then the "redo" popup closes.
        /// </summary>
        private void redoListBox_MouseDown(object sender, MouseEventArgs e) {
            if (e.Button != MouseButtons.Left) {
                return;
            }
            int co = this.redoListBox.SelectedIndices.Count + 1;
            for (int i = 0; i < co; i++) {
                CyCore.Application.ActiveFoil.Document.DocUndoManager.Redo();
            }
            ((PopupToolBase)(PopupControlContainerTool)this.toolbarControl.Tools["redo"]).ClosePopup();
        }

        /// <summary>
        /// Same top-down selection rule as the undo list, with the redo label strings.
        /// </summary>
        private void redoListBox_MouseMove(object sender, MouseEventArgs e) {
            this.redoListBox.ClearSelected();
            for (int i = 0; i < this.redoListBox.Items.Count; i++) {
                this.redoListBox.SetSelected(i, true);
                if (this.redoListBox.GetItemRectangle(i).Contains(e.X, e.Y)) {
                    break;
                }
            }
            if (this.redoListBox.SelectedItems.Count == 1) {
                this.redoTextBox.Text = ResourceHelper.GetString("strRedoOneAction");
            } else {
                this.redoTextBox.Text = string.Format("{0} {1}",
                    this.redoListBox.SelectedItems.Count,
                    ResourceHelper.GetString("strRedoNActions"));
            }
        }
        #endregion
        #region MRU Handling
        /// <summary>
        /// The full path is the item key and the bare file name is the display text. An existing
        /// entry is removed before inserting at index 0, so reopening moves a file to the top
        /// without a duplicate: [B, A] becomes [A, B] when A is opened. Null or unnamed documents,
        /// or a missing MRUFiles tool, leave the list unchanged.
        /// </summary>
        private void UpdateRecentFiles(Document doc) {
            if (doc == null || string.IsNullOrEmpty(doc.DocumentFileName)) {
                return;
            }
            ListTool TBListTool = this.toolbarControl.Tools["MRUFiles"] as ListTool;
            if (TBListTool == null || TBListTool.ListToolItems == null) {
                return;
            }
            try {
                string filepath = doc.DocumentFileName;
                string filename = Path.GetFileName(filepath);
                if (TBListTool.ListToolItems.Exists(filepath)) {
                    TBListTool.ListToolItems.Remove(TBListTool.ListToolItems[filepath]);
                }
                TBListTool.ListToolItems.Insert(0, filepath, filename);
            } catch (Exception ex) {
                Logging.Log(this, ex);
            }
        }
        #endregion
        #region IMDIParent Members

        /// <summary>
        /// After opening, the file goes to the top of the recent list, the side bar's toolbox item
        /// is activated and focus moves to the active child.
        /// </summary>
        void IMDIParent.OnAfterDocumentFileOpen(DocumentEventArgs te) {
            if (te == null) {
                return;
            }
            this.UpdateRecentFiles(te.Document);
            this.ActivateToolboxItem(this.infraSideBar);
            this.ActiveMdiChild.Focus();
        }

        /// <summary>
        /// Activating an already open document only refreshes its place in the recent list.
        /// </summary>
        void IMDIParent.OnAfterDocumentFileActivate(DocumentEventArgs te) {
            if (te == null) {
                return;
            }
            this.UpdateRecentFiles(te.Document);
        }

        #endregion
        #region Memory Cleanup
        /// <summary>
        /// Timer callback that forces a full garbage collection; any exception it raises is
        /// swallowed so the timer event never fails.
        /// </summary>
        private static void OnCleanupTimeoutExpired(object sender, ElapsedEventArgs e) {
            try {
                System.GC.Collect();
            } catch (System.Exception) {
            }
        }
        #endregion
    }
}
