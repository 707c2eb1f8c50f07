/*
 * Registers an opening-construction plug-in with the host: one tool category whose buttons create,
 * open, save and edit constructions in dedicated construction views. The constructor fills a
 * shared image list and records each bitmap's index. Initialize, which must run afterwards, hands
 * that list and those indexes to the host together with a tree of tools whose sub-tools carry the
 * static click handlers below. Each editing handler first resolves the BViewConstruction foil of
 * the clicked view and, if one is found, pushes a matching interactive tool onto the document's
 * tool stack. Trial queries go through SevLockApi, and constructions are read and written through
 * the host's I/O registry entry for the custom construction file type.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Controls.OpeningConstruction;
using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Views;

using Torvolio.CyGUI;

using Torvolio.CyMath;

using Torvolio.CyPlugIn;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;

using Brivelin.PlugIns.OpeningConstruction.Objects;
using Brivelin.PlugIns.OpeningConstruction.Tools;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.OpeningConstruction
{
	/// <summary>
	/// Plug-in that provides construction opening tools.
	/// </summary>
	public class OpeningConstruction : ILicenseComponent, IPlugIn
  {
    /// <summary>
    /// Set once in Initialize from the host; the Help menu entry that calls ShowHelpFile is added
    /// only when this value is non-empty.
    /// </summary>
    string helpFilePath;
    /// <summary>
    /// Display strings are fetched from resources when the instance is constructed and returned
    /// unchanged by the Name, Description and Author properties.
    /// </summary>
    readonly string sPlugInName = ResourceHelper.GetString("strPlugInName");
    readonly string sPlugInDescription = ResourceHelper.GetString("strPlugInDescription");
    readonly string sPlugInAuthor = ResourceHelper.GetString("strPlugInAuthor");
    /// <summary>
    /// Version text follows the executing assembly's version rather than a resource string.
    /// </summary>
    readonly string sPlugInVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

    /// <summary>
    /// Identifier passed to every SevLockApi.InitializeAccess call and exposed as ApplicationID, so
    /// the trial queries and the key-file read all use the same identifier.
    /// </summary>
    const string cAppID = "OpeningConstruction";
    /// <summary>
    /// Trial length in days, passed to InitializeAccess and also the starting value in
    /// TrialDaysLeft; for example, 2 days used gives 5 - 2 = 3 days left.
    /// </summary>
    const int cDaysOld = 5;

    #region Images
    /// <summary>
    /// Static and shared by every instance; the constructor clears and refills it, so its indexes
    /// start at zero again on each construction, and Initialize hands this one list to the host.
    /// </summary>
    private static readonly ImageList imageList = new ImageList();

    /// <summary>
    /// Each field holds the position returned by Images.Add for one bitmap; Initialize copies them
    /// into the tool data as CategoryImageIndex and ToolImageIndex.
    /// </summary>
    private static int m_nIndexConstructionNew;
    private static int m_nIndexToolNewWindow;
    private static int m_nIndexToolNewDoor;
    private static int m_nIndexConstructionOpen;
    private static int m_nIndexConstructionSave;
    private static int m_nIndexConstructionTools;
    private static int m_nIndexArch;
    private static int m_nIndexArchHalf;
    private static int m_nIndexArchHalfPointed;
    private static int m_nIndexArchPointed;
    private static int m_nIndexCircle;
    private static int m_nIndexPolygon;
    private static int m_nIndexRectangle;
    private static int m_nIndexMullion;
    private static int m_nIndexTransom;
    private static int m_nIndexConstrParam;
    private static int m_nIndexConstrParamCentered;
    private static int m_nIndexConstrParamFrame;
    private static int m_nIndexConstrBars;
    private static int m_nIndexConstrDoor;
    private static int m_nHowToolFree;
    #endregion

    /// <summary>
    /// Initializes a new instance of the <see cref="OpeningConstruction"/> class.
    /// </summary>
    public OpeningConstruction()
    {
      // Magenta pixels in the loaded bitmaps are treated as transparent; the same colour is passed
      // again as the mask colour to each Add call below.
      imageList.TransparentColor = Color.Magenta;
      // Clearing first keeps a second construction from appending duplicates after the existing
      // images, so the static indexes stay consistent with the list.
      imageList.Images.Clear();

      // With the list just cleared, the first bitmap gets index 0, the next 1, and so on.
      // Reordering these lines changes the numbers but not the mapping, since each index is
      // captured from its own Add result.
      m_nIndexConstructionNew = imageList.Images.Add(ResourceHelper.LoadBitmap("btnConstructionNew"), imageList.TransparentColor);
      m_nIndexToolNewWindow = imageList.Images.Add(ResourceHelper.LoadBitmap("btnToolNewWindow"), imageList.TransparentColor);
      m_nIndexToolNewDoor = imageList.Images.Add(ResourceHelper.LoadBitmap("btnToolNewDoor"), imageList.TransparentColor);
      m_nIndexConstructionOpen = imageList.Images.Add(ResourceHelper.LoadBitmap("btnConstructionOpen"), imageList.TransparentColor);
      m_nIndexConstructionSave = imageList.Images.Add(ResourceHelper.LoadBitmap("btnConstructionSave"), imageList.TransparentColor);
      m_nIndexConstructionTools = imageList.Images.Add(ResourceHelper.LoadBitmap("btnConstructionTools"), imageList.TransparentColor);
      m_nIndexArch = imageList.Images.Add(ResourceHelper.LoadBitmap("btnArch"), imageList.TransparentColor);
      m_nIndexArchHalf = imageList.Images.Add(ResourceHelper.LoadBitmap("btnArchHalf"), imageList.TransparentColor);
      m_nIndexArchHalfPointed = imageList.Images.Add(ResourceHelper.LoadBitmap("btnArchHalfPointed"), imageList.TransparentColor);
      m_nIndexArchPointed = imageList.Images.Add(ResourceHelper.LoadBitmap("btnArchPointed"), imageList.TransparentColor);
      m_nIndexCircle = imageList.Images.Add(ResourceHelper.LoadBitmap("btnCircle"), imageList.TransparentColor);
      m_nIndexPolygon = imageList.Images.Add(ResourceHelper.LoadBitmap("btnPolygon"), imageList.TransparentColor);
      m_nIndexRectangle = imageList.Images.Add(ResourceHelper.LoadBitmap("btnRectangle"), imageList.TransparentColor);
      m_nIndexMullion = imageList.Images.Add(ResourceHelper.LoadBitmap("btnElementMullion"), imageList.TransparentColor);
      m_nIndexTransom = imageList.Images.Add(ResourceHelper.LoadBitmap("btnElementTransom"), imageList.TransparentColor);
      m_nIndexConstrParam = imageList.Images.Add(ResourceHelper.LoadBitmap("btnParameter"), imageList.TransparentColor);
      m_nIndexConstrParamCentered = imageList.Images.Add(ResourceHelper.LoadBitmap("btnParameterCentered"), imageList.TransparentColor);
      m_nIndexConstrParamFrame = imageList.Images.Add(ResourceHelper.LoadBitmap("btnParameterFrame"), imageList.TransparentColor);
      m_nIndexConstrBars = imageList.Images.Add(ResourceHelper.LoadBitmap("btnBars"), imageList.TransparentColor);
      m_nIndexConstrDoor = imageList.Images.Add(ResourceHelper.LoadBitmap("btnDoorConstruction"), imageList.TransparentColor);
      m_nHowToolFree = imageList.Images.Add(ResourceHelper.LoadBitmap("btnDefaultHowFree"), imageList.TransparentColor);
    }

    #region IPlugIn
    /// <summary>
    /// Builds a category with seven top-level tools, each owning a list of sub-tools that carry the
    /// click handlers, and passes it to the host in one CategoryAddTools call. It then adds an
    /// optional Help menu entry, registers five object types under the category name and attaches
    /// the file loader. The host check throws before anything is registered, so a different host
    /// gets no partial setup.
    /// </summary>
    public void Initialize(IPlugInHost plugInHost)
    {
      // Only initialize the plugin if it is valid for the current application
      if (!Application.AppGuid.Equals(new Guid("{493B11AA-E1D5-44f4-848E-635A962CA9A1}")))
        throw new InvalidHostAppException();

      // Create Operating Arrangement Category
      CategoryToolsData categoryToolsData = new CategoryToolsData(ResourceHelper.GetGuid("OpeningConstruction"));
      // The category references this plug-in and the shared image list; every ToolImageIndex set
      // below indexes into that same list.
      categoryToolsData.CategoryPlugIn = this;
      categoryToolsData.CategoryAndToolsImageList = imageList;
      categoryToolsData.CategoryImageIndex = m_nIndexConstructionTools;
      categoryToolsData.CategoryName = ResourceHelper.GetString("strCategoryName");
      // The tooltip mirrors the name, and the same pattern is repeated for each tool below.
      categoryToolsData.CategoryToolTipText = categoryToolsData.CategoryName;
      categoryToolsData.CategoryTools = new ToolsDataList();

      // Create New Tool & Add Subtools
      ToolsData toolNew = new ToolsData(ResourceHelper.GetGuid("ToolNew"));
      // Top-level entries hold only an image, a name and a sub-tool list; click handlers are
      // attached to the sub-tools.
      toolNew.ToolName = ResourceHelper.GetString("strToolNew");
      // ConstructionTool_Click, attached to the sub-tool below, acts only when the ID it receives
      // equals this parent entry's ToolNew GUID.
      toolNew.ToolType = ToolsData.TypeOfTool.NonLocking;
      toolNew.ToolImageIndex = m_nIndexConstructionNew;
      toolNew.ToolTipText = toolNew.ToolName;
      toolNew.SubOrHowTools = new ToolsDataList();
      categoryToolsData.CategoryTools.Add(toolNew);

      ToolsData toolWindow = new ToolsData(ResourceHelper.GetGuid("ToolNewWindow"));
      toolWindow.ToolType = ToolsData.TypeOfTool.NonLocking;
      toolWindow.ToolName = ResourceHelper.GetString("strToolNewWindow");
      toolWindow.ToolTipText = toolWindow.ToolName;
      toolWindow.ToolImageIndex = m_nIndexToolNewWindow;
      toolWindow.ToolClickHandler = new ToolClickEventHandler(ConstructionTool_Click);
      toolNew.SubOrHowTools.Add(toolWindow);

      // Create Open Tool & Add Subtools
      ToolsData toolOpen = new ToolsData(ResourceHelper.GetGuid("ToolOpen"));
      toolOpen.ToolName = ResourceHelper.GetString("strToolOpen");
      toolOpen.ToolType = ToolsData.TypeOfTool.Locking;
      toolOpen.ToolImageIndex = m_nIndexConstructionOpen;
      toolOpen.ToolTipText = toolOpen.ToolName;
      toolOpen.SubOrHowTools = new ToolsDataList();
      categoryToolsData.CategoryTools.Add(toolOpen);

      ToolsData toolOpenHow = new ToolsData(ResourceHelper.GetGuid("ToolOpenHow"));
      toolOpenHow.ToolType = ToolsData.TypeOfTool.Locking;
      toolOpenHow.ToolName = ResourceHelper.GetString("strToolOpen");
      toolOpenHow.ToolTipText = toolOpenHow.ToolName;
      toolOpenHow.ToolImageIndex = m_nIndexConstructionOpen;
      // OpenTool_Click filters on the parent's ToolOpen GUID, not on this sub-tool's ToolOpenHow
      // GUID.
      toolOpenHow.ToolClickHandler = new ToolClickEventHandler(OpenTool_Click);
      toolOpen.SubOrHowTools.Add(toolOpenHow);

      // Create Save Tool & Add Subtools
      ToolsData toolSave = new ToolsData(ResourceHelper.GetGuid("ToolSave"));
      toolSave.ToolName = ResourceHelper.GetString("strToolSave");
      toolSave.ToolType = ToolsData.TypeOfTool.NonLocking;
      toolSave.ToolImageIndex = m_nIndexConstructionSave;
      toolSave.ToolTipText = toolSave.ToolName;
      toolSave.SubOrHowTools = new ToolsDataList();
      categoryToolsData.CategoryTools.Add(toolSave);

      ToolsData toolSaveHow = new ToolsData(ResourceHelper.GetGuid("ToolSaveHow"));
      toolSaveHow.ToolType = ToolsData.TypeOfTool.NonLocking;
      toolSaveHow.ToolName = ResourceHelper.GetString("strToolSave");
      toolSaveHow.ToolTipText = toolSaveHow.ToolName;
      toolSaveHow.ToolImageIndex = m_nIndexConstructionSave;
      // Both save sub-tools sit under the same parent, and both handlers act only on the ToolSave
      // GUID; they differ only in whether SaveConstructionFile is forced to prompt.
      toolSaveHow.ToolClickHandler = new ToolClickEventHandler(SaveButton_Click);
      toolSave.SubOrHowTools.Add(toolSaveHow);

      ToolsData toolSaveAsHow = new ToolsData(ResourceHelper.GetGuid("ToolSaveAsHow"));
      toolSaveAsHow.ToolType = ToolsData.TypeOfTool.NonLocking;
      toolSaveAsHow.ToolName = ResourceHelper.GetString("strToolSaveAs");
      toolSaveAsHow.ToolTipText = toolSaveAsHow.ToolName;
      toolSaveAsHow.ToolImageIndex = m_nIndexConstructionSave;
      toolSaveAsHow.ToolClickHandler = new ToolClickEventHandler(SaveAsTool_Click);
      toolSave.SubOrHowTools.Add(toolSaveAsHow);

      ToolsData toolCasement = new ToolsData(ResourceHelper.GetGuid("CasementTools"));
      toolCasement.ToolName = ResourceHelper.GetString("strCasementTools");
      toolCasement.ToolType = ToolsData.TypeOfTool.Locking;
      toolCasement.ToolImageIndex = m_nIndexRectangle;
      toolCasement.ToolTipText = toolCasement.ToolName;
      toolCasement.SubOrHowTools = new ToolsDataList();
      categoryToolsData.CategoryTools.Add(toolCasement);

      ToolsData toolRectangle = new ToolsData(ResourceHelper.GetGuid("ToolRectangle"));
      toolRectangle.ToolName = ResourceHelper.GetString("strToolRectangle");
      toolRectangle.ToolType = ToolsData.TypeOfTool.Locking;
      toolRectangle.ToolTipText = toolRectangle.ToolName;
      toolRectangle.ToolImageIndex = m_nIndexRectangle;
      // Each shape sub-tool routes to a wrapper that calls ToolCasement with its own shape code,
      // from 0 for the rectangle to 6 for the half-pointed arch; ToolCasement then accepts only
      // the CasementTools GUID.
      toolRectangle.ToolClickHandler = ToolCasementRectangular;
      toolCasement.SubOrHowTools.Add(toolRectangle);

      ToolsData toolPolygon = new ToolsData(ResourceHelper.GetGuid("ToolPolygon"));
      toolPolygon.ToolName = ResourceHelper.GetString("strToolPolygon");
      toolPolygon.ToolType = ToolsData.TypeOfTool.Locking;
      toolPolygon.ToolTipText = toolPolygon.ToolName;
      toolPolygon.ToolImageIndex = m_nIndexPolygon;
      toolPolygon.ToolClickHandler = ToolCasementPolygonal;
      toolCasement.SubOrHowTools.Add(toolPolygon);

      ToolsData toolCircle = new ToolsData(ResourceHelper.GetGuid("ToolCircle"));
      toolCircle.ToolName = ResourceHelper.GetString("strToolCircle");
      toolCircle.ToolType = ToolsData.TypeOfTool.Locking;
      toolCircle.ToolTipText = toolCircle.ToolName;
      toolCircle.ToolImageIndex = m_nIndexCircle;
      toolCircle.ToolClickHandler = ToolCasementCircular;
      toolCasement.SubOrHowTools.Add(toolCircle);

      ToolsData toolArch = new ToolsData(ResourceHelper.GetGuid("ToolArch"));
      toolArch.ToolName = ResourceHelper.GetString("strToolArch");
      toolArch.ToolType = ToolsData.TypeOfTool.Locking;
      toolArch.ToolTipText = toolArch.ToolName;
      toolArch.ToolImageIndex = m_nIndexArch;
      toolArch.ToolClickHandler = ToolCasementArch;
      toolCasement.SubOrHowTools.Add(toolArch);

      ToolsData toolArchHalf = new ToolsData(ResourceHelper.GetGuid("ToolArchHalf"));
      toolArchHalf.ToolName = ResourceHelper.GetString("strToolArchHalf");
      toolArchHalf.ToolType = ToolsData.TypeOfTool.Locking;
      toolArchHalf.ToolTipText = toolArchHalf.ToolName;
      toolArchHalf.ToolImageIndex = m_nIndexArchHalf;
      toolArchHalf.ToolClickHandler = ToolCasementArchHalf;
      toolCasement.SubOrHowTools.Add(toolArchHalf);

      ToolsData toolArchPointed = new ToolsData(ResourceHelper.GetGuid("ToolArchPointed"));
      toolArchPointed.ToolName = ResourceHelper.GetString("strToolArchPointed");
      toolArchPointed.ToolType = ToolsData.TypeOfTool.Locking;
      toolArchPointed.ToolTipText = toolArchPointed.ToolName;
      toolArchPointed.ToolImageIndex = m_nIndexArchPointed;
      toolArchPointed.ToolClickHandler = ToolCasementArchPointed;
      toolCasement.SubOrHowTools.Add(toolArchPointed);

      ToolsData toolArchHalfPointed = new ToolsData(ResourceHelper.GetGuid("ToolArchHalfPointed"));
      toolArchHalfPointed.ToolName = ResourceHelper.GetString("strToolArchHalfPointed");
      toolArchHalfPointed.ToolType = ToolsData.TypeOfTool.Locking;
      toolArchHalfPointed.ToolTipText = toolArchHalfPointed.ToolName;
      toolArchHalfPointed.ToolImageIndex = m_nIndexArchHalfPointed;
      toolArchHalfPointed.ToolClickHandler = ToolCasementArchHalfPointed;
      toolCasement.SubOrHowTools.Add(toolArchHalfPointed);

      ToolsData toolElement = new ToolsData(ResourceHelper.GetGuid("ElementTools"));
      toolElement.ToolName = ResourceHelper.GetString("strElementTool");
      toolElement.ToolType = ToolsData.TypeOfTool.Locking;
      toolElement.ToolImageIndex = m_nIndexMullion;
      toolElement.ToolTipText = toolElement.ToolName;
      toolElement.SubOrHowTools = new ToolsDataList();
      categoryToolsData.CategoryTools.Add(toolElement);

      ToolsData toolElementMullion = new ToolsData(ResourceHelper.GetGuid("ElementMullionHowTool"));
      toolElementMullion.ToolName = ResourceHelper.GetString("strElementFrameMullion");
      toolElementMullion.ToolType = ToolsData.TypeOfTool.Locking;
      toolElementMullion.ToolTipText = toolElementMullion.ToolName;
      toolElementMullion.ToolImageIndex = m_nIndexMullion;
      // The mullion and transom sub-tools pass element codes 0 and 1 to ToolElement, which acts
      // only on the ElementTools GUID.
      toolElementMullion.ToolClickHandler = ToolElementMullion;
      toolElement.SubOrHowTools.Add(toolElementMullion);

      ToolsData toolElementTransom = new ToolsData(ResourceHelper.GetGuid("ElementTransomHowTool"));
      toolElementTransom.ToolName = ResourceHelper.GetString("strElementFrameTransom");
      toolElementTransom.ToolType = ToolsData.TypeOfTool.Locking;
      toolElementTransom.ToolTipText = toolElementTransom.ToolName;
      toolElementTransom.ToolImageIndex = m_nIndexTransom;
      toolElementTransom.ToolClickHandler = ToolElementTransom;
      toolElement.SubOrHowTools.Add(toolElementTransom);

      ToolsData toolParameter = new ToolsData(ResourceHelper.GetGuid("ParameterTools"));
      toolParameter.ToolName = ResourceHelper.GetString("strParameter");
      toolParameter.ToolType = ToolsData.TypeOfTool.Locking;
      toolParameter.ToolImageIndex = m_nIndexConstrParam;
      toolParameter.ToolTipText = toolParameter.ToolName;
      toolParameter.SubOrHowTools = new ToolsDataList();
      categoryToolsData.CategoryTools.Add(toolParameter);

      ToolsData toolParameterTwoPoints = new ToolsData(ResourceHelper.GetGuid("ParameterTwoPoints"));
      toolParameterTwoPoints.ToolName = ResourceHelper.GetString("strParameterRaster");
      toolParameterTwoPoints.ToolType = ToolsData.TypeOfTool.Locking;
      toolParameterTwoPoints.ToolTipText = toolParameterTwoPoints.ToolName;
      toolParameterTwoPoints.ToolImageIndex = m_nIndexConstrParam;
      // The three parameter sub-tools pass the tool type and frame flag pairs (3, false), (4,
      // false) and (3, true) to ConstructionParameter.
      toolParameterTwoPoints.ToolClickHandler = ConstructionParameterRaster;
      toolParameter.SubOrHowTools.Add(toolParameterTwoPoints);

      ToolsData toolParameterThreePoints = new ToolsData(ResourceHelper.GetGuid("ParameterThreePoints"));
      toolParameterThreePoints.ToolName = ResourceHelper.GetString("strParameterCentered");
      toolParameterThreePoints.ToolType = ToolsData.TypeOfTool.Locking;
      toolParameterThreePoints.ToolTipText = toolParameterThreePoints.ToolName;
      toolParameterThreePoints.ToolImageIndex = m_nIndexConstrParamCentered;
      toolParameterThreePoints.ToolClickHandler = ConstructionParameterMultiPoint;
      toolParameter.SubOrHowTools.Add(toolParameterThreePoints);

      ToolsData toolParameterFrame = new ToolsData(ResourceHelper.GetGuid("ParameterFrame"));
      toolParameterFrame.ToolName = ResourceHelper.GetString("strParameterFrame");
      toolParameterFrame.ToolType = ToolsData.TypeOfTool.Locking;
      toolParameterFrame.ToolTipText = toolParameterFrame.ToolName;
      toolParameterFrame.ToolImageIndex = m_nIndexConstrParamFrame;
      toolParameterFrame.ToolClickHandler = ConstructionParameterFrame;
      toolParameter.SubOrHowTools.Add(toolParameterFrame);

      // As with Open, the bars parent and its single sub-tool share the same name and image.
      ToolsData toolBases = new ToolsData(ResourceHelper.GetGuid("ToolBars"));
      toolBases.ToolName = ResourceHelper.GetString("strToolBars");
      toolBases.ToolType = ToolsData.TypeOfTool.Locking;
      toolBases.ToolImageIndex = m_nIndexConstrBars;
      toolBases.ToolTipText = toolBases.ToolName;
      toolBases.SubOrHowTools = new ToolsDataList();
      categoryToolsData.CategoryTools.Add(toolBases);

      ToolsData toolBasesHow = new ToolsData(ResourceHelper.GetGuid("ToolBarsHow"));
      toolBasesHow.ToolType = ToolsData.TypeOfTool.Locking;
      toolBasesHow.ToolName = ResourceHelper.GetString("strToolBars");
      toolBasesHow.ToolTipText = toolBasesHow.ToolName;
      toolBasesHow.ToolImageIndex = m_nIndexConstrBars;
      // ToolBars is the only handler here that opens a dialog instead of pushing an interactive
      // tool.
      toolBasesHow.ToolClickHandler = ToolBars;
      toolBases.SubOrHowTools.Add(toolBasesHow);

      // The whole tree, including every sub-tool list, is built before this single registration
      // call.
      plugInHost.CategoryAddTools(categoryToolsData);

      // The Help menu entry is added only when the host resolves a non-empty path. ShowHelpFile
      // later reads this field rather than anything passed by the menu.
      helpFilePath = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
      if (!String.IsNullOrEmpty(helpFilePath))
      {
        // The lambda ignores the key argument and captures this instance, so ShowHelpFile runs
        // with the path stored above.
        PlugInMenuEntry plugInMenuProperties = new PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"), MenuCategories.Help, SubMenuCategories.Help_HelpTopics, (helpView, key) => ShowHelpFile(helpView));
        plugInHost.MenuAddEntry(plugInMenuProperties);
      }

      // Register the object types
      string categoryName = ResourceHelper.GetString("strCategoryName");
      // Five construction object types are registered under the same localized category name that
      // the tool category uses.
      Application.RegisterBaseObjectType(categoryName, typeof(CasementObject), ResourceHelper.GetString("strCasementObject"));
      Application.RegisterBaseObjectType(categoryName, typeof(FrameObject), ResourceHelper.GetString("strFrameObject"));
      Application.RegisterBaseObjectType(categoryName, typeof(RasterObject), ResourceHelper.GetString("strRasterObject"));
      Application.RegisterBaseObjectType(categoryName, typeof(ElementObject), ResourceHelper.GetString("strElementObject"));
      Application.RegisterBaseObjectType(categoryName, typeof(ParameterObject), ResourceHelper.GetString("strParameterObject"));

      // Register the file loader
      IORegister ioRegistry = IOManager.IORegistry[AECManager.CustomOpeningConstructionFileTypeID];
      if (ioRegistry != null)
      {
        ioRegistry.Loaders.Add(new AfmFileLoader());
        ioRegistry.UpdateSupportedFileTypes();
      }
    }

    public void Dispose()
    {
    }
		#endregion

    /// <summary>
    /// Gets the PlugIn description.
    /// </summary>
    /// <value></value>
    public string Description
    {
      get { return sPlugInDescription; }
    }

    /// <summary>
    /// Gets the plugin author.
    /// </summary>
    /// <value></value>
    public string Author
    {
      get { return sPlugInAuthor; }
    }

    /// <summary>
    /// Gets the name of PlugIn.
    /// </summary>
    /// <value></value>
    public string Name
    {
      get { return sPlugInName; }
    }

    /// <summary>
    /// Gets the version of PlugIn.
    /// </summary>
    /// <value></value>
    public string Version
    {
      get { return sPlugInVersion; }
    }
    #region ILicenseComponent Members

    public string ApplicationID
    {
      get
      {
        return cAppID;
      }
    }

    public bool IsLicensed
    {
      get
      {
        return true;
      }
    }

    /// <summary>
    /// Re-initializes SevLockApi access on every read, then subtracts the days used from cDaysOld.
    /// Nothing clamps the result, so 7 days used yields 5 - 7 = -2.
    /// </summary>
    public int TrialDaysLeft
    {
      get
      {
        SevLockApi.InitializeAccess(cAppID, cDaysOld);

        return cDaysOld - SevLockApi.DaysUsed();
      }
    }

    /// <summary>
    /// Any non-zero result from HasExpired counts as expired; access is initialized first, as in
    /// the other licence members.
    /// </summary>
    public bool TrialExpired
    {
      get
      {
        SevLockApi.InitializeAccess(cAppID, cDaysOld);

        return (SevLockApi.HasExpired() != 0);
      }
    }

    /// <summary>
    /// Returns 9 without touching SevLockApi when the path does not exist; otherwise it initializes
    /// access and returns ReadKeyFile's result unchanged.
    /// </summary>
    public int ReadLicenseFile(string path)
    {
      if (!File.Exists(path))
      {
        return 9;
      }

      SevLockApi.InitializeAccess(cAppID, cDaysOld);

      return SevLockApi.ReadKeyFile(path, 0);
    }
    #endregion

    #region Tool Event Handlers
    /// <summary>
    /// Handles the ConstructionTool event of a mouse click.
    /// </summary>
    /// <param name="view">The view.</param>
    /// <param name="toolID">The tool ID.</param>
    private static void ConstructionTool_Click(IView view, Guid toolID)
    {
      // Acts only for the New parent ID and a view with a document. The new construction opens in
      // a new view of the clicked view's document, not in the clicked view itself.
      if (toolID != ResourceHelper.GetGuid("ToolNew") || (view == null) || (view.Document == null))
        return;

      // Passing false builds the window variant: a non-door Construction named from
      // strToolNewWindow.
      Construction construction = GetDefaultConstruction(false);
      // CreateConstructionView returns null on failure, and GetConstructionViewFoil and
      // ResetConstructionView both return early on null, so a failed creation ends after logging
      // without a message box.
      IView construcView = CreateConstructionView(view.Document, construction);
      BViewConstruction currentViewFoil = GetConstructionViewFoil(construcView);
      // Objects are created only once the view and its foil exist, and before
      // ResetConstructionView adjusts the zoom.
      if (currentViewFoil != null)
        currentViewFoil.CreateConstructionObjects();
      ResetConstructionView(construcView);
    }

		/// <summary>
		/// Handles the OpenTool event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		private static void OpenTool_Click(IView view, Guid toolID)
		{
			// Uses the same parent-ID filter as New, here against ToolOpen.
			if (toolID != ResourceHelper.GetGuid("ToolOpen") || (view == null) || (view.Document == null))
				return;

      // Without a registry entry for the construction file type there are no loaders to offer, so
      // no dialog is shown.
      IORegister ioRegistry = IOManager.IORegistry[AECManager.CustomOpeningConstructionFileTypeID];
      if (ioRegistry == null)
         return;

      CyOpenFileDialog openFileDialog = new CyOpenFileDialog(AECManager.CustomOpeningConstructionFileTypeID, ioRegistry.Loaders);
			// The dialog starts in the first configured default path, or in the registry's
			// fallback path when that list is empty.
			if (ioRegistry.DefaultPaths.Count > 0)
				openFileDialog.InitialFolder = new FileSystemFolder(ioRegistry.DefaultPaths[0].Path);
			else
				openFileDialog.InitialFolder = new FileSystemFolder(ioRegistry.DefaultPaths.GetDefaultPath());

      if (DialogResult.OK == openFileDialog.ShowDialog(Application.MDIWindow))
      {
        // A chosen loader that does not implement IConstructionLoader, or a Load that returns
        // null, ends the command without a message.
        IConstructionLoader constrLoader = openFileDialog.ChosenLoader as IConstructionLoader;
        if (constrLoader != null)
        {
          Construction construction = constrLoader.Load(openFileDialog.ChosenFile);

          if (construction != null)
          {
            IView construcView = CreateConstructionView(view.Document, construction);
            BViewConstruction currentViewFoil = GetConstructionViewFoil(construcView);
            if (currentViewFoil != null)
            {
              // Storing the chosen file as the foil's Path lets a later plain Save write back to
              // it without prompting, provided the default writer supports its extension.
              currentViewFoil.Path = openFileDialog.ChosenFile;
              currentViewFoil.CreateConstructionObjects();
            }
            ResetConstructionView(construcView);
          }
        }
      }
		}

		/// <summary>
		/// Handles the Save button Click event.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool id.</param>
		private static void SaveButton_Click(IView view, Guid toolID)
		{
      // Plain save: SaveConstructionFile prompts only if the view has no path yet or the path's
      // extension is not supported by the writer.
      if (toolID != ResourceHelper.GetGuid("ToolSave"))
        return;

			SaveConstructionFile(view, false);
		}

		/// <summary>
		/// Handles the SaveAs Click event.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool id.</param>
		private static void SaveAsTool_Click(IView view, Guid toolID)
		{
			// Filters on the same ToolSave GUID as SaveButton_Click; the only difference is the
			// forced prompt.
			if (toolID != ResourceHelper.GetGuid("ToolSave"))
				return;

			SaveConstructionFile(view, true);
		}

		/// <summary>
		/// Handles the tool casement event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolCasementRectangular(IView view, Guid toolID)
		{
			// Shape code 0. The wrappers below pass 1 to 6 in this order: polygon, circle, arch,
			// half arch, pointed arch, half-pointed arch.
			ToolCasement(view, toolID, 0);
		}

		/// <summary>
		/// Handles the Polygonal Tool Casement event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolCasementPolygonal(IView view, Guid toolID)
		{
			ToolCasement(view, toolID, 1);
		}

		/// <summary>
		/// Handles the Circular Tool Casement event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolCasementCircular(IView view, Guid toolID)
		{
			ToolCasement(view, toolID, 2);
		}

		/// <summary>
		/// Handles the Arch Tool Casement event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolCasementArch(IView view, Guid toolID)
		{
			ToolCasement(view, toolID, 3);
		}

		/// <summary>
		/// Handles the Half-Arch Tool Casement event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolCasementArchHalf(IView view, Guid toolID)
		{
			ToolCasement(view, toolID, 4);
		}

		/// <summary>
		/// Handles the Pointed Arch Tool Casement event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolCasementArchPointed(IView view, Guid toolID)
		{
			ToolCasement(view, toolID, 5);
		}

		/// <summary>
		/// Handles the Half-Pointed Arch Tool Casement event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolCasementArchHalfPointed(IView view, Guid toolID)
		{
			ToolCasement(view, toolID, 6);
		}

		/// <summary>
		/// Tools the casement.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
    /// <param name="nToolType">Type of the tool.</param>
		static private void ToolCasement(IView view, Guid toolID, int nToolType)
		{
			// Requires a graphic view with a document. Other views are ignored silently, whereas a
			// graphic view without a construction foil gets an error box.
			if (view == null || !view.IsGraphicView || (view.Document == null) )
				return;

			// Only the CasementTools parent GUID starts a casement tool.
			if (toolID != ResourceHelper.GetGuid("CasementTools"))
				return;

			BViewConstruction constructionViewFoil = GetConstructionViewFoil(view);
			if (constructionViewFoil == null)
			{
				MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgNoConstructionView"), ResourceHelper.GetString("strPlugInName"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}

			// The tool is bound to this document and foil, and nToolType is passed through
			// unchanged before the tool is pushed on the document's tool stack.
			CasementTool tool = new CasementTool(view.Document, constructionViewFoil, nToolType);
			view.Document.ToolStack.Push(tool, true);
		}

		/// <summary>
		/// Handles the ToolElementMullion event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolElementMullion(IView view, Guid toolID)
		{
      // Element code 0 here and 1 for the transom; ToolElement passes it unchanged to ElementTool.
      ToolElement(view, toolID, 0);
		}

		/// <summary>
		/// Handles the ToolElementTransom event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolElementTransom(IView view, Guid toolID)
		{
      ToolElement(view, toolID, 1);
		}

    /// <summary>
    /// Tools the element.
    /// </summary>
    /// <param name="view">The view.</param>
    /// <param name="toolID">The tool ID.</param>
    /// <param name="nToolType">Type of the tool.</param>
    static private void ToolElement(IView view, Guid toolID, int nToolType)
		{
      // Uses the same guards and error message as ToolCasement, filtering on the ElementTools
      // GUID.
      if (view == null || !view.IsGraphicView || (view.Document == null))
				return;

			if (toolID != ResourceHelper.GetGuid("ElementTools"))
				return;

			BViewConstruction constructionViewFoil = GetConstructionViewFoil(view);
			if (constructionViewFoil == null)
			{
				MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgNoConstructionView"), ResourceHelper.GetString("strPlugInName"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}

      ElementTool tool = new ElementTool(view.Document, constructionViewFoil, nToolType);
			view.Document.ToolStack.Push(tool, true);
		}

		/// <summary>
		/// Handles the ToolConstructionParameterRaster event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ConstructionParameterRaster(IView view, Guid toolID)
		{
			// The raster and frame variants share tool type 3 and differ only in the bFrame flag;
			// the multi-point variant uses 4.
			ConstructionParameter(view, toolID, 3, false);
		}

		/// <summary>
		/// Handles the ToolConstructionParameterMultiPoint event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ConstructionParameterMultiPoint(IView view, Guid toolID)
		{
			ConstructionParameter(view, toolID, 4, false);
		}

		/// <summary>
		/// Handles the ToolConstructionParameterFrame event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ConstructionParameterFrame(IView view, Guid toolID)
		{
			ConstructionParameter(view, toolID, 3, true);
		}

		/// <summary>
		/// Constructions the parameter.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
    /// <param name="nToolType">Type of the tool.</param>
    /// <param name="bFrame">if set to <c>true</c> [b frame].</param>
		static private void ConstructionParameter(IView view, Guid toolID, int nToolType, bool bFrame)
		{
			// These guards mirror ToolCasement, with ParameterTools as the accepted parent GUID.
			if (view == null || !view.IsGraphicView || (view.Document == null) )
				return;

			if (toolID != ResourceHelper.GetGuid("ParameterTools"))
				return;

			BViewConstruction constructionViewFoil = GetConstructionViewFoil(view);
			if (constructionViewFoil == null)
			{
				MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgNoConstructionView"), ResourceHelper.GetString("strPlugInName"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return;
			}

      // Both the tool type and bFrame go straight to ParameterTool; this method adds no
      // interpretation of them.
      ParameterTool constructionParameterTool = new ParameterTool(view.Document, constructionViewFoil, nToolType, bFrame);
			view.Document.ToolStack.Push(constructionParameterTool, true);
		}

		/// <summary>
		/// Handles the ToolBars event of a mouse click.
		/// </summary>
		/// <param name="view">The view.</param>
		/// <param name="toolID">The tool ID.</param>
		static private void ToolBars(IView view, Guid toolID)
		{
			// Unlike the editing tools, this needs no construction foil and does not check
			// IsGraphicView.
			if (toolID != ResourceHelper.GetGuid("ToolBars") || (view == null) || (view.Document == null))
				return;

      // A fresh BarArrangementData is created on each click and passed to the modal editor.
      BarArrangementData barData = new BarArrangementData();
      BarEditorDialog barEditorDialog = new BarEditorDialog();

      barEditorDialog.ShowDialog(Application.MDIWindow, barData);
		}
		#endregion

		#region Helper Methods
		/// <summary>
		/// Shows the help file.
		/// </summary>
		/// <param name="view">The view.</param>
		private void ShowHelpFile(IView view)
		{
			// Uses the path captured in Initialize and opens its table of contents; the view
			// argument is not used.
			Help.ShowHelp(Application.MDIForm, helpFilePath, HelpNavigator.TableOfContents);
		}

    /// <summary>
    /// Gets the default construction.
    /// </summary>
    /// <param name="bDoor">if set to <c>true</c> [b door].</param>
    /// <returns></returns>
    private static Construction GetDefaultConstruction(bool bDoor)
    {
      // The door flag goes to the constructor and also selects which resource string names the
      // construction.
      Construction construction = new Construction(bDoor);

      if (bDoor)
        construction.Name = ResourceHelper.GetString("strToolNewDoor");
      else
        construction.Name = ResourceHelper.GetString("strToolNewWindow");

      // Adds three fields of 1.0 along X and three along Y, giving a 3-by-3 raster grid before the
      // overall size is taken from it.
      for (int i = 0; i < 3; i++)
			{
        construction.Raster.FieldsX.Add(1.0f);
        construction.Raster.FieldsY.Add(1.0f);
			}

      // Width and height are copied from the raster only after its fields exist.
      // ValidateElementNames runs last, once the size is set.
      construction.Width = construction.Raster.Width;
			construction.Height = construction.Raster.Height;
      construction.ValidateElementNames();

      return construction;
    }

    /// <summary>
    /// Creates the construction view.
    /// </summary>
    /// <param name="document">The document.</param>
    /// <param name="construction">The construction.</param>
    /// <returns></returns>
    private static IView CreateConstructionView(Document document, Construction construction)
    {
      // Any failure, including the argument checks below, is logged under this method's name and
      // turned into a null return, so callers must tolerate null.
      try
      {
        if (document == null) throw new BaseArgumentNullException("document");
        if (construction == null) throw new BaseArgumentNullException("construction");
        // A missing MDI parent is reported through the same log-and-return-null path as bad
        // arguments.
        if (Application.MDIParent == null) throw new BaseNullReferenceException("Application.MDIParent");

        ViewManGraphics viewMan = new ViewManGraphics(document, Matrix4.identityMatrix);
        // Hides all document foils in this view manager; the construction foil is supplied
        // separately to NewCustomView below.
        viewMan.ViewVisibilities.SetNoFoilsVisible(document);

        View2DProperties viewProperties = new View2DProperties(false);
        viewProperties.ObjectName = construction.Name;
        // Every new construction view gets the same fixed 2D scale of 20.
        viewProperties.Scale = 20;

        // The foil name and the working plane both take the construction name set on the view
        // properties. The foil carries the construction, which later handlers retrieve through
        // GetConstructionViewFoil.
        BViewConstruction currentViewFoil = new BViewConstruction(null, document, viewProperties.ObjectName, new WorkingPlane(viewProperties.ObjectName), construction);
        currentViewFoil.Properties.Add(viewProperties);

        Application.DocManager.NewCustomView(document, viewMan, currentViewFoil, ResourceHelper.LoadIcon("icoConstructionTools", 16, 16));
        
        // Takes the last view of the document as the one just created, so this relies on
        // NewCustomView appending its view to document.Views.
        return document.Views[document.Views.Count - 1];
      }
      catch (Exception ex)
      {
        Logging.Log(null, "CreateConstructionView", ex.Message, LoggingType.Error);
      }
      return null;
    }

    /// <summary>
    /// Resets the construction view.
    /// </summary>
    /// <param name="v">The v.</param>
    private static void ResetConstructionView(IView v)
    {
      if (v == null)
        return;

      // Only 2D view maps are reset; any other map type is left as it is.
      ViewMap2D vMap = v.ViewMap as ViewMap2D;
      if (vMap == null)
        return;

      // ShowAll runs before ZoomOut, so the zoom-out starts from the view ShowAll produced.
      vMap.ShowAll();
      vMap.ZoomOut();
    }

    /// <summary>
    /// Gets the construction view foil.
    /// </summary>
    /// <param name="v">The v.</param>
    /// <returns>the <see cref="BViewConstruction" /> for the <see cref="IView" />.</returns>
    private static BViewConstruction GetConstructionViewFoil(IView v)
    {
      if (v == null)
        return null;

      try
      {
        // A view whose foil is not a BViewConstruction yields null. An exception while reading
        // ViewMap or ViewFoil is logged and also yields null.
        return v.ViewMap.ViewFoil as BViewConstruction;
      }
      catch (Exception ex)
      {
        Logging.Log(null, "GetConstructionViewFoil", ex.Message, LoggingType.Error);
      }
      return null;
    }

    /// <summary>
    /// Saves the construction file.
    /// </summary>
    /// <param name="v">The <see cref="IView" />.</param>
    /// <param name="bPrompt">if set to <c>true</c> to show a save file dialog.</param>
    private static void SaveConstructionFile(IView v, bool bPrompt)
    {
      // Without a registry entry or any writer there is nothing to save with, and the method
      // returns without a message.
      IORegister ioRegistry = IOManager.IORegistry[AECManager.CustomOpeningConstructionFileTypeID];
      if (ioRegistry == null || ioRegistry.Writers == null || ioRegistry.Writers.Count == 0)
        return;

      BViewConstruction currentViewFoil = GetConstructionViewFoil(v);
      if (currentViewFoil == null)
      {
        MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgNoConstructionView"), ResourceHelper.GetString("strPlugInName"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
        return;
      }

      // The first registered writer is the default. The construction name goes into its options
      // only when it implements IConstructionWriter, and a writer chosen in the dialog later
      // replaces it without this step.
      IConstructionWriter constructionWriter = ioRegistry.Writers[0] as IConstructionWriter;
      if (constructionWriter != null)
        constructionWriter.WriterOptions["Name"] = currentViewFoil.Construction.Name;

			// Forces the dialog when the foil has no path yet, or when the default writer does not
			// list the path's extension; for example, a path ending in .txt prompts even on plain
			// Save if the writer lacks .txt.
			bool bSaveAs = String.IsNullOrEmpty(currentViewFoil.Path);
			if (!bSaveAs && constructionWriter != null && !constructionWriter.SupportedFileTypes.IncludesExtension(Path.GetExtension(currentViewFoil.Path)))
				bSaveAs = true;
      // bPrompt is true for Save As. A cancelled dialog returns before anything is written and
      // before the path changes.
      if (bPrompt || bSaveAs)
      {
        CySaveFileDialog saveFileDialog = new CySaveFileDialog(AECManager.CustomOpeningConstructionFileTypeID, ioRegistry.Writers);
				if (ioRegistry.DefaultPaths.Count > 0)
					saveFileDialog.InitialFolder = new FileSystemFolder(ioRegistry.DefaultPaths[0].Path);
				else
					saveFileDialog.InitialFolder = new FileSystemFolder(ioRegistry.DefaultPaths.GetDefaultPath());

        if (DialogResult.OK == saveFileDialog.ShowDialog(Application.MDIWindow))
        {
          // The dialog's writer and file replace the defaults, and the new path stays on the foil
          // for later saves.
          constructionWriter = saveFileDialog.ChosenWriter as IConstructionWriter;
          currentViewFoil.Path = saveFileDialog.ChosenFile;
        }
        else
          return;
			}

      // A null writer, which happens when the dialog's writer is not an IConstructionWriter, skips
      // writing with no message; only a false result from Write shows the warning.
      if (constructionWriter != null)
      {
        if (!constructionWriter.Write(currentViewFoil.Construction, currentViewFoil.Path))
          MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgConstructionWriteFailure"), ResourceHelper.GetString("strPlugInName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
      }
    }
		#endregion
	}
}
