using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.PlugIn
{
	/// <summary>
	/// The application's plug-in host. <see cref="CollectPlugIns()"/> loads every assembly of the
	/// plug-in folder (<see cref="GlobalConfig.AppPlugInPath"/>) and creates each public, non-abstract
	/// class of it that implements <see cref="IPlugIn"/>; <see cref="InitializePlugIns"/> hands each
	/// plug-in the host, where it registers its object types, properties, tools and menus with the
	/// application and the main window. Assemblies or plug-ins that fail are skipped and their
	/// errors kept for <see cref="ReportPlugInsLoadErrors"/>.
	/// </summary>
	public class CyPlugInHost : IPlugInHost
	{
		private static readonly List<PlugInData> plugIns = new List<PlugInData>();

		private readonly List<string> loadErrors = new List<string>();
		private readonly ImageList menuImages = new ImageList();

		public event ApplicationClosingEventHandler ApplicationClosing;

		public event MDIParentToolEventHandler MDIParentTool;

		public CyPlugInHost()
		{
			this.menuImages.ColorDepth = ColorDepth.Depth32Bit;
			this.menuImages.ImageSize = new Size(16, 16);
		}

		#region plug-ins

		/// <summary>
		/// The loaded plug-ins, in the order they were loaded.
		/// </summary>
		public static List<PlugInData> PlugIns
		{
			get { return plugIns; }
		}

		/// <summary>
		/// The errors of the last <see cref="CollectPlugIns()"/> and <see cref="InitializePlugIns"/>.
		/// </summary>
		public IList<string> LoadErrors
		{
			get { return this.loadErrors.AsReadOnly(); }
		}

		/// <summary>
		/// The images of the plug-in menu entries (<see cref="MenuAddImage"/>).
		/// </summary>
		public ImageList MenuImages
		{
			get { return this.menuImages; }
		}

		/// <summary>
		/// Loads the plug-ins of the application's plug-in folder.
		/// </summary>
		public void CollectPlugIns()
		{
			this.CollectPlugIns(GlobalConfig.AppPlugInPath);
		}

		/// <summary>
		/// Loads the plug-ins of the folder: each *.dll is loaded and each public, non-abstract class
		/// with a parameterless constructor that implements <see cref="IPlugIn"/> is created once.
		/// An assembly already loaded from the same file is not loaded twice.
		/// </summary>
		public void CollectPlugIns(string plugInPath)
		{
			this.loadErrors.Clear();
			if (string.IsNullOrEmpty(plugInPath) || !Directory.Exists(plugInPath))
			{
				this.loadErrors.Add(string.Format("The plug-in folder \"{0}\" does not exist.", plugInPath));
				return;
			}

			string[] files = Directory.GetFiles(plugInPath, "*.dll");
			Array.Sort(files, StringComparer.OrdinalIgnoreCase);
			foreach (string file in files)
			{
				string fullPath = Path.GetFullPath(file);
				if (plugIns.Exists(data => string.Equals(data.AssemblyPath, fullPath, StringComparison.OrdinalIgnoreCase)))
				{
					continue;
				}

				Assembly assembly;
				Type[] types;
				try
				{
					assembly = Assembly.LoadFrom(fullPath);
					types = assembly.GetExportedTypes();
				}
				catch (BadImageFormatException)
				{
					// not a .NET assembly (a native library beside the plug-ins)
					continue;
				}
				catch (Exception ex)
				{
					this.AddLoadError(fullPath, ex);
					continue;
				}

				foreach (Type type in types)
				{
					if (!type.IsClass || type.IsAbstract || !typeof(IPlugIn).IsAssignableFrom(type) || type.GetConstructor(Type.EmptyTypes) == null)
					{
						continue;
					}

					try
					{
						IPlugIn plugIn = (IPlugIn)Activator.CreateInstance(type);
						plugIns.Add(new PlugInData(plugIn, fullPath, assembly.FullName));
					}
					catch (Exception ex)
					{
						this.AddLoadError(fullPath + " (" + type.FullName + ")", ex);
					}
				}
			}
		}

		/// <summary>
		/// Hands each loaded plug-in the host once. A plug-in whose initialization fails keeps its
		/// place in the list but counts as not initialized; its error is kept.
		/// </summary>
		public void InitializePlugIns()
		{
			foreach (PlugInData data in plugIns.ToArray())
			{
				if (data.Initialized || data.PlugIn == null)
				{
					continue;
				}

				try
				{
					data.PlugIn.Initialize(this);
					data.Initialized = true;
				}
				catch (Exception ex)
				{
					this.AddLoadError(data.AssemblyPath + " (" + data.PlugIn.GetType().FullName + ")", ex);
				}
			}
		}

		/// <summary>
		/// Disposes every plug-in and empties the list.
		/// </summary>
		public void FinalizePlugIns()
		{
			foreach (PlugInData data in plugIns.ToArray())
			{
				try
				{
					if (data.PlugIn != null)
					{
						data.PlugIn.Dispose();
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Error);
				}
			}

			plugIns.Clear();
		}

		/// <summary>
		/// Logs the load errors and shows them to the user.
		/// </summary>
		public void ReportPlugInsLoadErrors()
		{
			if (this.loadErrors.Count == 0)
			{
				return;
			}

			StringBuilder text = new StringBuilder();
			foreach (string error in this.loadErrors)
			{
				Logging.Log(this, error, LoggingType.Error);
				text.AppendLine(error);
			}

			MessageBox.Show(Application.MDIWindow, text.ToString(), ResourceHelper.GetString("PlugInLoadErrors.Caption"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		/// <summary>
		/// The data string the application's configuration file holds for the plug-in (the
		/// appSettings value under the plug-in's full type name); null when there is none.
		/// </summary>
		public string GetPluginDataString(IPlugIn plugIn)
		{
			if (plugIn == null)
			{
				return null;
			}

			return ConfigurationManager.AppSettings[plugIn.GetType().FullName];
		}

		/// <summary>
		/// A tool description with the name as tooltip.
		/// </summary>
		public static ToolsData SetBasicToolsData(Guid toolID, string toolName, int toolImageIndex, ToolsData.TypeOfTool toolType)
		{
			ToolsData toolsData = new ToolsData(toolID);
			toolsData.ToolName = toolName;
			toolsData.ToolTipText = toolName;
			toolsData.ToolImageIndex = toolImageIndex;
			toolsData.ToolType = toolType;
			return toolsData;
		}

		private void AddLoadError(string source, Exception ex)
		{
			Exception inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
			this.loadErrors.Add(source + ": " + inner.Message);
		}

		#endregion

		#region events

		/// <summary>
		/// Tells the plug-ins that the application is about to close.
		/// </summary>
		public void FireApplicationClosing(CancelEventArgs e)
		{
			if (this.ApplicationClosing != null)
			{
				this.ApplicationClosing(e);
			}
		}

		/// <summary>
		/// Tells the plug-ins of a tool event of the main window.
		/// </summary>
		public void FireMDIParentTool(MDIParentToolEventHandlerArgs e)
		{
			if (this.MDIParentTool != null)
			{
				this.MDIParentTool(e);
			}
		}

		#endregion

		#region IPlugInHost

		public void RegisterBaseObjectType(string category, Type baseObjectType, string baseObjectName)
		{
			Application.RegisterBaseObjectType(category, baseObjectType, baseObjectName);
		}

		public void RegisterBaseObjectType(string category, Type baseObjectType, string baseObjectName, bool visible)
		{
			Application.RegisterBaseObjectType(category, baseObjectType, baseObjectName, visible);
		}

		public void RegisterBaseObjectType(BaseObjectCategory category, Type baseObjectType, string baseObjectName)
		{
			Application.RegisterBaseObjectType(category, baseObjectType, baseObjectName);
		}

		public void RegisterBaseObjectType(BaseObjectCategory category, Type baseObjectType, string baseObjectName, bool visible)
		{
			Application.RegisterBaseObjectType(category, baseObjectType, baseObjectName, visible);
		}

		public void RegisterBasePropertiesObject(BaseProperties baseProps)
		{
			Application.RegisterBasePropertiesObject(baseProps);
		}

		public CyConfigCategory RegisterConfigCategory(object configCategoryProvider)
		{
			if (configCategoryProvider == null)
			{
				throw new BaseArgumentNullException("configCategoryProvider");
			}

			ICyConfigCategoryProvider provider = configCategoryProvider as ICyConfigCategoryProvider;
			string name = provider != null
				? provider.GetCategoryName(CyConfigCategoryType.PlugIn)
				: GlobalConfig.GetCategoryName(CyConfigCategoryType.PlugIn, configCategoryProvider);
			return GlobalConfig.Categories[name, true];
		}

		public void CategoryAddTools(CategoryToolsData categoryToolsData, ApplicationRibbonTabs ribbonTab = ApplicationRibbonTabs.None, string ribbonGroupKey = null)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.CategoryAddTools(categoryToolsData, ribbonTab, ribbonGroupKey);
			}
		}

		public void CategoryAddTool(Guid categoryID, Guid parentToolID, ImageList toolImages, ToolsData toolData, ApplicationRibbonTabs ribbon = ApplicationRibbonTabs.None, string ribbonGroupKey = null)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.CategoryAddTool(categoryID, parentToolID, toolImages, toolData, ribbon, ribbonGroupKey);
			}
		}

		public void AddProjectStartCategorie(ProjectStartCategorie categorie)
		{
			DocumentManager.ProjectStartCategorieList.Add(categorie);
		}

		public void ToolbarAddTools(ToolbarToolsData toolbarToolsData)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.ToolbarAddTools(toolbarToolsData);
			}
		}

		public void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool)
		{
			Application.ModificationToolbarAddTool(categoryName, categoryImageIndex, categoryImages, tool);
		}

		public void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, CategoryToolsData.LargeImageDic largeImages)
		{
			Application.ModificationToolbarAddTool(categoryName, categoryImageIndex, categoryImages, tool, largeImages);
		}

		public void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.ModificationToolbarAddTool(categoryName, categoryImageIndex, categoryImages, tool, ribbon, ribbonGroup);
			}
		}

		public int MenuAddImage(Image image)
		{
			if (image == null)
			{
				return -1;
			}

			// the window draws the plug-ins' menu entries with its own menu images
			if (Application.MDIParent != null)
			{
				return Application.MDIParent.AddPlugInMenuImage(image, Color.Transparent);
			}
			this.menuImages.Images.Add(image);
			return this.menuImages.Images.Count - 1;
		}

		public void MenuAddEntry(object menuEntry)
		{
			PlugInMenuEntry entry = menuEntry as PlugInMenuEntry;
			if (entry == null)
			{
				throw new BaseArgumentException("A plug-in menu entry is expected.", "menuEntry");
			}

			Application.AddPlugInMenuEntry(entry);
		}

		public void PlugInMenubarAddMenu(Guid menuID, string menuText, Image menuImage, string ribbonTabKey = null, string ribbonGroupKey = null)
		{
			Application.PlugInMenubarAddMenu(menuID, menuText, menuImage, ribbonTabKey, ribbonGroupKey);
		}

		public void PlugInMenubarAddMenuEntries(Guid menuID, ImageList entryImages, MenuEntryList menuEntryList)
		{
			Application.PlugInMenubarAddMenuEntries(menuID, entryImages, menuEntryList);
		}

		public void AddRibbonTabWithGroupsAndTools(RibbonTabData ribbonTabData)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.AddRibbonTabWithExistingTools(ribbonTabData);
			}
		}

		public void RibbonTabAddGroup(string ribbonTabKey, RibbonGroupData newGroup, ImageList imageList)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.RibbonTabAddGroup(ribbonTabKey, newGroup, imageList);
			}
		}

		public void RibbonTabAddExistingTool(string toolKey, string ribbonTabKey, string ribbonGroupKey)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.RibbonTabAddExistingTool(toolKey, ribbonTabKey, ribbonGroupKey);
			}
		}

		public void RibbonTabAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages, ToolsData tool, ApplicationRibbonTabs ribbon, string ribbonGroup, bool createSubMenu)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.RibbonTabAddTool(categoryName, categoryImageIndex, categoryImages, tool, ribbon, ribbonGroup, createSubMenu);
			}
		}

		public void RibbonToolAddPopupMenu(ImageList imageList, ToolsData tool, string parentToolId, bool cretaSubPopupMenus)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.RibbonToolAddPopupMenu(imageList, tool, parentToolId, cretaSubPopupMenus);
			}
		}

		public void QuickAccessToolBarAddExistingTools(Guid key)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.QuickAccessToolBarAddExistingTools(key);
			}
		}

		public void CategoryUpdateTool(ToolsData toolsData)
		{
			if (Application.MDIParent != null)
			{
				Application.MDIParent.CategoryUpdateTool(toolsData);
			}
		}

		public string GetHelpFilePath(string helpFileName)
		{
			if (string.IsNullOrEmpty(helpFileName))
			{
				return null;
			}

			foreach (string folder in new string[] { GlobalConfig.AppPlugInCulturePath, GlobalConfig.AppPlugInPath, GlobalConfig.AppCulturePath })
			{
				string path = Path.Combine(folder, helpFileName);
				if (File.Exists(path))
				{
					return path;
				}
			}

			return null;
		}

		#endregion
	}
}
