/*
 * Writes the quantity survey list report. The constructor gives the report data's building list to
 * the base writer as its export list. Write checks the data type and the export file, then clears
 * PrintDoc and passes the write on to the base writer.
 */
using Torvolio.CaltaRa;
using Torvolio.CyCore.Export;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.Export;

namespace QuantitySurveyReporting
{
    internal class QuantitySurveyListReportWriter : AECReportWriter
    {
        public QuantitySurveyListReportWriter(QuantitySurveyReportData reportData, bool oldVersion) : base(reportData, oldVersion)
        {
            this.genericExportList = reportData.QuantitySurveyList;
        }

        public override ExportError Write(ExportMode exportMode)
        {
            var reportDataFacades = this.Props as QuantitySurveyReportData;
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

            // PrintDoc is cleared before writing, so a later Write on the same data skips the
            // export-file check unless the flag is set again.
            reportDataFacades.PrintDoc = false;

            return base.Write(exportMode);
        }
    }
}
