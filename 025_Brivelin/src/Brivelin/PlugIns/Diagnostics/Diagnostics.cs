/*
 * Adds a diagnostics category to the host application's menus and opens the matching windows when
 * its entries are clicked. The constructor fills two static image collections; the small image
 * list assigns indices, and the large image dictionary is keyed by those same indices. Initialize
 * then builds a three-level tree (category, three menu entries, one clickable sub-entry under
 * each) and hands it to the host with CategoryAddTools. The click handlers open a reused document
 * browser view, a log file dialog or a hardware dialog. Any exception a handler raises is logged
 * as an error and shown in a message box.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Application = Torvolio.CyCore.Application;


namespace Torvolio.PlugIns.Diagnostics
{
	public partial class Diagnostics : IPlugIn
	{
		#region Variables resp. Properties

		// Image indices
		private static int _indexCategory = 0;
		/// <summary>
		/// Each index holds the position returned by ImageList.Images.Add in the constructor and is
		/// later used both as an image index and as a key into the large image dictionary.
		/// </summary>
		private static int _indexMenu1 = 0;
		private static int _indexMenuShow = 0;
		private static int _indexMenuHelpShow = 0;
		private static int _indexMenuTest = 0;
		private static int _indexMenuHardware = 0;
		private readonly string _namePlugIn = ResourceHelper.GetString("PlugIn.Name");
		private readonly string _descriptionPlugIn = ResourceHelper.GetString("PlugIn.Description");
		private readonly string _author = ResourceHelper.GetString("PlugIn.Author");
		/// <summary>
		/// Comes from the running assembly's version, so the reported string has the form
		/// Major.Minor.Build.Revision.
		/// </summary>
		private readonly string _version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

		#endregion

		#region Constructor

		public Diagnostics()
		{
			// Create ImageLists
			_iconList.TransparentColor = Color.Magenta;
			// The image list is static and shared by every instance, so clearing it first makes
			// the indices below start again at 0 instead of being appended after earlier entries.
			_iconList.Images.Clear();

			//***** Bitmaps für ImageList ************************************************************
			_indexCategory            = _iconList.Images.Add(ResourceHelper.LoadBitmap("Open.ico"), _iconList.TransparentColor);
			// Uses the same icon as the category but gets its own slot, so after the clear the six
			// Add calls yield indices 0 to 5 in order.
			_indexMenu1               = _iconList.Images.Add(ResourceHelper.LoadBitmap("Open.ico"), _iconList.TransparentColor);
			_indexMenuShow            = _iconList.Images.Add(ResourceHelper.LoadBitmap("ListShow02.ico"), _iconList.TransparentColor);
			_indexMenuHelpShow        = _iconList.Images.Add(ResourceHelper.LoadBitmap("HelpShow.ico"), _iconList.TransparentColor);
			_indexMenuTest            = _iconList.Images.Add(ResourceHelper.LoadBitmap("logo.bmp"), _iconList.TransparentColor);
		    // Loads the bitmap as an embedded resource named relative to the Diagnostics type's
		    // namespace, not through ResourceHelper; the same Bitmap object is stored in both
		    // image collections.
		    Bitmap icon               = new Bitmap(typeof(Diagnostics), "DatacoStick1.bmp");
			_indexMenuHardware        = _iconList.Images.Add(icon, _iconList.TransparentColor);
			//***** Bitmaps für LargeImageList *******************************************************
			_largeTools.Add(_indexCategory, ResourceHelper.LoadBitmap("Category.ico"));
			// Keys must match the small image indices, so a tool's ToolImageIndex selects both its
			// small and its large picture.
			_largeTools.Add(_indexMenu1,    ResourceHelper.LoadBitmap("Category.ico"));
			_largeTools.Add(_indexMenuShow, ResourceHelper.LoadBitmap("ListShow02.ico"));
			_largeTools.Add(_indexMenuHelpShow, ResourceHelper.LoadBitmap("HelpShow.ico"));
			_largeTools.Add(_indexMenuTest,    ResourceHelper.LoadBitmap("logo.bmp"));
			_largeTools.Add(_indexMenuHardware, icon);
		}

		#endregion

		#region IPlugIn Members

		/// <summary>
		/// Diagnostics hinzugefügt
		/// </summary>
		/// <param name="plugInHost"></param>
		public void Initialize(IPlugInHost plugInHost)
		{
			// Hauptmenü die Kategorie hinzufügen
			CategoryToolsData catTools = 
				new CategoryToolsData(ResourceHelper.GetGuid("1"));
			catTools.CategoryPlugIn          = this;
			catTools.CategoryAndToolsImageList     = _iconList;
			catTools.CategoryImageIndex      = _indexCategory;
			catTools.CategoryAndToolsImageListLarge= _largeTools;
			catTools.CategoryName            = ResourceHelper.GetString("PlugIn.Category.Name");
			catTools.CategoryToolTipText     = catTools.CategoryName;
			catTools.DocumentRelated         = false;
			// The tool list has to exist before the entries below are added to it.
			catTools.CategoryTools           = new ToolsDataList();

			
			ToolsData toolData = 
				new ToolsData(ResourceHelper.GetGuid("55"));
			toolData.ToolName               = ResourceHelper.GetString("Choose");
			toolData.ToolType               = ToolsData.TypeOfTool.Menu;
			toolData.ToolImageIndex         = _indexMenu1;
			toolData.ToolTipText            = toolData.ToolName;
			// A menu entry that holds sub-entries gets its own list; only the leaf entries below
			// receive click handlers.
			toolData.SubOrHowTools       = new ToolsDataList();
			int i1 = catTools.CategoryTools.Add(toolData);
// Show List Plugins-----------------------------------------------------------------------
			ToolsData toolData2 = 
				new ToolsData(ResourceHelper.GetGuid("111"));
			toolData2.ToolType               = ToolsData.TypeOfTool.Menu;
			toolData2.ToolName               = ResourceHelper.GetString("Choose");
			toolData2.ToolTipText            = toolData2.ToolName;
			toolData2.ToolImageIndex         = _indexMenu1;
			// Clicking this sub-entry opens the document browser through ToolClick1.
			toolData2.ToolClickHandler    += new ToolClickEventHandler(ToolClick1);
			int i2 = toolData.SubOrHowTools.Add(toolData2);
// Help Plugins----------------------------------------------------------------------------
			ToolsData toolDataHelp = 
				new ToolsData(ResourceHelper.GetGuid("138"));
			toolDataHelp.ToolName               = ResourceHelper.GetString("TypeOfData");
			toolDataHelp.ToolType               = ToolsData.TypeOfTool.Menu;
			toolDataHelp.ToolImageIndex         = _indexMenuShow;
			toolDataHelp.ToolTipText            = toolDataHelp.ToolName;
			// Second top-level entry; its single sub-entry opens the log file dialog.
			toolDataHelp.SubOrHowTools       = new ToolsDataList();
			int i3 = catTools.CategoryTools.Add(toolDataHelp);
// Show Help Plugins-----------------------------------------------------------------------
			ToolsData toolData2Help = 
				new ToolsData(ResourceHelper.GetGuid("182"));
			toolData2Help.ToolName               = ResourceHelper.GetString("TypeOfData");
			toolData2Help.ToolType               = ToolsData.TypeOfTool.Menu;
			toolData2Help.ToolImageIndex         = _indexMenuShow;
			toolData2Help.ToolTipText            = toolData2Help.ToolName;
			toolData2Help.ToolClickHandler    += new ToolClickEventHandler(ToolClickHelp);
			int i4 = toolDataHelp.SubOrHowTools.Add(toolData2Help);
// Test Menü -------------------------------------------------------------------------------
			ToolsData toolData3 = 
				new ToolsData(ResourceHelper.GetGuid("203"));
			// Third top-level entry; its single sub-entry opens the hardware dialog.
			toolData3.ToolName               = ResourceHelper.GetString("ProgramCheck");
			toolData3.ToolType               = ToolsData.TypeOfTool.Menu;
			toolData3.ToolImageIndex         = _indexMenuHelpShow;
			toolData3.ToolTipText            = toolData3.ToolName;
			toolData3.SubOrHowTools       = new ToolsDataList();
			int i5 = catTools.CategoryTools.Add(toolData3);
			
			// Tool-Unterpunkt
			ToolsData toolData4 = 
				new ToolsData(ResourceHelper.GetGuid("271"));
			toolData4.ToolName               = ResourceHelper.GetString("ProgramCheck");
			toolData4.ToolType               = ToolsData.TypeOfTool.Menu;
			toolData4.ToolImageIndex         = _indexMenuHelpShow;
			toolData4.ToolTipText            = toolData4.ToolName;
			toolData4.ToolClickHandler    += new ToolClickEventHandler (ToolClickHardware);
		    // The whole tree is complete only after this last Add, so the host receives it with
		    // all three branches filled.
		    toolData3.SubOrHowTools.Add(toolData4);
			
			// Tool hinzufügen
			plugInHost.CategoryAddTools(catTools);
		}

		/// <summary>
		/// Not Used
		/// </summary>
		public void Dispose()
		{
			// not used
		}

		/// <summary>
		/// Is here for completeness reasons. If only Help is implemented and no Menüs or Tools this will be used
		/// </summary>
		public string Description
		{
			// Value is read once from the resources when the instance is created.
			get{return _descriptionPlugIn;}
		}

		/// <summary>
		/// Autor for this Project
		/// </summary>
		public string Author
		{
			get{return _author;}
		}

		/// <summary>
		/// Name of the plugin
		/// </summary>
		public string Name
		{
			get{return _namePlugIn;}
		}

		/// <summary>
		/// Version of this plugin
		/// </summary>
		public string Version
		{
			get{return _version;}
		}

		#endregion

		#region MyMembers

		/// <summary>
		/// Event Handler of the Diagnostics Tool.
		/// </summary>
		/// <param name="view"></param>
		/// <param name="cateTools"></param>
		private void ToolClick1(IView view, Guid cateTools)
		{
			try
			{
				// The browser is created on the first click and kept in a field, so later clicks
				// add the same instance to the MDI parent again instead of building a new one.
				if(_enterStatisticsDialog == null)
				    _enterStatisticsDialog = new DocBrowser(Application.MDIParent as Form);
				Application.MDIParent.AddCustomView(_enterStatisticsDialog);
			}
			catch(Exception ex)
			{
				// Failures are logged as errors and then shown to the user with only the exception
				// message; the handler does not rethrow.
				Logging.Log(this, "Message Errro", ex.Message, LoggingType.Error );
				DialogResult result = MessageBox.Show(ex.Message);
			}
			
		
		}

		private void ToolClickHelp(IView view, Guid cateTools)
		{
			try
			{
				// The dialog is modal and the using block disposes it as soon as it closes; its
				// DialogResult is not evaluated.
				using (LogfileDialog dialog = new LogfileDialog())
				{
					DialogResult result = dialog.ShowDialog(Application.MDIWindow);
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, "Message Errro:", ex.Message, LoggingType.Error );
				DialogResult result = MessageBox.Show(ex.Message);
			}
		
		}

		private void ToolClickHardware(IView view, Guid cateTools)
		{
			try
			{
				// Same pattern as the log file dialog: shown modally on the MDI window and
				// disposed on close.
				using (HardwareDialog dialog = new HardwareDialog())
				{
					DialogResult result = dialog.ShowDialog(Application.MDIWindow);
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, "Message Errro:", ex.Message, LoggingType.Error );
				DialogResult result = MessageBox.Show(ex.Message);
			}
		}
		private void ToolClickProgramCheck(IView view, Guid cateTools)
		{
			try
			{
				new TestDialog().ShowDialog(Application.MDIWindow);
			}
			catch(Exception ex)
			{
				Logging.Log(this, "Message Errro", ex.Message, LoggingType.Error );
				DialogResult result = MessageBox.Show(ex.Message);
			}
		}
	
		//***** Variablen *******************************************
		
		private static readonly ImageList _iconList       = new ImageList();
		/// <summary>
		/// Maps the small image indices assigned in the constructor to large bitmaps; being static,
		/// it is shared by every instance.
		/// </summary>
		private static readonly CategoryToolsData.LargeImageDic _largeTools = new CategoryToolsData.LargeImageDic();

		#endregion
		/// <summary>
		/// Holds the single DocBrowser instance that ToolClick1 creates on first use and reuses
		/// afterwards.
		/// </summary>
		private DocBrowser _enterStatisticsDialog;
}
}

#region Assembly Attributes

namespace A
{
	internal class AssemblyInfoAttribute : Attribute
	{
		public AssemblyInfoAttribute(string str) {}
	}
}
#endregion
