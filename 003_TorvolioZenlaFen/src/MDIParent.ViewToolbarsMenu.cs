/*
 * Builds parts of the MDI parent's toolbar menus at runtime. One method fills the "ViewToolbars"
 * popup with a checkmark toggle for each toolbar except the main menu bar. Another reads the
 * manuals config from the culture path and adds a button to the "PlugInHelp" popup for each manual
 * file that exists. A helper looks up a state button by key. New tools are added to
 * toolbarsManager before the popup, because popups refer to tools by key.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.DalbeNia;
using Torvolio.CyMath;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Infragistics.Win.UltraWinToolbars;

namespace Torvolio.ZenlaFen
{
    /// <summary>
    ///   Definition of class MDIParent
    /// </summary>
    public partial class MDIParent : Form, IMDIParent
    {
        #region Private Methods

        private void PopulateViewToolbarsMenu()
        {
            // Init context menus:
            var viewToolbars = toolbarsManager.Tools["ViewToolbars"] as PopupMenuTool;
            if (viewToolbars == null)
                return;

            foreach (UltraToolbar toolbar in toolbarsManager.Toolbars)
            {
                if (toolbar.Key == "MainMenubar")
                    continue;

                // The key is the prefix plus the toolbar key, so toolbar "Standard" gives tool
                // "ToolbarMenuStandard". Both tags hold the bare toolbar key.
                StateButtonTool toolMenu = new StateButtonTool("ToolbarMenu" + toolbar.Key);
                // The checkmark starts from the toolbar's current visibility.
                toolMenu.Checked = toolbar.Visible;
                toolMenu.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark;
                toolMenu.SharedProps.Caption = toolbar.Text;
                toolMenu.InstanceProps.Tag = toolbar.Key;
                toolMenu.Tag = toolbar.Key;
                toolbarsManager.Tools.Add(toolMenu);
                viewToolbars.Tools.Add(toolMenu);
            }
        }

        /// <summary>
        /// Initializes an "PlugInHelp" Menu with new entries.
        /// </summary>
        private void AddPluginHelpButtons()
        {
            var cfgpath = Path.Combine(GlobalConfig.AppCulturePath, @"Manuals" + Torvolio.PrilaZo.Configuration.CyConfig.DefaultConfigExtension);

            if (!File.Exists(cfgpath))
                return;

            var cfg = new Torvolio.PrilaZo.Configuration.CyConfig(cfgpath);

            if (cfg.Categories.Count == 0)
                return;

            // Only the subcategories of the first top-level category are read. Each one gives a
            // manual's Path and PathText options.
            var firstcat = cfg.Categories[0];

            foreach (Torvolio.PrilaZo.Configuration.CyConfigCategory item in firstcat.Categories)
            {
                string path = null;
                try
                {
                    path = item.Options["Path"]?.Value as string;
                    var pathtext = item.Options["PathText"]?.Value as string;

                    // The path is resolved against the parent of the startup folder, so startup
                    // "App\bin" and Path "Docs\a.pdf" give "App\Docs\a.pdf".
                    var basepath = Path.GetDirectoryName(System.Windows.Forms.Application.StartupPath);

                    basepath = Path.Combine(basepath, path);

                    if (File.Exists(basepath))
                    {
                        //Handler to menu
                        var plugInHelp = toolbarsManager.Tools["PlugInHelp"] as PopupMenuTool;
                        if (plugInHelp != null)
                        {
                            // The resolved file path becomes the button's key.
                            ButtonTool butt = new ButtonTool(basepath);
                            butt.SharedProps.Caption = pathtext;
                            butt.SharedProps.AppearancesSmall.Appearance.Image = ResourceHelper.LoadBitmap("imgPDF16");
                            toolbarsManager.Tools.Add(butt);
                            plugInHelp.Tools.AddTool(butt.Key);
                        }
                    }
                }
                catch
                {
                    // Any exception is logged with the raw path, and that entry is skipped while
                    // the loop continues. A missing Path option, for example, makes Path.Combine
                    // throw on null.
                    Logging.Log(this, "Probably wrong path in manuals.xml: " + path);
                }
            }
        }

        /// <summary>
        /// Returns a state tool from a tool-collection given by its name.
        /// <param name="toolscoll">Collection of tools</param>
        /// <param name="toolname">Name of requested tool</param>
        /// </summary>
        private static StateButtonTool FindStateButtonTool(ToolsCollectionBase toolscoll, string toolname)
        {
            if (toolscoll == null)
                return null;

            // The lookup is by key. It returns null when the key is absent or the tool is not a
            // StateButtonTool.
            var index = toolscoll.IndexOf(toolname);
            if (index >= 0)
                return toolscoll.GetItem(index) as StateButtonTool;
            return null;
        }
        #endregion Private Methods
    }
}
