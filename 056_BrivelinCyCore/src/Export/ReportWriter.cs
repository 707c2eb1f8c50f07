/*
 * Exports report data through the ListLabel engine to a file, or opens its designer, using the
 * settings in a ReportData. The constructor makes the writer the Parent of those settings and
 * lists the file types it advertises. Each Write first runs Configure, which builds a new engine,
 * wires its events and binds exportTable or genericExportList. It then resolves the template path
 * and either hands off to StartDesigner or prints to Props.ExportFile, optionally opening the
 * result. Variables from exportVariables are copied into the engine on every new page.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Torvolio.PrilaZo.IO;
using evrilix.ListLabel14;
using Torvolio.CyCore.Collections;
using System.Data;
using Torvolio.CyGUI;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// Internal writer for reports.
	/// </summary>
	public class ReportWriter : IReportWriter, Torvolio.PrilaZo.IO.IWriter
	{
        //Internal Variables

        private ListLabel lstLabel;
        /// <summary>
        /// Name/value pairs filled by CreateProjectData or by callers through ExportVariables.
        /// LstLabel_AutoDefineNewPage copies them into the engine.
        /// </summary>
        private StringObjectDictionary exportVariables;
        private ReportData reportData;
        private FileTypeDescriptionList supportedFileTypes;
        private WriterOptions options;

        /// <summary>
        /// Preferred data source, bound whenever it has any row or column. It starts as an empty
        /// table, so unless ExportTable is assigned or filled, genericExportList is used.
        /// </summary>
        protected DataTable exportTable;
        /// <summary>
        /// Fallback source bound in multiple-list auto-master mode. Nothing in this class assigns
        /// it, so only derived classes supply it.
        /// </summary>
        protected object genericExportList;

        /// <param name="oldVersion">True: the report templates are of the older version (every
        /// caller in the program passes false).</param>
        public ReportWriter(ReportData reportProps, bool oldVersion = false)
        {
            this.reportData = reportProps;
            // Linking back lets an editor of the ReportData find this writer. ReportDataControl's
            // designer button relies on it.
            reportProps.Parent = this;

            this.exportVariables = new StringObjectDictionary();

            this.exportTable = new DataTable();

            supportedFileTypes = new FileTypeDescriptionList();
            // The returned indexes go unused. What matters is the order: the HTML entry must be
            // the last one added when its extensions are rewritten below.
            int i = supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("FileTypeDescriptionPDF"), ".pdf"));
            int j = supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("FileTypeDescriptionHTML"), 2));
            /*order is important here. For writing HTM files the the first extension listed in the .xml
             * file needs to be the "#html" extension.*/
            supportedFileTypes[supportedFileTypes.Count - 1].Extensions[0] = FileTypeId.HTML;
            supportedFileTypes[supportedFileTypes.Count - 1].Extensions[1] = FileTypeId.HTM;

            int k = supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("FileTypeDescriptionCSV"), ".csv"));
            int l = supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("FileTypeDescriptionRichText"), ".rtf"));

        }

        #region Instance Methods
        /// <summary>
        /// DefinePrintOptions handler. It reads Props when the engine raises the event, so export
        /// file and doc type changes made after Configure still reach the print.
        /// </summary>
        private void DefineOptions(object sender, System.EventArgs e)
        {
            try
            {
                string exportFormat = this.Props.DocType.ToString();
                // Example: ExportFile C:\Out\report.htm with DocType HTML gives format HTML,
                // FileName report.htm and PathName C:\Out.
                lstLabel.Core.LlXSetParameter(LlExtensionType.Export, exportFormat, "FileName", System.IO.Path.GetFileName(this.Props.ExportFile));
                lstLabel.Core.LlXSetParameter(LlExtensionType.Export, exportFormat, "PathName", System.IO.Path.GetDirectoryName(this.Props.ExportFile));
                lstLabel.Core.LlPrintSetOptionString(LlPrintOptionString.PrintDestinationFileName, this.Props.ExportFile);
                lstLabel.Core.LlPrintSetOptionString(LlPrintOptionString.IssueRanges, this.Props.DocType.ToString());

                //navigator title, if using html
                lstLabel.Core.LlXSetParameter(LlExtensionType.Export, exportFormat, "Title", "SMCE");
            }
            catch (Exception t)
            {
            }
        }

        private void LstLabel_ExpressionError(object sender, evrilix.ListLabel14.ExpressionErrorEventArgs e)
        {
        }

        /// <summary>
        /// Runs on each page the engine defines and re-adds every export variable, so they appear
        /// on every page.
        /// </summary>
        private void LstLabel_AutoDefineNewPage(object sender, AutoDefineNewPageEventArgs e)
        {
            foreach(StringObjectPair pair in exportVariables)
            {
                this.lstLabel.Variables.Add(pair.Key, pair.Value);
            }
        }

        /// <summary>
        /// Lets the user pick the export file, starting from the current one. Cancelling returns
        /// false and leaves Props unchanged. The ExportFile setter may also change DocType to match
        /// the chosen extension.
        /// </summary>
        protected bool GetExportFile()
        {
            //bring up a save file dialog
            CySaveFileDialog saveFileDialog = new CySaveFileDialog(CyFileType.Export, IOManager.IORegistry[CyFileType.Export].Writers);

            saveFileDialog.InitialFile = this.Props.ExportFile;
            if (saveFileDialog.ShowDialog() != DialogResult.OK)
                return false;
            this.Props.ExportFile = saveFileDialog.ChosenFile;
            return true;
        }

        #endregion

        #region Overriden Instance Methods

        /// <summary>
        /// Printer mode takes the export path of Write(ExportMode), since that method only branches
        /// on Designer.
        /// </summary>
        public virtual ExportError Write()
        {
            return Write(ExportMode.Printer);
        }

        public virtual ExportError Write(ExportMode exportMode)
        {
            ExportError returnError = Configure();

            if (returnError != ExportError.None)
                return returnError;

            bool useCwd = false; // Use default directory (not current directory) if not found

            string projectFile = Props.TemplateFile;

            // if file does not exist in the documents directory, assume it is in the local directory
            if (!File.Exists(projectFile))
            {
                // Example: a template Sales.lst not found relative to the working directory is
                // looked up in the first default report folder. If it is missing there too, useCwd
                // is passed as true.
                projectFile = Path.Combine(IOManager.IORegistry[CyFileType.Report].DefaultPaths[0].Path, projectFile);
                try
                {
                    if (!File.Exists(projectFile))
                        useCwd = true;
                }
                catch
                {
                    useCwd = true;
                }
            }

            IntPtr hwndParent = IntPtr.Zero;
            // Designer mode leaves the path worked out above unused. StartDesigner repeats
            // Configure and the path lookup on a fresh engine.
            if (exportMode == ExportMode.Designer)
            {
                return StartDesigner();
            }
            else
            {
                try
                {
                    // Opening and closing the export file creates it if missing. An unwritable
                    // path throws here, before the engine starts.
                    File.OpenWrite(Props.ExportFile).Close();
                    lstLabel.Print(0, LlProject.List | LlProject.FileAlsoNew, projectFile, useCwd, LlPrintMode.Export, LlBoxType.EmptyWait, hwndParent, "", false, "");
                }
                catch (Exception t)
                {
                    // An exact type match, so only that exception shows the temp-file message,
                    // with %1 replaced by the export path. Every other failure returns
                    // PrintErrorUnKnown.
                    if (t.GetType() == typeof(evrilix.ListLabel14.LL_CannotCreateTempFile_Exception))
                    {
                        DialogResult result = MessageBox.Show(ResourceHelper.GetString("MessageErrorTempFile").Replace("%1", Props.ExportFile));
                        return ExportError.PrintErrorExportFile;
                    }
                    return ExportError.PrintErrorUnKnown;
                }

                if (Props.LaunchApp)
                {
                    System.Diagnostics.Process process = new System.Diagnostics.Process();

                    process.StartInfo.Arguments = "";
                    // The export file itself is started, not a program. If it fails to start, the
                    // exception text is shown and AppError is returned.
                    process.StartInfo.FileName = Props.ExportFile;
                    try
                    {
                        bool started = process.Start();
                    }
                    catch (Exception t)
                    {
                        MessageBox.Show(t.Message);
                        return ExportError.AppError;
                    }                                      
                }

                return ExportError.None;
            }
        }


        /// <summary>
        /// Replaces lstLabel with a new instance each call, so nothing from an earlier run carries
        /// over. Returns NoData when neither source holds data.
        /// </summary>
        private ExportError Configure()
        {
            lstLabel = new evrilix.ListLabel14.ListLabel();

            // The UI culture name picks the engine language; cultures not listed keep the engine's
            // default.
            string currentCulture = System.Windows.Forms.Application.CurrentCulture.Name;

            switch (currentCulture)
            {
                case ("en-US"):
                    {
                        lstLabel.Language = evrilix.ListLabel14.LlLanguage.German;
                        break;
                    }
                case ("ja-JP"):
                    {
                        lstLabel.Language = evrilix.ListLabel14.LlLanguage.English;
                        break;
                    }
                case ("zh-CN"):
                    {
                        lstLabel.Language = evrilix.ListLabel14.LlLanguage.French;
                        break;
                    }
                default:
                    {
                        break;
                    }
            }

            // Handlers attach to the new instance each time, so repeated Configure calls do not
            // stack subscriptions.
            lstLabel.DefinePrintOptions += new DefinePrintOptionsHandler(DefineOptions);
            lstLabel.ExpressionError += new evrilix.ListLabel14.ExpressionErrorHandler(LstLabel_ExpressionError);
            lstLabel.AutoDefineNewPage += new evrilix.ListLabel14.AutoDefineNewPageHandler(LstLabel_AutoDefineNewPage);

            lstLabel.LicensingInfo = @"LICENSE_KEY_PLACEHOLDER";

            // && binds tighter than ||, so the table is skipped only when it is null or has
            // neither rows nor columns. Example: a table with three columns and no rows is still
            // bound, while the initial empty table falls through to genericExportList.
            if (exportTable == null || exportTable.Rows.Count <= 0 && exportTable.Columns.Count <= 0)
            {
                if (this.genericExportList != null)
                {
                    lstLabel.SetDataBinding(this.genericExportList, string.Empty);
                    lstLabel.AutoMasterMode = LlAutoMasterMode.MultipleLists;
                }
                else
                    return ExportError.NoData;
            }                 
            else  
                lstLabel.SetDataBinding(exportTable, string.Empty);

            return ExportError.None;
        }
        #endregion

        /// <summary>
        /// Opens the engine's designer on the template, resolving the path the same way Write does.
        /// </summary>
        public virtual ExportError StartDesigner()
        {
            //setup the output list
            ExportError returnError = this.Configure();

            bool useCwd = false; // Use default directory (not current directory) if not found
            string projectFile = this.Props.TemplateFile;

            // if file does not exist in the documents directory, assume it is in the local directory
            if (!File.Exists(projectFile))
            {
                projectFile = Path.Combine(IOManager.IORegistry[CyFileType.Report].DefaultPaths[0].Path, projectFile);
                try
                {
                    if (!File.Exists(projectFile))
                        useCwd = true;
                }
                catch
                {
                    useCwd = true;
                }
            }

            // AutoDesignerFile gets the template name as stored in Props, while Design receives
            // the resolved projectFile.
            lstLabel.AutoDesignerFile = this.Props.TemplateFile;
            
            try
            {
                lstLabel.Design(0, IntPtr.Zero, "", LlProject.List | LlProject.FileAlsoNew, projectFile, useCwd);
            }
            catch (Exception t)
            {
                if (t.GetType() == typeof(evrilix.ListLabel14.LL_User_Aborted_Exception))
                    return ExportError.UserAborted;
            }
            return ExportError.None;
        }

        /// <summary>
        /// Rebuilds exportVariables from the active document's name and file name, keyed by
        /// localized header strings. Call it before Write, because the engine receives the
        /// variables only as pages are defined.
        /// </summary>
        public virtual void CreateProjectData()
        {
            exportVariables.Clear();
            Document doc = Application.ActiveDocument;
        
            exportVariables.Add(ResourceHelper.GetString("NameHeaderDocumentName"), doc.DocumentName);
            int id = exportVariables.Add(ResourceHelper.GetString("NameHeaderDocumentFileName"), doc.DocumentFileName);
        }

        #region Properties
        public StringObjectDictionary ExportVariables
        {
            get { return exportVariables; }
        }

        public DataTable ExportTable
        {
            set { this.exportTable = value; }
            get { return this.exportTable; }
        }

        /// <summary>
        /// Assigning here does not set the new object's Parent, unlike the constructor.
        /// ReportDataControl swaps Props temporarily and restores a clone.
        /// </summary>
        public virtual ReportData Props
        {
            get { return this.reportData; }
            set { this.reportData = value; }
        }
        #endregion

        #region ILoader Members
        /// <summary>
        /// Return the name of this IWriter.
        /// </summary>
        public virtual string Name
        {
            get
            {
                return "cy.op.core.repRender.subset";
            }
        }

        /// <summary>
        /// Return an array of file extensions that this IWriter supports.
        /// </summary>
        public virtual FileTypeDescriptionList SupportedFileTypes
        {
            get
            {
                return supportedFileTypes;
            }
        }

        WriterOptions Torvolio.PrilaZo.IO.IWriter.WriterOptions
        {
            get { return options; }
        }
        #endregion
    }
}
