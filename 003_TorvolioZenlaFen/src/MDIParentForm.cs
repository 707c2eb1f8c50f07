/*
 * Runs the main MDI window's startup and responds to its UI events. InitializeApplication sets up
 * core tools, plug-ins, defaults, settings and toolbars in a fixed order, then opens the first
 * command-line file the document handler accepts; while it runs, isInitializing makes
 * HandleLayoutVisible return early. That layout handler runs its startup block once, closing the
 * splash screen and reporting plug-in and news state, with recentMenuEnabled as a one-shot flag.
 * Child activation switches tools between 3D and 2D views, HandleDragOver caches the path that
 * HandleDragDrop opens, the undo and redo popups apply a highlighted range of steps, and document
 * events move files to the top of the recent-files list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Resources;
using System.Timers;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.Update;
using Torvolio.DalbeNia;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Update;
using Torvolio.PrilaZo.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
	{
        #region Constructors

        #endregion Constructors

        #region Public Methods

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Startup handler; each step reads or extends state set by the ones before it, so changing
        /// the order changes what later steps see.
        /// </summary>
        private void InitializeApplication(object sender, EventArgs e)
        {
            // Reset in the finally block at the end, so HandleLayoutVisible skips its startup
            // block only while this method is running, even if a step throws.
            isInitializing = true;

            SystemConfig.Initialize(this);

            Application.InitializeCoreTools();
            Application.InitializePlugIns();

            // The defaults are read in two passes with AddPluginSettings between them, and the
            // supported file types are refreshed after plug-ins and settings are in place.
            ConfigureTabbedMdi();
            Application.ReadGlobalDefaults_1();
            Application.AddPluginSettings();
            Application.ReadGlobalDefaults_2();
            IOManager.UpdateSupportedFileTypes();

            ApplyCatalogPaths();

            StateButtonTool unitSystemTool;

            // Checks the first entry of each menu as the default choice; both defaults are set
            // before LoadSettings runs, and an empty or missing menu is skipped.
            if (firstViewMenu != null && firstViewMenu.Tools != null && firstViewMenu.Tools.Count>0)
            {
                unitSystemTool = firstViewMenu.Tools[0] as StateButtonTool;
                if (unitSystemTool != null)
                    unitSystemTool.Checked = true;
            }

            StateButtonTool fieldUnitTool;

            if (categoryMenu != null && categoryMenu.Tools != null && categoryMenu.Tools.Count >0)
            {
                fieldUnitTool = categoryMenu.Tools[0] as StateButtonTool;
                if (fieldUnitTool != null)
                    fieldUnitTool.Checked = true;
            }

            LoadSettings();

            // Toolbars that ended up with no tools after settings are loaded are hidden rather
            // than shown empty.
            foreach (UltraToolbar toolbar in toolbarsManager.Toolbars)
            {
                if (toolbar.Tools.Count == 0)
                    toolbar.Visible = false;
            }

            PopulateViewToolbarsMenu();

            toolbarsManager.Style = ToolbarStyle.Office2007;
            toolbarsManager.ToolbarModified += OnToolbarModified;

            try
            {
                string[] args = Environment.GetCommandLineArgs();

                ArrayList cmdLineFileNames = new ArrayList();

                // Environment.GetCommandLineArgs includes the executable path, so that entry is
                // skipped by a case-insensitive comparison, along with empty arguments, switches
                // starting with '/' or '-', and names of files that do not exist.
                foreach (string s in args)
                {
                    if ((s.Length == 0) || (s[0] == '/') || (s[0] == '-'))
                        continue;

                    if (String.Compare(s, System.Windows.Forms.Application.ExecutablePath, true) == 0)
                        continue;

                    if (File.Exists(s))
                        cmdLineFileNames.Add(s);
                }

                string mainFileName = null;
                // Search for main (document file)
                foreach (string s in cmdLineFileNames)
                {
                    // If the IO manager has not been initialized, no command-line file is opened
                    // at all.
                    if (IOManager.IsInitialized ==false)
                        break;

                    // Only the first file accepted by the document handler is opened. Any other files
                    // are ignored.
                    if (IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.XFLR5].IsSupportedFileType(s))
                    {
                        mainFileName = s;
                        break;
                    }
                }

                // A failed open is only logged, so startup still goes on to UpdateUI and the
                // ribbon setup.
                if (mainFileName != null)
                {
                    try
                    {
                        Application.DocManager.OpenDocument(mainFileName);
                    }
                    catch (Exception ex)
                    {
                        Torvolio.PrilaZo.Logging.Log(this, ex);
                    }
                }

                UpdateUI();


                //Ribbon po inicijalizaciji
                foreach (RibbonTab ribbonTab in toolbarsManager.Ribbon.Tabs)
                {
                    foreach (RibbonGroup ribbonGroup in ribbonTab.Groups)
                    {
                        // A ribbon group is visible only when it holds at least one tool, so empty
                        // groups do not show as blank space.
                        ribbonGroup.Visible = ribbonGroup.Tools.Count > 0;
                    }
                }
                ApplyRibbonVisibility(false);
            }
            catch (Exception ex)
            {
                // Any exception from the command-line and ribbon steps is logged rather than
                // propagated, and the flag is still cleared in finally.
                Torvolio.PrilaZo.Logging.Log(this, ex);
            }
            finally
            {
                isInitializing = false;
            }
        }

		/// <summary>
		/// Switches view-dependent tools when the active MDI child changes. In a 3D view the
		/// section-view tool and print sequence are disabled and the 3D output menu is enabled; in
		/// a 2D view the first two are enabled and 3D output is disabled. If the child is neither,
		/// these tools keep their previous state.
		/// </summary>
		private void UpdateChildMenuState(object sender, EventArgs e)
		{
            View3D view = ActiveMdiChild as View3D;

            // The lookup can return null, so every use below is guarded.
            ToolBase wingToSectionViewTool = FindStateButtonTool(viewToolbar.Tools, "NewSectionView");
            ButtonTool printSequenceTool = null;

            PopupMenuTool fileMenu = mainToolbar.Tools["FileMenu"] as PopupMenuTool;

            if (fileMenu != null)
            {
                // IndexOf is checked first so the indexer is only used for a key that exists in
                // the file menu.
                printSequenceTool = (fileMenu.Tools.IndexOf("PrintSequence") > -1) 
                    ? fileMenu.Tools["PrintSequence"] as ButtonTool 
                    : null;
            }

            // The pattern test is false when there is no active child or it is not a 3D view.
            if (view is View3D)
            {
                var viewMap = view.ViewMap as ViewMap3D;

                UpdateViewToolState(true, viewMap);
                
                if (wingToSectionViewTool != null)
                {
                    wingToSectionViewTool.SharedProps.Enabled = false;
                }

                var printMenu = mainToolbar.Tools["OutputMenu"] as PopupMenuTool;
                if (printMenu != null)
                {
                    var print3DMenu = printMenu.Tools["3DOutput"] as PopupMenuTool;
                    if (print3DMenu != null)
                        print3DMenu.SharedProps.Enabled = true;
                }

                if (printSequenceTool?.SharedProps != null)
                    printSequenceTool.SharedProps.Enabled = false;
            }
            else
            {
                var view2D = ActiveMdiChild as View2D;
                if (view2D is View2D)
                {
                    UpdateViewToolState(false, null);

                    if (wingToSectionViewTool != null)
                    {
                        wingToSectionViewTool.SharedProps.Enabled = true;
                    }

                    var printMenu = mainToolbar.Tools["OutputMenu"] as PopupMenuTool;
                    if (printMenu != null)
                    {
                        var print3DMenu = printMenu.Tools["3DOutput"] as PopupMenuTool;
                        if (print3DMenu != null)
                            print3DMenu.SharedProps.Enabled = false;
                    }

                {
                    if (printSequenceTool?.SharedProps != null)
                    {
                        var viewMap2D = view2D.ViewMap as ViewMap2D;
                        // Print sequence is enabled only for a 2D view whose map has a top-view or
                        // plan manager; for example a 2D map with any other manager type, or no
                        // map, leaves it disabled.
                        printSequenceTool.SharedProps.Enabled = viewMap2D != null
                            && (viewMap2D.ViewMan2D is ViewManTopView ||
                                viewMap2D.ViewMan2D is ViewManPlan);
                    }
                }
            }

                
            }

            // Called for every activation change; when the active child is not an IView, null is
            // passed.
            Application.OnMdiChildActivate(ActiveMdiChild as IView);
        }


        /// <summary>
        /// Plug-ins are asked first on a fresh args object; if any of them cancels, the cancel is
        /// copied to e and the application is neither asked nor are settings saved.
        /// </summary>
        private void HandleFormClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            System.ComponentModel.CancelEventArgs args = new System.ComponentModel.CancelEventArgs(false);
            Application.NotifyPlugInsApplicationClosing(args);

            if (args.Cancel)
            {
                e.Cancel = args.Cancel;
                return;
            }

            Application.OnMdiParentClosing(e);

            if (e.Cancel)
                return;

            // Settings are saved only after both the plug-ins and the application have let the
            // close go ahead.
            SaveSettings();
        }

        private void HandleExitClick(object sender, EventArgs e)
		{
            System.Windows.Forms.Application.Exit();
		}

        private void HandleLayoutVisible(object sender, LayoutEventArgs e)
        {
            if (isInitializing)
                return;

            // The block runs on the first layout pass whose affected property is "Visible" after
            // initialization; recentMenuEnabled is set in finally, so it runs at most once even if
            // a step throws.
            if ((!recentMenuEnabled) && (e.AffectedProperty == "Visible"))
            {
                try
                {
                    // The splash form is given this window as owner before this window is
                    // activated and the splash is closed.
                    if (SplashScreen.SplashForm != null)
                        SplashScreen.SplashForm.Owner = this;

                    this.Activate();

                    SplashScreen.CloseForm();

                    Application.ReportPlugInsLoadErrors();
                    LicenseExpiredDialog.ReportPlugInsExpired();

                    // News is fetched only when the update manager reports it available, and shown
                    // only if the options allow it.
                    if (UpdateManager.NewsAvailable)
                    {
                        UpdateManager.CheckForNews(true);
                        if (UpdateManager.Options.ShouldShowNews)
                            Updater.ShowNews(true);
                    }

                    Application.ShowStartupPlugIns();
                }
                finally
                {
                    recentMenuEnabled = true;
                }
            }
        }

        /// <summary>
        /// If it is possible to use this file type, user will see copy mouse cursor.
        /// </summary>
        private void HandleDragOver(object sender, DragEventArgs e)
        {
            string fileName = ViewMapGeo.GetDragDropFileName(e.Data);
            try
            {
                // The copy cursor is shown only for files the document handler accepts. If the lookup
                // throws, the name is cleared, and an empty name also clears droppedFilePath.
                if (IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.XFLR5].IsSupportedFileType(fileName))
                    e.Effect = DragDropEffects.Copy;
                else
                    e.Effect = DragDropEffects.None;
            }
            catch
            {
                fileName = null;
            }
            finally
            {
                // droppedFilePath keeps the name even for an unsupported file; HandleDragDrop only
                // checks that it is non-empty.
                droppedFilePath = String.IsNullOrEmpty(fileName) ? null : fileName;
            }
        }

        private void HandleDragDrop(object sender, DragEventArgs e)
        {
            // Only the path cached by the last HandleDragOver is used; the drop data itself is not
            // read again.
            if (String.IsNullOrEmpty(droppedFilePath))
                return;

            try
            {
                Application.DocManager.OpenDocument(droppedFilePath);
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
            }
            finally
            {
                // Cleared after every drop attempt, success or failure, so a later drop without a
                // new drag-over does nothing.
                droppedFilePath = null;
            }
        }

        private void UpdateUndoStatus(object sender, EventArgs e)
        {
            // When the popup opens, the topmost entry is preselected so one step is shown by
            // default; an empty list shows no status text.
            undoList.ClearSelected();

            if (undoList.Items.Count > 0)
            {
                undoList.SetSelected(0, true);
                undoStatusText.Text = ResourceHelper.GetString("strUndoOneAction");
            }
            else
                undoStatusText.Text = "";
        }

        private void ClearUndoSelection(object sender, EventArgs e)
        {
            undoList.ClearSelected();
        }

        private void HandleUndoListClick(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;

            // The list's own click has already unselected the clicked item, the last one
            // highlighted, so it is counted back in: with three items highlighted, Undo is called
            // three times.
            int numberToReturn = undoList.SelectedIndices.Count + 1;

            for (var counter = 0; counter < numberToReturn; counter++)
                Application.ActiveFoil.Document.DocUndoManager.Undo();

            ((PopupControlContainerTool)toolbarsManager.Tools["undo"]).ClosePopup();
        }

        /// <summary>
        /// Highlights every item from the top down to and including the one under the pointer; for
        /// example, with the pointer over the third item, indices 0 to 2 are selected and the text
        /// reads "3" plus the many-actions string. If the pointer is below all items, every item
        /// stays selected.
        /// </summary>
        private void HandleUndoListMouseMove(object sender, MouseEventArgs e)
        {
            undoList.ClearSelected();
            for (var index = 0; index < undoList.Items.Count; index++)
            {
                undoList.SetSelected(index, true);
                if (undoList.GetItemRectangle(index).Contains(e.X, e.Y))
                {
                    break;
                }
            }
            if (undoList.SelectedItems.Count == 1)
                undoStatusText.Text = ResourceHelper.GetString("strUndoOneAction");
            else
                undoStatusText.Text = string.Format("{0} {1}",
                        undoList.SelectedItems.Count,
                        ResourceHelper.GetString("strUndoNActions"));
        }

        private void UpdateRedoStatus(object sender, EventArgs e)
        {
            redoList.ClearSelected();

            if (redoList.Items.Count > 0)
            {
                redoList.SetSelected(0, true);
                redoStatusText.Text = ResourceHelper.GetString("strRedoOneAction");
            }
            else
                redoStatusText.Text = "";
        }

        private void ClearRedoSelection(object sender, EventArgs e)
        {
            redoList.ClearSelected();
        }

        private void HandleRedoListClick(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;

            // One more step than the selected count is redone, as in the undo handler; with
            // nothing selected, Redo still runs once.
            int nNumberToReturn = redoList.SelectedIndices.Count + 1;

            for (var counter = 0; counter < nNumberToReturn; counter++)
                Application.ActiveFoil.Document.DocUndoManager.Redo();

            ((PopupControlContainerTool)toolbarsManager.Tools["redo"]).ClosePopup();
        }

        /// <summary>
        /// Same range selection as the undo list: the items from the top down to the one under the
        /// pointer are highlighted and counted in the status text.
        /// </summary>
        private void HandleRedoListMouseMove(object sender, MouseEventArgs e)
        {
            redoList.ClearSelected();
            for (var index = 0; index < redoList.Items.Count; index++)
            {
                redoList.SetSelected(index, true);
                if (redoList.GetItemRectangle(index).Contains(e.X, e.Y))
                {
                    break;
                }
            }
            if (redoList.SelectedItems.Count == 1)
                redoStatusText.Text = ResourceHelper.GetString("strRedoOneAction");
            else
                redoStatusText.Text = string.Format("{0} {1}",
                        redoList.SelectedItems.Count,
                        ResourceHelper.GetString("strRedoNActions"));
        }

        /// <summary>
        /// Keeps the recent-files list keyed by full path and labelled with the file name only. Any
        /// existing entry for the path is removed first, so reopening a document moves it to the
        /// top instead of adding a duplicate.
        /// </summary>
        private void UpdateMruFiles(Document document)
        {
            //This method will references to Document, since we have to take a Document File Path
            //and display it in MRU.
            if (document == null || String.IsNullOrEmpty(document.DocumentFileName))
                return;
            ListTool mruFilesTool = toolbarsManager.Tools["MRUFiles"] as ListTool;

            if (mruFilesTool == null || mruFilesTool.ListToolItems == null)
                return;

            try
            {
                string fullPath = document.DocumentFileName;
                string fileName = System.IO.Path.GetFileName(fullPath);

                if (mruFilesTool.ListToolItems.Exists(fullPath))
                    mruFilesTool.ListToolItems.Remove(mruFilesTool.ListToolItems[fullPath]);

                // A failure while editing the list is logged and leaves the list as it was at that
                // point.
                mruFilesTool.ListToolItems.Insert(0, fullPath, fileName);
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, ex);
            }
        }
        private void HandleDocumentActivated(DocumentEventArgs e)
        {
            if (e == null)
                return;

            // Both activation and closing move the document to the top of the recent-files list.
            UpdateMruFiles(e.Document);

            // Activate tool box window and make MDI child active.
            this.ActivateToolboxItem(documentViewer);
            // Focus goes to the active child only if one exists.
            ActiveMdiChild?.Focus();
        }

        private void HandleDocumentClosed(DocumentEventArgs e)
        {
            if (e == null)
                return;

            UpdateMruFiles(e.Document);
        }

        /// <summary>
        /// Handler with the timer Elapsed signature that forces a full collection; any exception
        /// from the collection is caught and ignored so the handler does not throw.
        /// </summary>
        private static void CollectGarbage(object sender, ElapsedEventArgs e)
        {
            try
            {
                GC.Collect();
            }
            catch (Exception)
            {
            }
        }
        #endregion Private Methods
    }
}
