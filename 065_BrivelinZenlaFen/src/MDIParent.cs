/*
 * Sets up and runs the application's main MDI window. Main initializes the modeling libraries,
 * deletes leftover temp files listed in the registry, picks the UI culture, runs the startup
 * initializers in a fixed order and registers a private window message, then runs an MDIParent
 * form. If the message loop throws, it offers an emergency save of the open documents. The
 * constructor loads toolbar images from resources, applies the stored view layout and caches
 * toolbars by key. WndProc tracks whether a WM_CLOSE is in progress, and on the registered message
 * it places the file at _strPathNameMessageData into the active view as a tool.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Threading;
using System.Collections.Generic;
using System.Linq;

using Infragistics.Win;
using Infragistics.Win.UltraWinDock;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinTabbedMdi;
using Infragistics.Win.AppStyling;
using Infragistics.Win.Misc;

using Brivelin.PrilaZo;
using Brivelin.CyCore;
using Brivelin.DalbeNia.Forms;
using Brivelin.CyCore.Tools;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Scene;
using Brivelin.CyVisu.Files;
using Brivelin.CyCore.Graphics3D;
using Brivelin.PrilaZo.IO;
using Brivelin.PrilaZo.Win32;
using Brivelin.CyCore.Documents;
using Brivelin.CyGUI.Base;
using Brivelin.CyCore.Collections;
using Brivelin.CyCatalog;
using Brivelin.CyAEC;
using Brivelin.PrilaZo.Configuration;
using Brivelin.CyGUI;
using Brivelin.CyCore.BimObjects;
using Brivelin.CyCore.Printing;
using Brivelin.CyCore.GeometricPrims;
using Brivelin.CyGUI.Inspector;
using MelviZa;

namespace Brivelin.ZenlaFen
{
	public partial class MDIParent : System.Windows.Forms.Form, IMDIParent
	{
		#region File local data field members

		internal const string CSConfigCategoryGeneral = "Language";
		/// <summary>
		/// Used as the registry value name under which the chosen culture name is stored and read
		/// at startup.
		/// </summary>
		internal const string TXTConfigCategoryGeneral = "de-DE";
		/// <summary>
		/// Registry value name holding "OK" or "Cancel". A missing value reads as "Cancel", and
		/// "Cancel" makes Main show the language dialog.
		/// </summary>
		internal const string TXTChooseLanguageAlready = "ChooseLanguageAlready";
		/// <summary>
		/// Layout names. LoadViewLayoutStyle gives TXTViewLayoutTwo and TXTViewLayoutThree their
		/// own style files and maps every other name to LayoutStandard.isl.
		/// </summary>
		internal const string TXTViewLayoutClassic = "Classic";
		internal const string TXTViewLayoutModern = "Modern";
		internal const string TXTViewLayoutModernLarge = "ModernLarge";
		internal const string TXTViewLayoutInfragistics = "LayoutStandard";
		internal const string TXTViewLayoutTwo = "LayoutStyle2";
		internal const string TXTViewLayoutThree = "LayoutStyle3";
		/// <summary>
		/// These collections are assigned only after LoadViewLayoutStyle and ApplyViewLayout have
		/// run in the constructor, so they are still null during those calls.
		/// </summary>
		private readonly ArrayList _formsToCascade;
		private readonly ArrayList _formsToTileVertical;
		private readonly ArrayList _formsToTileHorizontal;
		private readonly Hashtable _cascadingDimensions;
		private readonly Hashtable _tileDimensions;
		private readonly ArrayList _dontTileList;
		private ICyPersistFormProps mPersistFormProps;
		private StringObjectDictionary _docTemplateRepository;
		private StringObjectDictionary _docLoaderRepository;
		private StringObjectDictionary _docInfoRepository;
		private StringObjectDictionary _viewInfoRepository;
		private readonly MDIParent.ActiveFoilStack _activeFoilStack;
		/// <summary>
		/// Message id from RegisterWindowMessage in Main. It stays 0 until Main registers it, and
		/// WndProc compares each incoming message against it.
		/// </summary>
		private static int _wmRealize = 0;
		private ManagedPipe _my_pipe = null;
		private Thread _my_thread;
		/// <summary>
		/// File path that WndProc loads when the registered message arrives with WParam 1. If no
		/// file exists at this path, the message is ignored.
		/// </summary>
		private string _strPathNameMessageData;
		private bool _mbLoadingProject;
		private readonly MDIParent.MIDLoadDone _OnMIDLoadDone;
		private readonly MDIParent.MIDOpenObjectDone _OnMIDOpenObjectDone;
		private bool _inClosingAll;
		private bool _inClosingOne;
		/// <summary>
		/// True only while WM_CLOSE, or a message nested inside it, is passing through WndProc.
		/// IsApplicationClosing exposes it.
		/// </summary>
		private bool mbApplicationClosing;
		private String mstrSavedOpenFilesFile;
		private readonly PrintDocument _printDocument;
		/// <summary>
		/// Config category path under which the view layout option is looked up.
		/// </summary>
		public readonly string MDIParentPath;
		private DrawManager _drawManager;
		private DockableControlPane originalPlacementDockAreaPane;
		private Font _defaultFont;
		/// <summary>
		/// Name of the active layout. It starts as "Classic" and is replaced by the stored option
		/// if one exists.
		/// </summary>
		private string _strCurrentViewLayout;
		private bool _mbActivating = false;
		private IContainer components;

		protected Infragistics.Win.UltraWinToolbars.UltraToolbarsManager MainToolbarsManager;
		internal Infragistics.Win.UltraWinStatusBar.UltraStatusBar _statusBar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Left;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Right;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Top;
		private Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea _MDIParent_Toolbars_Dock_Area_Bottom;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _mainToolBar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _studioToolBar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _dimenssionsToolbar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _styleToolbar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _drawingsToolbar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _toolsToolbar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _obowToolbar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _iconsToolbar;
		private Infragistics.Win.UltraWinToolbars.UltraToolbar _modeToolbar;
		private Infragistics.Win.UltraWinToolbars.StateButtonTool _showSnapButton;
		private Infragistics.Win.UltraWinToolbars.PopupMenuTool _drawingsToolBarDynamicMenu;
		private Infragistics.Win.UltraWinToolbars.PopupMenuTool _iconsToolBarDynamicMenu;
		private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel _statusToolBarPaneStatusText;
		private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel _statusToolBarPaneControlX;
		private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel _statusToolBarPaneControlY;
		private Infragistics.Win.UltraWinStatusBar.UltraStatusPanel _statusToolBarPaneControlZ;
		private Infragistics.Win.UltraWinToolbars.ComboBoxTool _styleComboBox;
		private System.Windows.Forms.ImageList _imageList;
		private Infragistics.Win.UltraWinTabbedMdi.UltraTabbedMdiManager _tabbedMdiManager;
		private Infragistics.Win.UltraWinDock.UltraDockManager _dockManager;
		private Infragistics.Win.UltraWinDock.UnpinnedTabArea _MDIParentUnpinnedTabAreaLeft;
		private Infragistics.Win.UltraWinDock.UnpinnedTabArea _MDIParentUnpinnedTabAreaRight;
		private Infragistics.Win.UltraWinDock.UnpinnedTabArea _MDIParentUnpinnedTabAreaTop;
		private Infragistics.Win.UltraWinDock.UnpinnedTabArea _MDIParentUnpinnedTabAreaBottom;
		private Infragistics.Win.UltraWinDock.AutoHideControl _MDIParentAutoHideControl;
		private Infragistics.Win.UltraWinDock.WindowDockingArea _windowDockingArea;
		private Infragistics.Win.UltraWinDock.DockableWindow _dockableWindow;
		private System.Windows.Forms.ListView _catalogListView;
		private Brivelin.CyCatalog.Catalog _catalog;
		private System.Windows.Forms.ImageList _catalogImageList;
		private System.Windows.Forms.ListBox _listBox1;
		private System.Windows.Forms.TextBox _textBox1;
		private Infragistics.Win.Misc.UltraGroupBox _groupBox1;
		private Infragistics.Win.Misc.UltraGroupBox _groupBox2;
		private System.Windows.Forms.ListBox _listBox2;
		private System.Windows.Forms.TextBox _textBox2;
		private System.Windows.Forms.ImageList _staticMDIToolbarImageList;

		private static int _updateInterval = 200;

		/// <summary>
		/// The constructor sets this to true.
		/// </summary>
		internal bool IsLoadingProject
		{
			get { return _mbLoadingProject; }
		}

		#endregion // File local data field members

		#region Standard code and calls

		public MDIParent()
		{
			// The window counts as loading a project from construction onward.
			_mbLoadingProject = true;
			mstrSavedOpenFilesFile = string.Empty;
			_printDocument = new PrintDocument();
			MDIParentPath = "BrivelinCodeJ/MDIParent";
			_strCurrentViewLayout = "Classic";
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Cloned right after InitializeComponent, so it keeps the designer font even if
			// this.Font is changed later.
			_defaultFont = this.Font.Clone() as Font;

			#region Add resource images

			// The designer's images are cleared, so the list holds only bitmaps from the resource
			// set.
			_staticMDIToolbarImageList.Images.Clear();
			// Reads the invariant-culture resources without trying parent cultures. Entries that
			// are not bitmaps are skipped in the loop below.
			System.Resources.ResourceSet rss = Brivelin.ZenlaFen.Res.ResourceManager.GetResourceSet(System.Globalization.CultureInfo.InvariantCulture, true, false);
			if ( rss != null )
			{
				Dictionary<string, System.Drawing.Bitmap> mapLUT = new Dictionary<string, Bitmap>();
				foreach ( DictionaryEntry de in rss )
				{
					Bitmap bmp = de.Value as Bitmap;
					if ( bmp != null )
						mapLUT.Add( (string)de.Key, bmp );
				}
                // The bitmaps are sorted by resource key and then added, each under its resource
                // name as image key, so tools can fetch them by name.
                foreach ( KeyValuePair<string, System.Drawing.Bitmap> p in mapLUT.OrderBy( kvp=>kvp.Key ).ToDictionary( kvp=>kvp.Key, kvp=>kvp.Value ) )
					_staticMDIToolbarImageList.Images.Add( p.Key, p.Value );
			}

			#endregion // Add resource images

			#region View Layout

			{
				// The option "IsClassicViewVisible" holds a layout name. If the category or option
				// is missing, or the value isn't a string, the layout stays "Classic".
				CyConfigCategory cat = GlobalConfig.Categories[MDIParentPath, true];
				if ( cat != null )
				{
					CyConfigOption opt = cat.Options["IsClassicViewVisible"];
					if ( opt != null )
					{
						_strCurrentViewLayout = opt.Value as string;
						if ( _strCurrentViewLayout == null )
							_strCurrentViewLayout = "Classic";
					}
				}

				// The style file for the chosen layout is loaded before ApplyViewLayout uses the
				// layout.
				LoadViewLayoutStyle();
				ApplyViewLayout();
			}

			#endregion // View Layout

			// Window position and size are persisted globally and bounded by the whole virtual
			// screen, which spans all monitors.
			mPersistFormProps = new CyPersistFormProps(this, CyPersistFormProps.PersistType.Global, null, SystemInformation.VirtualScreen, true, "BrivelinVisual/MDIParent");

			_formsToCascade = new ArrayList();
			_formsToTileVertical = new ArrayList();
			_formsToTileHorizontal = new ArrayList();
			_cascadingDimensions = new Hashtable();
			_tileDimensions = new Hashtable();

			_dontTileList = new ArrayList();
			_activeFoilStack = new MDIParent.ActiveFoilStack();
			_OnMIDLoadDone = new MDIParent.MIDLoadDone();
			_OnMIDOpenObjectDone = new MDIParent.MIDOpenObjectDone();

			#region ToolBarsManager initialization and find of text and combo controls

            // Each known toolbar key is matched to its field. Unknown keys are ignored, and a
            // toolbar that is missing leaves its field null.
            foreach ( UltraToolbar toolbar in this.MainToolbarsManager.Toolbars )
			{
				if ( toolbar.Key == "TopToolbar" )
					_mainToolBar = toolbar;
                else if (toolbar.Key == "StudioToolbar")
                    _studioToolBar = toolbar;
                else if (toolbar.Key == "DimensionsToolbar")
                    _dimenssionsToolbar = toolbar;
                else if (toolbar.Key == "DrawingToolbar")
                {
					_drawingsToolbar = toolbar;

					// The as-casts leave these fields null if the tool found under that key has
					// another type.
					_showSnapButton = _drawingsToolbar.Tools["ShowSnapButton"] as StateButtonTool;
					_drawingsToolBarDynamicMenu = _drawingsToolbar.Tools["DrawingsDynamicMenu"] as PopupMenuTool;
				}
				else if (toolbar.Key == "ToolsToolbar")
				{
					_toolsToolbar = toolbar;
				}
				else if (toolbar.Key == "StyleToolbar")
				{
					_styleToolbar = toolbar;

					// Tools are disabled in order up to and including "ComboBox1". The break stops
					// the loop there, so any tool after the combo keeps its enabled state.
					foreach( ToolBase toolBase in _styleToolbar.Tools )
					{
						toolBase.SharedProps.Enabled = false;
						if ( toolBase.Key == "ComboBox1" )
						{
							_styleComboBox = (Infragistics.Win.UltraWinToolbars.ComboBoxTool)toolBase;
							if( _styleComboBox == null )
								break;

							// The combo starts with an empty value list.
							_styleComboBox.ValueList = new Infragistics.Win.ValueList();
							break;
						}
					}
				}
				else if (toolbar.Key == "obowToolbar")
				{
					_obowToolbar = toolbar;
				}
				else if (toolbar.Key == "IconsToolbar")
				{
                    _iconsToolbar = toolbar;

                    _iconsToolBarDynamicMenu = _iconsToolbar.Tools["IconsDynamicMenu"] as PopupMenuTool;
				}
				else if (toolbar.Key == "ModeToolbar")
				{
					_modeToolbar = toolbar;
				}
			}

			// Runs only after the toolbar fields above have been filled in.
			this.UpdateToolBarButtonStates();

			#endregion // ToolBarsManager initialization and find of text and combo controls
		}

		/// <summary>
		/// Shows the language dialog and returns the chosen culture name after storing it in the
		/// registry. "OK" means skip the dialog next time, and "Cancel" means ask again. A
		/// cancelled dialog, a null selection or any exception returns the input unchanged and
		/// stores nothing new.
		/// </summary>
		private static string AskForUserLanguage( string strUILanguageName )
		{
			try
			{
				ChoseLanguageDlg dlg = new ChoseLanguageDlg();
				if( dlg.ShowDialog() == DialogResult.OK )
				{
					if( dlg.SelectedCulture != null )
					{
						#region Store the users decision

						RegistryAccess.SetStringRegistryValue(TXTConfigCategoryGeneral, dlg.SelectedCulture.Name);
						if( dlg.AlwaysUseLanguage )
						{
							RegistryAccess.SetStringRegistryValue(TXTChooseLanguageAlready, "OK");
						}
						else
							RegistryAccess.SetStringRegistryValue(TXTChooseLanguageAlready, "Cancel");

						#endregion // Store the users decision

						return dlg.SelectedCulture.Name;
					}
					else
						return strUILanguageName;
				}//if
				else
				{
					return strUILanguageName;
				}
			}//try
			catch
			{
				return strUILanguageName;
			}//catch
		}//AskForUserLanguage()

		#region STAThread Application entry

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		public static void Main(string[] args)
		{
			// If anything in this block throws, the user sees the error and the process exits
			// before any form is created.
			try
			{
				// Bimtools need to be initialised first
				try
				{
					// A failure here is only logged, and startup continues.
					MelviZa.BimTools.Initialize(  );
				} //try
				catch 
				{
					Logging.Log( null, Brivelin.CyAEC.Repository.UNABLE_TO_INIT_MELVIZA );
				} //catch

				// remove temporary files from previous run
				string strTempFilesDefinitions = RegistryAccess.GetStringRegistryValue( Brivelin.CyAEC.Repository.TEMPFILES_REGISTRY_ENTRY, String.Empty );
				// The entry is a list of leftover temp file paths separated by ';'. Empty
				// segments are skipped, and a path that cannot be deleted is left behind.
				if( !string.IsNullOrEmpty( strTempFilesDefinitions ) )
				{
					string [] arrStrFiles = strTempFilesDefinitions.Split( new char []{ ';' }, StringSplitOptions.RemoveEmptyEntries );
					foreach( string strFile in arrStrFiles )
					{
						try
						{
							File.Delete( strFile );
						}
						catch ( Exception )
						{
						}
					}//foreach

					// Remove entry from registry
					RegistryAccess.RemoveRegistryKey( Brivelin.CyAEC.Repository.TEMPFILES_REGISTRY_ENTRY );
				}//if( strTempFilesDefinitions.... )

				bool bolOk = Thread.CurrentThread.TrySetApartmentState( ApartmentState.STA );
      
				// The handler is attached before any form exists, so exceptions on the UI thread
				// from the first message onward reach it.
				System.Windows.Forms.Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(new ThreadExceptionHandler().OnThreadException);

				// The configuration is pre-read before the culture is chosen. The full read
				// happens at ReadExeConfigFile, after IOManager is initialized.
				GlobalConfig.PreReadExeConfigFile();

				{
					string strInitLanguage = Thread.CurrentThread.CurrentUICulture.Name;
					// The registry value overrides the thread's UI culture. The OS culture is used
					// only when nothing is stored.
					strInitLanguage = RegistryAccess.GetStringRegistryValue(TXTConfigCategoryGeneral, strInitLanguage);

					if( RegistryAccess.GetStringRegistryValue(TXTChooseLanguageAlready, 
						"Cancel").Equals("Cancel") )
					{
						strInitLanguage = AskForUserLanguage( strInitLanguage );
					}

					// Both cultures are set, so formatting and resource lookup use the same
					// language. A name that CultureInfo cannot parse throws, which the outer catch
					// turns into a startup failure.
					if (!string.IsNullOrEmpty(strInitLanguage))
					{
						Thread.CurrentThread.CurrentCulture = new CultureInfo(strInitLanguage);
						Thread.CurrentThread.CurrentUICulture = new CultureInfo(strInitLanguage);
					}
				}

				VersionResources.Initialize();
				SplashScreen.ShowSplashScreen();

				IOManager.Initialize();

				GlobalConfig.ReadExeConfigFile();
				Brivelin.CyCore.Application.Initialize();

				// windows message
				_wmRealize = User32Api.RegisterWindowMessage("CynApp_25afb494-d6f3-4ab9-a25d-16e0ab3bc819");

				// Plug-ins are collected before the core types and properties are registered, and
				// the scene manager is initialized last.
				Brivelin.CyCore.Application.CollectPlugIns();
				Brivelin.CyCore.Application.RegisterCoreBaseObjectTypes();
				Brivelin.CyCore.Application.RegisterCoreBaseProperties();

				SceneManager.StartupInitialize();
			}
			catch ( Exception ex )
			{
				Logging.Log( null, "Application startup failed.", ex, LoggingType.Error );
				string strMessage;
				BaseUserException userException = ex as BaseUserException;
				FileNotFoundException fileNotFoundException = ex as FileNotFoundException;
				// The raw exception message is shown first. The second box shows the localized
				// user message if there is one, else a generic text. A FileNotFoundException
				// replaces that with its message plus the missing file name.
				MessageBox.Show( ex.Message, "Startup", MessageBoxButtons.OK, MessageBoxIcon.Asterisk );
				if ( userException != null )
					strMessage = userException.LocalizedUserMessage;
				else
					strMessage = ResourceHelper.GetString( "StartupErrorMessage" );
				if ( fileNotFoundException != null )
					strMessage = string.Concat( fileNotFoundException.Message, ": ", fileNotFoundException.FileName );
				MessageBox.Show( strMessage, ResourceHelper.GetString( "StartupErrorCaption" ), MessageBoxButtons.OK, MessageBoxIcon.Hand );
				System.Windows.Forms.Application.Exit();
				return;
			}

			// A 4-byte IntPtr means a 32-bit process. Only that path wraps the run in
			// SetAbortAccessing4FileLockTaker and calls InitializeMaximizedFromApplication. The
			// 64-bit path also shows the error in a message box.
			if (IntPtr.Size == 4)
			{
				using (new SetAbortAccessing4FileLockTaker(true))
				{
					try
					{
						MDIParent app = new MDIParent();
						app.InitializeMaximizedFromApplication();

						System.Windows.Forms.Application.Run(app);
					}
					catch ( Exception ex )
					{
						Logging.Log( null, string.Concat( ex.Message, ex.StackTrace ), LoggingType.Error );
						Logging.Log( null, "Unhandled exception", "Fatal error", LoggingType.Fatal );
						EmergencySaveDocuments( ex );
					}
					finally
					{
						// The finally block finalizes the plug-ins whether Run returns normally or
						// throws.
						Brivelin.CyCore.Application.FinalizePlugIns();
					}
				}
			}
			else
			{
				try
				{
					System.Windows.Forms.Application.Run(new MDIParent());
				}
				catch ( Exception ex )
				{
					MessageBox.Show( ex.Message, "Fatal error", MessageBoxButtons.OK, MessageBoxIcon.Hand );
					Logging.Log( null, string.Concat( ex.Message, ex.StackTrace ), LoggingType.Error );
					Logging.Log( null, "Unhandled exception", "Fatal error", LoggingType.Fatal );
					EmergencySaveDocuments( ex );
				}
				finally
				{
					Brivelin.CyCore.Application.FinalizePlugIns();
				}
			}
		}

		/// <summary>
		/// Saves all open documents and reports where they went. If there is no document manager,
		/// it returns silently without showing a message.
		/// </summary>
		private static void EmergencySaveDocuments( Exception exception )
		{
			IDocumentManager docManager = Brivelin.CyCore.Application.DocManager;
			if ( docManager == null )
				return;

			List<string> savedFiles = docManager.EmergencySaveAllDocuments();
			string strFiles = null;
			// Empty paths are skipped, and each saved path ends with a newline. For example,
			// ["a.cyp", "", "b.cyp"] gives "a.cyp\nb.cyp\n". The Concat call treats the initial
			// null as empty.
			foreach ( string strFile in savedFiles )
			{
				if ( !string.IsNullOrEmpty( strFile ) )
					strFiles = string.Concat( strFiles, strFile, "\n" );
			}

			// The text is built from resource strings: a heading, a blank line, the saved-files
			// heading and list if any files were saved, and finally the restart note.
			string strCaption = ResourceHelper.GetString( "EmergencySaveCaption" );
			string strText = ResourceHelper.GetString( "EmergencySaveCaption" );
			strText += "\n\n";
			if ( !string.IsNullOrEmpty( strFiles ) )
			{
				strText += ResourceHelper.GetString( "EmergencySavedFiles" );
				strText += strFiles;
			}
			strText = string.Concat( strText, "\n", ResourceHelper.GetString( "EmergencySaveRestart" ) );
			MessageBox.Show( strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
		}

		#endregion // STAThread Application entry

		#region MDIParent methods

		/// <summary>
		/// Loads the application style file of the current view layout
		/// </summary>
		private void LoadViewLayoutStyle()
		{
			try
			{
				// Relative paths are resolved against the current working directory. If the file
				// is missing, no style is loaded, and any exception is swallowed.
				string strStyleFile = "Styles\\LayoutStandard.isl";
				if ( _strCurrentViewLayout == TXTViewLayoutTwo )
					strStyleFile = "Styles\\LayoutStyle2.isl";
				else if ( _strCurrentViewLayout == TXTViewLayoutThree )
					strStyleFile = "Styles\\LayoutStyle3.isl";

				if ( File.Exists( strStyleFile ) )
					StyleManager.Load( strStyleFile );
			}
			catch ( Exception )
			{
			}
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// takes also windows message for cyreser
		/// </summary>
		/// <param name="m">Message</param>
		protected override void WndProc(ref Message m)
		{
			// The previous value is combined with the new check, so messages dispatched while an
			// outer WM_CLOSE is still running keep the flag set. They do not clear it on the way
			// out.
			bool bPrevApplicationClosing = mbApplicationClosing;
			try
			{
				// Set only while WM_CLOSE (0x0010) is in base.WndProc, so close handlers reached
				// from there see IsApplicationClosing as true. The finally below always restores
				// the previous value, even when an exception leaves this method.
				mbApplicationClosing = bPrevApplicationClosing || m.Msg == 0x0010;
			
				// Normal processing runs first, and then the display and composition notifications
				// are forwarded.
				base.WndProc(ref m);

				switch( m.Msg )
				{
					case 0x007E:	// WM_DISPLAYCHANGE
						SystemConfig.OnDisplayChanged(this);
						break;

					case 0x031E:	// WM_DWMCOMPOSITIONCHANGED
						SystemConfig.OnDwmCompositionChanged();
						break;
				}

				// Only the registered message with WParam 1 triggers a load. The early returns
				// below still pass through the finally block.
				if ( m.Msg == _wmRealize )
				{
					if ( m.WParam.ToInt32() == 1 )
					{
						IView view = Brivelin.CyCore.Application.ActiveView;

						if ( view == null || view.Document == null || view.ActiveFoil == null )
							return;

						if( File.Exists(_strPathNameMessageData) == false )
							return;

						try
						{
							// abort all tools
							view.Document.ToolStack.AbortAllTools();

							// The generic placement tool is the default. An info chunk whose
							// object type is assembly, entity or model selects a specialized tool
							// through its IO category. Other object types look up the Unspecified
							// category.
							Type toolType = typeof(ToolPlaceObject);
							ISceneNode node = SceneManager.LoadSceneNode(_strPathNameMessageData);

							if ( node == null )
								throw new BaseInvalidOperationException(
									String.Format(Brivelin.CyCore.Documents.Repository.UNABLE_TO_LOAD_POINT_CLOUD_SCENE_0_EXCLAMATION_MARK, 
									_strPathNameMessageData));

							foreach (FileChunk fc in node.NonVisualChunks)
								if (fc.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_INFO)
								{
									CygFileInfo info = CygFile.DecodeInfoChunk(fc);
									if (info != null)
									{
										IFileTypeCategory cat = FileTypeCategory.Unspecified;
										switch (info.ObjectType)
										{
											case CygObjectType.AssemblyObject:
												cat = (IFileTypeCategory)IOManager.IOCategories[AECCategoryType.ASSEMBLY_OBJECT];
												break;
											case CygObjectType.EntityObject:
												cat = (IFileTypeCategory)IOManager.IOCategories[AECCategoryType.ENTITY];
												break;
											case CygObjectType.ModelObject:
												cat = (IFileTypeCategory)IOManager.IOCategories[AECCategoryType.MODEL_OBJECT];
												break;
										}

										toolType = ToolPlaceObject.SpecializedToolTypes[cat];
									}
								}

							
							// Holding Ctrl, or finding no specialized type, places the file as a
							// linked mesh object.
							if (toolType == typeof(ToolPlaceObject) || (Control.ModifierKeys & Keys.Control) != 0)
							{
								Tool tool = new ToolPlaceObject(new BMeshObject(view.Document, _strPathNameMessageData),
									view.Document, view.ActiveFoil,
									ResourceHelper.GetString("LinkObject"), Tool.ExclusiveMode.UseMouse );

								view.Document.ToolStack.Push(tool, true);
							}
							else
							{
								// Specialized tools are created through a constructor taking
								// (document, foil). File-based tools also receive the path before
								// being pushed. If the instance is not a Tool, nothing is pushed.
								Tool tool = Activator.CreateInstance(toolType, new object[] { view.Document, view.ActiveFoil }) as Tool;
								IFileBasedTool fbTool = tool as IFileBasedTool;
								if (fbTool != null)
									fbTool.Initialize(_strPathNameMessageData);

								if (tool != null)
									view.Document.ToolStack.Push(tool, true);
							}

							// Setting TopMost briefly and then clearing it brings the window in
							// front of other applications without leaving it always on top.
							this.TopMost = true;
							this.BringToFront();
							this.TopMost = false;
						}
						catch ( Exception ex )
						{
							// Load errors are logged and not rethrown, so the message loop keeps
							// running.
							Logging.Log( this, "Unable to load the file announced by window message.",
								ex.Message, LoggingType.Error
								);
						}

					}//if
				}//if
			}
			finally
			{
				mbApplicationClosing = bPrevApplicationClosing;
			}
		}

		#region Public Touchable EC Properties


		/// <summary>
		/// Reads and writes the text of the status pane directly.
		/// </summary>
		public string StatusText
		{
			get { return this._statusToolBarPaneStatusText.Text; }
			set { this._statusToolBarPaneStatusText.Text = value; }
		}

		/// <summary>
		/// The getter joins the X, Y and Z pane texts with a resource format string.
		/// </summary>
		public string StatusCoord
		{
			get
			{
				return String.Format(Brivelin.CyCore.Documents.Repository.XI_1_YI_2_ZI_3, _statusToolBarPaneControlX.Text, 
					_statusToolBarPaneControlY.Text, 
					_statusToolBarPaneControlZ.Text);
			}
			set
			{
				// A null or empty value clears all three panes.
				if ( String.IsNullOrEmpty( value ) )
				{
					_statusToolBarPaneControlX.Text = String.Empty;
					_statusToolBarPaneControlY.Text = String.Empty;
					_statusToolBarPaneControlZ.Text = String.Empty;
					return;
				}

				// "1.0\t2.0\t3.0" splits into X="1.0", Y="2.0" and Z="3.0". Any other value, such
				// as "n/a" or two tokens, goes whole into X and leaves Y and Z unchanged.
				string[] strTokens = value.Split('\t');
				if( strTokens != null && 
					strTokens.Length == 3 )
				{
					_statusToolBarPaneControlX.Text = strTokens[0];
					_statusToolBarPaneControlY.Text = strTokens[1];
					_statusToolBarPaneControlZ.Text = strTokens[2];
				}
				else
					this._statusToolBarPaneControlX.Text = value;
			}
		}

		public PrintDocument PrintDocument
		{
			get
			{
				return _printDocument;
			}
		}


		/// <summary>
		/// True only while WndProc is handling WM_CLOSE or a message nested inside it.
		/// </summary>
		public bool IsApplicationClosing
		{
			get { return this.mbApplicationClosing; }
		}

		public Infragistics.Win.UltraWinToolbars.UltraToolbarsManager MDIToolBarManager
		{
			get
			{
				return this.MainToolbarsManager;
			}
		}

		#endregion // Public Touchable EC Properties

		/// <summary>
		/// Returns the same manager as MDIToolBarManager, for internal callers.
		/// </summary>
		internal UltraToolbarsManager UltraToolBarsManager
		{
			get	{ return this.MainToolbarsManager; }
		}

		#endregion // MDIParent methods

		#endregion Standard code and calls
	}
}
