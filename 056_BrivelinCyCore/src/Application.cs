using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Threading;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyPlugIn;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Measuring;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Editing.Wizards;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Printing;
using Torvolio.CyCore.Settings;
using Torvolio.CyGUI.Dialogs;
using Torvolio.CyCore.V2D;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Part of the framework
	/// </summary>
	public sealed class Application
	{
		Application()
		{
		}

		static readonly IDocumentManager _docManager = new DocumentManager();
		static readonly ArrayList _docList = new ArrayList();
		static readonly BaseObjectCollList _copyBuffer = new BaseObjectCollList();
		static readonly BasePropertiesCollection _baseProps = new BasePropertiesCollection();
		static IMDIParent _mdiParent = null;
		static readonly CyPlugInHost _plugInHost = new CyPlugInHost();

		static readonly AppSettings _settingsAppDialog = new AppSettings();
		static readonly VisuSettings _settingsVisuDialog = new VisuSettings();

		static readonly StringObjectDictionary _categoryDict = new StringObjectDictionary();
		static readonly Categories _categories = new Categories();
		static readonly TypeList _invisibleTypes = new TypeList();
		static readonly BaseDictionary<Type, Type> _internalDict = new BaseDictionary<Type, Type>();
		static V2DGridRadial _v2dRadialGrid = null;
		static readonly CommonSettings _commonSettings = new CommonSettings();
		static UnitSettings _unitSettings = null;
		static readonly BaseDictionary<Type, string> _optionsControlTools = new BaseDictionary<Type, string>();

		static ToolOptionsWindow _toolOptionsWindow = null;

		static readonly C1Version _version = new C1Version();
		static Document _activeDoc = null;

		static readonly ThreadController _threadController = new ThreadController();

		static readonly ImageList MDIParentToolImages = new ImageList();
		static readonly CategoryToolsData.LargeImageDic MDIParentToolLargeImages =
			new CategoryToolsData.LargeImageDic();

		static readonly AppProtectionMan _protMan = new AppProtectionMan();

		/// <summary>The application's own licence component.</summary>
		internal static readonly A.DP a_ = new A.DP();

		public static Licensing.ILicenseComponent LicenseComponent
		{
			get
			{
				return a_;
			}
		}

		internal static AppProtectionMan ProtectionMan
		{
			get
			{
				return _protMan;
			}
		}

		public static C1Version Version
		{
			get
			{
				return _version;
			}
		}

		public static void SetSpecialEdition(string key, string name)
		{
			if (_protMan != null)
			{
				_protMan.SetSpecialEdition(key, name);
			}
		}

		public static string GetTitleBar
		{
			get
			{
				try
				{
					string licence = GetLicenceText(true, true);
					// Without an active document the caption is only the product caption and the
					// licence text, which may be empty.
					if (ActiveDocument == null)
					{
						return VersionResources.Caption + " " + licence;
					}
					// An empty licence text drops the bracketed suffix; the document's file name
					// is preferred over its display name when set.
					if (licence == string.Empty)
					{
						if (string.IsNullOrEmpty(ActiveDocument.DocumentFileName))
						{
							return String.Format("{0} - {1}", VersionResources.Caption, ActiveDocument.DocumentName);
						}
						else
						{
							return String.Format("{0} - {1}", VersionResources.Caption, ActiveDocument.DocumentFileName);
						}
					}
					if (string.IsNullOrEmpty(ActiveDocument.DocumentFileName))
					{
						return String.Format("{0} - {1}   ({2})", VersionResources.Caption, ActiveDocument.DocumentName, licence);
					}
					else
					{
						return String.Format("{0} - {1}   ({2})", VersionResources.Caption, ActiveDocument.DocumentFileName, licence);
					}
				}
				catch (Exception ex)
				{
					// Any failure while building the title falls back to the bare caption so the
					// window always has a title.
					Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);

					return VersionResources.Caption;
				}
			}
		}

		public static string GetLicenceText(bool withLicenceCompany, bool withSpecialedition)
		{
			string licence = string.Empty;

			// When a special edition is requested and a protection object exists, no licence text
			// is produced and an empty string is returned.
			if (!withSpecialedition || AppProtectionMan.protCl == null)
			{
				if (Version.IsViewer)
				{
					licence = ResourceHelper.GetString("Caption_Viewer");
				}
				else if (Version.IsDemo)
				{
					licence = ResourceHelper.GetString("Caption_Version_Demo");
				}
				else if (!Version.WithHardlock)
				{
					// The company is shown only when it is non-empty; the number is appended only
					// when it is non-empty too, e.g. "Licence ACME - 123".
					if (Version.LicenceCompany != null)
					{
						if (Version.LicenceCompany.Length > 0)
						{
							string company = string.Empty;
							if (withLicenceCompany)
							{
								company = ResourceHelper.GetString("Caption_Licence") + " ";
							}
							licence = company + Version.LicenceCompany;
							if (Version.LicenceNumber != null)
							{
								if (Version.LicenceNumber.Length > 0)
								{
									licence = licence + " - " + Version.LicenceNumber;
								}
							}
						}
					}
				}
			}
			return licence;
		}

		public static Guid AppGuid
		{
			get
			{
				return new Guid("F3B897B0-A6D6-43D7-8006-3A308A958F92");
			}
		}

		/// <summary>
		/// Gets the document manager
		/// </summary>
		public static IDocumentManager DocManager
		{
			get
			{
				return _docManager;
			}
		}

		/// <summary>
		/// Gets the list of open documents
		/// </summary>
		public static ArrayList DocList
		{
			get
			{
				return _docList;
			}
		}

		/// <summary>
		/// Gets the global copy buffer
		/// </summary>
		public static BaseObjectCollList CopyBuffer
		{
			get
			{
				return _copyBuffer;
			}
		}

		/// <summary>
		/// Gets the default properties storage
		/// </summary>
		public static BasePropertiesCollection BaseProps
		{
			get
			{
				return _baseProps;
			}
		}

		/// <summary>
		/// Gets the dictionary of types and their registered names
		/// </summary>
		public static StringObjectDictionary CategoryDict
		{
			get
			{
				return StringObjectDictionary.ReadOnly(_categoryDict);
			}
		}

		/// <summary>
		/// The object categories with their registered types (the same registrations as
		/// CategoryDict, as category objects with sub types and sub categories).
		/// </summary>
		public static Categories Categories
		{
			get
			{
				return _categories;
			}
		}

		/// <summary>
		/// The types registered as not visible: every new view starts with them hidden.
		/// </summary>
		public static TypeList InvisibleTypes
		{
			get
			{
				return _invisibleTypes;
			}
		}

		/// <summary>
		/// Gets the global dictionary that assigns derivated BaseObject types to
		/// their parent object types.
		/// </summary>
		public static BaseDictionary<Type, Type> InternalDict
		{
			get
			{
				return _internalDict;
			}
		}

		/// <summary>
		/// Gets or sets the MDI parent
		/// </summary>
		/// <remarks>Once set, the MDI parent can not be changed.</remarks>
		/// <exception cref="BaseInvalidOperationException">The MDI parent has already been set</exception>
		public static IMDIParent MDIParent
		{
			get
			{
				return _mdiParent;
			}
			set
			{
				// The MDI parent can be set only once; a second assignment throws even if the
				// value is the same or null.
				if (_mdiParent != null)
				{
					throw new BaseInvalidOperationException(
						String.Format(ResourceHelper.GetString("Message_CanNotChange"),
						"MDIParent"
						));
				}
				_mdiParent = value;
			}
		}

		/// <summary>
		/// Gets the MDI parent window
		/// </summary>
		public static System.Windows.Forms.IWin32Window MDIWindow
		{
			get
			{
				return _mdiParent as System.Windows.Forms.IWin32Window;
			}
		}

		/// <summary>
		/// Gets the MDI parent form
		/// </summary>
		public static System.Windows.Forms.Form MDIForm
		{
			get
			{
				return _mdiParent as System.Windows.Forms.Form;
			}
		}

		/// <summary>
		/// Gets the PlugIn Controller
		/// </summary>
		public static CyPlugInHost PlugInHost
		{
			get
			{
				return _plugInHost;
			}
		}

		/// <summary>
		/// Gets the active IView
		/// </summary>
		public static IView ActiveView
		{
			get
			{
				if (_mdiParent == null)
				{
					return null;
				}
				System.Windows.Forms.Form mdiForm = MDIForm;
				if (mdiForm == null)
				{
					return null;
				}
				return mdiForm.ActiveMdiChild as IView;
			}
		}

		/// <summary>
		/// Gets the ViewMap of the active view
		/// </summary>
		public static IViewMap ActiveViewMap
		{
			get
			{
				IView view = ActiveView;
				if (view == null)
				{
					return null;
				}
				return view.ViewMap;
			}
		}

		/// <summary>
		/// Gets the ViewMan of the active document
		/// </summary>
		public static ViewMan ActiveViewMan
		{
			get
			{
				IViewMap viewMap = ActiveViewMap;
				if (viewMap == null)
				{
					return null;
				}
				return viewMap.ViewMan;
			}
		}

		/// <summary>
		/// Gets the active Foil
		/// </summary>
		/// <remarks>
		/// This method uses the ViewMap of the active document to determine the foil.
		/// The ViewMap can switch the active foil between the sheet and the screen.
		/// </remarks>
		public static BFoil ActiveFoil
		{
			get
			{
				IViewMap viewMap = ActiveViewMap;
				if (viewMap == null)
				{
					return null;
				}
				return viewMap.ActiveFoil;
			}
		}

		/// <summary>
		/// Gets the active document
		/// </summary>
		/// <remarks>
		/// This method is design to evaluate the active document for the active view
		/// or if there are no views available for the last active one
		/// </remarks>
		public static Document ActiveDocument
		{
			get
			{
				// A document cached by OnMdiChildActivate takes precedence; it stays set until its
				// last view closes, even when no view is active.
				if (_activeDoc != null)
				{
					return _activeDoc;
				}
				// With no open documents there is nothing to resolve, even if an MDI child is
				// active.
				if (_docList.Count == 0)
				{
					return null;
				}
				IView view = ActiveView;
				if (view == null)
				{
					return null;
				}
				return view.Document;
			}
		}

		/// <summary>
		/// Sets and gets the statusbar text
		/// </summary>
		public static string StatusbarText
		{
			get
			{
				if (_mdiParent == null)
				{
					return "";
				}
				return _mdiParent.StatusText;
			}
			set
			{
				if (_mdiParent == null)
				{
					return;
				}
				_mdiParent.StatusText = value;
			}
		}

		/// <summary>
		/// Sets and gets the statusbar coordinate text
		/// </summary>
		public static string StatusbarCoord
		{
			get
			{
				if (_mdiParent == null)
				{
					return "";
				}
				return _mdiParent.StatusCoord;
			}
			set
			{
				if (_mdiParent == null)
				{
					return;
				}
				_mdiParent.StatusCoord = value;
			}
		}

		/// <summary>
		/// Gets the MDIParent print document
		/// </summary>
		public static PrintDocument PrintDocument
		{
			get
			{
				if (_mdiParent == null)
				{
					return null;
				}
				return _mdiParent.PrintDocument;
			}
		}

		/// <summary>
		/// Gets if the print document is currently printing
		/// </summary>
		public static bool IsPrinting
		{
			get
			{
				if (_mdiParent == null || _mdiParent.PrintDocument == null)
				{
					return false;
				}
				return _mdiParent.PrintDocument.IsPrinting;
			}
		}

		/// <summary>
		/// Gets the dictionary of types and their registered names
		/// </summary>
		public static BaseDictionary<Type, string> OptionsControlTools
		{
			get
			{
				return _optionsControlTools;
			}
		}



		/// <summary>
		/// Gets the application settings
		/// </summary>
		public static AppSettings Settings
		{
			get
			{
				return _settingsAppDialog;
			}
		}

		/// <summary>
		/// Gets the Visualization settings
		/// </summary>
		public static VisuSettings VisuSettings
		{
			get
			{
				return _settingsVisuDialog;
			}
		}



		/// <summary>
		/// Gets the global radial v2d grid.
		/// </summary>
		public static V2DGridRadial RadialGrid
		{
			get
			{
				return _v2dRadialGrid;
			}
		}

		/// <summary>
		/// Gets the default length unit.
		/// </summary>
		public static Unit DefaultLengthUnit
		{
			get
			{
				try
				{
					if (_settingsAppDialog.Unit != null)
					{
						if (_settingsAppDialog.Unit.Units != null)
						{
							// Index 1 needs at least two units; shorter arrays use the fallback
							// below.
							if (_settingsAppDialog.Unit.Units.Length > 1)
							{
								return _settingsAppDialog.Unit.Units[1];
							}
						}
					}
					// The same index 1 is used in the fallback table from GlobalConfig.
					return GlobalConfig.Units[1];
				}
				catch (Exception exc)
				{
					Logging.Log(null, "telling the unit blow up!", exc, LoggingType.Error);
				}
				// Null is returned only after an exception; callers such as SetCurrentCoordinates
				// use the result without checking it.
				return null;
			}
		}

		/// <summary>
		/// Gets the <see cref="ThreadController"/> instance.
		/// </summary>
		public static ThreadController ThreadController
		{
			get
			{
				return _threadController;
			}
		}

		/// <summary>
		/// Initializes the core classes it can not contain the application
		/// </summary>
		public static void Initialize()
		{
			RegisterCoreTextVariables();
			#region CoreTools
			// Unspecified file categories fall back to the plain placement tool.
			ToolPlaceObject.SpecializedToolTypes[FileTypeCategory.Unspecified] = typeof(ToolPlaceObject);
			RegisterOptionsControlTool(typeof(ToolPlaceSymbol), ResourceHelper.GetString("Tool_PlaceSymbol"));
			RegisterOptionsControlTool(typeof(ToolPlaceObject), ResourceHelper.GetString("Tool_PlaceObject"));
			#endregion
		}

		/// <summary>
		/// Raised once the start of the application is done (after the scene manager started).
		/// </summary>
		public static event EventHandler AppInitialized;

		/// <summary>
		/// Raised by <see cref="ShowHtmlHelp"/>; the help plug-in shows the entry of the id.
		/// </summary>
		public static event HtmlHelpEventHandler HtmlHelpRequest;

		/// <summary>
		/// Asks for the help entry of a command (the key of its button or tool); nothing is
		/// shown when no help plug-in listens or it holds no entry for the id.
		/// </summary>
		public static void ShowHtmlHelp(string id, bool contextHelp)
		{
			HtmlHelpEventHandler handler = HtmlHelpRequest;
			if (handler != null && !string.IsNullOrEmpty(id))
			{
				handler(new HtmlHelpEventHandlerArgs(id));
			}
		}

		/// <summary>
		/// Registers a plug-in's hint or question (<paramref name="text"/> is its wording) under its id in the
		/// message settings: a message whose state the settings do not hold yet starts with <paramref name="show"/>.
		/// </summary>
		public static void RegisterAppMessage(string messageId, string text, bool show)
		{
			MessageSettings.StateDictionary states = Settings.Message.MessageStates;
			if (!System.Linq.Enumerable.Contains(states.Keys, messageId))
			{
				states[messageId] = show;
			}
		}

		/// <summary>
		/// Called by the main window at the end of the start: raises <see cref="AppInitialized"/>.
		/// </summary>
		public static void OnAppInitialized()
		{
			EventHandler handler = AppInitialized;
			if (handler != null)
			{
				handler(null, EventArgs.Empty);
			}
		}

		/// <summary>
		/// The folder the object catalog shows (set by the catalog when it changes folder).
		/// </summary>
		public static string CurrentCatalogObjectPath
		{
			get;
			set;
		}

		/// <summary>
		/// Initializes tools that affect application targets outside the core assembly
		/// </summary>
		public static void InitializeCoreTools()
		{
			MDIParentToolImages.ColorDepth = ColorDepth.Depth32Bit;
			MDIParentToolImages.TransparentColor = Color.Transparent;

			// Indices come from the image list in insertion order and are then used as keys for
			// the large images, so both lists must be filled in step.
			int catModIndex = MDIParentToolImages.Images.Add(ResourceHelper.LoadBitmap("ModifyObject.bmp"), Color.Transparent);
			int tCreateImageIndex = MDIParentToolImages.Images.Add(ResourceHelper.LoadBitmap("CreateWizardModeTool.bmp"), Color.Transparent);
			int tDeleteImageIndex = MDIParentToolImages.Images.Add(ResourceHelper.LoadBitmap("DeleteWizardModeTool.bmp"), Color.Transparent);
			// The close-views image has no large variant.
			int tCloseImageIndex = MDIParentToolImages.Images.Add(ResourceHelper.LoadBitmap("CloseViewsWizardModeTool.bmp"), Color.Transparent);

			MDIParentToolLargeImages.Add(catModIndex, ResourceHelper.LoadBitmap("ModifyObjectLarge.bmp"));
			MDIParentToolLargeImages.Add(tCreateImageIndex, ResourceHelper.LoadBitmap("CreateWizardModeToolLarge.bmp"));
			MDIParentToolLargeImages.Add(tDeleteImageIndex, ResourceHelper.LoadBitmap("DeleteWizardModeToolLarge.bmp"));

			ToolsData SelectMode = new ToolsData(ResourceHelper.GetGuid("IDC_SELECT_MODE"));
			SelectMode.ToolType = ToolsData.TypeOfTool.PushButton;
			SelectMode.ToolName = ResourceHelper.GetString("Tool_SelectMode");
			SelectMode.ToolTipText = SelectMode.ToolName;
			// The select tool uses the create-wizard image.
			SelectMode.ToolImageIndex = tCreateImageIndex;
			SelectMode.ToolClickHandler = new ToolClickEventHandler(SelectWizard.OnSelectWizard);
			// All three wizard tools go into the same modification category with the same category
			// image.
			ModificationToolbarAddTool(ResourceHelper.GetString("CategoryText_Modification"), catModIndex, MDIParentToolImages, SelectMode, MDIParentToolLargeImages);

			ToolsData DeleteMode = new ToolsData(ResourceHelper.GetGuid("IDC_DELETE_MODE"));
			DeleteMode.ToolType = ToolsData.TypeOfTool.PushButton;
			DeleteMode.ToolName = ResourceHelper.GetString("Tool_DeleteMode");
			DeleteMode.ToolTipText = DeleteMode.ToolName;
			DeleteMode.ToolImageIndex = tDeleteImageIndex;
			DeleteMode.ToolClickHandler = new ToolClickEventHandler(DeleteWizard.OnDeleteWizard);
			ModificationToolbarAddTool(ResourceHelper.GetString("CategoryText_Modification"), catModIndex, MDIParentToolImages, DeleteMode, MDIParentToolLargeImages);

			ToolsData CloseViewsMode = new ToolsData(ResourceHelper.GetGuid("IDC_CLOSEVIEWS_MODE"));
			CloseViewsMode.ToolType = ToolsData.TypeOfTool.PushButton;
			CloseViewsMode.ToolName = ResourceHelper.GetString("Tool_CloseViewsMode");
			CloseViewsMode.ToolTipText = CloseViewsMode.ToolName;
			CloseViewsMode.ToolImageIndex = tCloseImageIndex;
			CloseViewsMode.ToolClickHandler = new ToolClickEventHandler(CloseViewsWizard.OnCloseViewsWizard);
			ModificationToolbarAddTool(ResourceHelper.GetString("CategoryText_Modification"), catModIndex, MDIParentToolImages, CloseViewsMode, MDIParentToolLargeImages);

			#region Window
			ToolsData pToolNew = new ToolsData(ResourceHelper.GetGuid("IDM_NEWVIEW"));
			pToolNew.ToolType = ToolsData.TypeOfTool.PushButton;
			pToolNew.ToolName = ResourceHelper.GetString("Tool_NewView");
			pToolNew.ToolTipText = pToolNew.ToolName;
			// An index of -1 means the tool takes no image from the image list; its bitmaps are
			// passed to the toolbar directly.
			pToolNew.ToolImageIndex = -1;
			pToolNew.ToolClickHandler = new ToolClickEventHandler(_docManager.NewGraphicsView);
			Image newViewImage = ResourceHelper.LoadBitmap("NewViewTool.bmp");
			Image newViewImageMenu = ResourceHelper.LoadBitmap("NewViewToolMenu.bmp");
			// This dereferences the MDI parent without a check, so this method must run after
			// MDIParent has been set.
			_mdiParent.ToolbarAddTool(ApplicationToolbars.Window, newViewImage, pToolNew, 3, newViewImageMenu);
			_mdiParent.MenuebarAddTool(ApplicationMenubarEntry.views, newViewImage, pToolNew, 3, null);

			ToolsData pToolPerspective = new ToolsData(ResourceHelper.GetGuid("IDM_3DVIEW"));
			pToolPerspective.ToolType = ToolsData.TypeOfTool.PushButton;
			pToolPerspective.ToolName = ResourceHelper.GetString("Tool_NewPerspectiveView");
			pToolPerspective.ToolTipText = pToolPerspective.ToolName;
			pToolPerspective.ToolImageIndex = -1;
			pToolPerspective.ToolClickHandler = new ToolClickEventHandler(_docManager.NewPerspectiveView);
			Image pNew3DView = ResourceHelper.LoadBitmap("New3DViewTool.bmp");
			_mdiParent.ToolbarAddTool(ApplicationToolbars.Window, pNew3DView, pToolPerspective, 4, null);
			#endregion

		}

		/// <summary>
		/// Reanimate all view's and the ViewMap's
		/// </summary>
		public static void Reanimate()
		{
			// All view managers are re-enabled first; only then are the active document's tools
			// aborted and selection mode restored.
			foreach (Document document in _docList)
			{
				if (document != null)
				{
					document.EnableAllViewMans(true);
				}
			}
			Document activeDoc = ActiveDocument;
			if (activeDoc != null)
			{
				activeDoc.ToolStack.AbortAllTools();
				// Uses MDIParent without a null check, so it assumes the MDI parent is set
				// whenever a document is active.
				MDIParent.SetSelectionMode(true);
			}
		}

		/// <summary>
		/// Registers an new type that derived from BaseObject.
		/// </summary>
		/// <param name="category">Localized category the type belongs to, e.g. guides</param>
		/// <param name="baseObjectType">Type of the object to register</param>
		/// <param name="baseObjectName">Localized type name, e.g. guide</param>
		/// <remarks>Register baseObjectType to the applications registering lists and dictionaries so it can be linked to tools, previews and certain options dialogs.</remarks>
		/// <exception cref="BaseArgumentNullException">category or baseObjectType or baseObjectName is a null reference</exception>
		public static void RegisterBaseObjectType(string category, Type baseObjectType, string baseObjectName)
		{
			if (category == null)
			{
				throw new BaseArgumentNullException("category");
			}
			if (baseObjectType == null)
			{
				throw new BaseArgumentNullException("baseObjectType");
			}
			if (baseObjectName == null)
			{
				throw new BaseArgumentNullException("baseObjectName");
			}

			BaseObjectCategory objectCategory = _categories.FindCategoryByName(category, true);
			if (!objectCategory.BaseObjectTypes.ContainsKey(baseObjectType))
			{
				objectCategory.BaseObjectTypes.Add(baseObjectType, baseObjectName);
			}

			// The first registration in a category creates its type dictionary; later ones add to
			// the existing dictionary.
			int i = _categoryDict.IndexOfKey(category);
			if (i < 0)
			{
				TypeStringDictionary sd = new TypeStringDictionary();
				int index = sd.Add(baseObjectType, baseObjectName);
				int index2 = _categoryDict.Add(category, sd);
				return;
			}

			// An entry that is not a TypeStringDictionary is skipped silently.
			TypeStringDictionary sd2 = _categoryDict.GetByIndex(i) as TypeStringDictionary;
			if (sd2 != null)
			{
				sd2.Add(baseObjectType, baseObjectName);
			}
		}

		/// <summary>
		/// Registers the type in the category of that name (made when it does not exist yet);
		/// a type that is not visible is hidden in every new view (see InvisibleTypes).
		/// </summary>
		public static void RegisterBaseObjectType(string category, Type baseObjectType, string baseObjectName, bool visible)
		{
			RegisterBaseObjectType(category, baseObjectType, baseObjectName);
			if (!visible && !_invisibleTypes.Contains(baseObjectType))
			{
				_invisibleTypes.Add(baseObjectType);
			}
		}

		public static void RegisterBaseObjectType(BaseObjectCategory category, Type baseObjectType, string baseObjectName)
		{
			RegisterBaseObjectType(category, baseObjectType, baseObjectName, true);
		}

		/// <summary>
		/// Registers the type in the category object: a top level category joins Categories,
		/// and the type is also registered under the category's name (CategoryDict).
		/// </summary>
		public static void RegisterBaseObjectType(BaseObjectCategory category, Type baseObjectType, string baseObjectName, bool visible)
		{
			if (category == null)
			{
				throw new BaseArgumentNullException("category");
			}
			if (category.Parent == null)
			{
				_categories.AddCategory(category);
			}
			if (baseObjectType != null && baseObjectName != null && !category.BaseObjectTypes.ContainsKey(baseObjectType))
			{
				category.BaseObjectTypes.Add(baseObjectType, baseObjectName);
			}
			RegisterBaseObjectType(category.Name, baseObjectType, baseObjectName, visible);
		}

		public static void RegisterInternalBaseObjectType(Type baseObjectType, Type parentObjectType)
		{
			if (baseObjectType == null)
			{
				throw new BaseArgumentNullException("baseObjectType");
			}
			// A type can be mapped to one parent only; registering it twice throws.
			if (_internalDict.ContainsKey(baseObjectType))
			{
				throw new BaseArgumentException("Baseobject type was already registered!", "baseObjectType");
			}

			_internalDict.Add(baseObjectType, parentObjectType);
		}

		/// <summary>
		/// Registers the core's base object types
		/// </summary>
		/// <seealso cref="RegisterBaseObjectType"/>
		public static void RegisterCoreBaseObjectTypes()
		{
			string groupCoreObjects = ResourceHelper.GetString("CategoryText_CoreObjects");
			string group3D = ResourceHelper.GetString("Category3D");
			string groupGuides = ResourceHelper.GetString("CategoryGuides");
			string groupMeasureTools = ResourceHelper.GetString("CategoryText_MeasureTools");

			RegisterBaseObjectType(groupCoreObjects, typeof(BaseArc), ResourceHelper.GetString("Arc"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BaseCircle), ResourceHelper.GetString("Circle"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BaseEllipse), ResourceHelper.GetString("Ellipse"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BaseImage), ResourceHelper.GetString("Image"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BaseLine), ResourceHelper.GetString("Line"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BaseMultiLines), ResourceHelper.GetString("MultiLine"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BasePoint), ResourceHelper.GetString("Point"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BasePoly), ResourceHelper.GetString("Polyline"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BasePolyEx), ResourceHelper.GetString("Polylines"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BaseRect), ResourceHelper.GetString("Rectangle"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BSymbol), ResourceHelper.GetString("Symbol"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BText), ResourceHelper.GetString("Text"));
			RegisterBaseObjectType(groupCoreObjects, typeof(BChildTextLabel), ResourceHelper.GetString("Label"));

			RegisterBaseObjectType(group3D, typeof(BMeshObject), ResourceHelper.GetString("Mesh"));

			RegisterBaseObjectType(groupGuides, typeof(BGuide), ResourceHelper.GetString("Guide"));
			RegisterBaseObjectType(groupGuides, typeof(BGridRectangular), ResourceHelper.GetString("ReferenceGrid"));
			RegisterBaseObjectType(groupGuides, typeof(BSection), ResourceHelper.GetString("Section"));
			RegisterBaseObjectType(groupGuides, typeof(BSectionText), ResourceHelper.GetString("SectionText"));
			RegisterBaseObjectType(groupGuides, typeof(BOrigin), ResourceHelper.GetString("Origin"));
			RegisterBaseObjectType(groupGuides, typeof(BNorthArrow), ResourceHelper.GetString("NorthArrow"));
			RegisterBaseObjectType(groupGuides, typeof(BGuide3D), ResourceHelper.GetString("Guide3D"));

			RegisterBaseObjectType(groupMeasureTools, typeof(BMeasure), ResourceHelper.GetString("Measure"));
			RegisterBaseObjectType(groupMeasureTools, typeof(BMeasuring), ResourceHelper.GetString("Measure3D"));
			RegisterBaseObjectType(groupMeasureTools, typeof(BMeasureText), ResourceHelper.GetString("MeasureText"));

			//private classes (internal type)
			RegisterInternalBaseObjectType(typeof(BMeasureLine), typeof(BMeasure));
		}

		/// <summary>
		/// Returns the registerd name for a specific BaseObejct-type.
		/// </summary>
		/// <param name="baseObjectType">A BaseObejct type</param>
		/// <returns>If a name was found the name is returned otherwise null</returns>
		/// <seealso cref="RegisterBaseObjectType"/>
		public static string GetRegisteredBaseObjectName(Type baseObjectType)
		{
			// The search is linear over every category and returns the first match, so a type
			// registered in two categories yields the name from the earlier one.
			foreach (StringObjectPair pair in _categoryDict)
			{
				if (pair.Key == null) continue;
				if (pair.Value == null) continue;

				TypeStringDictionary sd = pair.Value as TypeStringDictionary;

				if (sd != null)
				{
					foreach (TypeStringPair pair2 in sd)
					{
						if (pair2.Key == null) continue;
						if (pair2.Value == null) continue;

						if (pair2.Key == baseObjectType)
						{
							return pair2.Value;
						}
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Registers a new BaseProperties object.
		/// </summary>
		/// <param name="baseProps">BaseProperties to register</param>
		/// <exception cref="BaseArgumentNullException">baseProps is a null reference</exception>
		/// <seealso cref="RegisterBaseObjectType"/>
		public static void RegisterBasePropertiesObject(BaseProperties baseProps)
		{
			if (baseProps == null)
			{
				throw new BaseArgumentNullException("baseProps");
			}

			ICyDialogDefaultsProvider iBaseProps = baseProps as ICyDialogDefaultsProvider;
			if (iBaseProps != null)
			{
				// Defaults are first read without the flag the second call leaves at its default;
				// only if that fails does the second call run.
				if (!iBaseProps.ReadDefaults(new CyDialogDefaultsEventArgs(baseProps, false)))
				{
					iBaseProps.ReadDefaults(new CyDialogDefaultsEventArgs(baseProps, true));
				}
			}
			// Registration order is kept, and duplicates are not checked here.
			int index = _baseProps.Add(baseProps);
		}

		/// <summary>
		/// Registers the core's BaseProperties objects
		/// </summary>
		/// <seealso cref="RegisterBaseObjectType"/>
		public static void RegisterCoreBaseProperties()
		{
			RegisterBasePropertiesObject(new GuideProperties());
			RegisterBasePropertiesObject(new MeasureProperties(MeasureType.Single));
			RegisterBasePropertiesObject(new MeasureProperties(MeasureType.MultiAuto));
			RegisterBasePropertiesObject(new MeasureProperties(MeasureType.MultiNPoints));
			RegisterBasePropertiesObject(new MeasureProperties(MeasureType.Height1));
			RegisterBasePropertiesObject(new MeasureProperties(MeasureType.Height2));
			RegisterBasePropertiesObject(new MeasureCumulativeProperties(MeasureType.CumulativeAuto));
			RegisterBasePropertiesObject(new MeasureCumulativeProperties(MeasureType.CumulativeNPoints));
			RegisterBasePropertiesObject(new MeasuringProperties());
			RegisterBasePropertiesObject(new TextProperties(typeof(BText), 0));
			RegisterBasePropertiesObject(new ChildTextLabelProperties());
			RegisterBasePropertiesObject(new TextProperties(typeof(BChildTextLabel), 0));
			RegisterBasePropertiesObject(new SectionProperties(typeof(BSection), 0));
		}

		/// <summary>
		/// Registers a new tool for creating
		/// </summary>
		/// <param name="toolType">Tool</param>
		/// <param name="localizedName">Localized name of tool</param>
		/// <exception cref="BaseArgumentNullException">toolType is a null reference</exception>
		public static void RegisterOptionsControlTool(Type toolType, string localizedName)
		{
			if (toolType == null)
			{
				throw new BaseArgumentNullException("toolType");
			}

			// A tool type can be registered only once; registering it twice throws.
			if (_optionsControlTools.ContainsKey(toolType))
			{
				throw new BaseArgumentException("Message_IsAlreadyRegistered", "toolType");
			}
			_optionsControlTools.Add(toolType, localizedName);
		}

		private static readonly List<EditToolsData> _editToolsData = new List<EditToolsData>();

		/// <summary>
		/// The registered edit tools, in the order of registration.
		/// </summary>
		public static IList<EditToolsData> EditToolsDataList
		{
			get { return _editToolsData.AsReadOnly(); }
		}

		/// <summary>
		/// Registers an edit tool: the views offer it in their context menu for a single selected
		/// object that its type filter matches.
		/// </summary>
		/// <exception cref="BaseArgumentNullException">toolsData is a null reference</exception>
		public static void RegisterEditToolsData(EditToolsData toolsData)
		{
			if (toolsData == null)
			{
				throw new BaseArgumentNullException("toolsData");
			}
			if (!_editToolsData.Contains(toolsData))
			{
				_editToolsData.Add(toolsData);
			}
		}

		/// <summary>
		/// Adds a new menu entry.
		/// </summary>
		/// <param name="menuEntry">The menu entry information</param>
		/// <exception cref="BaseArgumentNullException">menuEntry is a null reference</exception>
		public static void AddPlugInMenuEntry(PlugInMenuEntry menuEntry)
		{
			if (menuEntry == null)
			{
				throw new BaseArgumentNullException("menuEntry");
			}
			if (_mdiParent != null)
			{
				_mdiParent.AddPlugInMenuEntry(menuEntry);
			}
		}

		/// <summary>
		/// Adds a new tool to the modification toolbar.
		/// </summary>
		public static void ModificationToolbarAddTool(string categoryName, int categoryImageIndex, ImageList categoryImages,
			ToolsData tool, CategoryToolsData.LargeImageDic largeImages = null)
		{
			if (_mdiParent != null)
			{
				_mdiParent.ModificationToolbarAddTool(categoryName, categoryImageIndex, categoryImages, tool, largeImages);
			}
		}

		/// <summary>
		/// Switch the modification toolbar category.
		/// </summary>
		public static void ModificationToolbarSelectCategory(string categoryName)
		{
			if (_mdiParent != null)
			{
				_mdiParent.ModificationToolbarSelectCategory(categoryName);
			}
		}

		/// <summary>
		/// Adds a new menu to the plugin menubar.
		/// </summary>
		public static void PlugInMenubarAddMenu(Guid menuID, string menuText, Image menuImage, string ribbonTabKey = null, string ribbonGroupKey = null)
		{
			// An empty menu ID and an empty or null menu text are rejected even without an MDI
			// parent.
			if (menuID == Guid.Empty)
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuID");
			}

			if (string.IsNullOrEmpty(menuText))
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuText");
			}

			if (_mdiParent != null)
			{
				_mdiParent.PlugInMenubarAddMenu(menuID, menuText, menuImage, ribbonTabKey, ribbonGroupKey);
			}
		}

		/// <summary>
		/// Remove menu from plugin menubar.
		/// </summary>
		public static void PlugInMenubarRemoveMenu(Guid menuID)
		{
			if (menuID == Guid.Empty)
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuID");
			}

			if (_mdiParent != null)
			{
				_mdiParent.PlugInMenubarRemoveMenu(menuID);
			}
		}

		/// <summary>
		/// Adds menu entries to the plugin menues.
		/// </summary>
		public static void PlugInMenubarAddMenuEntries(Guid menuID, ImageList entryImages, MenuEntryList menuEntryList)
		{
			if (menuID == Guid.Empty)
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuID");
			}
			if (entryImages == null)
			{
				throw new BaseArgumentNullException("entryImages");
			}
			if (menuEntryList == null)
			{
				throw new BaseArgumentNullException("menuEntryList");
			}

			if (_mdiParent != null)
			{
				_mdiParent.PlugInMenubarAddMenuEntries(menuID, entryImages, menuEntryList);
			}
		}

		/// <summary>
		/// Remove menu entry from the plugin menues.
		/// </summary>
		public static void PlugInMenubarRemoveEntry(Guid menuID, Guid menuEntryID)
		{
			if (menuID == Guid.Empty)
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuID");
			}
			if (menuEntryID == Guid.Empty)
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuEntryID");
			}

			if (_mdiParent != null)
			{
				_mdiParent.PlugInMenubarRemoveEntry(menuID, menuEntryID);
			}
		}

		/// <summary>
		/// Enables a menu entry of a plugin menu.
		/// </summary>
		public static void PlugInMenubarEnableEntry(Guid menuID, Guid menuEntryID, bool enable)
		{
			if (menuID == Guid.Empty)
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuID");
			}
			if (menuEntryID == Guid.Empty)
			{
				throw new BaseArgumentException("Message_InvalidArgumentForParameter", "menuEntryID");
			}

			if (_mdiParent != null)
			{
				_mdiParent.PlugInMenubarEnableEntry(menuID, menuEntryID, enable);
			}
		}
		/// <summary>
		/// Collects all plugins from file
		/// </summary>
		public static void CollectPlugIns()
		{
			if (_plugInHost != null)
			{
				_plugInHost.CollectPlugIns();
			}
		}

		/// <summary>
		/// Initializes all registered plugins
		/// </summary>
		public static void InitializePlugIns()
		{
			if (_plugInHost != null)
			{
				_plugInHost.InitializePlugIns();
			}
		}

		/// <summary>
		/// Finalizes all registered plugins
		/// </summary>
		public static void FinalizePlugIns()
		{
			if (_plugInHost != null)
			{
				_plugInHost.FinalizePlugIns();
			}
		}

		/// <summary>
		/// Report all the errors that may have occurred while loading a
		/// plug-in assembly.
		/// </summary>
		public static void ReportPlugInsLoadErrors()
		{
			if (_plugInHost != null)
			{
				_plugInHost.ReportPlugInsLoadErrors();
			}
		}

		/// <summary>
		/// Lets the loaded plug-ins that show something at start (<see cref="IStartupPlugIn.ShowOnStartup"/>) show it.
		/// </summary>
		public static void ShowStartupPlugIns()
		{
			foreach (PlugInData data in CyPlugInHost.PlugIns.ToArray())
			{
				IStartupPlugIn startupPlugIn = data.PlugIn as IStartupPlugIn;
				if (startupPlugIn != null && startupPlugIn.ShowOnStartup)
				{
					startupPlugIn.OnStartup();
				}
			}
		}

		/// <summary>
		/// Send the ApplicationClosing notification to all registered plugins
		/// </summary>
		/// <param name="e"></param>
		public static void NotifyPlugInsApplicationClosing(CancelEventArgs e)
		{
			if (_plugInHost != null)
			{
				_plugInHost.FireApplicationClosing(e);
			}
		}

		/// <summary>
		/// Send the ToolClick notification to all registered plugins
		/// </summary>
		/// <param name="e"></param>
		public static void FireMDIParentTool(MDIParentToolEventHandlerArgs e)
		{
			if (_plugInHost != null)
			{
				_plugInHost.FireMDIParentTool(e);
			}
		}

		/// <summary>
		/// Adds an action to the undo menu
		/// </summary>
		/// <param name="undoText">undoText</param>
		public static void AddToUndoListBox(string undoText)
		{
			if (_mdiParent != null)
			{
				_mdiParent.AddToUndoListBox(undoText);
			}
		}

		/// <summary>
		/// Adds an action to the redo menu
		/// </summary>
		/// <param name="redoText">redoText</param>
		public static void AddToRedoListBox(string redoText)
		{
			if (_mdiParent != null)
			{
				_mdiParent.AddToRedoListBox(redoText);
			}
		}

		/// <summary>
		/// Removes an entry from the undo menu
		/// </summary>
		/// <param name="index">index</param>
		public static void RemoveFromUndoListBox(int index)
		{
			if (_mdiParent != null)
			{
				_mdiParent.RemoveFromUndoListBox(index);
			}
		}

		/// <summary>
		/// Removes an entry from the redo menu
		/// </summary>
		/// <param name="index">index</param>
		public static void RemoveFromRedoListBox(int index)
		{
			if (_mdiParent != null)
			{
				_mdiParent.RemoveFromRedoListBox(index);
			}
		}

		/// <summary>
		/// Clears the undo menu
		/// </summary>
		public static void ClearUndoListBox()
		{
			if (_mdiParent != null)
			{
				_mdiParent.ClearUndoListBox();
			}
		}

		/// <summary>
		/// Clears the redo menu
		/// </summary>
		public static void ClearRedoListBox()
		{
			if (_mdiParent != null)
			{
				_mdiParent.ClearRedoListBox();
			}
		}

		/// <summary>
		/// Enables the undo button
		/// </summary>
		/// <param name="enabled">enable undo button</param>
		public static void EnableUndoButton(bool enabled)
		{
			if (_mdiParent != null)
			{
				_mdiParent.EnableUndoButton(enabled);
			}
		}

		/// <summary>
		/// Enables the redo button
		/// </summary>
		/// <param name="enabled">enable redo button</param>
		public static void EnableRedoButton(bool enabled)
		{
			if (_mdiParent != null)
			{
				_mdiParent.EnableRedoButton(enabled);
			}
		}

		/// <summary>
		/// Creates a new IView
		/// </summary>
		/// <param name="document">the view's document</param>
		/// <param name="viewMan">the view's view manager</param>
		/// <param name="activeFoil">the view's active foil</param>
		/// <param name="fullscreen">enable/disable fullscreen mode</param>
		/// <returns>the new IView</returns>
		public static IView CreateView(Document document, ViewMan viewMan, BFoil activeFoil, bool fullscreen)
		{
			if (_mdiParent != null)
			{
				return _mdiParent.CreateView(document, viewMan, activeFoil, fullscreen);
			}
			return null;
		}

		/// <summary>
		/// Passes a MdiChildActivate event to the application
		/// </summary>
		/// <param name="activeView">activeView</param>
		public static void OnMdiChildActivate(IView activeView)
		{
			// A view passed in that is not the window's active child yet (a plug-in's new view) becomes it.
			System.Windows.Forms.Form child = activeView as System.Windows.Forms.Form;
			if (child != null && child.IsMdiChild && child.MdiParent.ActiveMdiChild != child)
				child.Activate();
			// Without the concrete DocumentManager no events are fired and nothing is tracked.
			DocumentManager docManager = DocManager as DocumentManager;

			if (docManager != null)
			{
				if (activeView != null)
				{
					// The document-activated event fires only when the document actually changes;
					// the view-activated event fires on every activation.
					if (_activeDoc != activeView.Document)
					{
						_activeDoc = activeView.Document;

						docManager.OnActiveDocumentChanged(new DocumentEventArgs(_activeDoc));
					}
					docManager.OnActiveViewChanged(new ViewEventArgs(activeView));
				}
			}
		}

		/// <summary>
		/// Passes a MdiChildClosing event to the application
		/// </summary>
		public static void OnMdiChildClosing(IView view, CancelEventArgs eventArgs)
		{
			DocumentManager docManager = DocManager as DocumentManager;

			if (docManager != null)
			{
				// The per-view confirmation is skipped while the whole application, the document
				// or the close-views wizard is closing, because those paths ask once for
				// everything.
				if (!_mdiParent.IsApplicationClosing)
				{
					if (!docManager.IsClosingDocument(view.Document))
					{
						if (!DocumentLoader.IsClosingDocument(view.Document) && !CloseViewsWizard.IsClosingViews)
						{
							if (view.ViewMap.ViewFoil.BaseObjectList.Count > 0)
							{
								if (MessageBox.Show(MDIWindow, ResourceHelper.GetString("Message_TestCloseView"), view.ViewName, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
									== DialogResult.Cancel)
								{
									eventArgs.Cancel = true;
									return;
								}
							}
						}
					}
				}
				// Closing the last visible view closes the document, so the document-level save
				// prompt is shown here instead.
				if (view.Document.VisibleViewCount == 1)
				{
					if (DocumentManager.ShowSaveChanges(MDIWindow, view.Document)
						== DialogResult.Cancel)
					{
						eventArgs.Cancel = true;
						return;
					}
				}

				// Plug-ins and other listeners get a last chance to veto; their cancel is passed
				// back to the form event.
				ViewCancelEventArgs e = new ViewCancelEventArgs(view);
				docManager.OnViewClosing(e);

				if (e.Cancel)
				{
					eventArgs.Cancel = true;
					return;
				}
			}
		}

		/// <summary>
		/// Passes a MdiChildClosed event to the application
		/// </summary>
		public static void OnMdiChildClosed(IView view)
		{
			DocumentManager docManager = DocManager as DocumentManager;

			if (docManager != null)
			{
				// The view is removed before VisibleViewCount is read, so a count of zero means
				// this was the document's last view.
				view.Document.RemoveView(view);
				docManager.OnViewClosed(new ViewEventArgs(view));

				if (view.Document.VisibleViewCount == 0)
				{
					// The cached active document is cleared so ActiveDocument falls back to the
					// active view instead of returning a closed document.
					_activeDoc = null;
					docManager.OnDocumentClosed(view.Document);
				}
			}
		}

		/// <summary>
		/// Passes a MdiParentClosing event to the application
		/// </summary>
		public static void OnMdiParentClosing(CancelEventArgs eventArgs)
		{
			foreach (Document document in _docList)
			{
				// The first cancel stops the loop, so documents after it are not asked.
				if (DocumentManager.ShowSaveChanges(MDIWindow, document)
					== DialogResult.Cancel)
				{
					eventArgs.Cancel = true;
					return;
				}
			}
		}

		/// <summary>
		/// Sets the focus on the given IView
		/// </summary>
		/// <param name="view">view</param>
		public static void ActivateView(IView view)
		{
			// Activating the view that is already active is skipped, which avoids raising
			// activation events again.
			if (view == null || ActiveView == view)
			{
				return;
			}
			view.ViewMap.ViewForm.Activate();
		}

		/// <summary>
		/// Shows the given coordinates in the statusbar.
		/// </summary>
		/// <param name="coord">coord</param>
		/// <exception cref="BaseArgumentNullException">coord is a null reference</exception>
		public static void SetCurrentCoordinates(Vector3 coord)
		{
			if (_mdiParent == null)
			{
				return;
			}
			// Without an MDI parent the call returns before the null check, so a null coordinate
			// throws only once a parent exists.
			if (coord == null)
			{
				throw new BaseArgumentNullException("coord");
			}
			Unit lengthUnit = Application.DefaultLengthUnit;
			StatusbarCoord = string.Format(
				"X: {0}  Y: {1}  Z: {2}",
				lengthUnit.FormatValue(coord.x, false),
				lengthUnit.FormatValue(coord.y, false),
				lengthUnit.FormatValue(coord.z, false)
				);
		}

		/// <summary>
		/// Initializes the ToolOptionsWindow
		/// </summary>
		/// <returns>ToolOptionsWindow</returns>
		public static ToolOptionsWindow InitToolOptionsWindow()
		{
			// The window is created once and reused; on reuse its controls are cleared so the
			// caller can fill it fresh.
			if (_toolOptionsWindow == null)
			{
				// Create a new instance of the form.
				_toolOptionsWindow = new ToolOptionsWindow();
				// Without a Form as MDI window the owner is null.
				_toolOptionsWindow.Owner = MDIWindow as System.Windows.Forms.Form;
				// Add an event handler for when the form is closed.
				_toolOptionsWindow.Closed += new EventHandler(OnToolOptionsWindowClosed);
			}
			else
			{
				_toolOptionsWindow.Controls.Clear();
			}
			return _toolOptionsWindow;
		}	// End InitToolOptionsWindow

		/// <summary>
		/// Closes the ToolOptionsWindow
		/// </summary>
		public static void CloseToolOptionsWindow()
		{
			CloseToolOptionsWindow(false);
		}

		/// <summary>
		/// Closes the ToolOptionsWindow
		/// </summary>
		/// <param name="userClosed">userClosed</param>
		public static void CloseToolOptionsWindow(bool userClosed)
		{
			if (_toolOptionsWindow != null)
			{
				// Close is not called again while the window is already closing, which avoids
				// recursion from close handlers.
				if (!_toolOptionsWindow.BeingClosed)
				{
					_toolOptionsWindow.UserClosed = userClosed;
					_toolOptionsWindow.Close();
				}
			}
		} //end CloseToolOptionsWindow()

		/// <summary>
		/// triggers destruction of toolOptionsWindow
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">e</param>
		static void OnToolOptionsWindowClosed(Object sender, EventArgs e)
		{
			// Dropping the reference makes the next InitToolOptionsWindow build a new window.
			_toolOptionsWindow = null;
		}//end OnToolOptionsWindoClosed

		/// <summary>
		/// Gets if the ToolOptionsWindow is currently open.
		/// </summary>
		public static bool ShowingToolOptionsWindow
		{
			get
			{
				if (_toolOptionsWindow != null)
				{
					// A window that is still referenced but being closed counts as not showing.
					return !_toolOptionsWindow.BeingClosed;
				}
				return false;
			}
		}

		#region Initialize Globals

		/// <summary>
		/// Reads global defaults.
		/// </summary>
		public static void ReadGlobalDefaults_1()
		{
			_settingsAppDialog.ReadDefaults_1();
			_settingsVisuDialog.ReadDefaults();

			// The cached copy is the baseline against which OnCommonSettingsApplyToObject detects
			// guide and line-width changes.
			_commonSettings.CopyValuesFrom(_settingsAppDialog.Common);
			_settingsAppDialog.Common.AppliedToObject +=
				new CyUpdateDialogEventHandler(OnCommonSettingsApplyToObject);

			try
			{
				// A protection failure is reported to the user without aborting the remaining
				// startup.
				_protMan.ReadGlobalVersionFlags();
			}
			catch (ProtectionException exc)
			{
				ExceptionDlg.HandleException(exc);
			}
		}

		/// <summary>
		/// Reads other global defaults.
		/// </summary>
		public static void ReadGlobalDefaults_2()
		{
			_settingsAppDialog.ReadDefaults_2();

			_settingsAppDialog.Grid.AppliedToObject +=
				new CyUpdateDialogEventHandler(OnGridSettingsApplyToObject);
			// The radial grid is created only after the grid settings have been read; it is
			// rebuilt whenever those settings are applied.
			_v2dRadialGrid = new V2DGridRadial(V2DObjectBehaviorFlags.Snapable);

			//initialize the global clone
			_unitSettings = (UnitSettings)_settingsAppDialog.Unit.Clone();

			_settingsAppDialog.Unit.AppliedToObject +=
				new CyUpdateDialogEventHandler(OnUnitSettingsApplyToObject);
		}

		/// <summary>
		/// Adds defaults to the general application settings for the plugins. Is only called after plugins have been read.
		/// </summary>
		public static void AddPluginSettings()
		{
			_settingsAppDialog.UpdateObjectInfos();
		}

		#endregion

		/// <summary>
		/// Gets the guid registered for a tool, or an empty guid if none is found.
		/// </summary>
		/// <param name="tool">The tool's resource name</param>
		public static Guid GetGuidFromTool(string tool)
		{
			try
			{
				// A missing resource yields Guid.Empty instead of an exception; the error is
				// logged.
				return ResourceHelper.GetGuid(tool);
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return Guid.Empty;
			}
		}

		#region Initialize core text variables

		private static void RegisterCoreTextVariables()
		{
			CyGUI.Drawing.TextVariableList textVars = CyGUI.Drawing.DrawUtil.GlobalTextVariables;
			// Without a global text variable list the core variables are not registered.
			if (textVars == null)
			{
				return;
			}

			int index = textVars.Add(new CoreTextVariable(
				"App.Version",
				ResourceHelper.GetString("App_Version")
				));

			index = textVars.Add(new CoreTextVariable(
				"App.Licence.Company",
				ResourceHelper.GetString("App_Licence_Company")
				));

			index = textVars.Add(new CoreTextVariable(
				"App.Licence.Number",
				ResourceHelper.GetString("App_Licence_Number")
				));

			index = textVars.Add(new CoreTextVariable(
				"File.Name",
				ResourceHelper.GetString("App_Document_Name")
					));

			index = textVars.Add(new CoreTextVariable(
				"File.Count",
				ResourceHelper.GetString("App_Document_Count")
					));
		}

		#endregion

		#region OnApplyToObject Handler

		/// <summary>
		/// Handles <see cref="CommonSettings.AppliedToObject"/> event
		/// </summary>
		/// <param name="sender">The event sender</param>
		/// <param name="e">The event's arguments</param>
		private static void OnCommonSettingsApplyToObject(
			object sender,
			CyUpdateDialogEventArgs e
			)
		{
			CommonSettings settings = sender as CommonSettings;
			if (settings != null)
			{
				bool showGuides = !settings.ShowGuides.Equals(_commonSettings.ShowGuides);
				bool showLineWidth = !settings.ShowLineWidth.Equals(_commonSettings.ShowLineWidth);
				// The change flags must be computed before this copy, since afterwards the cached
				// values equal the new ones and both flags would read false.
				_commonSettings.CopyValuesFrom(settings);
				if (!showGuides && !showLineWidth)
				{
					return;
				}
				foreach (Document document in _docList)
				{
					if (document != null)
					{
						if (showLineWidth)
						{
							foreach (IView view in document.Views)
							{
								ViewMap2D viewMap = view.ViewMap as ViewMap2D;
								if (viewMap != null)
								{
									viewMap.UpdateView(ViewUpdateReason.InvalidateView, view.ViewMap);
								}
							}
							// A line-width change only needs a repaint of the 2D views, so guide
							// reinsertion is skipped for this document unless the guide setting
							// changed too.
							if (!showGuides)
							{
								continue;
							}
						}
						// Updates are accumulated while the guides are reinserted so the views
						// redraw once afterwards instead of once per guide.
						bool orgDisableValue = document.DisableAllViewMans(
							ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates
							);
						try
						{
							foreach (BFoil foil in document.DocumentGroup.BaseObjectList)
							{
								if (foil == null) continue;
								foreach (BaseObject baseObject in foil.BaseObjectList)
								{
									if (baseObject == null) continue;

									if (baseObject is BGuide || baseObject is BGuide3D)
									{
										// Removing and inserting again makes the view managers
										// pick up the changed guide visibility.
										document.ViewManRemove(baseObject, false);
										document.ViewManInsert(baseObject, false);
									}
								}
							}
						}
						finally
						{
							// View managers are re-enabled only if this call disabled them, so a
							// caller that had already disabled them keeps that state.
							if (orgDisableValue)
							{
								document.EnableAllViewMans(true);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Handles the AppliedToObject event of the grid settings
		/// </summary>
		/// <param name="sender">The event sender</param>
		/// <param name="e">The event's arguments</param>
		private static void OnGridSettingsApplyToObject(object sender, CyUpdateDialogEventArgs e)
		{
			// A new grid replaces the old one, so callers holding the previous instance keep the
			// old settings.
			_v2dRadialGrid = new V2DGridRadial(V2DObjectBehaviorFlags.Snapable);
		}

		/// <summary>
		/// Handles <see cref="UnitSettings.AppliedToObject"/> event.
		/// </summary>
		/// <param name="sender">The event sender</param>
		/// <param name="e">The event's arguments</param>
		private static void OnUnitSettingsApplyToObject(object sender, CyUpdateDialogEventArgs e)
		{
			// The static unit flags and precision are updated before the per-document loop so that
			// RebuildText formats with the new values.
			Unit.Flags = _settingsAppDialog.Unit.Flags;
			Unit.Precision = _settingsAppDialog.Unit.Precision;

			UnitSettings settings = sender as UnitSettings;
			if (settings != null)
			{
				// The handler may be raised by the global clone itself; copying it onto itself and
				// rebuilding every text would then be wasted work.
				if (settings != _unitSettings)
				{
					_unitSettings.CopyValuesFrom(settings);

					foreach (Document document in _docList)
					{
						if (document != null)
						{
							// Same pattern as for guides: updates are accumulated, and managers
							// are re-enabled only if this call disabled them.
							bool orgDisableValue = document.DisableAllViewMans(
								ViewManEnableToggleFlags.WaitCursor | ViewManEnableToggleFlags.AccumulateUpdates
								);
							try
							{
								foreach (BFoil foil in document.DocumentGroup.BaseObjectList)
								{
									if (foil == null) continue;
									foreach (BaseObject baseObject in foil.BaseObjectList)
									{
										BChildText childText = baseObject as BChildText;
										if (childText != null)
										{
											// A child text is removed before its text is rebuilt
											// and inserted afterwards, so the view managers never
											// hold it with stale contents.
											document.ViewManRemove(childText, false);
											childText.RebuildText();
											document.ViewManInsert(childText, false);
										}
									}
								}
							}
							finally
							{
								if (orgDisableValue)
								{
									document.EnableAllViewMans(true);
								}
							}
						}
					}
				}
			}
		}

		#endregion
	}
}
