/*
 * Writes the roof surface report. Write returns NULL_REPORT unless Props is a RoofSurfaceListData.
 * It then fills genericExportList from RoofSurfaceListElements.GetRoofSurfaceList and returns
 * FILE_NOT_AVAILABLE when the mode is FITTED and GetExportFile fails. Otherwise the base writer
 * produces the output from that list.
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

    public class RoofSurfaceListExport : AECReportWriter
    {
        public RoofSurfaceListExport(ReportData reportProps, bool oldVersion) : base(reportProps, oldVersion)
        {
        }

        public override ExportError Write(ExportMode exportMode)
        {
            RoofSurfaceListData props = this.Props as RoofSurfaceListData;
            if (props == null)
            {
                return ExportError.NULL_REPORT;
            }
            RoofSurfaceListElements elements = new RoofSurfaceListElements(props.RoofCollection);
            this.genericExportList = elements.GetRoofSurfaceList();
            if ((exportMode == ExportMode.FITTED) && !this.GetExportFile())
            {
                return ExportError.FILE_NOT_AVAILABLE;
            }
            return base.Write(exportMode);
        }
    }
}
