/*
 * Handles the main window's lifecycle and UI events. On load it initializes configuration, core
 * tools, plug-ins, panes, defaults and toolbars, then opens the first supported file given on the
 * command line. The first visible layout after loading closes the splash screen and runs the
 * startup reports, guarded by dk and dm so it happens only once. Activating a child view switches
 * tool availability between 3D preview and 2D views. Closing asks plug-ins, then the application's
 * own forms, before shutting down the network. Other handlers cover drag-and-drop of one file, the
 * multi-step undo/redo drop-downs, the recent-files list and a timer callback that forces garbage
 * collection.
 */
using System;
using System.Timers;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Windows.Forms;

using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;

using Torvolio.CyCore;
using Torvolio.CyCore.Licensing;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win64;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Windows;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyCatalog;
using Torvolio.DalbeNia;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Tools;
using Torvolio.CyCore.Update;
using Torvolio.PrilaZo.Update;
using Torvolio;
using Torvolio.CaltaRa;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : System.Windows.Forms.Form, IMDIParent
    {
        #region Events Handlers

        /// <summary>
        /// Runs the startup steps in order: configuration, core tools, then plug-ins. Plug-ins load
        /// before the section explorer and undo/redo panes are built, and global defaults are read
        /// before file types and tabs are set up.
        /// </summary>
        private void MDIParent_Load(object sender, EventArgs e)
        {
            // dk stays true for the whole load and is cleared in the finally block even if a step
            // throws. While it is true, MDIParent_Layout returns at once, so the post-show startup
            // work cannot run half-way through loading.
            dk = true;

            SystemConfig.Initialize(this);

            // Initialize the application
            Application.InitializeCoreTools();
            // Failures from this step are reported later by ReportPlugInsLoadErrors, called in
            // MDIParent_Layout once the form is shown.
            Application.InitializePlugIns();

            // Sections explorer
            SetupSectionExplorer();

            // Undo/redo
            SetupUndoRedoPanes();

            Application.ReadGlobalDefaults();

            // Refreshes the supported file types before the command-line files are tested with
            // IsSupportedFileType below.
            IOManager.UpdateSupportedFileTypes();
            SetupDefaultTabsInfo();

            // Checks the first tool of ek only when it is a StateButtonTool; a null or empty
            // collection, or another tool type, leaves nothing checked. el is handled the same
            // way.
            StateButtonTool toolDimShowList1 = ek != null && ek.Tools != null && ek.Tools.Count > 0 ? ek.Tools[0] as StateButtonTool : null;
            if (toolDimShowList1 != null) toolDimShowList1.Checked = true;

            StateButtonTool toolDimShowList2 = el != null && el.Tools != null && el.Tools.Count > 0 ? el.Tools[0] as StateButtonTool : null;
            if (toolDimShowList2 != null) toolDimShowList2.Checked = true;

            // Toolbars are filled here, so the empty-toolbar test below must run after this call
            // or every toolbar would be hidden.
            LoadToolbarTools();

            // Hide unused toolbars
            foreach (UltraToolbar toolbar in fn.Toolbars)
                if (toolbar.Tools.Count == 0) toolbar.Visible = false;

            CreateUnDo();

            fn.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007;
            fn.ToolbarModified += new Infragistics.Win.UltraWinToolbars.ToolbarModifiedEventHandler(ultraToolbarsManager1_ToolbarModified);
            try
            {
                // Loads documents passed from the command line
                string[] args = Environment.GetCommandLineArgs();
                // Collects only existing paths, skipping switches that start with '-' or '/' and
                // the executable path (compared case-insensitively). For example, with args
                // "app.exe /x C:\a.cy", loadList holds only C:\a.cy, and only if that file exists.
                ArrayList loadList = new ArrayList();
                foreach (string item in args)
                {
                    if (item[0] == '-' || item[0] == '/')
                        // command line switch
                        continue;
                    else if (String.Compare(item, System.Windows.Forms.Application.ExecutablePath, true) == 0)
                        // Application executable being run
                        continue;
                    else if (File.Exists(item))
                        loadList.Add(item);
                }
                // Load the first supported file type name
                string loadName = null;
                foreach (object item in loadList)
                {
                    // If IOManager is not initialized, the search stops and no document is opened.
                    if (!IOManager.IsInitialized)
                        break;
                    // Only the first path accepted by the CyDoc registry entry is opened; any
                    // later ones are ignored.
                    if (IOManager.IORegistry[CyFileType.CyDoc].IsSupportedFileType((string)item))
                    {
                        loadName = (string)item;
                        break;
                    }
                }

                // Load file
                if (loadName != null)
                {
                    // A failed open is logged here, so UpdateUI, ribbon-group hiding and the
                    // add-in notification still run.
                    try
                    {
                        Application.DocManager.OpenDocument(loadName);
                    }
                    catch (Exception ex)
                    {
                        Logging.Log(this, ex);
                    }
                }

                UpdateUI();

                // Hide tab groups that don't have any tool
                foreach (Infragistics.Win.UltraWinToolbars.RibbonTab tab in this.fn.Ribbon.Tabs)
                    foreach (Infragistics.Win.UltraWinToolbars.RibbonGroup group in tab.Groups)
                        group.Visible = group.Tools.Count > 0;

                SendNotificationToAddins(false);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                dk = false;
            }
        }

        /// <summary>
        /// Sets tool availability for the newly active child. A View3D enters preview mode,
        /// disables NewSectionView and PrintSequence and enables the 3DOutput menu. A View2D does
        /// the reverse. A child of any other type, or none, changes no tools, but the event is
        /// still passed on.
        /// </summary>
        private void OnActiveMdiChildActivate(object sender, EventArgs e)
        {
            View3D v3d = ActiveMdiChild as View3D;
            ToolBase toolBase = ToolsManagerHelper(this.ec.Tools, "NewSectionView");
            ButtonTool buttonTool = null;
            PopupMenuTool popupMenuTool = ea.Tools["FileMenu"] as PopupMenuTool;
            if (popupMenuTool != null)
                buttonTool = popupMenuTool.Tools.IndexOf("PrintSequence") > -1 ? popupMenuTool.Tools["PrintSequence"] as ButtonTool : null;

            if (v3d != null)
            {
                ViewMap3D vm3d = v3d.ViewMap as ViewMap3D;
                SetPreviewMode(true, vm3d);
                // Show / hides buttons and tools
                // Tools not available in preview mode
                if (toolBase != null)
                    toolBase.SharedProps.Enabled = false;
                PopupMenuTool popupMenuTool2 = ea.Tools["OutputMenu"] as PopupMenuTool;
                if (popupMenuTool2 != null)
                {
                    PopupMenuTool popupMenuTool3 = popupMenuTool2.Tools["3DOutput"] as PopupMenuTool;
                    if (popupMenuTool3 != null)
                        popupMenuTool3.SharedProps.Enabled = true;
                }
                if (buttonTool != null && buttonTool.SharedProps != null)
                    buttonTool.SharedProps.Enabled = false;
            }
            else
            {
                View2D viewAsFoil2D = ActiveMdiChild as View2D;
                if (viewAsFoil2D != null)
                {
                    SetPreviewMode(false, null); ;

                    // Show / hides buttons and tools
                    // Tools not available in preview mode
                    if (toolBase != null)
                        toolBase.SharedProps.Enabled = true;
                    PopupMenuTool popupMenuTool2 = ea.Tools["OutputMenu"] as PopupMenuTool;
                    if (popupMenuTool2 != null)
                    {
                        PopupMenuTool popupMenuTool3 = popupMenuTool2.Tools["3DOutput"] as PopupMenuTool;
                        if (popupMenuTool3 != null)
                            popupMenuTool3.SharedProps.Enabled = false;
                    }

                    if (buttonTool != null && buttonTool.SharedProps != null)
                    {
                        SharedProps tool = buttonTool.SharedProps;

                        ViewMap2D vm2D = viewAsFoil2D.ViewMap as ViewMap2D;
                        // PrintSequence is enabled only for 2D maps whose view manager is a
                        // ViewManTopView or ViewManPlan. Any other manager, or a map that is not a
                        // ViewMap2D, disables it.
                        tool.Enabled = vm2D != null && (vm2D.ViewMan2D is ViewManTopView ||
                                                          vm2D.ViewMan2D is ViewManPlan);
                    }
                }
            }
            // Propagate event
            Torvolio.CyCore.Application.OnMdiChildActivate(ActiveMdiChild as IView);
        }

        /// <summary>
        /// Runs the post-show startup work once, on the first layout pass that affects "Visible"
        /// after loading ends. dm is set in finally, so the work is not repeated even if a step
        /// throws; the exception itself still propagates.
        /// </summary>
        private void MDIParent_Layout(object sender, LayoutEventArgs e)
        {
            if (dm || dk) return;

            if (!dm && e.AffectedProperty == "Visible")
            {
                try
                {
                    // The splash screen is given this form as owner before the form is activated
                    // and the splash is closed.
                    if (SplashScreen.SplashForm != null)
                        SplashScreen.SplashForm.Owner = this;

                    Activate();
                    SplashScreen.CloseForm();

                    // Check whether any error was issued during plugins initialization
                    Application.ReportPlugInsLoadErrors();
                    LicenseExpiredDialog.ReportPlugInsExpired();

                    // News is fetched only when some is available, and shown only if the options
                    // allow it.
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
                    dm = true;
                }
            }
        }

        /// <summary>
        /// Plug-ins are asked first. Any cancel from them is copied to e, and the form's own checks
        /// are skipped. The recent-files list is emptied and the network shut down only when
        /// neither plug-ins nor forms cancel.
        /// </summary>
        private void MDIParent_Closing(object sender, CancelEventArgs e)
        {
            //Confirms unsaved changes on plugins
            CancelEventArgs args = new CancelEventArgs(false);
            Application.NotifyPlugInsApplicationClosing(args);
            if (args.Cancel)
            {
                e.Cancel = args.Cancel;
                return;
            }

            // Then on our own forms
            Application.OnMdiParentClosing(e);
            if (e.Cancel)
                return;

            // Empty recent documents list
            EmptyMRUFileList();

            // Preventively terminate the network when shutting down
            AshInet2Api64.ainet_Shutdown(Handle);
        }

        /// <summary>
        /// ainet_Destroy follows the ainet_Shutdown call made while closing. Application.Exit then
        /// ends the message loop.
        /// </summary>
        private void MDIParent_Closed(object sender, EventArgs e)
        {
            AshInet2Api64.ainet_Destroy();
            System.Windows.Forms.Application.Exit();
        }

        private void MDIParent_DragEnter(object sender, DragEventArgs e)
        {
            // dq carries the dragged file name from DragEnter to DragDrop. If reading or testing
            // it throws, dq is reset to null; an empty name is also stored as null.
            dq = Util.GetDragDropFileName(e.Data);
            try
            {
                // Only accepts a single file
                if (IOManager.IORegistry[CyFileType.CyDoc].IsSupportedFileType(dq))
                    e.Effect = DragDropEffects.Copy;
                else
                    e.Effect = DragDropEffects.None;
            }
            catch
            {
                dq = null;
            }
            finally
            {
                if (String.IsNullOrEmpty(dq))
                    dq = null;
            }
        }

        private void MDIParent_DragDrop(object sender, DragEventArgs e)
        {
            if (String.IsNullOrEmpty(dq))
                dq = null;
            try
            {
                // Failures are logged rather than thrown. dq is cleared afterwards, so a later
                // drop cannot reuse a stale name.
                Application.DocManager.OpenDocument(dq);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                dq = null;
            }
        }

        /// <summary>
        /// When the drop-down opens, the first entry is preselected and the single-action label
        /// shown; an empty list blanks the label.
        /// </summary>
        private void OnUndoCommand(object sender, EventArgs e)
        {
            ex.ClearSelected();
            if (ex.Items.Count > 0)
            {
                ex.SetSelected(0, true);
                ey.Text = ResourceHelper.GetString("strUndoOneAction");
            }
            else
                ey.Text = "";
        }

        private void OnUndoCancelEvent(object sender, EventArgs e)
        {
            ex.ClearSelected();
        }

        /// <summary>
        /// Only a left-button release performs undo steps, each on the active foil's document, and
        /// then closes the popup.
        /// </summary>
        private void OnUndoListBoxMouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;

            int n = ex.SelectedIndices.Count + 1;
            for (int i = 0; i < n; i++)
                Application.ActiveFoil.Document.DocUndoManager.Undo();
            ((PopupControlContainerTool)fn.Tools["undo"]).ClosePopup();
        }

        private void OnUndoListBoxMouseMove(object sender, MouseEventArgs e)
        {
            ex.ClearSelected();
            // Selects items from the top down to the one under the pointer, so the selection is
            // always a contiguous run from index 0. If the pointer is over the third item, items 0
            // to 2 are selected and the label reads "3" plus strUndoNActions. If the pointer is
            // over no item, every item ends up selected.
            for (int i = 0; i < ex.Items.Count; i++)
            {
                ex.SetSelected(i, true);
                // Inicializa os comandos que ser縊 desfeitos
                if (ex.GetItemRectangle(i).Contains(e.X, e.Y))
                {
                    break;
                }
            }
            // A single selected item uses the singular string; any other count uses the count
            // followed by the plural string.
            if (ex.SelectedItems.Count == 1)
                ey.Text = ResourceHelper.GetString("strUndoOneAction");
            else
                ey.Text = String.Format("{0} {1}", ex.SelectedItems.Count, ResourceHelper.GetString("strUndoNActions"));
        }

        /// <summary>
        /// Mirrors OnUndoCommand, using fb and fc and the redo strings.
        /// </summary>
        private void OnRedoCommand(object sender, EventArgs e)
        {
            fb.ClearSelected();
            if (fb.Items.Count > 0)
            {
                fb.SetSelected(0, true);
                fc.Text = ResourceHelper.GetString("strRedoOneAction");
            }
            else
                fc.Text = "";
        }

        private void OnRedoCancelEvent(object sender, EventArgs e)
        {
            fb.ClearSelected();
        }

        private void OnRedoListBoxMouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;

            // Same as the undo handler, but it calls Redo and closes the "redo" popup.
            int n = fb.SelectedIndices.Count + 1;
            for (int i = 0; i < n; i++)
                Application.ActiveFoil.Document.DocUndoManager.Redo();

            ((PopupControlContainerTool)fn.Tools["redo"]).ClosePopup();
        }

        private void OnRedoListBoxMouseMove(object sender, MouseEventArgs e)
        {
            fb.ClearSelected();
            // Uses the same top-down selection as the undo list, ending at the item under the
            // pointer.
            for (int i = 0; i < fb.Items.Count; i++)
            {
                fb.SetSelected(i, true);
                if (fb.GetItemRectangle(i).Contains(e.X, e.Y))
                {
                    break;
                }
            }
            if (fb.SelectedItems.Count == 1)
                fc.Text = ResourceHelper.GetString("strRedoOneAction");
            else
                fc.Text = String.Format("{0} {1}", fb.SelectedItems.Count, ResourceHelper.GetString("strRedoNActions"));
        }

        #endregion

        #region Implementation

        // Toolbar and menus

        private void AddMRUFile(Document document)
        {
            // Documents without a file name are never added to the recent-files list.
            if (document == null || String.IsNullOrEmpty(document.DocumentFileName))
                return;

            // File in MRU list
            ListTool listTool = fn.Tools["MRUFiles"] as ListTool;
            if (listTool == null || listTool.ListToolItems == null)
                return;

            try
            {
                string fileName = document.DocumentFileName;
                string caption = Path.GetFileName(fileName);
                // Moves the file to the front: an existing entry, keyed by the full path, is
                // removed and reinserted at position 0 with only the file name as caption.
                // C:\d\a.cy at position 3 becomes entry 0, captioned "a.cy". No size limit is
                // applied here.
                if (listTool.ListToolItems.Exists(fileName))
                    listTool.ListToolItems.Remove(listTool.ListToolItems[fileName]);
                listTool.ListToolItems.Insert(0, fileName, caption);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }

        }

        /// <summary>
        /// After a save, the file is added to the recent list, ActivateToolboxItem is called with
        /// ev, and focus returns to the active child. Null arguments are ignored.
        /// </summary>
        private void OnDocumentFileSaved(DocumentEventArgs e)
        {
            if (e == null)
                return;

            AddMRUFile(e.Document);
            ActivateToolboxItem(ev);
            ActiveMdiChild.Focus();
        }

        /// <summary>
        /// Save As only updates the recent-files list.
        /// </summary>
        private void OnDocumentDocumentSaveAs(DocumentEventArgs e)
        {
            if (e == null)
                return;

            AddMRUFile(e.Document);
        }

        /// <summary>
        /// A System.Timers elapsed callback that forces a full garbage collection. Any exception
        /// from GC.Collect is swallowed, so the callback itself never throws.
        /// </summary>
        static void garbageCollectRunning(Object source, ElapsedEventArgs e)
        {
            try
            {
                GC.Collect();
            }
            catch (Exception) { }
        }

        #endregion
    }
}
