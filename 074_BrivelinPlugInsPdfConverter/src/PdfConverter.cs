/*
 * Registers a PDF import command with the host after a license check, and then runs the import. A
 * PdfLoader converts the chosen PDF into one or more DXF files, PdfImportDialog lets the user pick
 * a page, and the chosen DXF is passed to another loaded plug-in's ImportFile method through
 * reflection. The three static fields are shared state: UpdateDxfImportInfo fills
 * DxfImportInstance and DxfImportMethod, PdfImportDialog enables its import button from
 * DxfImportMethod, and PdfLoader.Convert builds the converter path from ArconosDir. Initialize
 * must run before any menu click, because it sets ArconosDir and registers the handlers.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyGUI;

namespace Brivelin.PlugIns.PdfConverter
{
  public class PdfConverter : ILicenseComponent, IPlugIn
  {
    #region Constants

    const string c_appId = "PdfConverter";
    /// <summary>
    /// Trial length passed to SevLockHelper.InitializeAccess, and the value TrialDaysLeft subtracts
    /// the days used from.
    /// </summary>
    const int c_trialPeriod = 5;

    #endregion

    #region Fields
    
    private readonly string myDescription;
    private readonly string myAuthor;
    private readonly string myVersion;
    private readonly string myPlugInName;
    private string myHelpFile;

    /// <summary>
    /// Set together by UpdateDxfImportInfo from the first host plug-in whose assembly name contains
    /// DxfImport; while DxfImportMethod is null the dialog's import button is disabled.
    /// </summary>
    internal static object DxfImportInstance;
    internal static MethodInfo DxfImportMethod;
    /// <summary>
    /// Folder below the host's plug-in path that holds PDF2DXF.exe; it stays unset until Initialize
    /// runs.
    /// </summary>
    internal static string ArconosDir;
    #endregion

    #region Construction
    
    public PdfConverter()
    {
      this.myPlugInName = ResourceHelper.GetString("strPlugInName");
      this.myDescription = ResourceHelper.GetString("strPlugInDescription");
      this.myAuthor = ResourceHelper.GetString("strPluginAuthor");
      System.Reflection.AssemblyName asmName = Assembly.GetExecutingAssembly().GetName();
      this.myVersion = asmName.Version.ToString();
    }
    #endregion

    #region IPlugIn Members

    public void Initialize(IPlugInHost plugInHost)
    {
      // init license check
      SevLockHelper.InitializeAccess(c_appId, c_trialPeriod);
      // The license check comes first, so on expiry the exception leaves Initialize before any
      // menu entry is added or ArconosDir is set.
      if (SevLockApi.HasExpired() != 0)
      {
        throw new LicenseExpiredException();
      }
      // get DXF-import function
      UpdateDxfImportInfo();

      // set working directory
      PdfConverter.ArconosDir = Path.Combine(GlobalConfig.AppPlugInPath, "arconos");

      // add menu entry
      PlugInMenuEntry mnuEntry = new PlugInMenuEntry(this, ResourceHelper.GetString("mnuFileImport"), MenuCategories.FileImport, SubMenuCategories.FileImport_Plans, new MenuEntryEventHandler(OnImportMenuEntryClick));
      plugInHost.MenuAddEntry(mnuEntry);

      myHelpFile = plugInHost.GetHelpFilePath(ResourceHelper.GetString("strHelpFile"));
      // The help menu entry is added only when the host resolves a help file path, and
      // OnHelpMenuEntryClick opens that stored path.
      if (myHelpFile != null)
      {
        mnuEntry = new PlugInMenuEntry(this, ResourceHelper.GetString("strPlugInName"), MenuCategories.Help, SubMenuCategories.Help_Plugins, new MenuEntryEventHandler(OnHelpMenuEntryClick));
        plugInHost.MenuAddEntry(mnuEntry);
      }
    }

    public void Dispose()
    {
    }

    public string Description
    {
      get { return this.myDescription; }
    }
    public string Author
    {
      get { return this.myAuthor; }
    }

    public string Name
    {
      get { return this.myPlugInName; }
    }

    public string Version
    {
      get { return this.myVersion; }
    }
    #endregion

    #region ILicenseComponent Members

    public string ApplicationID
    {
      get { return c_appId; }
    }

    public bool IsLicensed
    {
      get
      {
        // Each licensing property calls InitializeAccess before it queries SevLockApi, so none of
        // them depends on Initialize having run; a nonzero API result means true.
        SevLockHelper.InitializeAccess(c_appId, c_trialPeriod);
        return SevLockApi.IsRegistered() != 0;
      }
    }

    public int TrialDaysLeft
    {
      get
      {
        SevLockHelper.InitializeAccess(c_appId, c_trialPeriod);
        // For example, 2 days used gives 3; the result goes negative once more than 5 days are
        // used.
        return c_trialPeriod - SevLockApi.DaysUsed();
      }
    }

    public bool TrialExpired
    {
      get
      {
        SevLockHelper.InitializeAccess(c_appId, c_trialPeriod);
        return SevLockApi.HasExpired() != 0;
      }
    }

    public int ReadLicenseFile(string path)
    {
      // A missing file returns 9 without calling the licensing API; otherwise the API's result
      // code is returned unchanged.
      if (!File.Exists(path))
      {
        return 9;
      }
      SevLockHelper.InitializeAccess(c_appId, c_trialPeriod);
      return SevLockApi.ReadKeyFile(path, 0);
    }
    #endregion

    #region Event handling

    private void OnImportMenuEntryClick(IView view, string key)
    {
      // Only 2D map views are accepted; any other view gets an error message and nothing else
      // runs.
      ViewMap2D v2d = view.ViewMap as ViewMap2D;
      if (v2d == null)
      {
        MessageBox.Show(ResourceHelper.GetString("msg2DOnly"), this.myPlugInName ,MessageBoxButtons.OK, MessageBoxIcon.Error);
        return;
      }

      // get import file path
      UpdateDxfImportInfo();
      // The rescan just above picks up a DXF importer if none was cached yet, and a new loader per
      // click gives each import a fresh PdfImportData, so no output names carry over between runs.
      PdfLoader pdfLoader = new PdfLoader();
      CyOpenFileDialog fd = new CyOpenFileDialog(CyFileType.Import, pdfLoader);

      if (fd.ShowDialog(Torvolio.CyCore.Application.MDIWindow) != DialogResult.OK)
      {
        return;
      }
      // The open dialog only returns the path; Convert reads it from ImportData.FileName, so it
      // has to be set before the call.
      pdfLoader.ImportData.FileName = fd.ChosenFile;
      pdfLoader.Convert();

      // Convert catches and logs its own errors, so an empty output list is the only sign here
      // that the conversion failed.
      if (pdfLoader.ImportData.OutputFileNames.Count == 0)
      {
        MessageBox.Show(ResourceHelper.GetString("msgConversionFailed"), this.myPlugInName, MessageBoxButtons.OK, MessageBoxIcon.Error);
        return;
      }

      // call import message dialog
      PdfImportDialog dlg = new PdfImportDialog();
      dlg.ShowDialog(Torvolio.CyCore.Application.MDIWindow, pdfLoader.ImportData);
      // DxfImportFile is set only by the dialog's import button; closing the dialog any other way
      // leaves it empty and skips the import.
      if (!string.IsNullOrEmpty(pdfLoader.ImportData.DxfImportFile))
      {
        try
        {
          // The registry is searched with a file name ending in .dxf, and the loader found has to
          // be a 2D graphics loader to be passed on.
          ILoader import = IOManager.IORegistry[CyFileType.Graphics2D].FindLoaderByExtension("x.dxf");
          if ((import == null)  || !(import is IGraphics2DLoader))
          {
            MessageBox.Show(ResourceHelper.GetString("msgNoDxfLoader"), this.myPlugInName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            return;
          }
          if (PdfConverter.DxfImportMethod != null)
          {
            // Arguments are matched to ImportFile's parameters in order: view, DXF path, loader. A
            // mismatch throws and is logged below.
            PdfConverter.DxfImportMethod.Invoke(PdfConverter.DxfImportInstance, new object[] {view, pdfLoader.ImportData.DxfImportFile, import});
          }
          else
          {
            Logging.Log(this, "OnImportMenuEntryClick", "No DXF-import-method found!", LoggingType.Warning);
          }
        }
        catch(Exception ex)
        {
          Logging.Log(this, "OnImportMenuEntryClick", ex, LoggingType.Error);
        }
      }
    }

    private void OnHelpMenuEntryClick(IView view, string key)
    {
      Help.ShowHelp(Torvolio.CyCore.Application.MDIForm, this.myHelpFile, HelpNavigator.TableOfContents);
    }


    private void UpdateDxfImportInfo()
    {
      // Returns at once when a method is already cached; otherwise the host's plug-in list is
      // scanned again on every call.
      if (PdfConverter.DxfImportMethod != null)
      {
        return;
      }
      try
      {
        foreach (Torvolio.CyCore.PlugIn.PlugInData pdata in Torvolio.CyCore.PlugIn.CyPlugInHost.PlugIns)
        {
          // Matches on a substring of the full assembly name. The first match ends the search, and
          // if that plug-in has no public ImportFile method, DxfImportMethod stays null.
          if (pdata.AssemblyFullName.Contains("DxfImport"))
          {
            Type t = pdata.PlugIn.GetType();
            if (t != null)
            {
              PdfConverter.DxfImportInstance = pdata.PlugIn;
              PdfConverter.DxfImportMethod = t.GetMethod("ImportFile");

              break;
            }
          }
        }
      }
      catch(Exception ex)
      {
        // An error leaves DxfImportMethod null, so the next call scans again.
        Logging.Log(this, "UpdateDxfImportInfo", ex, LoggingType.Error);
      }
    }
    #endregion
  }
}
