using Torvolio.CyCore.Export;
using Torvolio.PlugIns.SolarPlants.Export;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    /// <summary>
    /// One export of the solar parts lists: on creation the plants of the handler go into the
    /// settings dialog's export data, so the dialog offers them; Write writes the report with the
    /// values the dialog kept.
    /// </summary>
    internal class SolarPartsListExportTask
    {
        private readonly PartsListWriter writer;

        internal SolarPartsListExportTask(PartsListHandler handler, SolarPartsListSettingsDialog settingsDialog, BaseSolarData solarData)
        {
            writer = new PartsListWriter(handler, settingsDialog.ExportProps, solarData);
        }

        internal ExportError Write(ExportMode exportMode)
        {
            // the task writes all plants as the report export, the mode its writer asks for the file in
            return writer.Write(exportMode == ExportMode.WriteAll ? ExportMode.ExportReport : exportMode);
        }
    }
}
