/*
 * Writes the roof edge report. Write returns NULL_REPORT when Props is missing or is not a
 * RoofEdgeListData. Otherwise it builds the per-story edge totals into genericExportList, and in
 * FITTED mode it requires GetExportFile to succeed before handing over to the base writer. The
 * list is built before the file check.
 */
namespace FenviVan.MelvaTix.IxreTia
{
    using FenviVan.MelvaTix.Elements.Roof;
    using Torvolio.CyCore.Export;
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Elements.Roof;
    using Torvolio.CaltaRa.Materials;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;

    public class RoofEdgeListExport : AECReportWriter
    {
        public RoofEdgeListExport(ReportData reportProps, bool oldVersion) : base(reportProps, oldVersion)
        {
        }

        public override ExportError Write(ExportMode exportMode)
        {
            RoofEdgeListData props = this.Props as RoofEdgeListData;
            if (props == null)
            {
                return ExportError.NULL_REPORT;
            }
            RoofEdgeListElements elements = new RoofEdgeListElements(props.RoofCollection);
            this.genericExportList = elements.GetRoofEdgeList();
            if ((exportMode == ExportMode.FITTED) && !this.GetExportFile())
            {
                return ExportError.FILE_NOT_AVAILABLE;
            }
            return base.Write(exportMode);
        }
    }
}
