/*
 * Registers one menu entry with the plugin host and, when that entry is chosen, runs the 2D symbol
 * list report. The click handler creates fresh report data and a writer bound to it, then shows
 * the settings dialog for that data. It writes the report only when the dialog ends with OK. The
 * other members return the plugin's name, description, author and assembly version.
 */
using System.Reflection;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
using Torvolio.PlugIns.ItemList2D.Export;
using Torvolio.PlugIns.ItemList2D.Resources;

namespace Torvolio.PlugIns.ItemList2D
{
    /// <summary>
    /// PlugIn-Klasse, meldet den Menüeintrag für die 2D-Symbolaufstellung an.
    /// </summary>
    public class ItemList2D : IPlugIn
    {
        private readonly string m_Name = Strings.strPlugInName;
        private readonly string m_Description = Strings.strPlugInDescription;
        private readonly string m_Author = Strings.strPlugInAuthor;
        /// <summary>
        /// This is taken from the assembly's version number when the plugin object is built.
        /// </summary>
        private readonly string m_Version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

        public ItemList2D()
        {
        }

        public void Initialize(IPlugInHost plugInHost)
        {
            PlugInMenuEntry menuEntry = new PlugInMenuEntry(this, Strings.menu2DSymbolExport, (MenuCategories)60, (SubMenuCategories)610, new MenuEntryEventHandler(OnMenuItemClicked), -1, null);
            plugInHost.MenuAddEntry(menuEntry);
        }

        // Dialog anzeigen und bei OK den Report schreiben
        private void OnMenuItemClicked(IView view, string command)
        {
            ItemList2DReportData reportData = new ItemList2DReportData();
            // The writer is created before the dialog but holds the same data object, so it sees
            // the settings chosen in the dialog.
            ItemList2DReportWriter reportWriter = new ItemList2DReportWriter(reportData);
            if (reportData.ShowDialog() == DialogResult.OK)
            {
                reportWriter.Write();
            }
        }

        public void Dispose()
        {
        }

        public string Name
        {
            get { return m_Name; }
        }

        public string Description
        {
            get { return m_Description; }
        }

        public string Author
        {
            get { return m_Author; }
        }

        public string Version
        {
            get { return m_Version; }
        }
    }
}
