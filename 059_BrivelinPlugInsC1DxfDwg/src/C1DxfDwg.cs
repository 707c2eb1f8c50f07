/*
 * Connects DXF/DWG import to the host. Initialize adds an import entry and a help entry to the
 * menus, registers the drawing symbol type and enables a set of toolbar buttons. Choosing the
 * import entry reads a file into a 2D object list and shifts it so its bounding box is centred on
 * the origin. The list is then wrapped in a C1DxfDrawingSymbol and inserted into the active
 * document inside one undo entry. The remaining members are metadata properties filled in by the
 * constructor.
 */
using System; 
using System.IO;
using System.Resources; 
using System.Diagnostics; 
using System.Windows.Forms; 
using System.Threading; 

using Brivelin.CyCore.V2D;

using Brivelin.CyMath;

using Brivelin.CyPlugIn; 
using Brivelin.CyMath.Parser; 
using Brivelin.CyCore; 

using Brivelin.CyCore.Graphics2D; 

using Brivelin.CyGUI.Base;

using Brivelin.PrilaZo; 
using Brivelin.PrilaZo.Win32;
using Brivelin.PrilaZo.DesignUtilsUI; 
using Brivelin.CyCore.UndoRedo; 

using Brivelin.CyCore.PlugIn;

using Brivelin.CyCore.Collections; 

using Brivelin.CyCore.Demo;

using Brivelin.CyAEC;


using MelviZa.Dxf;
using Brivelin.CyCore.Settings;


namespace Brivelin.Plugins.C1DxfDwg
{
	/// <summary>

	/// Description of DxfDwgImport class.

	/// </summary>

	public class C1DxfDwg : IPlugIn
	{
		string author;
		string description;
		string version;

		string _name;
		string _sToday;

		IPlugInHost host = null;

		#region IKompiler

		 const string procName = "DxfDwg";

		#region Constructors

		public C1DxfDwg()
		{
			_name = "DxfDwgImport";
			description = ResourceHelper.GetString("strDescription");
			author = "Example Author";
			version = System.Windows.Forms.Application.ProductVersion;

			DateTime today = DateTime.Now;
			// Joins day, month and year with dots, without zero padding.
			_sToday = today.Day.ToString() + "." + today.Month.ToString() + "." + today.Year.ToString();
		}

		#endregion

		#endregion
		public void Initialize(IPlugInHost plugInHost)
		{
			// The host is stored first; the help entry below is added through the parameter, which
			// is the same object.
			host = plugInHost;

			#region Menu File >> Import

			//27068 - DXF/DWG Import Support
			MenuEntryEventHandler importDxfDwgClicked = new MenuEntryEventHandler(OnImport_DxfDwg_Click);
			PlugInMenuEntry importDxfDwgEntry = new PlugInMenuEntry(this, ResourceHelper.GetString("strMenuDxfImport"),
																															Brivelin.CyCore.PlugIn.MenuCategories.File_Import,
																															Brivelin.CyCore.PlugIn.SubMenuCategories.Import_4, 
																															importDxfDwgClicked);
			host.MenuAddEntry(importDxfDwgEntry);

			#endregion
			
			#region Menu Help

			//27068 - DXF/DWG Import Support
			PlugInMenuEntry helpDxfDwgEntry = new PlugInMenuEntry(this, ResourceHelper.GetString("strHelpDXDDWG"), MenuCategories.Help_, SubMenuCategories.Help_3, new MenuEntryEventHandler(onHelpDxfDwg_Clicked));
			plugInHost.MenuAddEntry(helpDxfDwgEntry);
			#endregion


			//20076 - To apply Symbol Object properly, to Symbol Library
			host.RegisterBaseObjectType(ResourceHelper.GetString ("strDXFSymbols"), typeof(C1DxfDrawingSymbol), ResourceHelper.GetString("strDXFSymbol"));


			//25686 - Toolbar settings to be applied from the plugin
			InitializeerToolSettings();
		}

		//25686 - ToolSetting
		private void InitializeerToolSettings()
		{
			// Each assignment enables one toolbar setting; an exception skips the remaining ones
			// and is only logged.
			try
			{
				//StandardBar
				ToolBarSettings.StandardBar.snap			= eToolBarSetting.IsEnabled;
				ToolBarSettings.StandardBar.showLineWidth	= eToolBarSetting.IsEnabled;
				ToolBarSettings.StandardBar.showGuides		= eToolBarSetting.IsEnabled;


				//WindowsBar
				ToolBarSettings.WindowsBar.new2DView				= eToolBarSetting.IsEnabled;

				ToolBarSettings.WindowsBar.tabbedMDI				= eToolBarSetting.IsEnabled;
				ToolBarSettings.WindowsBar.mdiLayoutCascade			= eToolBarSetting.IsEnabled;
				ToolBarSettings.WindowsBar.mdiLayoutHorizontalTile	= eToolBarSetting.IsEnabled;
				ToolBarSettings.WindowsBar.mdiLayoutVerticalTile	= eToolBarSetting.IsEnabled;

				ToolBarSettings.WindowsBar.savePicture				= eToolBarSetting.IsEnabled;


				//ModificationBar
				ToolBarSettings.ModificationBar.modificationCategories = eToolBarSetting.IsEnabled;
			}
			catch(Exception exp)
			{
				Logging.Log(this, exp.StackTrace, LoggingType.Error);
			}
		}


		#region Destructors

		public void Dispose()
		{
		}

		#endregion

		#region Methods

		public string Description
		{
			get{ return description;}
		}


		public string Author
		{
			get{ return author;}
		}


		public string Name
		{
			get{ return _name;}
		}


		public string SToday
		{
			get{ return _sToday;}
		}


		public string Version
		{
			get{ return version;}
		}

		
		private void onHelpDxfDwg_Clicked(IView sender)
		{
			try
			{
				// Any failure to open the help file is ignored silently.
				Help.ShowHelp(Brivelin.CyCore.Application.MDIForm,  ResourceHelper.GetString("strHelpFile"), HelpNavigator.TableOfContents); // Opens the CHM file and shows the Table Of Contents
			}
			catch{}
		}

		public void OnImport_DxfDwg_Click(IView activeView)
		{
			ImportDxfDwg(activeView);
		}

		//27130 - To avoid Fatal Error while browsing DWG at custom path
		private void ImportDxfDwg(IView activeView)
		{
			V2DObjectList v2dObjectList;

			string drawingName = null;

			try
			{
				// Is the active view a 2D view?
				BView2D view2d = activeView.ViewMap.ViewFoil as BView2D;
				if(view2d != null)
				{
                    #region Lock
					// Contraints:  OtherInfoL = 12 means DXF/DWG is OFF
					if ((SevLockHelper.IsLicensed("IRC000014", 14, Brivelin.CyCore.Application.Version.LicenceNumber)) && (SevLockHelper.UserOtherInfoL == 12))
					{
						DialogResult result = MessageBox.Show(ResourceHelper.GetString("strIsNotInStandard"));									//24630

						return;
					}
                    #endregion Lock

					// Also returns the drawing name by reference; a null or empty list ends the
					// import without creating a symbol.
					v2dObjectList =  ReaderDxfDwg.Read(activeView, ref drawingName);

					if(v2dObjectList != null &&  v2dObjectList.Count > 0)
					{
						V2DBoundingBox bbox = v2dObjectList.GetBoundingBox();

						if(!bbox.IsEmpty)
						{
							// Find the middle-point
							double offsetX = bbox.min.x + 0.5 * bbox.Width;
							double offsetY = bbox.min.y + 0.5 * bbox.Height;


							Matrix4 transMatrix = Matrix4.Translation(-offsetX, -offsetY, 0) * Matrix4.RotationZ(0);
                            v2dObjectList.Transform(transMatrix);
						}

						BSymbol aSymbol = null;

						Document aDoc = Brivelin.CyCore.Application.ActiveDocument;
						IView aView = Brivelin.CyCore.Application.ActiveFoil;


                        //20076 - Using "Symbol" instead of "C1Symbol"
                        aSymbol = new C1DxfDrawingSymbol(aDoc, v2dObjectList, drawingName);

                        string undoName = aSymbol.GetTypeName(TypeNameCase.Default);


                        // The entry is named after the symbol's type name, and UndoEntryOpen makes
                        // the insertion record into this open entry before it is closed.
                        aDoc.DocUndoManager.OpenEntry(UndoManager.UndoType.Modification, undoName);

                        aDoc.InsertExclusively(aSymbol, activeView.ViewMap, Document.UndoMode.UndoEntryOpen);



                        aDoc.DocUndoManager.CloseEntry();
                    }
                }
			}
			catch(Exception exc)
			{
                // Only the stack trace is logged, not the exception message.
                Logging.Log(this, exc.StackTrace, LoggingType.Error);			
			}
		}

		#endregion
	}	}
