/*
 * Builds a timber list table for one roof and writes it through a ReportWriter. The constructor
 * does all the preparation: it gathers every beam element under the roof into an NcTree, builds
 * solids, turns them into timber parts and fills writer.ExportTable with one numbered row per
 * part. It then calls CreateLumberList with the roof's document. Run only asks the writer to write
 * what was prepared, so it must come after construction.
 */
using System;
using System.Data;

using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Export;

namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// Timber list report writer object
    /// </summary>
    public partial class WoodenPartExportHandler
    {
        /// <summary>
        /// Writer shared with the caller; its ExportTable is replaced during construction.
        /// </summary>
        private ReportWriter writer;
                
        public WoodenPartExportHandler(ReportWriter writer, FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof)
        {
            this.writer = writer;
            CreateWoodList(roof);
            CreateLumberList(roof.Document);
        }

        private NcTree CreateTreeFromRoof(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof)
        {
            NcTree tree = new NcTree();

            // FindChildren(null, true) is walked for every descendant. Only AECNcNodeElement
            // objects become boughs, each given a "Material" attribute holding its material name.
            foreach (IBaseObject baseObject in roof.FindChildren(null, true))
            {
                FenviVan.MelvaTix.Elements.Beams.AECNcNodeElement ncNodeElement = baseObject as FenviVan.MelvaTix.Elements.Beams.AECNcNodeElement;
                if (ncNodeElement != null)
                {
                    NcNode node = tree.Root.InsertBough(ncNodeElement.Bough);
                    node.Attributes.SetValue("Material", ncNodeElement.Material.Name, false);
                }
            }

            return tree;
        }

        private void CreateWoodList(FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roof)
        {
            try
            {
                NcTree tree = CreateTreeFromRoof(roof);
                // If no solids can be built, the method returns before writer.ExportTable is
                // touched, so the writer keeps whatever table it already had.
                if (tree.CreateSolids(null) == null)
                    return;

                TimberPartCollection parts = (new TimberList(tree)).Create();
                WoodenPartListData data = new WoodenPartListData();

                // From here the writer holds a new table; if parts is null, that table stays with
                // no columns and no rows.
                writer.ExportTable = new DataTable();
                DataTable ExportTimberList = writer.ExportTable;

                if (parts != null)
                {
                    DataColumn pColPostion = new DataColumn(ResourceHelper.GetString("strPosition"), typeof(int));
                    DataColumn pColName = new DataColumn(ResourceHelper.GetString("strLabel"), typeof(string));
                    DataColumn pColCount = new DataColumn(ResourceHelper.GetString("strNumber"), typeof(int));
                    DataColumn pColWidth = new DataColumn(ResourceHelper.GetString("strWidth"), typeof(double));
                    DataColumn pColDepth = new DataColumn(ResourceHelper.GetString("strDepth"), typeof(double));
                    DataColumn pColLength = new DataColumn(ResourceHelper.GetString("strLength"), typeof(double));
                    DataColumn pColLengthOverall = new DataColumn(ResourceHelper.GetString("strLengthOverall"), typeof(double));
                    DataColumn pColSurfaceOverall = new DataColumn(ResourceHelper.GetString("strSurfaceOverall"), typeof(double));
                    DataColumn pColVolumeOverall = new DataColumn(ResourceHelper.GetString("strVolumeOverall"), typeof(double));

                    ExportTimberList.Columns.Add(pColPostion);
                    ExportTimberList.Columns.Add(pColName);
                    ExportTimberList.Columns.Add(pColCount);
                    ExportTimberList.Columns.Add(pColWidth);
                    ExportTimberList.Columns.Add(pColDepth);
                    ExportTimberList.Columns.Add(pColLength);
                    ExportTimberList.Columns.Add(pColLengthOverall);
                    ExportTimberList.Columns.Add(pColSurfaceOverall);
                    ExportTimberList.Columns.Add(pColVolumeOverall);

                    // Positions run 1, 2, 3 and so on, in the order the collection yields the
                    // parts.
                    int i = 1;

                    foreach (TimberPart part in parts)
                    {
                        DataRow pRow = ExportTimberList.NewRow();

                        pRow[pColPostion] = i++;
                        pRow[pColName] = part.NodeRef.Name;
                        // The count is rounded to a whole number, and sizes and totals to two
                        // decimals. Each total multiplies by the count; for example, a part of
                        // length 2.5 with count 3 gives an overall length of 7.5.
                        pRow[pColCount] = Util.Round(part.Cnt,0);
                        pRow[pColWidth] = Util.Round(part.Size.y, 2);
                        pRow[pColDepth] = Util.Round(part.Size.z, 2);
                        pRow[pColLength] = Util.Round(part.Size.x, 2);
                        pRow[pColLengthOverall] = Util.Round(part.Size.x * part.Cnt, 2);
                        pRow[pColSurfaceOverall] = Util.Round(part.SurfaceValue * part.Cnt, 2);
                        pRow[pColVolumeOverall] = Util.Round(part.Volume * part.Cnt, 2);

                        ExportTimberList.Rows.Add(pRow);
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and passed on, so a partly filled table is never written.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                throw;
            }
        }

        /// <summary>
        /// Writes whatever the constructor left in writer.ExportTable; nothing is rebuilt here.
        /// </summary>
        public void Run()
        {
            writer.Write();
        }
    }
}
