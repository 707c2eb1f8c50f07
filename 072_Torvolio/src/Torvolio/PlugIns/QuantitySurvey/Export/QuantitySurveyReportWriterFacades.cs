using Torvolio.CaltaRa;
using Torvolio.CyCore.Export;

namespace Torvolio.PlugIns.QuantitySurvey.Export
{
    public class QuantitySurveyReportWriterFacades : AECReportWriter
    {
        public QuantitySurveyReportWriterFacades(QuantitySurveyReportDataFacades reportData, bool oldVersion) : base(reportData, oldVersion)
        {
            // The building facade items become the rows of the report.
            this.genericExportList = reportData.BuildingsFacadesCollectionItems;
        }

        public override ExportError Write(ExportMode exportMode)
        {
            var reportDataFacades = this.Props as QuantitySurveyReportDataFacades;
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
