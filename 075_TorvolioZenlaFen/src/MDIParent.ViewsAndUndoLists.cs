/*
 * Connects plug-in data and views to the main window: it builds ribbon tabs and groups from tab
 * data, and it adds, removes and enables plug-in menu entries through the dh list, where each item
 * holds a menu tool and a map from entry tools to entries. It also recreates and closes document
 * views and custom views, and keeps the undo and redo item lists (ex, fb) in step with the "undo"
 * and "redo" tools in fn.Tools. The start-up helpers register file loaders and writers, build the
 * language menu from the folders beside the executable, and run a named pipe server on a
 * background thread. That server stores received text in df and posts message dc to the form on
 * the UI thread.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Threading;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Shared;
using Infragistics.Win;
using Microsoft.Win32;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Export;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyVisu;
using Torvolio.CyPlugIn;
using Torvolio.BrasaVelLibrary;

namespace Torvolio.ZenlaFen
{
	public partial class MDIParent : Form, IMDIParent
	{
		#region Public methods
		/// <summary>
		/// The tab is created only if its RibbonId is missing. Each group is reused when its
		/// GroupId already exists, so calling this again with the same data adds tools to the
		/// existing groups.
		/// </summary>
		public void AddRibbonTabWithExistingTools(RibbonTabData ribbonTabData)
		{
			RibbonTab ribbonTab;
			if (!fn.Ribbon.Tabs.Exists(ribbonTabData.RibbonId))
			{
				ribbonTab = new RibbonTab(ribbonTabData.RibbonId)
				{
					Caption = ribbonTabData.RibbonText
				};
				fn.Ribbon.Tabs.Add(ribbonTab);
			}
			// Looked up after the possible add, so the code below works on the registered tab
			// whether it was just created or already existed.
			ribbonTab = fn.Ribbon.Tabs[ribbonTabData.RibbonId];
			foreach (RibbonGroupData groupData in ribbonTabData.Groups)
			{
				RibbonGroup ribbonGroup = null;
				if (!ribbonTab.Groups.Exists(groupData.GroupId))
				{
					ribbonGroup = new RibbonGroup(groupData.GroupId)
					{
						Caption = groupData.GroupText
					};
					ribbonTab.Groups.Add(ribbonGroup);
				}
				else
				{
					ribbonGroup = ribbonTab.Groups[groupData.GroupId];
				}

				foreach (MenuEntry menuEntry in groupData.MenuEntries)
				{
					string idlocal0 = menuEntry.EntryID.ToString();
					// Menu entries are not created here; a tool keyed by the entry's Guid string
					// must already be registered in fn.Tools.
					ribbonGroup.Tools.Add(fn.Tools[idlocal0]);
				}
				foreach (ToolsData toolsData in groupData.ToolsDataList)
				{
					string idlocal1 = toolsData.ToolID.ToString();
					// Unlike menu entries, missing tools are created first by
					// PlugInMenubarInsertTool, so the indexer below finds them; the addedAsRes
					// result is not used.
					if (!fn.Tools.Exists(idlocal1))
					{
						bool addedAsRes = false;
						PlugInMenubarInsertTool(ref addedAsRes, ribbonTabData.ToolsImageList, toolsData, default(ApplicationRibbonTabs), null);
					}
					ribbonGroup.Tools.Add(fn.Tools[idlocal1]);
				}
				// The Contains check keeps ds free of duplicates when the same group data is
				// passed again.
				if (!this.ds.Contains(groupData))
					this.ds.Add(groupData);
			}
		}

		/// <summary>
		/// Removes the first dh item whose tool key equals the menu Guid string from ei.Tools,
		/// fn.Tools and dh. An unknown Guid does nothing.
		/// </summary>
		public void PlugInMenubarRemoveMenu(Guid menuID)
		{
			if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
			string menuIDKey = menuID.ToString();
			foreach (MenuToolMapEntry menuMapEntry in dh)
			{
				if (menuIDKey == menuMapEntry.tool.Key)
				{
					ei.Tools.Remove(menuMapEntry.tool);
					fn.Tools.Remove(menuMapEntry.tool);
					// The loop is left right after removing from dh, so the list just changed is
					// not enumerated further.
					dh.Remove(menuMapEntry);
					break;
				}
			}
		}

		/// <summary>
		/// Fügt dem Menü Einträge hinzu.
		/// </summary>
		/// <param name="menuID"></param>
		/// <param name="entryImages"></param>
		/// <param name="menuEntryList"></param>
		public void PlugInMenubarAddMenuEntries(
			Guid menuID,
			ImageList entryImages,
			MenuEntryList menuEntryList)
		{
			if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
			if (entryImages == null) throw new BaseArgumentNullException("entryImages");
			if (menuEntryList == null) throw new BaseArgumentNullException("menuEntryList");

			// Menus are matched here by the stored menuID, while the remove and enable methods
			// match by the tool's Key string.
			MenuToolMapEntry menuTool = null;
			foreach (MenuToolMapEntry mTool in dh)
			{
				if (menuID == mTool.menuID)
				{
					menuTool = mTool;
					break;
				}
			}

			if (menuTool != null)
			{
				PopupMenuTool popupMenuTool = menuTool.tool as PopupMenuTool;
				// If no menu is found, or its tool is not a popup menu, the call does nothing.
				if (popupMenuTool == null) return;

				foreach (MenuEntry menuEntry in menuEntryList)
				{
					// Tool für den Eintrag erzeugen
					ToolBase menuEntryTool = AddMenuEntryAsTool(
						menuEntry, entryImages, menuTool.toolMenuEntryMap);
					if (menuEntryTool != null)
					{
						// Tool im Menü einfügen
						popupMenuTool.Tools.AddTool(menuEntryTool.Key);
						// The tool is read back from the menu because IsFirstInGroup is an
						// instance property of this placement, not a shared property of the tool.
						ToolBase insertedMENuTool = popupMenuTool.Tools[menuEntryTool.Key];
						if (insertedMENuTool != null && insertedMENuTool.InstanceProps != null)
							insertedMENuTool.InstanceProps.IsFirstInGroup = menuEntry.FirstInGroup;
					}
				}
			}
		}

		/// <summary>
		/// Finds the menu by key, then the entry tool by key inside that menu's map. It removes the
		/// tool from its owning popup, from fn.Tools and from the map. Unknown ids do nothing.
		/// </summary>
		public void PlugInMenubarRemoveEntry(Guid menuID, Guid menuEntryID)
		{
			if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
			if (menuEntryID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuEntryID");

			string menuIDKey = menuID.ToString();
			foreach (MenuToolMapEntry menuMapEntry in dh)
			{
				if (menuIDKey == menuMapEntry.tool.Key)
				{
					string menuEntryIDKey = menuEntryID.ToString();
					foreach (KeyValuePair<ToolBase, MenuEntry> toolMenuEntryKVP in menuMapEntry.toolMenuEntryMap)
					{
						ToolBase currentMenuTool = toolMenuEntryKVP.Key;
						if (currentMenuTool.Key == menuEntryIDKey)
						{
							// If the owner is not a popup menu, the tool is still removed from
							// fn.Tools and the map.
							PopupMenuTool menu = currentMenuTool.Owner as PopupMenuTool;
							if (menu != null)
								menu.Tools.Remove(currentMenuTool);
							fn.Tools.Remove(currentMenuTool);
							menuMapEntry.toolMenuEntryMap.Remove(toolMenuEntryKVP);
							// Returning right after changing the map stops its enumeration at
							// once.
							return;
						}
					}
				}
			}
		}

		public void PlugInMenubarEnableEntry(Guid menuID, Guid menuEntryID, bool enable)
		{
			if (menuID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuID");
			if (menuEntryID == Guid.Empty) throw new BaseArgumentException("Invalid Guid (Guid is empty).", "menuEntryID");

			string menuIDKey = menuID.ToString();
			foreach (MenuToolMapEntry menuMapEntry in dh)
			{
				if (menuIDKey == menuMapEntry.tool.Key)
				{
					string menuEntryIDKey = menuEntryID.ToString();
					foreach (KeyValuePair<ToolBase, MenuEntry> toolMenuEntryKVP in menuMapEntry.toolMenuEntryMap)
					{
						ToolBase currentMenuTool = toolMenuEntryKVP.Key;
						if (currentMenuTool.Key == menuEntryIDKey)
						{
							// SharedProps applies to every instance of the tool, so the entry is
							// enabled or disabled wherever it appears.
							currentMenuTool.SharedProps.Enabled = enable;
							return;
						}
					}
				}
			}
		}

		public void TaskbarAddEntry(Guid entryGuid, string entryText, Image entryImage)
		{
		}

		public void TaskbarRemoveEntry(Guid entryGuid)
		{
		}

		/// <summary>
		/// Opens a view for the specific view type
		/// and document.
		/// </summary>
		/// <param name="document">document which should be opened</param>
		/// <param name="viewMan">view manager</param>
		/// <param name="viewGuid">view type which will be opened</param>
		/// <param name="formProps">form properties for the view</param>
		/// <param name="activeFoilGuid">foil which should be active</param>
		/// <param name="viewFoil">view foil</param>
		/// <returns>IView interface to the view</returns>
		public IView RecreateView(
			Document document,
			ViewMan viewMan,
			Guid viewGuid,
			CyFormProps formProps,
			Guid activeFoilGuid,
			BView viewFoil)
		{
			// Returns null when a required argument is missing. It also returns null when viewMan
			// is neither ViewMan2D nor ViewMan3D, because childView stays null.
			if (document == null || viewMan == null || viewFoil == null) return null;
			MDIChild childView = null;
			if (viewMan is ViewMan2D)
			{
				childView = new View2D(this, document, viewMan as ViewMan2D, viewGuid, formProps);
			}
			if (viewMan is ViewMan3D)
			{
				childView = new View3D(this, document, viewMan as ViewMan3D, viewGuid, formProps);
			}

			if (childView != null)
			{
				// active foil
				BFoil activeFoil = document.FindBaseObjectByGuid(activeFoilGuid) as BFoil;
				// If the Guid does not resolve to a BFoil, the first selectable foil in the
				// document group becomes active. If there is none, ActiveFoil is set to null.
				if (activeFoil == null)
				{
					// find a valid foil to be active
					foreach (IBaseObject candidate in document.DocumentGroup.BaseObjectList)
					{
						BFoil candidateFoil = candidate as BFoil;
						if (candidateFoil != null && candidateFoil.IsSelectable)
						{
							activeFoil = candidateFoil;
							break;
						}
					}
				}
				childView.ViewMap.ActiveFoil = activeFoil;
				childView.ViewMap.ViewFoil = viewFoil;

				// The view is registered with the document before it is shown.
				document.Views.Add(childView);
				// A null formProps means show the view. Saved props with Visible false call
				// OnInvisibleRecreation instead, so the view exists but stays hidden.
				if (formProps != null)
				{
					if (formProps.Visible)
						childView.Show();
					else
						childView.FormProps.OnInvisibleRecreation();
				}
				else
					childView.Show();
			}
			return childView;
		}

		/// <summary>
		/// Closes a view
		/// </summary>
		/// <param name="view"></param>
		public void CloseView(IView view)
		{
			foreach (Form mdiChild in this.MdiChildren)
			{
				// Reference comparison: only an MDI child that is the very same object as view is
				// closed; anything else is ignored.
				if ((object)mdiChild == (object)view)
				{
					mdiChild.Close();
				}
			}
		}

		/// <summary>
		/// Displays a custom view
		/// </summary>
		/// <param name="childView"></param>
		public void AddCustomView(CyBaseChild childView)
		{
			// A view already in ct is made visible and brought to the front rather than added and
			// shown a second time.
			foreach (CyBaseChild childElement in ct)
			{
				if (childElement == childView)
				{
					childElement.Visible = true;
					childElement.BringToFront();
					return;
				}
			}
			ct.Add(childView);
			childView.Show();
		}

		/// <summary>
		/// Closes custom views
		/// </summary>
		/// <param name="childView"></param>
		public void RemoveCustomView(CyBaseChild childView)
		{
			// Only views held in ct are closed; this method does not remove them from ct.
			foreach (CyBaseChild childElement in ct)
			{
				if (childElement == childView)
				{
					childElement.Close();
					return;
				}
			}
		}

		/// <summary>
		/// Inserts an element to the undo ListBox
		/// </summary>
		/// <param name="undoText">Element to be inserted</param>
		public void AddToUndoListBox(string undoText)
		{
			// New text goes to index 0, so the newest action is at the top. A null text is
			// skipped, but the undo tool is still enabled.
			if (undoText != null)
				ex.Items.Insert(0, undoText);
			EnableUndoButton(true);
		}

		/// <summary>
		/// Inserts a new element to the redo ListBox
		/// </summary>
		/// <param name="redoText">Element to be inserted</param>
		public void AddToRedoListBox(string redoText)
		{
			if (redoText != null)
				fb.Items.Insert(0, redoText);
			EnableRedoButton(true);
		}

		/// <summary>
		/// Removes element from undo list box
		/// </summary>
		/// <param name="index">Index of the element to be removed</param>
		public void RemoveFromUndoListBox(int index)
		{
			// A negative index skips removal, but the count check still runs. For example,
			// RemoveFromUndoListBox(-1) on an empty list just disables the undo tool.
			if (index >= 0)
				ex.Items.RemoveAt(index);
			if (ex.Items.Count == 0)
				EnableUndoButton(false);
		}

		/// <summary>
		/// Removes element from redo list box
		/// </summary>
		/// <param name="index">Index of the element to be removed</param>
		public void RemoveFromRedoListBox(int index)
		{
			if (index >= 0)
				fb.Items.RemoveAt(index);
			// The redo tool is disabled once the last item is gone, which keeps it matched with
			// the list contents.
			if (fb.Items.Count == 0)
				EnableRedoButton(false);
		}

		/// <summary>
		/// Clears the undo list box
		/// </summary>
		public void ClearUndoListBox()
		{
			ex.Items.Clear();
			EnableUndoButton(false);
		}

		/// <summary>
		/// Clears the redo list box
		/// </summary>
		public void ClearRedoListBox()
		{
			fb.Items.Clear();
			EnableRedoButton(false);
		}

		/// <summary>
		/// Enables the undo button
		/// </summary>
		/// <param name="enabled">Enable or disable undo button</param>
		public void EnableUndoButton(bool enabled)
		{
			// The tools are looked up by the fixed keys "undo" and "redo"; the Add, Remove and
			// Clear methods above all go through these two setters.
			fn.Tools["undo"].SharedProps.Enabled = enabled;
		}

		/// <summary>
		/// Enables the redo button
		/// </summary>
		/// <param name="enabled">Enable or disable redo button</param>
		public void EnableRedoButton(bool enabled)
		{
			fn.Tools["redo"].SharedProps.Enabled = enabled;
		}
		#endregion

		#region UnPinDockManager
		/// <summary>
		/// Unpins all the panes of the dock manager
		/// so that the TORVOLIO window takes up most of the space
		/// </summary>
		public void UnPinDockManager()
		{
			// Only panes of the first dock area are unpinned; panes in any other area keep their
			// state.
			foreach (DockableControlPane pane in fe.DockAreas[0].Panes)
			{
				pane.Pinned = false;
			}
		}
		#endregion

		#region Helper methods
		/// <summary>
		/// Application.MDIParent is set before any loaders or writers are registered. Reports get
		/// only a writer and report templates only a loader. Because the event handlers are
		/// attached with +=, calling this twice would subscribe them twice.
		/// </summary>
		private void RegisterFileTypeHandlers()
		{
			Torvolio.CyCore.Application.MDIParent = this;
			IORegister documentRegister = IOManager.IORegistry[CyFileType.Document];
			documentRegister.Loaders.Add(new DocumentLoader());
			documentRegister.Writers.Add(new DocumentWriter());

			IORegister symbolRegister = IOManager.IORegistry[CyFileType.Symbol];
			symbolRegister.Loaders.Add(new SymbolLoader());
			symbolRegister.Writers.Add(new SymbolWriter());

			IORegister reportRegister = IOManager.IORegistry[CyFileType.Report];
			reportRegister.Writers.Add(new ReportWriter(new ReportData(), false));

			IORegister templateRegister = IOManager.IORegistry[CyFileType.ReportTemplate];
			templateRegister.Loaders.Add(new ReportTemplateLoader());

			IORegister brasaVelLibRegister = IOManager.IORegistry[CyFileType.CyLibrary];
			brasaVelLibRegister.Loaders.Add(new Torvolio.BrasaVelLibrary.Loader());
			brasaVelLibRegister.Writers.Add(new Torvolio.BrasaVelLibrary.Writer());

			IORegister groupRegister = IOManager.IORegistry[CyFileType.ObjectGroup];
			groupRegister.Loaders.Add(new ObjectGroupLoader());
			groupRegister.Writers.Add(new ObjectGroupWriter());

			// for design synthesis
			AECManager.Initialize();

			// wire document loaded event
			Torvolio.CyCore.Application.DocManager.DocumentLoaded +=
				new DocumentEventHandler(DocManager_DocumentLoaded);

			// wire document written event
			Torvolio.CyCore.Application.DocManager.DocumentWritten +=
				new DocumentEventHandler(DocManager_DocumentWritten);
		}

		private void InitializeLanguagesMenu()
		{
			// disable events
			fn.EventManager.SetEnabled(ToolbarEventIds.AfterToolCloseup, false);
			try
			{
				// create the toolbar and language menu
				PopupMenuTool menu = fn.Tools["Language"] as PopupMenuTool;
				if (menu != null)
				{
					// get the current language
					string currenLanguage = RegistryAccess.GetStringRegistryValue("Language", GlobalConfig.LanguageDefault);

					// get all available languages
					CultureInfo[] cultureInfos = CultureInfo.GetCultures(CultureTypes.SpecificCultures);
					// Each subdirectory of the executable's folder counts as a candidate language,
					// by folder name. For example, a folder "de-DE" matches the specific culture
					// "de-DE", while a neutral folder "de" matches nothing, because only specific
					// cultures are enumerated.
					string[] languages = Directory.GetDirectories(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath));
					List<string> uiLanguages = new List<string>(languages);
					for (int i = 0; i < uiLanguages.Count; i++)
						uiLanguages[i] = Path.GetFileName(uiLanguages[i]);

					// en-US dll might not be present, add the language to be safe
					if (!uiLanguages.Contains(GlobalConfig.LanguageDefault))
						uiLanguages.Insert(0, GlobalConfig.LanguageDefault);

					for (int index = 0; index < cultureInfos.Length; index++)
					{
						for (int i = 0; i < uiLanguages.Count; i++)
						{
							if (Path.GetFileName(uiLanguages[i]) == cultureInfos[index].Name)
							{
								// add a button command for each language supported
								StateButtonTool stateButtonTool = new StateButtonTool(cultureInfos[index].Name);
								stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
								stateButtonTool.SharedProps.Caption = cultureInfos[index].DisplayName;
								// The Exists checks keep a repeated call from adding the same
								// language tool twice.
								if (!fn.Tools.Exists(stateButtonTool.Key))
									fn.Tools.Add(stateButtonTool);
								if (!menu.Tools.Exists(stateButtonTool.Key))
									menu.Tools.Add(stateButtonTool);
								// menu.Tag keeps the key of the checked language, read from the
								// registry or the default.
								if (cultureInfos[index].Name == currenLanguage)
								{
									// default language
									menu.Tag = stateButtonTool.Key;
									stateButtonTool.Checked = true;
								}
								// After a match, the inner loop stops, so each culture yields at
								// most one button.
								break;
							}
						}
					}
				}
			}
			catch (Exception e)
			{
				// Errors are only logged; the menu keeps whatever buttons were added before the
				// failure.
				Logging.Log(this, "InitializeLanguagesMenu", e.Message, LoggingType.Error);
			}
			finally
			{
				// re-enable events
				fn.EventManager.SetEnabled(ToolbarEventIds.AfterToolCloseup, true);
			}
		}

		/// <summary>
		/// Runs forever on the worker thread and serves one client at a time. An exception while
		/// reading or handing on one client's message is logged and the next client is awaited;
		/// any other exception, or an Invoke after the form is gone, ends the loop and the thread.
		/// </summary>
		private void StartPipe()
		{
			try
			{
				this.dd = new ManagedPipe(
					"CyViewerTransfer", ManagedPipe.ManagedPipeType.MessageBased, ManagedPipe.BlockingMode.ServerBlocking, 4096);
				this.dd.Open();
				while (true)
				{
					this.dd.WaitForClientToConnect();
					try
					{
						string data = this.dd.Receive();
						if (data != null)
						{
							// The text is stored in df on the worker thread. Invoke then runs
							// PostMessage on the UI thread, which queues message dc to the form
							// with wParam 1.
							df = data;
							this.Invoke((MethodInvoker)delegate()
							{
								User32Api.PostMessage(this.Handle, dc, 1, 0);
							});
						}
					}
					catch (Exception e)
					{
						Logging.Log(this, "StartPipe", e.Message, LoggingType.Error);
						if (IsDisposed)
							break;
					}
					// The client is disconnected after each message, even after a logged error, so
					// WaitForClientToConnect can accept the next one.
					this.dd.DisconnectClient();
				}
			}
			catch
			{
				// ignore
			}
		}

		private void StartWorkerThread()
		{
			try
			{
				// As a background thread it does not keep the process alive once the foreground
				// threads end. A failure to start it is ignored.
				this.de = new Thread(new ThreadStart(StartPipe))
				{
					IsBackground = true
				};
				this.de.Start();
			}
			catch
			{
				//Ignore
			}
		}

		private void InitializeAppLogos()
		{
			Icon = VersionResources.AppIcon;
			this.Text = VersionResources.Caption;
			this.BackgroundImage = VersionResources.Background;
			// The ribbon's application button image is replaced only when a version image is
			// provided.
			if (VersionResources.ApplicationMenuButtonImage != null)
				fn.Ribbon.ApplicationMenuButtonImage = VersionResources.ApplicationMenuButtonImage;
		}

		private void AbortToolAction()
		{
			try
			{
				// Only an active MDIChild has its document's tools aborted; with no such child
				// nothing happens. Errors are shown in a message box.
				MDIChild childView = ActiveMdiChild as MDIChild;
				if (childView != null)
				{
					Document document = childView.Document;
					document.ToolStack.AbortAllTools();
				}

			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
			}
		}

		private void InvokeToolClickHandler(ToolsData toolsData, CategoryToolsData categoryToolsData)
		{
			if (toolsData == null) throw new BaseArgumentNullException("tool");
			try
			{
				// Any exception from the plug-in's handler is shown and logged. The plug-in's
				// category name is used, or the "strUnknown" text when that name is not available.
				toolsData.DefaultRightClickHandler();
			}
			catch (Exception e)
			{
				string categoryName = ResourceHelper.GetString("strUnknown");
				if (categoryToolsData != null && categoryToolsData.CategoryPlugIn != null && categoryToolsData.CategoryPlugIn.Name != null)
				{
					categoryName = categoryToolsData.CategoryPlugIn.Name;
				}

				string caption = ResourceHelper.GetString("strPlugInExceptionTitle");
				// The format string receives the category name, the exception message and the
				// stack trace, in that order.
				string message = string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), categoryName,
					e.Message, e.StackTrace);
				MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
				Logging.Log(this, message, LoggingType.Error);
			}
		}

		private void InvokeToolClickHandler(object clickHandler, IView view, Guid elementID, CategoryToolsData categoryToolsData, ToolsData toolsData)
		{
			if (clickHandler == null) throw new BaseArgumentNullException("clickHandler");
			// du is set before the handler runs, so it holds this element id even if the handler
			// throws.
			du = elementID.ToString();
			try
			{
				// Dispatch is by delegate type; a handler of any other type is silently ignored.
				if (clickHandler is Torvolio.CyCore.PlugIn.ToolClickEventHandler)
				{
					// make sure the element is visible in the viewport if necessary
					if (toolsData != null)
						toolsData.EnsureObjectVisibility(view);

					Torvolio.CyCore.PlugIn.ToolClickEventHandler toolClickEventHandler = clickHandler as Torvolio.CyCore.PlugIn.ToolClickEventHandler;
					// With UseIdAsParentId set, the handler receives the tool's own ToolID instead
					// of elementID.
					if (toolsData != null && toolsData.UseIdAsParentId)
						toolClickEventHandler(view, toolsData.ToolID);
					else
						toolClickEventHandler(view, elementID);
				}
				else if (clickHandler is ToolRightClickEventHandler)
				{
					ToolRightClickEventHandler toolRightClickEventHandler = clickHandler as ToolRightClickEventHandler;
					// Right-click handlers always receive elementID and skip the visibility step.
					toolRightClickEventHandler(view, elementID);
				}
			}
			catch (Exception ex)
			{
				string categoryName = ResourceHelper.GetString("strUnknown");
				if (categoryToolsData != null && categoryToolsData.CategoryPlugIn != null && categoryToolsData.CategoryPlugIn.Name != null)
				{
					categoryName = categoryToolsData.CategoryPlugIn.Name;
				}

				string caption = ResourceHelper.GetString("strPlugInExceptionTitle");
				string message = string.Format(ResourceHelper.GetString("strPlugInExceptionMsg"), categoryName,
					ex.Message, ex.StackTrace);
				MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
				Logging.Log(this, message, LoggingType.Error);
			}
		}
		#endregion
	}
}
