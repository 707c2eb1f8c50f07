/*
 * Builds parts of the form's toolbar menus at run time from toolbar state and from a manuals
 * config file. One method fills the ViewToolbars popup with a checkmark toggle for each toolbar,
 * and another adds a button for each manual file that exists to the PlugInHelp popup. Each new
 * tool is added to fn.Tools before it is added to its popup. A static helper finds a tool by key
 * and returns it only when it is a StateButtonTool.
 */
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Infragistics.Win.UltraWinToolbars;
using System.IO;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen
{
    public partial class MDIParent : Form, IMDIParent
    {
        private void UpdateToolbarMenu()
        {
            // If there is no ViewToolbars tool, or it is not a popup menu, the method returns and
            // builds no toggles.
            PopupMenuTool popupMenuTool = this.fn.Tools["ViewToolbars"] as PopupMenuTool;
            if (popupMenuTool == null)
            {
                return;
            }
            foreach (UltraToolbar ultraToolbar in this.fn.Toolbars)
            {
                // MainMenubar gets no toggle entry.
                if (ultraToolbar.Key != "MainMenubar")
                {
                    // The key is "ToolbarMenu" plus the toolbar key, so a toolbar keyed "Standard"
                    // gives "ToolbarMenuStandard".
                    StateButtonTool stateButtonTool = new StateButtonTool("ToolbarMenu" + ultraToolbar.Key);
                    stateButtonTool.Checked = ultraToolbar.Visible;
                    stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                    stateButtonTool.SharedProps.Caption = ultraToolbar.Text;
                    // The toolbar key is kept on both the instance and the tool.
                    stateButtonTool.InstanceProps.Tag = ultraToolbar.Key;
                    stateButtonTool.Tag = ultraToolbar.Key;
                    this.fn.Tools.Add(stateButtonTool);
                    popupMenuTool.Tools.Add(stateButtonTool);
                }
            }
        }

        private void BindHelp()
        {
            // If the config file is missing, the help menu stays unchanged.
            string path = Path.Combine(GlobalConfig.AppCulturePath, "Manuals" + CyConfig.DefaultConfigExtension);
            if (!File.Exists(path))
            {
                return;
            }
            CyConfig cyConfig = new CyConfig(path);
            if (cyConfig.Categories.Count == 0)
            {
                return;
            }
            // Only the first top-level category is read, and each of its child categories
            // describes one manual.
            CyConfigCategory cyConfigCategory = cyConfig.Categories[0];
            foreach (CyConfigCategory cyConfigCategory2 in cyConfigCategory.Categories)
            {
                string filePath = null;
                try
                {
                    filePath = (cyConfigCategory2.Options["Path"]?.Value as string);
                    string text = cyConfigCategory2.Options["PathText"]?.Value as string;
                    // Path is resolved against the parent of the startup folder, so startup
                    // C:\App\bin and Path "Docs\a.pdf" give C:\App\Docs\a.pdf. A null Path makes
                    // Path.Combine throw, which the catch below logs.
                    string file = Path.GetDirectoryName(Application.StartupPath);
                    file = Path.Combine(file, filePath);
                    if (File.Exists(file))
                    {
                        PopupMenuTool popupMenuTool = this.fn.Tools["PlugInHelp"] as PopupMenuTool;
                        if (popupMenuTool != null)
                        {
                            // The full file path becomes the button's key.
                            ButtonTool buttonTool = new ButtonTool(file);
                            buttonTool.SharedProps.Caption = text;
                            buttonTool.SharedProps.AppearancesSmall.Appearance.Image = ResourceHelper.LoadBitmap("imgPDF16");
                            this.fn.Tools.Add(buttonTool);
                            popupMenuTool.Tools.AddTool(buttonTool.Key);
                        }
                    }
                }
                catch
                {
                    // A failing entry is logged and the loop moves on to the next one. filePath is
                    // still null here if the failure came before it was assigned.
                    Logging.Log(this, "Probably wrong path in manuals.xml: " + filePath);
                }
            }
        }

        /// <summary>
        /// Returns null when tools is null, when the key is absent, or when the item is not a
        /// StateButtonTool.
        /// </summary>
        private static StateButtonTool FindComponentByName(ToolsCollectionBase tools, string key)
        {
            if (tools == null)
            {
                return null;
            }
            int index = tools.IndexOf(key);
            if (index >= 0)
            {
                return tools.GetItem(index) as StateButtonTool;
            }
            return null;
        }
    }
}
