using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.PlugIns.SolarPlants.Export;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    /// <summary>
    /// The settings dialog of the solar parts list export: it shows the pages of its export data
    /// (the plants and views to export, the report template) and keeps the values on OK.
    /// </summary>
    internal class SolarPartsListSettingsDialog : CyDialog
    {
        private readonly PartsListExportProps exportProps = new PartsListExportProps();

        /// <summary>
        /// The export data the dialog edits; the export task fills it with the plants first.
        /// </summary>
        internal PartsListExportProps ExportProps
        {
            get { return exportProps; }
        }

        /// <summary>
        /// Shows the dialog on the export data; the edits reach ExportProps only on OK.
        /// </summary>
        internal new DialogResult ShowDialog(IWin32Window owner)
        {
            return ShowDialog(owner, exportProps);
        }
    }
}
