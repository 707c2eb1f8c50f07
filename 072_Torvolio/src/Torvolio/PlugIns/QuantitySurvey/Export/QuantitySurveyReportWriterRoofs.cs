using Torvolio.CaltaRa;
using Torvolio.CyCore.Export;

namespace Torvolio.PlugIns.QuantitySurvey.Export
{
    public class QuantitySurveyReportWriterRoofs : AECReportWriter
    {
        public QuantitySurveyReportWriterRoofs(QuantitySurveyReportDataRoofs reportData, bool oldVersion) : base(reportData, oldVersion)
        {
            // The roof collections become the rows of the report.
            this.genericExportList = reportData.RoofInformationCollectionItems;
        }

        public override ExportError Write(ExportMode exportMode)
        {
            var reportDataFacades = this.Props as QuantitySurveyReportDataRoofs;
            if (reportDataFacades == null)
            {
                return ExportError.InvalidProperties;
            }

            // In export (printer) mode with PrintDoc set, the export file must be resolved first, or the
            // write stops with an error.
            if (reportDataFacades.PrintDoc && exportMode == ExportMode.OneToOne && !this.GetExportFile())
            {
                return ExportError.ExportFileNotExisting;
            }

            // PrintDoc is cleared before writing, so a repeated write skips the export-file
            // lookup.
            reportDataFacades.PrintDoc = false;

            return base.Write(exportMode);
        }
    }
}
