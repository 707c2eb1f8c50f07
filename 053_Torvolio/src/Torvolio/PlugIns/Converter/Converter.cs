/*
 * Plug-in entry point. The constructor loads name, description and author from resources, takes
 * the version from the assembly, and fills a shared image list with tool bitmaps, recording each
 * returned index. Initialize rejects any host whose application GUID differs from the expected
 * one. It then registers one ribbon category holding two tools, each with drop-down items. Their
 * click handlers open the converter browser view, or a replacement dialog in create or remove
 * mode. Finally Initialize stores the host's configuration category in a static field. The
 * licensing members return the application ID and pass trial and license-file queries to
 * LicenseHelper.
 */
using System;

using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo.Licensing;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu;

using System.Windows.Forms;
using System.Reflection;
using System.Drawing;

using System.Runtime.InteropServices; 
using Torvolio.CyCore.Licensing;

namespace Torvolio.PlugIns.Converter
{
	/// <summary>
	/// Execution entry point for converter.
	/// </summary>
	public class Converter : Torvolio.CyPlugIn.IPlugIn, ILicenseComponent
	{
      /// <summary>
      /// Shared by all instances. Each construction clears it and adds the same bitmaps in the same
      /// order, so the static indices come out the same every time.
      /// </summary>
      static readonly ImageList _smallImageList = new ImageList();

		#region Members

      /// <summary>
      /// Indices returned by Images.Add for the category icon and the explore tool.
      /// </summary>
      static int _objConImgraw;
      static int _folderImgraw;

		readonly string      _plugInName;
		readonly string      _plugInDescription;
		readonly string      _plugInAuthor;
		readonly string      _plugInVersion;
		
		/// <summary>
		/// Application ID used for license checking (needed for ILicenseComponent)
		/// </summary>
		const string LicenseApplicationID = "TORVODEX|Converter";

		public const string CygObjWriterExtension = ".cyg";

      /// <summary>
      /// Passed to LicenseHelper for the trial-day and expiry queries.
      /// </summary>
      static readonly Guid AppActivationGUID = new Guid("{525BAD88-DEDC-4076-99EC-991C4F2F5730}");

		/// <summary>
		/// Image indices in the tool image list
		/// </summary>
		static int replacementImg;
		/// <summary>
		/// Set by the constructor and read by Initialize when the tool entries are built; they stay
		/// zero if Initialize runs on a class whose constructor never ran.
		/// </summary>
		static int replacementRemoveImg;
		static int web3dImage;
		static int moveLink;
		static int webImage;

		/// <summary>
		/// Set by Initialize and exposed through Settings; it is null until then.
		/// </summary>
		static CyConfigCategory _settings;

		/// <summary>
		/// Both are created on the first explore click and reused on later clicks.
		/// </summary>
		ConvBrowser convDialog;
		ConvControl convControl;
		string      helpFile;

		#endregion

		#region PlugIn interface

		public delegate void VoidDelegate ();


      // IPlugIn methods

		/// <summary>
		/// Main-Constructor
		/// </summary>
		public Converter ()
		{
			// PlugIn infos
			_plugInName        = ResourceHelper.GetString("strPlugInName");
			_plugInDescription = ResourceHelper.GetString("strPlugInDescription");
			_plugInAuthor      = ResourceHelper.GetString("strPlugInAuthor");
		  
			// Get Plug-In Version 
			Assembly pluginAssembly      = System.Reflection.Assembly.GetExecutingAssembly();
			System.Version pluginVersion = pluginAssembly.GetName().Version;
			_plugInVersion               = pluginVersion.ToString();
         
			// Initialize ImageList with Tool-Bitmaps
			_smallImageList.TransparentColor = Color.Transparent;

			// After Clear, Add returns 0 for the first bitmap. The indices are therefore 0 for the
			// category icon, 1 for the folder, 2 and 3 for the two replacement images, and 4 to 6
			// for the rest.
			_smallImageList.Images.Clear();
			_smallImageList.ColorDepth       = ColorDepth.Depth32Bit;

         _objConImgraw = _smallImageList.Images.Add(ResourceHelper.LoadBitmap("ObjConverter.bmp"),
                                                    _smallImageList.TransparentColor);
         _folderImgraw   = _smallImageList.Images.Add(ResourceHelper.LoadBitmap("Folder.bmp"),
                                                      _smallImageList.TransparentColor);
         replacementImg     = _smallImageList.Images.Add(ResourceHelper.LoadBitmap("imgReplacement"),
                                                         _smallImageList.TransparentColor);
         replacementRemoveImg = _smallImageList.Images.Add(ResourceHelper.LoadBitmap("imgReplacementRemove"),
                                                           _smallImageList.TransparentColor);
         web3dImage = _smallImageList.Images.Add(ResourceHelper.LoadBitmap("imgWeb3d16"),
                                                 _smallImageList.TransparentColor);
         moveLink = _smallImageList.Images.Add(ResourceHelper.LoadBitmap("imgEditLinks16"),
                                               _smallImageList.TransparentColor);
         webImage = _smallImageList.Images.Add(ResourceHelper.LoadBitmap("imgWeb16"),
                                               _smallImageList.TransparentColor);
		}
      
		/// <summary>
		/// Initialization of the PlugIn
		/// </summary>
		public void Initialize (Torvolio.CyPlugIn.IPlugInHost plugInHost)
		{
			// PlugIn may only be initialized for the right application 
			if (Torvolio.CyCore.Application.AppGuid != new Guid("{03ED16D9-915C-4890-A08A-2E912EAB9A91}")) // Guid from CyBrilliance.
			{
				// Thrown before anything is registered, so a wrong host gets neither tools nor a
				// settings category.
				throw new InvalidHostAppException();
			}

			// GUIDs for the category and for each tool and sub-item are looked up in the resources
			// by key.
			CategoryToolsData ctd =  new CategoryToolsData(ResourceHelper.GetGuid("ObjConverter"));
			ctd.CategoryPlugIn            = this;
			ctd.CategoryAndToolsImageList = _smallImageList;

			ctd.CategoryImageIndex        = _objConImgraw;
			ctd.CategoryName              = ResourceHelper.GetString("strCategoryName");
			ctd.CategoryToolTipText       = ctd.CategoryName;
			ctd.DocumentRelated           = false;
			ctd.CategoryTools             = new ToolsDataList();

			// Tool 1
			ToolsData td = new ToolsData(ResourceHelper.GetGuid("Folder"));
			td.ToolName                   = ResourceHelper.GetString("strExplore");
			td.ToolType           = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.CategoryRelated;
			td.ToolImageIndex             = _folderImgraw;
			td.ToolTipText                = td.ToolName;
			td.RibbonToolType = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.RibbonGroupRelated;
			td.SubOrHowTools              = new ToolsDataList();
			ctd.CategoryTools.Add(td);
			{
				// Only the drop-down item gets a click handler; the parent tool itself has none
				// and acts as its container in the ribbon.
				ToolsData td_sub = new ToolsData(ResourceHelper.GetGuid("FolderHow"));
				td_sub.ToolType  = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.DropDownItem;
				td_sub.ToolName  = ResourceHelper.GetString("strExplore");
				td_sub.ToolTipText = td_sub.ToolName;
				td_sub.ToolImageIndex  = _folderImgraw;
				td_sub.RibbonToolType = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.DropDownItem;
				td_sub.ToolClickHandler += new ToolClickEventHandler(OnConverterStart);
				td.SubOrHowTools.Add(td_sub);
			}

			// Tool 2
			ToolsData td_texMat = new ToolsData(ResourceHelper.GetGuid("Replacement"));
			td_texMat.ToolName       = ResourceHelper.GetString("strReplacement");
			td_texMat.ToolType       = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.CategoryRelated;
			td_texMat.ToolImageIndex = replacementImg;
			td_texMat.ToolTipText    = td_texMat.ToolName;
			td_texMat.RibbonToolType = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.RibbonGroupRelated;
			td_texMat.SubOrHowTools  = new ToolsDataList();
			ctd.CategoryTools.Add(td_texMat);
			{
				// The create and remove items open the same dialog type and differ only in the
				// working mode given to ReplacementHandler.
				ToolsData td_sub = new ToolsData(ResourceHelper.GetGuid("ReplacementHowCreate"));
				td_sub.ToolType          = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.DropDownItem;
				td_sub.ToolName          = ResourceHelper.GetString("strReplacementCreate");
				td_sub.ToolTipText       = td_sub.ToolName;
				td_sub.ToolImageIndex    = replacementImg;
				td_sub.RibbonToolType = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.DropDownItem;
				td_sub.ToolClickHandler += new ToolClickEventHandler(Handle_BtnCreateReplacement);
				td_texMat.SubOrHowTools.Add(td_sub);
			}
			{
				ToolsData td_sub = new ToolsData(ResourceHelper.GetGuid("ReplacementHowRemove"));
				td_sub.ToolType          = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.DropDownItem;
				td_sub.ToolName          = ResourceHelper.GetString("strReplacementRemove");
				td_sub.ToolTipText       = td_sub.ToolName;
				td_sub.RibbonToolType = Torvolio.CyCore.PlugIn.ToolsData.TypeOfTool.DropDownItem;
				td_sub.ToolImageIndex    = replacementRemoveImg;
				td_sub.ToolClickHandler += new ToolClickEventHandler(Handle_BtnRemoveReplacement);
				td_texMat.SubOrHowTools.Add(td_sub);
			}


			// Adds the category, with all its tools, to the scene explorer ribbon tab under the
			// given group key.
			plugInHost.CategoryAddTools(ctd, ApplicationRibbonTabs.SceneExplorer, "Convert_AI3Ribbon");

			// The cast throws InvalidCastException if the host returns a category of another type.
			_settings = (CyConfigCategory)plugInHost.RegisterConfigCategory(this); 
		}

		/// <summary>
		/// Release all resources.
		/// </summary>
		public void Dispose ()
		{
		}
      #endregion
      
		#region PlugIn accessors
		public string Description
		{
			get { return _plugInDescription; }
		}

		public string Author
		{
			get { return _plugInAuthor; }
		}

		public string Name
		{
			get { return _plugInName; }
		}

		public string Version
		{
			get { return _plugInVersion; }
		}
		#endregion

		#region ILicenseComponent Methods

		public string ApplicationID
		{
			get { return LicenseApplicationID; }
		}

		public bool IsLicensed
		{
			get
			{
				return true; 
			}
		}

		public int TrialDaysLeft
		{
			get
			{
				return LicenseHelper.TrialDaysLeft(AppActivationGUID);
			}
		}

		public bool TrialExpired
		{
			get
			{
				return LicenseHelper.HasExpired(AppActivationGUID);
			}
		}

		public int ReadLicenseFile(string path)
		{
			// Returns 1 when LicenseHelper accepts the file for this application ID, and 0
			// otherwise.
			if (!LicenseHelper.AddLicense(path, ApplicationID))
				return 0;

			return 1;
		}

		#endregion

		/// <summary>
		/// The configuration category used by this plug-in to store and retrieve saved/default settings
		/// </summary>
		public static CyConfigCategory Settings
		{
			get { return _settings; }
		}

		/// <summary>
		/// Called when converter is beeing executed.
		/// </summary>
		private void OnConverterStart (IView view, Guid toolGuid)
		{
			try
			{
				// The browser and its control are built together, once; later clicks reuse the
				// same view.
				if (convDialog == null && convControl == null)
				{
					this.convDialog = new ConvBrowser(Torvolio.CyCore.Application.MDIForm);
					this.convControl = new ConvControl(this);
					convControl.Dock = DockStyle.Fill;
					this.convDialog.Controls.Add(convControl);
				}
				// Called on every click, including the first, which re-adds the existing view.
				Torvolio.CyCore.Application.MDIParent.AddCustomView(this.convDialog);
			}
			catch (Exception exc)
			{
				// Errors are logged at debug level and also shown to the user in a message box.
				Logging.Log(this, "OnConverterStart", exc, Torvolio.PrilaZo.LoggingType.Debug);
				MessageBox.Show(exc.Message);
			}
		}

		private void Handle_BtnCreateReplacement(IView view, Guid toolGuid)
		{
			try
			{
				ReplacementHandler replacementHandler = new ReplacementHandler(ReplacementHandler.WorkingMode.Create);
				// The dialog is disposed after closing, and chunks are handled only when the user
				// confirms with OK.
				using (ReplacementDialog dialog = new ReplacementDialog(replacementHandler))
				{
					if (dialog.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == DialogResult.OK)
					{
						replacementHandler.HandleReplacementChunks();
					}
				}
			}
			catch (Exception exc)
			{
				// Exceptions from the dialog or from chunk handling are logged but not shown to
				// the user.
				Logging.Log(this, exc);
			}
		}

		private void Handle_BtnRemoveReplacement(IView view, Guid toolGuid)
		{
         try
         {
            var replacementHandler = new ReplacementHandler(ReplacementHandler.WorkingMode.Remove);
            using (var dialog = new ReplacementDialog(replacementHandler))
            {
               if (dialog.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == DialogResult.OK)
               {
                  replacementHandler.HandleReplacementChunks();
               }
            }
         }
         catch (Exception exc)
         {
            Logging.Log(this, exc);
         }
		}

		private void OnConverterHelpClick(IView view, string helpId)
		{
         Help.ShowHelp(Torvolio.CyCore.Application.MDIForm, helpFile, HelpNavigator.TableOfContents);
		}
   }
}
