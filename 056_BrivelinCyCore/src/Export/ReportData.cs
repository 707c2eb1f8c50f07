using System;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Export
{
    #region ReportData

    /// <summary>
    /// ReportData class.
    /// </summary>
    [Serializable()]
    public class ReportData : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        #region Internal Variables
        /// <summary>
        /// Shared instance built by the parameterless constructor, so it holds whatever defaults
        /// were saved when the type was first used.
        /// </summary>
        public static ReportData Empty = new ReportData();

        private ExportType docType;
        private ExportMode outputMode;
        private string exportFile = string.Empty;
        private string templateFile = string.Empty;
        private bool launchApp = true;

        #endregion

        #region Constructors

        /// <summary>
        /// Create a new instance of the ReportData class.
        /// </summary>
        public ReportData()
        {
            // Loads the saved defaults from the configuration category named for this type. A
            // missing category or option leaves the field initializer values, and the result of
            // ReadDefaults is not used.
            CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
            args.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.Object, this)];
            bool retVal = ReadDefaults(args);
        }

        /// <summary>
        /// Create a new instance of the ReportData class.  Initializes the values
        /// of the new instance with the values of the source.
        /// </summary>
        /// <param name="source">A ReportData object to clone into the new instance</param>
        public ReportData(ReportData source)
        {
            if(source == null)
                throw new BaseArgumentNullException("source", "ReportData(ReportData)");
            // CopyProps also copies Parent, so the new instance stays attached to the same writer
            // as the source.
            CopyProps(source, this);
        }

        /// <summary>
        /// Constructor to support deserialization.
        /// </summary>
        /// <param name="info">Serialization Information</param>
        /// <param name="context">Serialization Context</param>
        protected ReportData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            // These keys must match the ones written in GetObjectData. Values are looked up by
            // name, so the read order does not need to match the write order.
            docType = (ExportType)info.GetValue("DocType", typeof(ExportType));
            exportFile = (string)info.GetValue("ExportFile", typeof(string));
            templateFile = (string)info.GetValue("TemplateFile", typeof(string));
            launchApp = (bool)info.GetValue("LaunchApp", typeof(bool));
            outputMode = (ExportMode)info.GetValue("OutputMode", typeof(ExportMode));
        }

        #endregion

        #region Instance Methods

        /// <summary>
        /// Copies every field, including Parent, into another ReportData. Copying onto itself does
        /// nothing, and a destination of any other type throws.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            ReportData destProps = destination as ReportData;
            if (destProps == null)
                throw new BaseArgumentException("Cannot copy ReportData values to an object of a different type");

            CopyProps(this, destProps);
        }

        /// <summary>
        /// Adds the pages for this CyDialogPage object to the dialog.
        /// </summary>
        /// <param name="args">Parameters for dialog pages.</param>
        /// <returns>True if successful, false otherwise.</returns>
        public virtual bool AddDialogPages(CyDialogPageArgs args)
        {
            // With null arguments no page is added and false is returned.
            if (args == null)
                return false;

            ReportDataPage reportDataPage = new ReportDataPage();
            reportDataPage.ListImage = ResourceHelper.LoadBitmap("Resources.DialogPageListImage.bmp");
            reportDataPage.TreeImage = ResourceHelper.LoadBitmap("Resources.DialogPageTreeImage.bmp");

            // The page gets this instance by reference, so edits made on the page change this
            // object directly, with no copy step.
            reportDataPage.SetDataReference(this);
            // The page nests under the parent node when one is given, and otherwise goes at the
            // top level of the container.
            if (args.ParentPageNode != null)
                args.ParentPageNode.PageNodes.Add(reportDataPage);
            else
                args.PageContainer.PageNodes.Add(reportDataPage);

            return true;
        }

        /// <summary>
        /// Each option is read by name. A missing option makes the result false, but the remaining
        /// options are still read. An option that exists but has a null value resets its field to a
        /// fallback: an empty path, ExportType.LL, ExportMode.Printer, or true for launch.
        /// </summary>
        public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool retVal = true;

            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat != null)
            {
                CyConfigOption option;

                option = cat.Options["TemplateFile"];
                if (option == null)
                    retVal = false;
                else
                    templateFile = (option.Value != null ? (string)option.Value : string.Empty);

                option = cat.Options["ExportFile"];
                if (option == null)
                    retVal = false;
                else
                    exportFile = (option.Value != null ? (string)option.Value : string.Empty);

                option = cat.Options["DocType"];
                if (option == null)
                    retVal = false;
                else
                    docType = (ExportType)(option.Value != null ? (ExportType)option.Value : ExportType.LL);

                option = cat.Options["OutputMode"];
                if (option == null)
                    retVal = false;
                else
                    outputMode = (ExportMode)(option.Value != null ? (ExportMode)option.Value : ExportMode.Printer);

                option = cat.Options["LaunchApp"];
                if (option == null)
                    retVal = false;
                else
                    launchApp = (option.Value != null ? (bool)option.Value : true);
            }
            else
            {
                // Without a category only launchApp and outputMode are reset; docType and both
                // paths keep their current values.
                retVal = false;
                launchApp = true;
                outputMode = ExportMode.Printer;
            }

            return retVal;
        }

        /// <summary>
        /// Options are fetched with the create flag, and each value is written to its option.
        /// The result is whatever persisting the whole
        /// configuration returns.
        /// </summary>
        public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;

            if (cat == null)
                return false;

            CyConfigOption option;

            option = cat.Options["TemplateFile", true];
            if (option != null)
            {
                option.Value = templateFile;
            }

            option = cat.Options["ExportFile", true];
            if (option != null)
                option.Value = exportFile;

            option = cat.Options["DocType", true];
            if (option != null)
            {
                option.Value = docType;
            }

            option = cat.Options["OutputMode", true];
            if (option != null)
            {
                option.Value = outputMode;
            }

            option = cat.Options["LaunchApp", true];
            if (option != null)
                option.Value = launchApp;

            return cat.Configuration.PersistChanges();
        }
        #endregion

        #region Overriden Methods
        /// <summary>
        /// Create a deep copy of this instance of ReportData.
        /// </summary>
        /// <returns>A deep copy of this instance of ReportData</returns>
        public override object Clone()
        {
            // Goes through the copy constructor, so the clone shares Parent with this instance.
            return new ReportData(this);
        }

        /// <summary>
        /// Required method to support serialization.
        /// </summary>
        /// <param name="info">Serialization Information</param>
        /// <param name="context">Serialization Context</param>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("DocType", docType);
            info.AddValue("ExportFile", exportFile);
            info.AddValue("TemplateFile", templateFile);
            info.AddValue("LaunchApp", launchApp);
            info.AddValue("OutputMode", outputMode);
        }

        #endregion

        /// <summary>
        /// Sets the template a report type starts with, unless the saved defaults already name one.
        /// </summary>
        protected void InitializeTemplateFile(string fileName)
        {
            if (string.IsNullOrEmpty(this.templateFile))
                this.TemplateFile = fileName;
        }

        #region Static Methods
        /// <summary>
        /// The two paths go through their property setters rather than the fields. docType is
        /// copied after ExportFile, so any extension-based change made by that setter is
        /// replaced with the source value.
        /// </summary>
        private void CopyProps(ReportData source, ReportData destination)
        {
            destination.ExportFile = source.exportFile;
            destination.docType = source.docType;
            destination.TemplateFile = source.templateFile;
            destination.launchApp = source.launchApp;
            destination.outputMode = source.outputMode;
            destination.Parent = source.Parent;
        }

        #endregion
        
        #region Properties
        public ExportType DocType
        {
            set { this.docType = value; }
            get { return this.docType; }
        }

        public string ExportFile
        {
            set 
            {
                // Setting the path can change DocType. If the path does not end with "." plus the
                // current type name, its extension is matched against the ExportType names. For
                // example, "report.htm" sets HTML. An extension that matches no name leaves
                // docType unchanged.
                this.exportFile = value;
                //if the input file type differs from the doc type, correct it
                if (this.exportFile != null && !this.exportFile.EndsWith("." + this.DocType.ToString()))
                {
                    if (this.exportFile != null && this.exportFile != string.Empty)
                    {
                        try
                        {
                            // GetExtension returns the form ".ext" and Remove strips the dot. A
                            // path with no extension gives an empty string, so Remove throws, and
                            // the exception is logged below.
                            string ext = System.IO.Path.GetExtension(this.exportFile).ToUpper().Remove(0, 1);
                            //need to handle HTML case specifically because enum can't start with a #
                            if (ext == "HTM")
                                this.docType = ExportType.HTML;
                            else
                            {
                                Array enumNames = Enum.GetNames(typeof(ExportType));
                                for (int i = 0; i < enumNames.Length; i++)
                                {
                                    if (enumNames.GetValue(i).ToString() == ext)
                                    {
                                        // Casting the index to the enum relies on the ExportType
                                        // values running from zero in declaration order.
                                        this.docType = (ExportType)i;
                                        break;
                                    }
                                }
                            }
                        }
                        catch (Exception e)
                        {
                            // Failures are only logged; exportFile keeps the newly assigned value.
                            Logging.Log(this, "ExportFile", e, LoggingType.Error);
                        }
                    }
                }
            }
            get {return exportFile;}
        }
        
        public string TemplateFile
        {
            set { this.templateFile = value; }
            get { return this.templateFile; }
        }

        public bool LaunchApp
        {
            set { this.launchApp = value; }
            get { return this.launchApp; }
        }

        public ExportMode OutputMode
        {
            set { this.outputMode = value; }
            get { return this.outputMode; }
        }
        #endregion
    }

    #endregion
}
