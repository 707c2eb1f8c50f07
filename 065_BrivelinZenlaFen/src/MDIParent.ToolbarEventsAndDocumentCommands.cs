/*
 * Handles the MDI parent form's toolbar and menu events, document commands, start-up, closing and
 * the undo drop-down list. A tool click is routed by the key of the toolbar that owns the tool, or
 * of the toolbar under its topmost menu. That routing updates check marks and shared captions and
 * images, then passes the tool to MouseClickTool; toolbar handlers bracket their work with
 * BeginUpdate/EndUpdate, and the click handlers also disable SuppressedToolbarEvents until a
 * finally block. Document commands forward to the core DocManager and log failures instead of
 * throwing. MDIParent_Load fixes the start-up order (settings, core tools, first globals pass,
 * plug-ins, second pass, UI, command-line files) and sets bn so MDIParent_Layout waits until
 * loading ends.
 */
#region Using directives
using System;
using System.IO;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Infragistics.Win.UltraWinToolbars;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Win32;

using Brivelin.CyCore;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.PlugIn;

using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;

#endregion


namespace Brivelin.ZenlaFen
{
	/// <summary>
	/// Summary description for MDIParent.
	/// </summary>
	public partial class MDIParent : System.Windows.Forms.Form, Brivelin.CyCore.IMDIParent
	{
		/// <summary>
		/// Event set switched off while a tool click is processed, so changes made to tool states
		/// here do not raise further toolbar events; the finally blocks switch it back on.
		/// </summary>
		private const ToolbarEventIds SuppressedToolbarEvents = (ToolbarEventIds)17;
		/// <summary>
		/// Style applied to the toolbars manager near the end of MDIParent_Load, after all toolbars
		/// and menus are built.
		/// </summary>
		private const ToolbarStyle MainToolbarStyle = (ToolbarStyle)9;

		#region Properties

		/// <summary>
		/// Read through to the core DocManager on every access; nothing is cached here.
		/// </summary>
		internal bool DocIsCyFoil
		{
			get
			{
				return Brivelin.CyCore.Application.DocManager.DocIsCyFoil;
			}
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Routes a click on a main toolbar or menu tool. Tool state changes, the owning-toolbar
		/// dispatch and the final MouseClickTool call all run inside one update with
		/// SuppressedToolbarEvents disabled. Exceptions are logged, and the finally block restores
		/// events and ends the update on every path, including the early return for file-toolbar
		/// plug-in buttons.
		/// </summary>
		private void MainToolbarsManager_ToolClick(object sender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
		{
            if (e.Tool == null)
            {
                return;
            }
            // The right-click tool is handled in MainToolbarsManager_BeforeToolListDropdown, so a
            // plain click on it does nothing here.
            if (e.Tool.Key == MDIParent.TOOL_X_RIGHT_CLICK)
            {
                return;
            }

            // BeginUpdate is skipped when the manager is already updating; the finally block ends
            // the update whenever IsUpdating is true at that point.
            try
            {
                
                // Check to see if we are already doing an update
                if (!MainToolbarsManager.IsUpdating)
                {
                    MainToolbarsManager.BeginUpdate();
                }
                
                // Temporarily disable events while we process the tool clicks
                MainToolbarsManager.EventManager.SetEnabled(
                    SuppressedToolbarEvents, false);

                // Choosing the viewpoints tool resets the 3D viewpoints, unchecks every state
                // button in cj and refreshes the bar and menu, and only after that checks the
                // clicked tool.
                if (e.Tool.Key == MDIParent.TOOL_3D_VIEW_POINTS)
                {
                    // Set the 3D viewpoint from the menu
                    Reset3DViewPoints();
                    StateButtonTool buttonToChecked;

                    foreach (ToolBase t in cj.Tools)
                    {
                        buttonToChecked = t as StateButtonTool;
                        if (buttonToChecked != null)
                        {
                            buttonToChecked.Checked = false;
                        }
                    }

                    RefreshViewBarAndMenu();

                    buttonToChecked = e.Tool as StateButtonTool;
                    if (buttonToChecked != null)
                    {
                        buttonToChecked.Checked = true;
                    }

                }
                else if (e.Tool.Key != MDIParent.CONSTRAINTS_DIALOG_MENU_ID 
                    && e.Tool.Key != MDIParent.LITE_DERIVATIVE_TOOL)
                {
                    // If the user has chosen another tool other than the dialog tool
                    // while the dialog is up, make sure the dialog tool is up
                    StateButtonTool showDial = ch.Tools[MDIParent.TOOL_3D_VIEW_POINTS] 
                                                    as StateButtonTool;
                    if (showDial != null)
                    {
                        if (showDial.Checked)
                        {
                            showDial.Checked = false;
                        }
                    }
                }

                ToolBase tool = e.Tool;
                UltraToolbar toolBar = tool.OwningToolbar;
                // Tools inside menus have no owning toolbar of their own. The loop climbs
                // OwningMenu until it reaches a menu that is not itself inside a menu, and takes
                // that menu's toolbar. A button in a submenu of a toolbar menu climbs to the
                // submenu, then the top menu, and uses the top menu's toolbar. If the chain ends
                // in null, toolBar stays null and only MouseClickTool runs.
                if (toolBar == null)
                {
                    if (tool.OwnerIsMenu)
                    {
                        ToolBase ti = tool;
                        do
                        {
                            ti = ti.OwningMenu;
                            if (ti == null)
                                break;
                        }
                        while (ti.OwnerIsMenu == true);
                        if (ti != null)
                            toolBar = ti.OwningToolbar;
                    }
                }

                if (toolBar != null)
                {
                    String barKey = toolBar.Key;
                    if (barKey!=null)
                        switch (barKey.Length)
                        {
                            case 6:
                                switch (barKey[0])
                                {
                                    case 'P':
                                        if (barKey == MDIParent.PLUG_IN_TOOLBAR)
                                        {
                                            // Check marks are synchronized on both the plug-in
                                            // toolbar and cj. cp then takes the clicked tool's
                                            // small and large images and caption.
                                            CheckPluginsToolBarChecks(tool, toolBar, false);
                                            CheckPluginsToolBarChecks(tool, cj, false);
                                            cp.SharedProps.AppearancesSmall.Appearance.Image =
                                                tool.SharedProps.AppearancesSmall.Appearance.Image;
                                            cp.SharedProps.AppearancesLarge.Appearance.Image =
                                                tool.SharedProps.AppearancesLarge.Appearance.Image;
                                            cp.SharedProps.Caption =
                                                tool.SharedProps.Caption;
                                            RefreshViewBarAndMenu();
                                        }
                                        break;
                                }
                                break;
							case 4:
                                if (barKey == MDIParent.PRINT_TOOLBAR)
                                {
                                    CheckPluginsToolBarChecks(tool, toolBar, false);
                                    CheckPluginsToolBarChecks(tool, cm, false);
                                    RefreshViewBarAndMenu();
                                }
                                break;
                            case 3:
                                // File-toolbar buttons are matched to descriptors in aw by
                                // comparing each descriptor's ButtonGuid text with the tool key.
                                // The first match calls its click handler, if any, and returns
                                // without MouseClickTool; with no match, control falls through to
                                // MouseClickTool.
                                if (barKey == MDIParent.FILE_TOOLBAR)
                                {
                                    CheckPluginsToolBarChecks(tool, toolBar, true);
                                    foreach (object descriptor in aw)
                                    {
                                        ButtonDescriptor btnDescr = descriptor as ButtonDescriptor;
                                        if (btnDescr == null)
                                            continue;
                                        if (btnDescr.ButtonGuid.ToString() == tool.Key)
                                        {
                                            if (btnDescr.ClickHandler != null)
                                            {
                                                btnDescr.ClickHandler(btnDescr.ButtonGuid, null);
                                            }
                                            return;
                                        }
                                    }
                                }
                                break;
                            case 12:
                                if (barKey == MDIParent.SCRIPTS_TOOLBAR)
                                {
                                    CheckPluginsToolBarChecks(tool, toolBar, false);
                                    CheckPluginsToolBarChecks(tool, cj, false);
                                    RefreshViewBarAndMenu();
                                    // A script tool chosen from a menu whose owner is cq also runs
                                    // Window_TilemenuButtons.
                                    if (tool.OwnerIsMenu)
                                        if (tool.Owner == cq)
                                            Window_TilemenuButtons();
                                }
                                break;
                        }
                }
                
                // Every click not returned from earlier ends here as a left-button click on the
                // tool.
                MouseClickTool(e.Tool, MouseButtons.Left);
                return;
            }
            catch (Exception ex)
            {
                Logging.Log(this, SR.ErrProcessingToolbarMenuClickEvents,
                ex.Message, LoggingType.Error);
            }
            finally
            {
                MainToolbarsManager.EventManager.SetEnabled(
                    SuppressedToolbarEvents, true);

                if (MainToolbarsManager.IsUpdating)
                {
                    MainToolbarsManager.EndUpdate();
                }
            }
		}
		
		/// <summary>
		/// Activates a tool as if it had been clicked, for callers outside the toolbar events. A
		/// null or non-ToolBase argument returns before endUpdateNeeded is set, so the finally
		/// block leaves events and update state untouched.
		/// </summary>
		public void MainToolbarsManager_ActivatePluginTools(object toolObj)
		{
            bool endUpdateNeeded = false;
			try
			{
				ToolBase tool = toolObj as ToolBase;
                if (tool == null)
                    return;

                // Temporarily disable events while we process the tool clicks
                endUpdateNeeded = true;
                if (!MainToolbarsManager.IsUpdating)
                {
                    MainToolbarsManager.BeginUpdate();
                }

                MainToolbarsManager.EventManager.SetEnabled(
                    SuppressedToolbarEvents, false);

                // The owning toolbar is overwritten by cl and later by cj, so the branches taken
                // depend on the keys of those two toolbars, not on where the tool sits. Unlike the
                // click handler, only the small image and the caption are copied to cp.
                UltraToolbar toolBar = tool.OwningToolbar;
				toolBar = cl;
				if (toolBar != null)
                {
					if (toolBar.Key == MDIParent.PLUG_IN_TOOLBAR)
					{
						CheckPluginsToolBarChecks(tool, toolBar, false);
						CheckPluginsToolBarChecks(tool, cj, false);
						cp.SharedProps.AppearancesSmall.Appearance.Image = 
							tool.SharedProps.AppearancesSmall.Appearance.Image;
						cp.SharedProps.Caption = 
							tool.SharedProps.Caption;
						RefreshViewBarAndMenu();
					}
				}
				toolBar = cj;
				if (toolBar != null)
                {
					if (toolBar.Key == MDIParent.PRINT_TOOLBAR)
					{
						CheckPluginsToolBarChecks(tool, toolBar, false);
						CheckPluginsToolBarChecks(tool, cm, false);
						RefreshViewBarAndMenu();
					}
				}

                // The tool then gets a left-button click whether or not either branch ran.
                MouseClickTool(tool, MouseButtons.Left);
				return;
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrProcessingToolbarMenuClickEvents,
				ex.Message, LoggingType.Error);
			}
            finally
            {
                if (endUpdateNeeded)
                {
                    MainToolbarsManager.EventManager.SetEnabled(
                        SuppressedToolbarEvents, true);

                    if (MainToolbarsManager.IsUpdating)
                    {
                        MainToolbarsManager.EndUpdate();
                    }
                }
            }
		}

		private void OnBeforeToolBarDropDown(object sender, Infragistics.Win.UltraWinToolbars.ToolEventArgs e)
		{
		}

		/// <summary>
		/// Replaces the toolbar list drop-down with the application's own right-click handling for
		/// the active tool; the default list is always cancelled.
		/// </summary>
		private void MainToolbarsManager_BeforeToolListDropdown(object secnder, BeforeToolbarListDropdownEventArgs e)
		{
			UltraToolbarsManager me = secnder as UltraToolbarsManager;
			if (me != null)
			{
				ToolBase tool = me.ActiveTool;
				if (tool != null)
				{
					try
					{
                        
                        // Check to see if we are already doing an update
                        if (!MainToolbarsManager.IsUpdating)
                        {
                            MainToolbarsManager.BeginUpdate();
                        }
                        
                        // always cancel the list because we don't want the defaut list drop down
						e.Cancel = true;

						// For the right-click popup, the first checked state button is taken as
						// the current category. Its key is parsed as a Guid, and keys that fail to
						// parse are logged and skipped; a parsed key is looked up in ay. A found
						// entry with a right-click handler is invoked for the active child view; a
						// found entry without one stops the search.
						if (tool.Key == MDIParent.TOOL_X_RIGHT_CLICK)
						{
							// we need to extract and call the pluggin's right click handler
							PopupMenuTool popupMenu = me.ActiveTool as PopupMenuTool;
							if (popupMenu != null)
							{
								foreach (ToolBase item in popupMenu.Tools)
								{
                                    StateButtonTool t = item as StateButtonTool;
                                    if (t == null)
                                        continue;

                                    if (t.Checked)
                                    {
                                        Guid guid;

                                        try
                                        {
                                            guid = new Guid(t.Key);
                                        }
                                        catch (Exception ex)
                                        {
                                            Logging.Log(this, SR.ErrConvertingTakGuidToGuid, 
                                                ex.Message, LoggingType.Error);
                                            continue;
                                        }

                                        CategoryToolsData ctd = ay[guid] as CategoryToolsData;

                                        if (ctd != null)
                                        {
                                            if (ctd.CategoryToolRightClickHandler == null)
                                                break;

                                            CategoryToolRightClickHandler(ctd.CategoryToolRightClickHandler,
                                                ActiveMdiChild as IView, Guid.Empty, ctd, null);
                                            return;
                                        }
                                    }
								}
								// if we reach here, something is wrong
								return;
							}
							else
								return;
						}
						// Any other active tool is handed to MouseClickTool as a right-button
						// click.
						MouseClickTool(tool, MouseButtons.Right);
					}
					finally
					{
                        if (MainToolbarsManager.IsUpdating)
                        {
                            MainToolbarsManager.EndUpdate();
                        }
					}
				}
			}
		}

		/// <summary>
		/// After the snap-mode combo closes, the chosen item's BViewPoint, if it has one, is
		/// applied to the active 3D view's map. The combo is then cleared and shows its tooltip
		/// text, so each choice acts once rather than staying selected.
		/// </summary>
		private void MainToolbarsManager_AfterToolDropdown(object sender, ToolEventArgs e)
		{
			UltraToolbarsManager me = sender as UltraToolbarsManager;
			if (me != null)
			{
				ToolBase tool = me.ActiveTool;
				if (tool != null)
				{
					if (tool.Key == MDIParent.TOOL_X_SNAP_MODE)
					{
						
						View3D selectedChild =  ActiveMdiChild as View3D;
						if (selectedChild != null)
						{
							ViewMap3D viewMap = selectedChild.ViewMap as ViewMap3D;
							if (viewMap != null)
							{
								Infragistics.Win.ValueList vl = cv.ValueList;
								// The selected index is used only when it lies within 0 to Count -
								// 1 of the value list items.
								if (vl.SelectedIndex >= 0)
								{
									if  (vl.SelectedIndex < vl.ValueListItems.Count)
									{
										BViewPoint viewPoint = vl.ValueListItems[vl.SelectedIndex].DataValue as BViewPoint;
										if (viewPoint != null)
											viewMap.SetViewpoint(viewPoint);
										cv.SelectedItem = null;
                                        cv.Text = cv.SharedProps.ToolTipText;
									}
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Each Main_ command forwards to the core DocManager and logs any exception rather than
		/// letting it reach the menu event. A new document also activates the document viewer
		/// toolbox item; that step is skipped when NewDocument throws.
		/// </summary>
		private void Main_NewDocument()
		{
			try
			{
				Brivelin.CyCore.Application.DocManager.NewDocument();
				ActivateToolboxItem(bs.documentViewer);
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrCreatingNewDocument,
				ex.Message, LoggingType.Error);
			}
		}

		
		private void Main_OpenDocument()
		{
			try
			{
				bool ok = Brivelin.CyCore.Application.DocManager.OpenDocument(this);
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrOpeningDocumentMainAppMenu,
				ex.Message, LoggingType.Error);
			}
		}
		
		private void Main_SaveDocument(bool saveAs)
		{
			try
			{
				bool ok = Brivelin.CyCore.Application.DocManager.SaveDocument(this, saveAs);
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrSavingDocumentMainAppMenu,
				ex.Message, LoggingType.Error);
			}

		}
		
		private void Main_SaveAllDocuments()
		{
			try
			{
				bool ok = Brivelin.CyCore.Application.DocManager.SaveAllDocuments(this);
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrSavingAllDocumentsMainAppMenu,
				ex.Message, LoggingType.Error);
			}
		}
		
		private void Main_CloseDocument()
		{
			try
			{
				bool ok = Brivelin.CyCore.Application.DocManager.CloseDocument(this);
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrClosingDocumentMainAppMenu,
				ex.Message, LoggingType.Error);
			}
		}
		
		private void Main_New2DView()
		{
			try
			{
				Brivelin.CyCore.Application.DocManager.New2DView();
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrCreatingNew2DViewMainAppMenu,
				ex.Message, LoggingType.Error);
			}

		}
		private void Main_New3DView()
		{
			try
			{
				Brivelin.CyCore.Application.DocManager.New3DView();
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrCreatingNew3DViewMainAppMenu,
				ex.Message, LoggingType.Error);
			}

		}

		private void Main_New3DFullscreenView()
		{
			try
			{
				Brivelin.CyCore.Application.DocManager.New3DFullscreenView();
			}
			catch (Exception ex)
			{
				Logging.Log(this, SR.ErrCreatingNew3DFullscreenViewMainAppMenu,
				ex.Message, LoggingType.Error);
			}

		}

		private void Main_Reset3DViewPoints()
		{
			Reset3DViewPoints();
		}

		/// <summary>
		/// Lock/Unlock all windows
		/// </summary>
		private void LockWindows(bool lockWindows)
		{
			try
			{
				// Locking snapshots each MDIChild's form properties into ax, keyed by ViewGuid,
				// before changing cx.Enabled. Unlocking writes those snapshots back to children
				// whose guid is present in ax. Each 3D view's world view is detached and
				// reattached to its window in both directions. Any exception is shown in a message
				// box.
				if (lockWindows)
				{
					foreach (Form childForm in MdiChildren)
					{
						MDIChild c = childForm as MDIChild;
						if (c != null)
						{
                            ax.Add(c.ViewGuid, c.FormProps.FormProps);
                        }
					}

					cx.Enabled = lockWindows;
                    
					foreach(Form childForm in MdiChildren)
					{
						View3D child = childForm as View3D;
						if (child != null)
						{
							ViewMap3D viewMap = child.ViewMap as ViewMap3D;
							if (viewMap != null)
							{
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
						cx.Enabled = lockWindows;

						foreach(Form childForm in MdiChildren)
						{
							MDIChild child = childForm as MDIChild;
							View3D child3 = childForm as View3D;

							if (child != null)
							{
								ICyPersistFormProps childData = child.FormProps;
                                object propObj = ax[child.ViewGuid];
                                if (propObj != null)
                                {
                                    childData.FormProps = (CyFormProps)(propObj);
                                }
							}
							if (child3 != null)
							{
								ViewMap3D viewMap = child3.ViewMap as ViewMap3D;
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
                        // ax is cleared after every unlock, even one that throws, so the next lock
                        // starts from an empty set of snapshots.
                        ax.Clear();
                    }
				}
            }
			catch (Exception ex)
			{
				System.Windows.Forms.DialogResult res = MessageBox.Show(ex.Message);
				return;
			}

		}
		/// <summary>
		/// bn stays true for the whole load and is cleared in the finally block, which keeps
		/// MDIParent_Layout from running its one-time start-up step until loading ends.
		/// </summary>
		private void MDIParent_Load(System.Object sender, System.EventArgs e)
		{
            bn = true;

            // Read settings before the plug-ins are loaded.
            SystemConfig.Initialize(this);

            Brivelin.CyCore.Application.InitializeCoreTools();

            // Reading globals in however many required passes
            Brivelin.CyCore.Application.ReadGlobalDefaults_1();
            // GlobalsReading is set true after the first globals pass and is not reset anywhere in
            // this method.
            SevLockApi.GlobalsReading = true;

            Brivelin.CyCore.Application.ReportPlugInsLoadErrors();

            LicenseExpiredDialog.ReportPlugInsExpired();
            UpdateFocusMode(true);

            // All manager plugins instantiated from here
            Brivelin.CyCore.Application.InitializePlugIns();

            // Allow plugins to add their setting reports to the globals report, prior to reading 2 & 3.
            Brivelin.CyCore.Application.AddPluginSettings();
            Brivelin.CyCore.Application.ReadGlobalDefaults_2();

            // Setup the Menu/Toolbars/Shortcuts
            UIConfigurator.ConfigureUI();
            SetupMainToolbars();
            UIConfigurator.SetupContextMenu(MainToolbarsManager.Tools);

            // Each listed toolbar with no visible tool is hidden; menus are built and empty ones
            // removed afterwards.
            InitializeToolBars(cf);
            InitializeToolBars(cg);
            InitializeToolBars(ch);
            InitializeToolBars(ci);
            InitializeToolBars(cl);
            InitializeToolBars(cm);
            InitializeToolBars(cn);

            InitializeMenus();
            RemoveEmptyMenus();

            SetupCommandStacks();

            IOManager.UpdateSupportedFileTypes();

            SetupPageLayoutMenu();

            // Check the first button of the popup tools
            if (cp != null)
                if (cp.Tools != null)
                    if (cp.Tools.Count > 0)
                    {
                        StateButtonTool MainNetSelectTool = cp.Tools[0] as StateButtonTool;
                        if (MainNetSelectTool != null)
                            MainNetSelectTool.Checked = true;
                    }

            if (cq != null)
                if (cq.Tools != null)
                    if (cq.Tools.Count > 0)
                    {
                       // As with cp above, the first tool of cq starts checked when it is a state
                       // button, giving the popup a default selection.
                       StateButtonTool ColorPluginSelectTool = cq.Tools[0] as StateButtonTool;
                       if (ColorPluginSelectTool != null)
                           ColorPluginSelectTool.Checked = true;
                   }

            UpdateComboTools();

            MainToolbarsManager.Style = MainToolbarStyle;
            // Read command line arguments
            try
            {
                // Arguments beginning with '-' or '/' and the executable's own path are skipped;
                // any other argument naming an existing file is queued. Each file opens in its own
                // try block, so one failing file is logged and the rest still open. An exception
                // outside those blocks skips UpdateUI and is logged.
                string[] args = System.Environment.GetCommandLineArgs();
                ArrayList filesToOpen = new ArrayList();
                foreach (string arg in args)
                {
                    char firstLetter = arg[0];
                    if (firstLetter == '-' || firstLetter == '/')
                        continue;
                    if (arg == System.Windows.Forms.Application.ExecutablePath)
                        continue;
                    if (File.Exists(arg))
                        filesToOpen.Add(arg);
                }
                foreach (object filename in filesToOpen)
                {
                    try
                    {
                        Brivelin.CyCore.Application.DocManager.OpenDocument((string)filename);
                    }
                    catch (Exception ex)
                    {
                        Logging.Log(this, SR.Err2OpenDocumentMainAppMenu,
                            ex.Message, LoggingType.Error);
                    }
                }

                // Finalize layout
                UpdateUI();

                // All done
                return;
            }
            catch (Exception ex)
            {
                Logging.Log(this, SR.ErrReadingCommandLineArguments,
                    ex.Message, LoggingType.Error);
            }
            finally
            {
                bn = false;
            }
        }

        /// <summary>
        /// Hides a toolbar when none of its tools is visible; a toolbar with no tools at all is
        /// hidden too. Toolbars with a visible tool are left as they are, never shown here.
        /// </summary>
        private void InitializeToolBars(UltraToolbar t)
        {
            try
            {
                // turn off toolbars/menus/tools that are not necessary (ie never visible)
                bool bVisible = false;
                foreach (ToolBase tool in t.Tools)
                {
                    if (tool.SharedProps.Visible == true)
                    {
                        bVisible = true;
                        break;
                    }
                }
                if (!bVisible)
                {
                    t.Visible = false;
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Keeps the snap-3D button's check mark equal to whether FindToolHandler returns a handler
        /// for it; Checked is written only when it differs from that result.
        /// </summary>
        private void UpdateSnap3DToolCheck()
        {
            StateButtonTool Snap3DTool = cg.Tools[MDIParent.TOOL_X_SNAP_3D] as StateButtonTool;
            if (Snap3DTool == null)
            {
                return;
            }
            if (FindToolHandler(Snap3DTool) != null)
            {
                if (!Snap3DTool.Checked)
                {
                    Snap3DTool.Checked = true;
                }
            }
            else if (Snap3DTool.Checked)
            {
                Snap3DTool.Checked = false;
            }
        }

        /// <summary>
        /// A 3D child turns 3D snapping on, disables the viewpoints tool and enables the zoom
        /// submenu of the view menu; a 2D child does the reverse. Any other active child, or none,
        /// changes none of these. The snap-3D check and the core notification run in every case,
        /// after the branch.
        /// </summary>
        private void MDIParent_MdiChildActivate(object sender, EventArgs e)
		{
			View3D child =  ActiveMdiChild as View3D;
            ToolBase bottomTool = ch.Tools[MDIParent.TOOL_3D_VIEW_POINTS];

			if (child != null)
			{
				ViewMap3D viewMap =  child.ViewMap as ViewMap3D;
				// Enable the viewpoint tool
				this.Set3DSnapping(true, viewMap);
				bottomTool.SharedProps.Enabled = false; // tool is desactivated, till we find a better way to define snap points in 3D...

				PopupMenuTool viewMenu = cf.Tools[MDIParent.VIEW_TOOLBAR] as PopupMenuTool;
				if (viewMenu != null)
				{
					PopupMenuTool zoom = viewMenu.Tools[MDIParent.VIEW_TOOLBAR_ZOOM_CONTROLS] as PopupMenuTool;

					if (zoom != null)
					{
						zoom.SharedProps.Enabled = true;
					}
				}
			}
			else if (ActiveMdiChild is View2D)
			{
				this.Set3DSnapping(false, null);
                bottomTool.SharedProps.Enabled = true; 

				PopupMenuTool viewMenu = cf.Tools[MDIParent.VIEW_TOOLBAR] as PopupMenuTool;

				if (viewMenu != null)
				{
					PopupMenuTool zoom = viewMenu.Tools[MDIParent.VIEW_TOOLBAR_ZOOM_CONTROLS] as PopupMenuTool;
					if (zoom != null)
					{
						zoom.SharedProps.Enabled = false;
					}
				}
			}

            UpdateSnap3DToolCheck();

            Brivelin.CyCore.Application.OnMdiChildActivate(ActiveMdiChild as IView);
        }

        /// <summary>
        /// A 3D active child shows the 3D view category and hides the control, units, quality,
        /// graphics card and transition categories. Anything else, including no active child, shows
        /// those and hides the 3D view category. Exceptions are swallowed, and the update is still
        /// ended in the finally block.
        /// </summary>
        private void UpdateCategoryTools()
        {
            // Stop the ToolbarsManager from responding to tool changes
            try
            {
                if (!MainToolbarsManager.IsUpdating)
                {
                    MainToolbarsManager.BeginUpdate();
                }

                if (ActiveMdiChild is View3D)
                {
                    RefreshViewBarAndMenu();
                    CategoryVisibleTool(MDIParent.TOOL_ID_N3D_VIEW_CATEGORY, true);
                    CategoryVisibleTool(MDIParent.TOOL_ID_CONTROL_CATEGORY, false);
                    CategoryVisibleTool(MDIParent.TOOL_ID_UNITS_CATEGORY, false);
                    CategoryVisibleTool(MDIParent.TOOL_ID_QUALITY_CATEGORY, false);
                    CategoryVisibleTool(MDIParent.GRAPHICS_CARD_TOOLS, false);
                    CategoryVisibleTool(MDIParent.TOOL_ID_TRANSITION_CATEGORY, false);
                }
                else
                {
                    //2D
                    RefreshViewBarAndMenu();
                    CategoryVisibleTool(MDIParent.TOOL_ID_N3D_VIEW_CATEGORY, false);
                    CategoryVisibleTool(MDIParent.TOOL_ID_CONTROL_CATEGORY, true);
                    CategoryVisibleTool(MDIParent.TOOL_ID_UNITS_CATEGORY, true);
                    CategoryVisibleTool(MDIParent.TOOL_ID_QUALITY_CATEGORY, true);
                    CategoryVisibleTool(MDIParent.GRAPHICS_CARD_TOOLS, true);
                    CategoryVisibleTool(MDIParent.TOOL_ID_TRANSITION_CATEGORY, true);
                }
            }
            catch
            {
                // Make sure the UI is ok
                return;
            }
            finally
            {
                if (MainToolbarsManager.IsUpdating)
                {
                    MainToolbarsManager.EndUpdate();
                }
            }
        }

		/// <summary>
		/// Runs its body once, on the first layout after loading ends. bp is set so later layouts
		/// skip it; the splash form is then made owned by this window, the window is activated and
		/// the splash is closed.
		/// </summary>
		private void MDIParent_Layout(object sender, System.Windows.Forms.LayoutEventArgs e)
		{
            if (bn)
                return;

            if (!bp)
            {
                bp = true;
                if (SplashScreen.SplashForm != null)
                {
                    SplashScreen.SplashForm.Owner = this;
                }

                Activate();
                
                SplashScreen.CloseForm();
            }
        }

        /// <summary>
        /// SevLockHelper.Close runs before either veto below, so it happens even when closing is
        /// later cancelled. Plug-ins are asked first and can cancel, then the core can cancel; only
        /// when neither cancels are the MDI plug-ins told about closing.
        /// </summary>
        private void MDIParent_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
            // Release SevLock, if we have it.
            SevLockHelper.Close();

            // Request the plug-ins about exit
            CancelEventArgs ce = new CancelEventArgs(false);
            Brivelin.CyCore.Application.NotifyPlugInsApplicationClosing(ce);
            if (ce.Cancel)
            {
                e.Cancel = ce.Cancel;
                return;
            }

            Brivelin.CyCore.Application.OnMdiParentClosing(e);
            if (e.Cancel)
            {
                // We have documents with unsaved changes
                return;
            }

            NotifyClosingMDIPlugIns();
        }

        private void MDIParent_Deactivate(object sender, System.EventArgs e)
		{
        }

        /// <summary>
        /// Resets the undo list so only its first item is selected, matching the label text; an
        /// empty list clears the label instead.
        /// </summary>
        private void timer1_Tick(System.Object sender, System.EventArgs e)
        {
            dj.ClearSelected();
            if (dj.Items.Count > 0)
            {
                dj.SetSelected(0, true);
                dk.Text = ResourceHelper.GetString(SR.FLT_RLTS_NO_DATA);
            }
            else
            {
                //no item in listbox
                dk.Text = "";
            }
        }

        private void dataListBox_LostFocus(System.Object sender, System.EventArgs e)
        {
            dj.ClearSelected();
        }

        /// <summary>
        /// Undo runs SelectedIndices.Count + 1 times on the active foil's document; with two items
        /// selected the document is undone three times. The undo popup is closed afterwards.
        /// </summary>
        private void dataListBox_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button != System.Windows.Forms.MouseButtons.Left)
                return;

            // Get the number of selected components in the list box. Since nothing
            // is currently selected, this number represents the number of items the
            // user mouse clicked over
            int numberOfUndos = dj.SelectedIndices.Count + 1;
            // Undo the actions
            for (int i = 0; i < numberOfUndos; ++i)
            {
                Brivelin.CyCore.Application.ActiveFoil.Document.DocUndoManager.Undo();
            }

            // Close the popup
            PopupControlContainerTool popupCont = 
                MainToolbarsManager.Tools[MDIParent.UNDO_MENU_ID] as PopupControlContainerTool;
            popupCont.ClosePopup();

        }

        /// <summary>
        /// Selects items from the top one by one until reaching the item under the pointer, so
        /// hovering the third item leaves items 0 to 2 selected. If the pointer is over no item,
        /// every item ends up selected.
        /// </summary>
        private void dataListBox_MouseMove(object sender, MouseEventArgs e)
        {
            // Clear the current selection 
            dj.ClearSelected();

            Rectangle bound;

            int curItem = 0;
            while (curItem < dj.Items.Count)
            {
                // Select object
                dj.SetSelected(curItem, true);

                // Get the bounding rectangle of the selected items
                bound = dj.GetItemRectangle(curItem);
                if (bound.Contains(e.X, e.Y))
                {
                    break;
                }

                ++curItem;
            }

            // Exactly one selected item shows the FLT_RLTS_NO_DATA text. Any other count,
            // including zero for an empty list, shows the count followed by the UNDO_ACTIONS text;
            // three selected items give "3 " plus that text.
            if (dj.SelectedItems.Count == 1)
            {
                dk.Text = ResourceHelper.GetString(SR.FLT_RLTS_NO_DATA);
            }
            else
            {
                dk.Text = String.Format("{0} {1}",
                    dj.SelectedItems.Count,
                    ResourceHelper.GetString(SR.UNDO_ACTIONS));
            }
        }

        #endregion
    }
}
