/*
 * Host plug-in for the converter. Initialize checks the host application, then registers a tool
 * category with one tool, an optional help menu entry and a config category. Clicking the tool
 * builds a browser view holding a ConvControl once and adds it to the MDI parent on each click.
 * The image list and its indices are static and filled in the constructor, which runs before
 * Initialize hands them to the category data. The license members query SevLockApi and initialize
 * its access before each query.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.IO;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyCore;
using Brivelin.CyCore.Licensing;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyPlugIn;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Configuration;
using Brivelin.PrilaZo.Win32;
using Application = Brivelin.CyCore.Application;

namespace Brivelin.PlugIns.Converter
{
	public class Converter : ILicenseComponent, IPlugIn
	{
		private readonly string strPlugInName = ResourceHelper.GetString("strPlugInName");
		private readonly string strDescr = ResourceHelper.GetString("strPlugInDescription");
		private readonly string strAuth = ResourceHelper.GetString("strPlugInAuthor");
		/// <summary>
		/// Version of the assembly containing this code, that is, of the plug-in itself.
		/// </summary>
		private readonly string strVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

		private CategoryToolsData _categoryToolsData;
		private ConvBrowser viewBrowser;
		private ConvControl viewControl;

		private string strHelpPath;
		private const string sApplicationID = "CACAD|Converter";
		private const int nTrialTime = 5;
		private static readonly ImageList imageList = new ImageList();

		private static int IMAGE_INDEX_CATEGORY;
		private static int IMAGE_INDEX_FOLDER;
		private static CyConfigCategory _config;

		#region "init"

		public Converter()
		{
			// Each new instance clears the shared list before adding, so the indices come out as 0
			// for the category bitmap and 1 for the folder bitmap.
			imageList.TransparentColor = System.Drawing.Color.Magenta;
			imageList.Images.Clear();
			IMAGE_INDEX_CATEGORY = imageList.Images.Add(ResourceHelper.LoadBitmap("ObjConverter.bmp"), imageList.TransparentColor);
			IMAGE_INDEX_FOLDER = imageList.Images.Add(ResourceHelper.LoadBitmap("Folder.bmp"), imageList.TransparentColor);
		}

		public void Initialize(IPlugInHost plugInHost)
		{
			//make sure the right app is loading us
			if (!Application.AppGuid.Equals(new Guid("{493B11AA-E1D5-44f4-848E-635A962CA9A1}")))
			{
				// Thrown before any registration, so a rejected host gets no category, menu entry
				// or config.
				throw new InvalidHostAppException();
			}

			//create our data
			_categoryToolsData = new CategoryToolsData(ResourceHelper.GetGuid("ObjConverter"));
			_categoryToolsData.CategoryPlugIn = this;
			_categoryToolsData.CategoryAndToolsImageList = Converter.imageList;
			_categoryToolsData.CategoryImageIndex = IMAGE_INDEX_CATEGORY;
			_categoryToolsData.CategoryName = ResourceHelper.GetString("strCategoryName");
			_categoryToolsData.CategoryToolTipText = _categoryToolsData.CategoryName;
			_categoryToolsData.DocumentRelated = false;
			_categoryToolsData.CategoryTools = new ToolsDataList();

			ToolsData openFolder = new ToolsData(ResourceHelper.GetGuid("Folder"));
			openFolder.ToolName = ResourceHelper.GetString("strExplore");
			openFolder.ToolType = ToolsData.TypeOfTool.OpenDialog;
			openFolder.ToolImageIndex = IMAGE_INDEX_FOLDER;
			openFolder.ToolTipText = openFolder.ToolName;
			openFolder.SubOrHowTools = new ToolsDataList();
			// Clicking this tool shows the converter view through ShowControl.
			openFolder.ToolClickHandler += new ToolClickEventHandler(ShowControl);

			_categoryToolsData.CategoryTools.Add(openFolder);

			//Register our plugin with the host
			plugInHost.CategoryAddTools(_categoryToolsData);

			strHelpPath = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
			// The help menu entry is added only when the host returned a help file path;
			// OnShowHelp depends on strHelpPath being set.
			if (strHelpPath != null)
			{
				plugInHost.MenuAddEntry(new PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"),
					MenuCategories.Helpdesk, SubMenuCategories.Helpdesk_Plugins, new MenuEntryEventHandler(OnShowHelp)));
			}

			// Stored statically so the Settings property can expose it; Settings returns null
			// until this line has run.
			_config = (CyConfigCategory)plugInHost.RegisterConfigCategory(this);
		}

		public void Dispose()
		{
		}

		public string Description
		{
			get { return strDescr; }
		}

		public string Author
		{
			get { return strAuth; }
		}

		public string Name
		{
			get { return strPlugInName; }
		}

		public string Version
		{
			get { return strVersion; }
		}

		public string ApplicationID
		{
			get { return sApplicationID; }
		}

		public bool IsLicensed
		{
			get { return true; }
		}

		public int TrialDaysLeft
		{
			get
			{
				// Example: with nTrialTime 5 and 2 days used, the result is 3; it turns negative
				// once more than 5 days have been used.
				SevLockApi.InitializeAccess(sApplicationID, nTrialTime);
				return nTrialTime - SevLockApi.DaysUsed();
			}
		}

		public bool TrialExpired
		{
			get
			{
				SevLockApi.InitializeAccess(sApplicationID, nTrialTime);
				// Any return other than STILL_TIMED counts as expired.
				return SevLockApi.HasExpired() != FileAccessApiReturns.STILL_TIMED;
			}
		}

		public int ReadLicenseFile(string path)
		{
			// A missing file returns FILE_NOT_FOUND as an int without initializing the license
			// API; otherwise the API's own return code is passed through.
			if (!File.Exists(path))
				return (int)FileAccessApiReturns.FILE_NOT_FOUND;

			SevLockApi.InitializeAccess(sApplicationID, nTrialTime);
			return SevLockApi.ReadKeyFile(path, 0);
		}

		#endregion

		//- settings
		public static CyConfigCategory Settings
		{
			get { return _config; }
		}

		public delegate void VoidDelegate();

		#region "event handlers"

		// The converter category for the Open Win is selected
		private void ShowControl(IView view, Guid guidToolButton)
		{
			try
			{
				// The browser and its docked ConvControl are created on the first click only and
				// reused afterwards, while AddCustomView runs on every click.
				if (viewBrowser == null && viewControl == null)
				{
					viewBrowser = new ConvBrowser(Application.MDIForm);
					viewControl = new ConvControl(this);
					viewControl.Dock = DockStyle.Fill;
					viewBrowser.Controls.Add(viewControl);
				}
				Application.MDIParent.AddCustomView(viewBrowser);
			}
			catch (Exception err)
			{
				// Failures are logged as fatal and shown in a message box, so they do not
				// propagate out of the tool click handler.
				Logging.Log(this, "OnConverterStart", err.Message, LoggingType.Fatal);
				MessageBox.Show(err.Message);
			}
		}

		private void OnShowHelp(IView view)
		{
			// Opens the help file found during Initialize at its table of contents.
			Help.ShowHelp(Application.MDIForm, strHelpPath, HelpNavigator.TableOfContents);
		}
		#endregion
	}
}
