/*
 * Writes the single-facade report. The constructor registers the facade picture as an export
 * variable and uses the facade's wall infos as the export list. Write checks the data type and,
 * for one-to-one printing, the export file. It then clears PrintDoc and passes the write on to the
 * base writer.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CyCore.Export;
using Torvolio.PlugIns.QuantitySurvey.Resources;

namespace Torvolio.PlugIns.QuantitySurvey.Export
{
    public class QuantitySurveyReportWriterSingleFacade : AECReportWriter
    {
        public QuantitySurveyReportWriterSingleFacade(QuantitySurveyReportDataSingleFacade reportData, bool oldVersion) : base(reportData, oldVersion)
        {
            // The picture is taken at construction, so a picture set on the data afterwards is not
            // exported; a null picture is exported as an empty string.
            this.ExportVariables.Add(Strings.strReportQuantitySurveyFacadePicture, GetValueOfFacadePicture(reportData.FacadePicture));
            this.genericExportList = reportData.SingleFacadeWalls.FacadeWallInfos;
        }

        public override ExportError Write(ExportMode exportMode)
        {
            var reportDataFacades = this.Props as QuantitySurveyReportDataSingleFacade;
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

            reportDataFacades.PrintDoc = false;

            return base.Write(exportMode);
        }

        private static object GetValueOfFacadePicture(object picObject)
        {
            return picObject ?? String.Empty;
        }
    }
}
