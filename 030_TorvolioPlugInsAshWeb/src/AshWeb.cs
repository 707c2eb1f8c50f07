/*
 * Builds this plug-in's menu and ribbon entries from three menu lists read through the native
 * AshInet2Api64 layer, and sends each click back to that layer. Custom and ReportsAndLinks items
 * become host menu entries whose Key maps to the native menu id in _plugInMenuItem. DeferredCustom
 * items get a new Guid each, stored in _deferredMenuItem, and go to the plug-in submenu and a
 * ribbon group. Both dictionaries are filled only in Initialize, so the click handlers find
 * nothing before it runs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.PrilaZo.Win64;

namespace Torvolio.PlugIns.AshWeb
{
	public class AshWeb : IPlugIn
	{
		private readonly string _name = ResourceHelper.GetString("strPlugInName");
		private readonly string _description = ResourceHelper.GetString("strPlugInDescription");
		private readonly string _author = ResourceHelper.GetString("strPlugInAuthor");
		private readonly string _version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

		/// <summary>
		/// Maps the Guid created for each DeferredCustom entry to its native menu id; read by
		/// OnMenuEntryMenuWebDeferred.
		/// </summary>
		private readonly Dictionary<Guid, AshInet2Api64.AinetMenuID> _deferredMenuItem =
			new Dictionary<Guid, AshInet2Api64.AinetMenuID>();

		/// <summary>
		/// Maps the host Key of each Custom and ReportsAndLinks entry to its native menu id; Add
		/// throws if a Key repeats.
		/// </summary>
		private readonly Dictionary<string, AshInet2Api64.AinetMenuID> _plugInMenuItem =
			new Dictionary<string, AshInet2Api64.AinetMenuID>();

		public void Initialize(IPlugInHost plugInHost)
		{
			Guid plugInSubMenu;
			// If creating the submenu fails, the error is logged and Initialize returns before any
			// entry is added; the finally block closes the version resources on both paths.
			try
			{
				plugInSubMenu = ResourceHelper.GetGuid("PlugInMenu");

				VersionResources.ReadOpen();
				plugInHost.PlugInMenubarAddMenu(plugInSubMenu, ResourceHelper.GetString("strPlugInMenu"),
					VersionResources.ReadValue<Bitmap>("img3DTorvolio", null));
			}
			catch (Exception error)
			{
				Logging.Log(this, error);
				return;
			}
			finally
			{
				VersionResources.ReadClose();
			}

			// Holds icons for the DeferredCustom entries only; the other entries register their
			// images with the host through MenuAddImage.
			var images = new ImageList { ColorDepth = ColorDepth.Depth32Bit, ImageSize = new Size(16, 16) };
			var deferredMenuItemEntryArray = new MenuEntryList();

			var ribbonNavigatorUserTab = new RibbonTabData(ResourceHelper.GetGuid("RibbonTab").ToString(), images)
			{
				RibbonText = ResourceHelper.GetString("strPlugInMenuMyPelmerel")
			};

			var ribbonNavigatorUserGroup = new RibbonGroupData(ResourceHelper.GetGuid("RibbonGroup").ToString());

			var plugInMenuEntryCategory = new PlugInMenuEntry(this,
				ResourceHelper.GetString("strTrainingVideos"),
				MenuCategories.Help,
				SubMenuCategories.PlugIns | SubMenuCategories.TeachingMaterial,
				OnMenuEntryTrainingVideosClick) { EntryIndex = 5, Activate = MenuEntryActivation.None };
			plugInMenuEntryCategory.ImageIndex = plugInHost.MenuAddImage(ResourceHelper.LoadBitmap("imgVideo"));
			plugInHost.MenuAddEntry(plugInMenuEntryCategory);

			// The training videos entry is placed on the Help ribbon's GeneralHelp group, after it
			// has been added to the menu.
			plugInHost.RibbonTabAddExistingTool(plugInMenuEntryCategory.Key, ApplicationRibbonTabs.Help.ToString(),
				HelpRibbonGroups.GeneralHelp.ToString());

			var pluginMenuEntryList = new List<PlugInMenuEntry>();

			for (var i = 0; i < AshInet2Api64.ainet_GetMenuItemsCount(AshInet2Api64.AinetMenuType.Custom); i++)
			{
				var menuId = AshInet2Api64.ainet_GetMenuItemsID(AshInet2Api64.AinetMenuType.Custom, i);
				// Items whose id is None are skipped, so no entry or dictionary key is created for
				// them.
				if (menuId == AshInet2Api64.AinetMenuID.None)
					continue;

				var menuText = AshInet2Api64.ainet_GetMenuItemsText(AshInet2Api64.AinetMenuType.Custom, i);

				var plugInMenuEntry = new PlugInMenuEntry(this, Marshal.PtrToStringUni(menuText),
					MenuCategories.Navigate,
					SubMenuCategories.All,
					OnMenuEntryMenuWeb);
				// The text is copied into a managed string first, so the native buffer can be
				// freed here.
				AshInet2Api64.ainet_FreeWideString(menuText);

				_plugInMenuItem.Add(plugInMenuEntry.Key, menuId);

				var menuIcon = AshInet2Api64.ainet_GetMenuItemsImage(AshInet2Api64.AinetMenuType.Custom, i);
				if (menuIcon != IntPtr.Zero)
				{
					// The icon is turned into a bitmap before DestroyIcon, because the Icon from
					// FromHandle does not own the handle and cannot be used once it is destroyed.
					var bitmap = Icon.FromHandle(menuIcon);
					plugInMenuEntry.ImageIndex = plugInHost.MenuAddImage(bitmap.ToBitmap());
					User32Api.DestroyIcon(menuIcon);
				}

				plugInHost.MenuAddEntry(plugInMenuEntry);
			}

			// A None id starts a new group, so the next real item gets FirstInGroup. For ids A,
			// None, B: A is true (the initial value), B is true, and every other item is false.
			var firstInGroup = true;
			for (var i = 0; i < AshInet2Api64.ainet_GetMenuItemsCount(AshInet2Api64.AinetMenuType.DeferredCustom); i++)
			{
				var menuId = AshInet2Api64.ainet_GetMenuItemsID(AshInet2Api64.AinetMenuType.DeferredCustom, i);
				if (menuId == AshInet2Api64.AinetMenuID.None)
				{
					firstInGroup = true;
					continue;
				}

				// Deferred entries are identified by Guid rather than by a host Key, so each one
				// gets a fresh Guid that the click handler looks up.
				var menuEntryGuid = Guid.NewGuid();
				_deferredMenuItem.Add(menuEntryGuid, menuId);

				var deferredMenuItemEntry = new MenuEntry(menuEntryGuid)
				{
					DocumentRelated = false,
					FirstInGroup = firstInGroup
				};

				var menuText = AshInet2Api64.ainet_GetMenuItemsText(AshInet2Api64.AinetMenuType.DeferredCustom, i);

				deferredMenuItemEntry.Text = Marshal.PtrToStringUni(menuText);
				AshInet2Api64.ainet_FreeWideString(menuText);

				var menuIcon = AshInet2Api64.ainet_GetMenuItemsImage(AshInet2Api64.AinetMenuType.DeferredCustom, i);
				if (menuIcon != IntPtr.Zero)
				{
					var bitmap = Icon.FromHandle(menuIcon);
					deferredMenuItemEntry.ImageIndex = images.Images.Add(bitmap.ToBitmap(), Color.Transparent);
					User32Api.DestroyIcon(menuIcon);
				}

				deferredMenuItemEntry.ClickHandler = OnMenuEntryMenuWebDeferred;

				deferredMenuItemEntryArray.Add(deferredMenuItemEntry);

				ribbonNavigatorUserGroup.MenuEntries.Add(deferredMenuItemEntry);

				firstInGroup = false;
			}

			// Handled like the Custom items but put in the Help menu, and also collected so they
			// can be added to the Help ribbon later.
			for (var i = 0; i < AshInet2Api64.ainet_GetMenuItemsCount(AshInet2Api64.AinetMenuType.ReportsAndLinks); i++)
			{
				var menuId = AshInet2Api64.ainet_GetMenuItemsID(AshInet2Api64.AinetMenuType.ReportsAndLinks, i);
				if (menuId == AshInet2Api64.AinetMenuID.None)
					continue;

				var menuText = AshInet2Api64.ainet_GetMenuItemsText(AshInet2Api64.AinetMenuType.ReportsAndLinks, i);

				var plugInEntry = new PlugInMenuEntry(this, Marshal.PtrToStringUni(menuText),
					MenuCategories.Help,
					SubMenuCategories.PlugIns | SubMenuCategories.TeachingMaterial,
					OnMenuEntryMenuWeb);

				AshInet2Api64.ainet_FreeWideString(menuText);

				_plugInMenuItem.Add(plugInEntry.Key, menuId);

				var menuIcon = AshInet2Api64.ainet_GetMenuItemsImage(AshInet2Api64.AinetMenuType.ReportsAndLinks, i);
				if (menuIcon != IntPtr.Zero)
				{
					var bitmap = Icon.FromHandle(menuIcon);
					plugInEntry.ImageIndex = plugInHost.MenuAddImage(bitmap.ToBitmap());
					User32Api.DestroyIcon(menuIcon);
				}

				plugInHost.MenuAddEntry(plugInEntry);

				pluginMenuEntryList.Add(plugInEntry);
			}

			// Registered only after all three loops, so the submenu and the ribbon tab get every
			// deferred entry and icon.
			plugInHost.PlugInMenubarAddMenuEntries(plugInSubMenu, images, deferredMenuItemEntryArray);

			ribbonNavigatorUserTab.Groups.Add(ribbonNavigatorUserGroup);
			plugInHost.AddRibbonTabWithGroupsAndTools(ribbonNavigatorUserTab);

			foreach (var plugInMenuEntry in pluginMenuEntryList)
			{
				plugInHost.RibbonTabAddExistingTool(plugInMenuEntry.Key, ApplicationRibbonTabs.Help.ToString(),
					HelpRibbonGroups.GeneralHelp.ToString());
			}
		}

		public void Dispose()
		{
		}

		public string Description => _description;

		public string Author => _author;

		public string Name => _name;

		public string Version => _version;

		private void OnMenuEntryMenuWebDeferred(IView view, Guid guid, bool activated)
		{
			// The main form is closed only when the id is known and the native call returns the
			// success result.
			if (_deferredMenuItem.ContainsKey(guid) &&
			    AshInet2Api64.ainet_ProcessMenuItem(Torvolio.CyCore.Application.MDIForm.Handle, (int)_deferredMenuItem[guid]) ==
			    AshInet2Api64.AinetResult.Succeess)
				Torvolio.CyCore.Application.MDIForm.Close();
		}

		private void OnMenuEntryMenuWeb(IView view, string key)
		{
			// Unknown keys are ignored, and the native result is not checked.
			if (_plugInMenuItem.ContainsKey(key))
				AshInet2Api64.ainet_ProcessMenuItem(Torvolio.CyCore.Application.MDIForm.Handle, (int)_plugInMenuItem[key]);
		}

		private static void OnMenuEntryTrainingVideosClick(IView view, string key)
		{
			try
			{
				AshInet2Api64.ainet_OpenWebTargetInBrowser("tutorials");
			}
			catch (Exception error)
			{
				Logging.Log("OnMenuEntryTrainingVideosClick", error);
			}
		}
	}
}
