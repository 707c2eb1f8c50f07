using Torvolio.CyCore;


namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// Loader for report templates.
	/// </summary>
	public class ReportTemplateLoader: Torvolio.PrilaZo.IO.ILoader
	{
        /// <summary>
        /// Capacity of one, matching the single template type added in the constructor.
        /// </summary>
        private Torvolio.PrilaZo.IO.FileTypeDescriptionList supportedFileTypes = new Torvolio.PrilaZo.IO.FileTypeDescriptionList(1);

        /// <summary>
        /// Constructor
        /// </summary>
        public ReportTemplateLoader()
        {
            // Only ".lbl" templates are offered by this loader.
            this.supportedFileTypes.Add(new Torvolio.PrilaZo.IO.FileTypeDescription(ResourceHelper.GetString("FileTypeDescriptionReportTemplate"), ".lbl"));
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
        public virtual Torvolio.PrilaZo.IO.FileTypeDescriptionList SupportedFileTypes
        {
            get
            {
                return this.supportedFileTypes;
            }
        }

        #endregion
	}
}
