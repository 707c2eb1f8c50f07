/*
 * Exports a timber parts list grouped by story, part and material. Write gathers beams from the
 * report data's roof and rest collections through WoodenPartListInfo and stores the nested list in
 * genericExportList. In ITEM_LIST mode it asks for an export file first, then calls the base
 * writer. The classes below form that nesting: a story holds parts, a part holds materials, and a
 * material holds beams plus their summed totals.
 */
using System;
using System.Windows.Forms;

using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Export;
using Torvolio.CyCore;
using Torvolio.CaltaRa;
using System.Collections.Generic;

using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// Timber list report writer object
    /// </summary>
    public class WoodenPartListExport : AECReportWriter
    {
        /// <summary>
        /// When set, panel elements are given the panel node type in the trees that are built.
        /// </summary>
        private bool withPanels = false;

        public WoodenPartListExport(bool withPanels, ReportData reportProps, List<AECNcNodeElement> selectedTimbers, bool oldVersion) : base(reportProps, oldVersion)
        {
            this.withPanels = withPanels;
        }

        /// <summary>
        /// Returns UnknownType if Props is not a WoodenPartListData. Returns NothingToExport if the
        /// list is null (building it failed), empty, or if no export file was chosen in ITEM_LIST
        /// mode. Otherwise returns the base writer's result.
        /// </summary>
        public override ExportError Write(ExportMode exportMode)
        {
            WoodenPartListData data = this.Props as WoodenPartListData;
            if (data == null)
                return ExportError.UnknownType;

            WoodenPartListInfo info = new WoodenPartListInfo(withPanels, data.RoofCollection, data.RestCollection);
            List<IxreTia.WoodenListStory> tree = info.GetWoodenPartList(data.SelectedTimbers);

            if (tree == null || tree.Count <= 0)
            {
                return ExportError.NothingToExport;
            }

            genericExportList = tree;

            if (exportMode == ExportMode.ITEM_LIST)
            {
                if (!GetExportFile())
                {
                    return ExportError.NothingToExport;
                }
            }

            return base.Write(exportMode);
        }
    }

    public class WoodenListStory
    {
        public string name = "";
        public List<WoodenListPart> parts = new List<WoodenListPart>();

        public WoodenListStory(string name)
        {
            this.name = name;
        }
    }

    public class WoodenListPart
    {
        public string name = "";
        public string story = "";
        public List<WoodenListMaterial> materials = new List<WoodenListMaterial>();

        public WoodenListPart(string name, string story)
        {
            this.name = name;
            this.story = story;
        }

        /// <summary>
        /// Sorts the beams inside each material; the order of the materials themselves stays as it
        /// was.
        /// </summary>
        public void SortWooden()
        {
            foreach (WoodenListMaterial mat in materials)
            {
                mat.SortWooden();
            }
        }
    }

    public class WoodenListMaterial
    {
        /// <summary>
        /// Sums filled in by CalculateWoodenTotals from each beam's totalLen, surface and volume;
        /// they start at 0.
        /// </summary>
        public double sumLen = 0;
        public double sumSur = 0;
        public double sumVol = 0;
        public string name = "";
        public List<WoodenListBeam> beams = new List<WoodenListBeam>();
        
        public WoodenListMaterial(string name)
        {
            this.name = name;
        }

        public void SortWooden()
        {
            beams.Sort(new WoodenListBeamNameComparer());
        }
    }

    internal class WoodenListBeamNameComparer : IComparer<WoodenListBeam>
    {
        /// <summary>
        /// Compares names without regard to case, so "beam A" and "BEAM a" compare equal, and
        /// List.Sort does not fix their order relative to each other.
        /// </summary>
        public int Compare(WoodenListBeam a, WoodenListBeam b)
        {
            return String.Compare(a.name, b.name, true);
        }
    }

    public class WoodenListBeam
    {
        /// <summary>
        /// position is reassigned after sorting. The part field links the beam back to its
        /// TimberPart so the final number can be written into the nodes.
        /// </summary>
        public int position = 0;
        public int count = 0;
        public double width = 0;
        public double thickness = 0;
        public double length = 0;
        public double totalLen = 0;
        public double surface = 0;
        public double volume = 0;
        public string name = "";
        public string comment = "";
        internal TimberPart part;

        public WoodenListBeam(string name)
        {
            this.name = name;
        }
    }
}
