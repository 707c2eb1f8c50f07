using Brivelin.CyCore;
using Brivelin.CyCore.ExportData;


namespace Brivelin.CyCore.Export
{
	/// <summary>
	/// Loader for report templates.
	/// </summary>
	public class ReportTemplateLoader: Brivelin.PrilaZo.IO.ILoader
	{
        /// <summary>
        /// Capacity of one, matching the single template type added in the constructor.
        /// </summary>
        private Brivelin.PrilaZo.IO.FileTypeDescriptionList supportedFileTypes = new Brivelin.PrilaZo.IO.FileTypeDescriptionList(1);

        /// <summary>
        /// Constructor
        /// </summary>
        public ReportTemplateLoader()
        {
            // Only ".lbl" templates are offered by this loader.
            this.supportedFileTypes.Add(new Brivelin.PrilaZo.IO.FileTypeDescription(ResourceHelper.GetString("FileTypeDescriptionReportTemplate"), ".lbl"));
        }

        #region ILoader Members

        /// <summary>
        /// the Name of this loader.
        /// </summary>
        public virtual string Name
        {
            get
            {
                return "cy.ld.core.repRender";
            }
        }

        /// <summary>
        /// Collection of supported file types that the loader can load.
        /// </summary>
        public virtual Brivelin.PrilaZo.IO.FileTypeDescriptionList SupportedFileTypes
        {
            get
            {
                return this.supportedFileTypes;
            }
        }

        #endregion
	}
}
