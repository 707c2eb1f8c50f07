namespace Brivelin.ZenlaFen
{
	#region Using Statements

	using System;
	using System.IO;
	using System.Collections.Generic;
	using System.Drawing;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Globalization;
	using System.Runtime.InteropServices;
	using System.Text;
	using System.Threading;
	using System.Windows.Forms;

	using Brivelin.CyCore;
	using Brivelin.CyCore.PlugIn;
	using Brivelin.CyCore.Settings;
	using Brivelin.PrilaZo;
	using Brivelin.PrilaZo.Configuration;
	using Brivelin.PrilaZo.IO;
	using Brivelin.PrilaZo.Win32;

	using Infragistics.Win;
	using Infragistics.Win.UltraWinToolbars;
	using Infragistics.Win.UltraWinStatusBar;
	using Infragistics.Win.UltraWinTabbedMdi;

	#endregion //Using Statements

	/// <summary>
	/// The class managing the application mdi form.
	/// </summary>
	public partial class MDIParent : System.Windows.Forms.Form, Brivelin.CyCore.IMDIParent
	{
		#region Other

		internal bool RightsToFilePathSearchBox { get { return true; } }

		#endregion

		#region Methods/Functions

		/// <summary>
		/// Checking the current application UI language and
		/// if it matches one of the directories translate their tool names.
		/// </summary>
		private void InitializeLanguageMenu()
		{
			// ToolClick events stay off while the language buttons are created and checked, so
			// setting Checked does not run the language-change handler. The finally block turns
			// them back on even if building fails.
			MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, false);
			try
			{
                if (MainToolbarsManager.Tools[Brivelin.ZenlaFen.Modules.cnstMSMenuEleven] is PopupMenuTool languageMenu)
				{
					// Get the current culture from the registry.
					string currentCulture =
						CultureInfo.CurrentCulture.Name;
					// A language stored in the registry overrides the system culture, and the
					// system culture is the fallback when nothing is stored.
					currentCulture =
						RegistryAccess.GetStringRegistryValue(
							Brivelin.ZenlaFen.Modules.cnstMSMenuEleven, currentCulture);

					// Get a list of all the culture directories under the application .exe.
					CultureInfo[] cultures =
						CultureInfo.GetCultures(CultureTypes.SpecificCultures);
					// Each subfolder next to the executable may hold a culture's resources. Only
					// cultures with a matching folder name get a menu entry.
					List<string> languageDirs =
					new List<string>(System.IO.Directory.GetDirectories(
						Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)));
					for (int i = 0; i < languageDirs.Count; i++)
					{
						// This keeps only the folder name, for example "de-DE", so it can be
						// compared with CultureInfo.Name.
						languageDirs[i] = Path.GetFileName(languageDirs[i]);
					}
					// The running culture is always offered, even without a resource folder, so
					// the user can switch back to it.
					if (languageDirs.Contains(CultureInfo.CurrentCulture.Name) == false)
					{
						languageDirs.Insert(0, CultureInfo.CurrentCulture.Name);
					}

					// Build up the menu.
					for (int i = 0; i < cultures.Length; i++)
					{
						// The outer loop runs over cultures, so menu order follows
						// CultureInfo.GetCultures and not the folder order.
						foreach (string langDir in languageDirs)
						{
							// Is there a directory with the culture name?
							// If not don't add an item.
							if (Path.GetFileName(langDir) == cultures[i].Name)
							{
								StateButtonTool buttonTool =
									new StateButtonTool(cultures[i].Name);
								buttonTool.MenuDisplayStyle =
									StateButtonMenuDisplayStyle.DisplayToolImage;
								buttonTool.SharedProps.Caption = cultures[i].DisplayName;

								// Add it to the languageMenu.
								int toolIndex =
									MainToolbarsManager.Tools.Add(buttonTool);
								int languageToolIndex =
									languageMenu.Tools.Add(buttonTool);


								// If this is the current language, then check it.
								if (cultures[i].Name == currentCulture)
								{
									// The menu's Tag holds the key of the checked language, which
									// is the culture name.
									languageMenu.Tag = buttonTool.Key;
									buttonTool.Checked = true;
								}
								// Once a culture has matched a folder, no more folders are
								// checked, so each culture is added at most once.
								break;
							}
						}
					}
				}
			}
			catch (Exception e)
			{
				Logging.Log(this,
					Brivelin.ZenlaFen.Modules.cnstMGN009InitializingLanguageDirectoryItemsInTheApplicationsLanguagePopupMenuFailed,
					e.Message, LoggingType.Error);
			}
			finally
			{
				MainToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, true);
			}
		}

		/// <summary>
		/// Sets up a separate thread to handle command lines sent from other application instances.
		/// </summary>
		private void TakePipeCommands()
		{
			try
			{
				// This is the server end of the pipe and it blocks while it waits. Messages are
				// read with a 4096 byte buffer.
				bh = new ManagedPipe(Brivelin.ZenlaFen.Modules.cnstMSZenlaFenOneService, ManagedPipe.ManagedPipeType.Server, ManagedPipe.BlockingMode.Wait, 4096u);
				bh.Open();

				// This loop runs for the life of the thread. An exception while reading or
				// dispatching one client's command is logged, that client is disconnected and the
				// next one is awaited; a failure to wait for a client ends the loop.
				while (true)
				{
					bh.WaitForClientToConnect();
					try
					{
						string msg = bh.Receive();
						if (msg != null)
						{
							// bj is set before the Invoke and read by PipeCommand. Invoke waits until
							// the UI thread has finished, so the next message cannot overwrite bj
							// while it is still in use.
							bj = msg;
							// Invoke moves PipeCommand onto the UI thread, because form controls may
							// only be touched there.
							object o = Invoke(new MethodInvoker(PipeCommand));
						}
					}
					catch (Exception e)
					{
						Logging.Log(this, e.Message, LoggingType.Error);
						if (IsDisposed)
						{
							break;
						}
					}

					// The current client must be disconnected before WaitForClientToConnect can
					// accept the next instance.
					bh.DisconnectClient();
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, e.Message, LoggingType.Error);
			}
		}

		/// <summary>
		/// This sets up a thread to allow our application to receive commands from other interested applications.
		/// </summary>
		private void ServeRequestPipeCommands()
		{
			try
			{
				bi = new Thread(TakePipeCommands);
				// A background thread does not keep the process alive, so the blocking wait does
				// not stop the application from closing.
				bi.IsBackground = true;
				bi.Start();
			}
			catch
			{
			}
		}

		/// <summary>
		/// Sets the title and icon of the application.
		/// </summary>
		private void SetTitleAndIcon()
		{
			this.Icon = VersionResources.AppIcon;
			this.Text = Brivelin.CyCore.Application.GetTitleBar;
			this.BackgroundImage = VersionResources.Background;

		}

		/// <summary>
		/// Abort all running tools.
		/// </summary>
		private void AbortAllTools()
		{
			try
			{
				MDIChild activeChild = (ActiveMdiChild as MDIChild);
				if (activeChild != null)
				{
					activeChild.Document.ToolStack.AbortAllTools();
				}
			}
			catch (Exception excp)
			{
				// The message is shown to the user but not logged.
				DialogResult result =
						MessageBox.Show(excp.Message);
			}
		}

		#region Tool Handler Methods


		/// <summary>
		/// Calls the default right click handler for the given tool.
		/// </summary>
		/// <param name="fileTools"></param>
		private void CallDefaultRightClick(
			ToolsData fileTools, CategoryToolsData shell)
		{
			if (fileTools == null)
			{
				// This is thrown outside the try, so a null argument goes to the caller instead of
				// the plug-in error dialog.
				throw new BaseArgumentNullException(Brivelin.ZenlaFen.Modules.cnstMGN007fileTools);
			}
			try
			{
				fileTools.DefaultRightClickHandler();
			}
			catch (Exception e)
			{
				string categoryName =
					ResourceHelper.GetString(Brivelin.ZenlaFen.Modules.cnstMGN001Application);
				// If the plug-in or its name is missing, the dialog uses the generic application
				// caption.
				if (shell != null && shell.CategoryPlugIn != null)
				{
					if (shell.CategoryPlugIn.Name != null)
					{
						categoryName = shell.CategoryPlugIn.Name;
					}
				}

				string pluginName =
					ResourceHelper.GetString(Brivelin.ZenlaFen.Modules.cnstMGN002Plugin);
				string rightClickError =
					String.Format(ResourceHelper.GetString(Brivelin.ZenlaFen.Modules.cnstMScnstMGN290a01t01c00x00MGN0161414FailedWhenTheErrorCausedAnExceptA899P24cnstMGN003),
					categoryName, e.Message, e.StackTrace);
				DialogResult result =
					MessageBox.Show(rightClickError, pluginName,
					MessageBoxButtons.OK, MessageBoxIcon.Error);

				Brivelin.PrilaZo.Logging.Log(this, rightClickError, LoggingType.Error);
			}
		}

		/// <summary>
		/// Sends the data to the tools handler methods.  Either right
		/// click or click.
		/// </summary>
		/// <param name="data">Normally an EventArgs that is a tool handler.</param>
		/// <param name="visu">The view.</param>
		/// <param name="guid">A Guid containing the geometry, null.</param>
		private void HandleToolClickEvents(object data,
			IView visu, Guid guid,
			CategoryToolsData shell, ToolsData fileTools)
		{
			if (data == null)
			{
				// This is thrown outside the try, so the caller sees it directly.
				throw new BaseArgumentNullException(Brivelin.ZenlaFen.Modules.cnstMSCnstMGN016data);
			}
			try
			{
				// Now we need to strip the eventlist.
				if (data is ToolClickEventHandler)
				{
					// Make sure the object is visible.
					if (fileTools != null)
					{
						// Visibility is only ensured for a left click. A right-click handler is
						// called without it.
						fileTools.EnsureObjectVisibility(visu);
					}

					((ToolClickEventHandler)data)(visu, guid);
				}
				else if (data is ToolRightClickEventHandler)
				{
					((ToolRightClickEventHandler)data)(visu, guid);
				}
			}
			catch (Exception e)
			{
				string categoryName =
					ResourceHelper.GetString(Brivelin.ZenlaFen.Modules.cnstMGN001Application);
				if (shell != null && shell.CategoryPlugIn != null)
				{
					if (shell.CategoryPlugIn.Name != null)
					{
						categoryName = shell.CategoryPlugIn.Name;
					}
				}

				string pluginName =
					ResourceHelper.GetString(Brivelin.ZenlaFen.Modules.cnstMGN002Plugin);
				string handlerRightClickError =
					String.Format(ResourceHelper.GetString(Brivelin.ZenlaFen.Modules.cnstMScnstMGN290a01t01c00x00MGN0161414FailedWhenTheErrorCausedAnExceptA899P24cnstMGN003),
					categoryName, e.Message, e.StackTrace);
				DialogResult result =
					MessageBox.Show(handlerRightClickError, pluginName,
					MessageBoxButtons.OK, MessageBoxIcon.Error);

				Logging.Log(this, handlerRightClickError, LoggingType.Error);
			}
		}

		#endregion //Tool Handler Methods

		/// <summary>
		/// Build the left file bar, the main toolbar, and other
		/// related toolbar tools.
		/// </summary>
		/// <param name="imagelist"></param>
		/// <param name="file"></param>
		/// <param name="firstimage"></param>
		/// <param name="imageDic">
		/// Null if the images in the image list are small images.
		/// Not null if there are large images associated with them.
		/// </param>
		private void BuildVisibleTools(ref bool firstimage,
			ImageList imagelist, ToolsData file,
			CategoryToolsData.LargeImageDic imageDic = null)
		{
			ToolBase tool;
			Infragistics.Win.Appearance leftBarTools = new Infragistics.Win.Appearance();
			#region Infragistics.Win.Appearance leftBarTools = new Infragistics.Win.Appearance();
			// Tools of an unknown type are skipped before anything is added to the manager.
			if (file.ToolType == ToolsData.TypeOfTool.CheckButton)
			{
				tool = new StateButtonTool(file.ToolID.ToString());
			}
			else if (file.ToolType == ToolsData.TypeOfTool.Button)
			{
				tool = new ButtonTool(file.ToolID.ToString());
			}
			else if (file.ToolType == ToolsData.TypeOfTool.PopupMenu)
			{
				tool = new PopupMenuTool(file.ToolID.ToString());
				if (tool is PopupMenuTool)
				{
					((PopupMenuTool)tool).DropDownArrowStyle = DropDownArrowStyle.None;
				}
			}
			else
			{
				return;
			}

			// ToolImageIndex must be a valid index into imagelist, because a bad index throws here
			// and no tool is created.
			leftBarTools.Image = imagelist.Images[file.ToolImageIndex];

			tool.SharedProps.AppearancesSmall.Appearance = leftBarTools;
			#endregion //Setting tool appearance

			#region Setting the large image
			if (imageDic != null)
			{
				tool.SharedProps.AppearancesLarge.Appearance.Image = GetLargeImage(imageDic, file.ToolImageIndex);
			}
			#endregion

			tool.SharedProps.Caption = file.ToolName;
			tool.SharedProps.CustomizerCaption = file.ToolName;

			// Set our tools dictionary.
			MainToolbarsManager.Tools.Add(tool);

			// Add them to the default left toolbar.
			ToolBase leftToolbarToolBase = this.cj.Tools.AddTool(tool.Key);
			if (file.ToolBarSetting == CyCore.Settings.eToolBarSetting.Remember)
			{
				// If we remember, load our setting from the prefs here.
				AppSettings.LoadToolbarSettings(file.ToolID.ToString(), file.ToolBarSetting,
					MainToolbarsManager.Tools);
			}

			ToolBase toolBase = (ToolBase)this.cj.Tools[tool.Key];
			// The tool is registered but hidden until its category is shown.
			toolBase.InstanceProps.Visible = DefaultableBoolean.False;
			toolBase.InstanceProps.IsFirstInGroup = file.FirstInGroup;
			// firstimage is passed by ref. Only the first tool built in the series starts a group,
			// and the flag is then cleared for the calls that follow.
			if (firstimage)
			{
				toolBase.InstanceProps.IsFirstInGroup = true;
				firstimage = false;
			}

			// A popup menu tool will have sub tools.
			if (file.ToolType == CyCore.PlugIn.ToolsData.TypeOfTool.PopupMenu)
			{
				if (file.SubOrHowTools != null)
				{
					// Add the subtable buttons and tools.
					foreach (ToolsData fileSubTool in file.SubOrHowTools)
					{
						ToolBase subTool;
						Infragistics.Win.Appearance subTools = new Infragistics.Win.Appearance();
						#region Infragistics.Win.Appearance leftBarTools = new Infragistics.Win.Appearance();
						if (fileSubTool.ToolType == ToolsData.TypeOfTool.CheckButton)
						{
							subTool = new StateButtonTool(fileSubTool.ToolID.ToString());
						}
						else if (fileSubTool.ToolType == ToolsData.TypeOfTool.Button)
						{
							subTool = new ButtonTool(fileSubTool.ToolID.ToString());
						}
						else if (fileSubTool.ToolType == ToolsData.TypeOfTool.PopupMenu)
						{
							subTool = new PopupMenuTool(fileSubTool.ToolID.ToString());
						}
						else
						{
							continue;
						}

						subTools.Image = imagelist.Images[fileSubTool.ToolImageIndex];

						subTool.SharedProps.AppearancesSmall.Appearance = subTools;
						#endregion //Setting subtool appearance

						#region Setting subtool large image
						if (imageDic != null)
						{
							subTool.SharedProps.AppearancesLarge.Appearance.Image = GetLargeImage(imageDic, fileSubTool.ToolImageIndex);
						}
						#endregion

						subTool.SharedProps.Caption =
							fileSubTool.ToolName;
						subTool.SharedProps.CustomizerCaption =
							fileSubTool.ToolName;

						// The first sub tool in the list is the default and starts checked when it
						// is a state button.
						if (fileSubTool == file.SubOrHowTools[0])
						{
							// We want the first sub tool to be checked by default.
							if (subTool is StateButtonTool)
							{
								((StateButtonTool)subTool).Checked = true;
							}
						}

						MainToolbarsManager.Tools.Add(subTool);

						// Look at the FirstInGroup in the sub tools as well.
						((PopupMenuTool)tool).Tools.AddTool(subTool.Key);
						((PopupMenuTool)tool).Tools[subTool.Key].InstanceProps.IsFirstInGroup =
							fileSubTool.FirstInGroup;

						if (fileSubTool.SubOrHowTools != null)
						{
							// Nested sub tools go through the other BuildVisibleTools overload,
							// which hides them and adds them to a different toolbar.
							BuildLeftBarToolsImagesAndCategory(imagelist, fileSubTool, imageDic);
						}
					}
				}
			}
			else
			{
				// This tool is no popup menu, so add its sub tools if it has any.
				if (file.SubOrHowTools != null)
				{
					BuildLeftBarToolsImagesAndCategory(imagelist, file, imageDic);
				}
			}
		}

		/// <summary>
		/// Loops through the new tools and their sub tools
		/// setting the enabled property.
		/// </summary>
		private void SetDocumentRelatedToolsStatus(bool enabled)
		{
			// Popup menus are left unchanged. A tool with no MenuEntry counts as document related
			// and follows the enabled flag.
			foreach (AllMenus allMenus in bl)
			{
				if (allMenus != null)
				{
					foreach (KeyValuePair<ToolBase, MenuEntry> ts in allMenus.tb)
					{
						ToolBase toolBase = ts.Key;
						MenuEntry entry = ts.Value;
						if (toolBase != null)
						{
							if (toolBase is PopupMenuTool)
							{
								continue;
							}
							if (entry == null || entry.DocumentRelated)
							{
								toolBase.SharedProps.Enabled = enabled;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Builds the menu system and records the ToolBar that it has to go into.
		/// </summary>
		/// <param name="entry"></param>
		/// <param name="imageList"></param>
		/// <param name="headTool"></param>
		private ToolBase BuildTool(MenuEntry entry, ImageList imageList, AllMenus headTool)
		{
			if (entry == null)
			{
				return null;
			}

			ToolBase tb = null;
			Infragistics.Win.Appearance leftBarTools = new Infragistics.Win.Appearance();
			#region Infragistics.Win.Appearance leftBarTools = new Infragistics.Win.Appearance();
			// Document-related entries start enabled only if a document is already open.
			bool isDocOpen = (Brivelin.CyCore.Application.DocList.Count > 0);
			if (entry.MenuEntryType == MenuEntry.EntryType.Button)
			{
				ButtonTool buttonTool = new ButtonTool(entry.EntryID.ToString());
				if (entry.DocumentRelated)
				{
					buttonTool.SharedProps.Enabled = isDocOpen;
				}
				tb = buttonTool;
				int toolIndex =
					MainToolbarsManager.Tools.Add(tb);

				// Add it to our list.
				headTool.Add(new KeyValuePair<ToolBase, MenuEntry>(tb, entry));
			}
			else if (entry.MenuEntryType == MenuEntry.EntryType.CheckButton)
			{
				StateButtonTool stateButtonTool
					= new StateButtonTool(entry.EntryID.ToString());
				if (entry.DocumentRelated)
				{
					stateButtonTool.SharedProps.Enabled = isDocOpen;
				}
				if (entry.ImageIndex < 0)
				{
					stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage;
				}
				else
				{
					stateButtonTool.MenuDisplayStyle =
						StateButtonMenuDisplayStyle.DisplayCheckmark;
				}

				if (entry.InitiallyChecked)
				{
					stateButtonTool.Checked = true;
				}
				tb = stateButtonTool;
				int toolIndex =
					MainToolbarsManager.Tools.Add(tb);

				// Add it to our list.
				headTool.Add(new KeyValuePair<ToolBase, MenuEntry>(tb, entry));
			}
			else if (entry.MenuEntryType == MenuEntry.EntryType.DropDownButton)
			{
				PopupMenuTool popupMenuTool =
					new PopupMenuTool(entry.EntryID.ToString());
				popupMenuTool.DropDownArrowStyle = DropDownArrowStyle.Standard;
				tb = popupMenuTool;
				int toolIndex =
					MainToolbarsManager.Tools.Add(tb);

				// Recursively build the sub menus.
				foreach (MenuEntry subEntry in entry.SubMenuEntries)
				{
					// Children are built and added to headTool before their parent, so in headTool
					// a dropdown comes after its submenu items.
					ToolBase subTool = BuildTool(subEntry, imageList, headTool);
					if (subTool != null)
					{
						popupMenuTool.Tools.AddTool(subTool.Key);
					}
				}

				// Add it to our list.
				headTool.Add(new KeyValuePair<ToolBase, MenuEntry>(tb, entry));
			}
			else
			{
				return null;
			}

			if (tb != null)
			{
				// An entry with a negative ImageIndex is shown as text only.
				if (entry.ImageIndex >= 0)
				{
					leftBarTools.Image = imageList.Images[entry.ImageIndex];
					tb.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText;
				}
				else
				{
					tb.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
				}
				tb.SharedProps.AppearancesSmall.Appearance
					= leftBarTools;
				tb.SharedProps.Caption = entry.Text;
				tb.SharedProps.CustomizerCaption = entry.Text;
			}
			#endregion

			return tb;
		}


		/// <summary>
		/// Builds the tools for the sub tools of the given tool.
		/// </summary>
		/// <param name="imageList"></param>
		/// <param name="fileTools"></param>
		/// <param name="imageDic"></param>
		private void BuildLeftBarToolsImagesAndCategory(ImageList imageList,
			ToolsData fileTools,
			CategoryToolsData.LargeImageDic imageDic = null)
		{
			foreach (ToolsData fileTool in fileTools.SubOrHowTools)
			{
				// Only the first sub tool is passed as the default, so it alone may start checked.
				BuildVisibleTools(imageList, fileTool,
					(fileTool == fileTools.SubOrHowTools[0]), imageDic);
			}
		}

		/// <summary>
		/// Builds the toolbars tools but does not
		/// make them visible.
		/// </summary>
		/// <param name="ilImages"></param>
		/// <param name="fileTools"></param>
		/// <param name="isDefaultFileTool"></param>
		private void BuildVisibleTools(ImageList imageList, ToolsData fileTools,
			bool isDefaultFileTool,
			CategoryToolsData.LargeImageDic imageDic = null)
		{
			ToolBase tool;
			Infragistics.Win.Appearance cat = new Infragistics.Win.Appearance();
			#region Infragistics.Win.Appearance cat = new Infragistics.Win.Appearance();
			if (fileTools.ToolType == ToolsData.TypeOfTool.CheckButton)
			{
				tool = new StateButtonTool(fileTools.ToolID.ToString());
			}
			else if (fileTools.ToolType == ToolsData.TypeOfTool.Button)
			{
				tool = new ButtonTool(fileTools.ToolID.ToString());
			}
			else if (fileTools.ToolType == ToolsData.TypeOfTool.PopupMenu)
			{
				tool = new PopupMenuTool(fileTools.ToolID.ToString());
			}
			else
			{
				// Unknown tool type.
				return;
			}

			cat.Image = imageList.Images[fileTools.ToolImageIndex];

			tool.SharedProps.AppearancesSmall.Appearance = cat;

			#endregion

			#region Setting the large image
			if (imageDic != null)
			{
				tool.SharedProps.AppearancesLarge.Appearance.Image = GetLargeImage(imageDic, fileTools.ToolImageIndex);
			}
			#endregion

			tool.SharedProps.Caption = fileTools.ToolName;
			tool.SharedProps.CustomizerCaption = fileTools.ToolName;
			tool.InstanceProps.Visible = DefaultableBoolean.False;
			if (isDefaultFileTool && tool is StateButtonTool)
			{
				((StateButtonTool)tool).Checked = true;
			}

			try
			{
				// Only add them if the tool does not already exist.
				if (MainToolbarsManager.Tools.Exists(tool.Key) == false)
				{
					int toolIndex =
						MainToolbarsManager.Tools.Add(tool);

					// Add them to the default left toolbar.
					ToolBase leftToolbarToolBase = this.ck.Tools.AddTool(tool.Key);
					if (fileTools.ToolBarSetting == CyCore.Settings.eToolBarSetting.Remember)
					{
						// If we remember, load our setting from the prefs here.
						AppSettings.LoadToolbarSettings(fileTools.ToolID.ToString(),
							fileTools.ToolBarSetting, MainToolbarsManager.Tools);
					}

					if (leftToolbarToolBase != null)
					{
						if (fileTools.FirstInGroup)
						{
							leftToolbarToolBase.InstanceProps.IsFirstInGroup
								= true;
						}
					}
				}
			}
			catch (Exception e)
			{
				DialogResult result =
					MessageBox.Show(e.Message);
			}
		}

		/// <summary>
		/// Removes the last tools are from the appropriate toolbar.
		/// </summary>
		private void RemoveLastTools()
		{
			// First remove the old buttons.
			if (au != null)
			{
				for (int i = 0; i < au.Count; i++)
				{
					ToolBase tb = au[i] as ToolBase;
					if (tb != null)
					{
						tb.InstanceProps.Visible = DefaultableBoolean.False;
					}
				}
				au.Clear();
			}
		}

		/// <summary>
		/// Clear the tooltool visibility from The mainToolbar.
		/// </summary>
		private void RemoveVisibleTools()
		{
			// The first tools is the settings one.
			for (int toolIndex = 1;
				toolIndex < cm.Tools.Count; toolIndex++)
			{
				cm.Tools[toolIndex].InstanceProps.Visible =
					DefaultableBoolean.False;
			}
		}

		/// <summary>
		/// Changes the tooltool visibility of the passed in toolbase and
		/// adds it to the lastSelectedTools list.
		/// </summary>
		/// <param name="tb"></param>
		/// <param name="isVisible"></param>
		private void AddRemoveVisibleTools(
			ToolBase tb, bool isVisible)
		{
			if (tb == null)
			{
				return;
			}

			// A tool is enabled exactly when it is visible. au holds the tools shown for the
			// current selection, so RemoveLastTools can hide them later.
			tb.SharedProps.Enabled = isVisible;

			if (isVisible)
			{
				tb.InstanceProps.Visible = DefaultableBoolean.True;
				int dependencyCount = au.Add(tb);
			}
			else
			{
				tb.InstanceProps.Visible = DefaultableBoolean.False;
				au.Remove(tb);
			}
		}

		/// <summary>
		/// Load the UI Settings that were saved on application close.
		/// </summary>
		private void LoadUISettings()
		{
			CyConfigCategory cat_Settings = GlobalConfig.Categories[MDIParentPath, true];

			if (cat_Settings != null)
			{
				#region Main Toolbar buttons
				// First handle the lists.
				if (MainToolbarsManager.Tools[Brivelin.ZenlaFen.Modules.cnstMSMenuFourteen] is ListTool listTool)
				{
					if (listTool.ListToolItems != null)
					{
						listTool.ListToolItems.Clear();
						CyConfigOption opt = null;
						// The slots are numbered from 0 to MaxItemsToDisplay minus 1. A missing
						// slot is skipped without ending the loop.
						for (int i = 0; i < listTool.MaxItemsToDisplay; i++)
						{
							string path =
								Brivelin.ZenlaFen.Modules.cnstMSMRUfilePath + i.ToString();
							CyConfigCategory cat = cat_Settings.Categories[path, false];

							if (cat != null)
							{
								string filePath = Brivelin.ZenlaFen.Modules.cnstMGN270;
								string caption = Brivelin.ZenlaFen.Modules.cnstMGN270;
								opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSfilePath, false];
								if (opt != null)
								{
									filePath = (opt.Value != null)
										? (string) opt.Value
										: Brivelin.ZenlaFen.Modules.cnstMGN270;
								}

								opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMScaption, false];
								if (opt != null)
								{
									caption = (opt.Value != null)
										? (string) opt.Value
										: Brivelin.ZenlaFen.Modules.cnstMGN270;
								}
								// A recent file is dropped when its path or caption is empty or
								// the file no longer exists. The saved list is not changed by
								// this.
								if (filePath != string.Empty)
								{
									// Only add the tool if the path exists.
									if ((caption != string.Empty) && System.IO.File.Exists(filePath))
									{
										ListToolItem item;
										item = listTool.ListToolItems.Add(filePath, caption);

									} // if (caption != string.Empty && exists)
								} // if (filePath != string.Empty)
							} // if(cat != null)
						}
					}
				}
				#endregion

				#region Left Toolbar buttons

				// Now try loading our tool settings. (Left ToolBars).
				int toolBarNumber = 0;
				CyConfigCategory toolBarCategory = null;
				// Toolbars are read as numbered categories until the first missing number. For
				// example, entries 0 and 1 followed by a missing 2 gives two toolbars, and any
				// entry after the gap is ignored.
				do
				{
					string path = Brivelin.ZenlaFen.Modules.cnstMSMRUtoolBar + toolBarNumber.ToString();
					CyConfigCategory cat = cat_Settings.Categories[path, false];
					toolBarCategory = cat;
					if (cat != null)
					{
						UltraToolbar toolBar = null;
						CyConfigOption opt = null;
						opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSfilePath, false];
						if (opt != null)
						{
							if (opt.Value != null)
							{
								try
								{
									string fileName = (string) opt.Value;
									// The lookup throws when the saved key has no toolbar in the
									// current UI. That toolbar is then logged and skipped.
									toolBar = MainToolbarsManager.Toolbars[fileName];
								}
								catch (Exception e)
								{
									toolBar = null;
									Logging.Log(this,
						                Brivelin.ZenlaFen.Modules.cnstMGN271CouldNotFindAToolbarInTheUIFile, e, LoggingType.Error);
								}
							}
						}

						// Now process the settings if we got a good toolbar.
						if (toolBar != null)
						{
							// These defaults apply to any option that was not saved: docked at the
							// top, row 0, column 0, and an empty float size and location.
							Infragistics.Win.UltraWinToolbars.DockedPosition dockPosition =
								DockedPosition.Top;
							int column = 0;
							int row = 0;
							System.Drawing.Size floatSize = new Size();
							System.Drawing.Point floatLoc = new Point();

							opt = cat.Options[Brivelin.PrilaZo.Toolbars.cnstMSDockedPosition, false];
							if (opt != null)
							{
								if (opt.Value != null)
								{
									dockPosition = (DockedPosition) opt.Value;
								}
							}

							opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSUIcolumn, false];
							if (opt != null)
							{
								if (opt.Value != null)
								{
									column = (int) opt.Value;
								}
							}

							opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSUIrow, false];
							if (opt != null)
							{
								if (opt.Value != null)
								{
									row = (int) opt.Value;
								}
							}

							opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSUIfloatLocation, false];
							if (opt != null)
							{
								if (opt.Value != null)
								{
									floatLoc = (System.Drawing.Point) opt.Value;
								}
							}

							opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSfloatSize, false];
							if (opt != null)
							{
								if (opt.Value != null)
								{
									floatSize = (System.Drawing.Size) opt.Value;
								}
							}

							// Apply the settings.
							toolBar.FloatingLocation = floatLoc;
							toolBar.FloatingSize = floatSize;
							toolBar.DockedPosition = dockPosition;
							toolBar.DockedRow = row;
							toolBar.DockedColumn = column;
						}
					}

					toolBarNumber++;
				} while (toolBarCategory != null);
				#endregion //Left Toolbar buttons

				#region User Defined Materials
				// Loop through the user defined materials.
				CyConfigCategory usedMaterial = cat_Settings.Categories[Brivelin.ZenlaFen.Modules.cnstMUSedMaterial, false];
				if (usedMaterial != null)
				{
					CyConfigOption opt = null;
					// At most 20 materials are read, and reading stops at the first missing slot.
					for (int i = 0; i < 20; i++)
					{
						string path =
							Brivelin.ZenlaFen.Modules.cnstMDescriptionLength1 + i.ToString();
						CyConfigCategory cat = usedMaterial.Categories[path, false];
						if (cat == null)
						{
							break;
						}
						string descEntry = Brivelin.ZenlaFen.Modules.cnstMGN270;
						int matLibraryID = 0;
						opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSdescriptionEntry, false];
						if (opt != null)
						{
							if (opt.Value != null)
							{
								descEntry = opt.Value as string;
							}
						}

						opt = cat.Options[Brivelin.ZenlaFen.Modules.cnstMSmatLibraryID, false];
						if (opt != null)
						{
							if (opt.Value != null)
							{
								// A library id that is not an int leaves it at 0.
								if (opt.Value is int)
								{
									matLibraryID = (int)opt.Value;
								}
							}
						}


						// Materials with an empty description are not added.
						if (descEntry.Length > 0)
						{
							Brivelin.CyCore.Application.Settings.Common.UsedMaterials.Add(
								new Brivelin.CyCore.Settings.UsedMaterialItem(descEntry, matLibraryID));
						}
					}
				}
				#endregion // Material

				#region TabbedMDI
				// Load the state of the tabbed mdi.
				CyConfigOption option = cat_Settings.Options[Brivelin.ZenlaFen.Modules.cnstMSMDImanagerEnabled];
				if(option != null)
				{
					if(option.Value != null)
					{
						// The tabbed manager and its menu button are set together, so the checked
						// state matches the saved setting.
						cx.Enabled = (bool)option.Value;
						// Also set the tool.
						if (MainToolbarsManager.Tools[Brivelin.ZenlaFen.Modules.cnstMSMenuThree] is StateButtonTool stateTabButtonTool)
						{
							stateTabButtonTool.Checked = cx.Enabled;
						}
					}
				}
				#endregion // Tabbed MDI

				#region Initial Units
				// If no unit was stored, millimetres are used. false is passed as the second
				// argument in both cases.
				option = cat_Settings.Options[Brivelin.ZenlaFen.Modules.cnstME26Model];
				if (option != null && option.Value != null)
				{
					this.SetUnits((string)option.Value, false);
				}
				else
				{
					this.SetUnits(Brivelin.ZenlaFen.Modules.cnstMGN280mm, false);
				}
				#endregion // Initial Units

				#region File Path Search Box Visible
				option = cat_Settings.Options[Brivelin.ZenlaFen.Modules.cnstMSfilePathSearchBoxVisibleValue];
				if (option != null)
				{
					if (option.Value != null)
					{
						ShowHideFilePathSearchBox((bool)option.Value);
					}
				}
				#endregion

				// Load the MRU Paths.
				IOManager.LoadMRUPaths(cat_Settings);

			}
		}
		#endregion //Methods/Functions
	}
}
