/*
 * Acts as a PDF loader for the host's open-file dialog and converts the chosen PDF to DXF by
 * running PDF2DXF.exe from PdfConverter.ArconosDir. Its supported file types and the
 * ConvertTextToLines option appear in that dialog. Convert then reads the path from
 * ImportData.FileName and records each DXF file produced in ImportData.OutputFileNames. Errors are
 * logged and leave the list empty or partial, which the caller checks.
 */
using System;
using System.IO;
using System.Diagnostics;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Windows.Forms;

namespace Brivelin.PlugIns.PdfConverter
{
  /// <summary>
  /// Summary description for PdfLoader.
  /// </summary>
  public class PdfLoader : ILoaderOptionsProvider, ILoader
  {
    #region Fields

    private readonly FileTypeDescriptionList myFileTypeDescriptions;
    private readonly PdfImportData myPdfImportData;
    private readonly LoaderOptions myLoaderOptions = new LoaderOptions();

    #endregion Fields

    #region Constructors

    public PdfLoader()
    {
      this.myFileTypeDescriptions = new FileTypeDescriptionList(1);
      this.myFileTypeDescriptions.Add(new FileTypeDescription(ResourceHelper.GetString("strPdfFileDescription"), ".pdf"));
      this.myPdfImportData = new PdfImportData();
      // Defaults to false; Convert casts this entry to bool and passes it to the converter as true
      // or false.
      this.myLoaderOptions["ConvertTextToLines"] = false;
      this.myLoaderOptions.Properties.Add(new PropertyDefinition("ConvertTextToLines", ResourceHelper.GetString("strConvertTextToLines"), typeof(bool), ResourceHelper.GetString("strOptions"), ResourceHelper.GetString("strConvertTextToLinesDesc")));
    }

    #endregion  Constructors

    #region ILoader Members

    string ILoader.Name
    {
      get { return "PDF File Converter"; }
    }

    FileTypeDescriptionList ILoader.SupportedFileTypes
    {
      get { return myFileTypeDescriptions;  }
    }

    public LoaderOptions LoaderOptions
    {
      get { return myLoaderOptions; }
    }
    #endregion

    #region Private/internal methods

    public void Convert()
    {
      try
      {
        // create temporary directory
        string tempPath = System.IO.Path.GetTempPath();
        DateTime dtNow = DateTime.Now;
        // Output goes to a per-second folder in the system temp path; for example, a run at
        // 14:05:09 ends in _14-05-09. An existing folder with that name is reused.
        string tempDir = System.IO.Path.Combine(tempPath, string.Format("pdf_{0}_{1:00}-{2:00}-{3:00}", dtNow.ToString("yyyy-MM-dd"), dtNow.Hour, dtNow.Minute, dtNow.Second));
        if (!Directory.Exists(tempDir))
        {
          Directory.CreateDirectory(tempDir);
        }
        // define output dxf file
        string outFile = System.IO.Path.Combine(tempDir, Path.ChangeExtension(System.IO.Path.GetFileName(myPdfImportData.FileName), ".dxf"));

        // run process
        ProcessStartInfo psi = new ProcessStartInfo(System.IO.Path.Combine(PdfConverter.ArconosDir, "PDF2DXF.exe"));
        // Both paths are quoted so that spaces survive; for example, plan.pdf gives the output
        // name plan.dxf in the temp folder.
        psi.Arguments = string.Format("\"{0}\" \"{1}\" {2}", myPdfImportData.FileName, outFile, ((bool)this.myLoaderOptions["ConvertTextToLines"] ? "true" : "false"));
        psi.UseShellExecute = false;
        psi.WindowStyle = ProcessWindowStyle.Hidden;
        using (Process p = Process.Start(psi))
        {
          // Waits 9 seconds, then asks the user to retry or cancel, and each retry waits 3 more
          // seconds. Cancel only stops the waiting; the outputs are still collected below.
          bool exited = p.WaitForExit(9000);
          while (!exited)
          {
            if (System.Windows.Forms.MessageBox.Show(ResourceHelper.GetString("msgWaitForProcess"), ResourceHelper.GetString("strPdfImportData"), System.Windows.Forms.MessageBoxButtons.RetryCancel, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Cancel)
            {
              break;
            }
            exited = p.WaitForExit(3000);
          }
        }

        // check whether we got one file or more
        if (!File.Exists(outFile))
        {
          // With no single output file, the converter is expected to have written one file per
          // page with a four-digit suffix: plan0001.dxf, plan0002.dxf and so on. Collection stops
          // at the first missing number, and at most 9998 files are taken.
          for(int i = 1; i < 9999; ++i)
          {
            string fileName = Path.GetFileNameWithoutExtension(outFile); 
            fileName = string.Format("{0}{1}.dxf", fileName, i.ToString("0000"));
            string file = Path.Combine(tempDir, fileName);
            if (!File.Exists(file))
            {
              break;
            }
            myPdfImportData.OutputFileNames.Add(file);
          }
        }
        else
        {
          myPdfImportData.OutputFileNames.Add(outFile);
        }
      }
      catch(Exception ex)
      {
        // Only the message is logged, and the exception is not rethrown.
        Logging.Log(this, "Convert", ex.Message, LoggingType.Error);
      }
    }

    /// <summary>
    /// Returns the same instance each time; PdfConverter sets FileName on it before Convert and
    /// passes it to the dialog.
    /// </summary>
    internal PdfImportData ImportData
    {
      get { return this.myPdfImportData; }
    }

    #endregion
  }
}
