using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore.Licensing;
using Torvolio.CyCore.PlugIn;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class PlugInToolsTests
    {
        /// <summary>Every plug-in initializes in the window but those that refuse this host or an expired licence;
        /// a click on a roof, terrain, constructional parts or solid construction tool starts that tool, and a
        /// File > Import entry runs its command.</summary>
        [Fact]
        public void ThePlugInsToolsAndMenuEntriesStartFromAClick()
        {
            ProgramWindow.Run(window =>
            {
                string otherHost = new InvalidHostAppException().Message;
                List<string> unexpected = CyApp.PlugInHost.LoadErrors.Where(error => !error.Contains(otherHost)
                    && !error.Contains(typeof(LicenseExpiredException).FullName)
                    // the help plug-in reads the machine through WMI (System.Management), which Mono does not serve
                    && !error.Contains("(Torvolio.PlugIns.HtmlHelp.HtmlHelp)")).ToList();
                Assert.Empty(unexpected);

                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                // building elements are drawn in a plan view (the new document's own view is a thermal bridge detail)
                window.InvokeToolClickEvent("New2DView");
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                Assert.Equal("RoofToolRect", Start(window, toolbars, "Roof", "Insert roof shape"));
                Assert.Equal("TerrainFormHillToolRect", Start(window, toolbars, "Terrain", "Hill"));
                // the wall category tool itself starts its chosen kind of wall
                Assert.Equal("WallTool", Start(window, toolbars, "Constructional parts", "Wall tool"));
                Assert.Equal("SolidToolOnePoint", Start(window, toolbars, "Solid constructions", "Box"));

                PopupMenuTool import = (PopupMenuTool)((PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["FileMenu"]).Tools["FileImport"];
                ToolBase arCon = import.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "ArCon XML file...");
                // the import asks for its file: the user cancels
                Assert.Single(ProgramWindow.Answering("Cancel", () => window.InvokeToolClickEvent(arCon.Key)));
                CyApp.ActiveDocument.ToolStack.AbortAllTools();
            });
        }

        /// <summary>Shows a plug-in's category and clicks one of its tools (or a tool in one of its popups); returns
        /// the name of the tool that runs then.</summary>
        static string Start(MDIParent window, UltraToolbarsManager toolbars, string category, string caption)
        {
            CyApp.ActiveDocument.ToolStack.AbortAllTools();
            window.InvokeToolClickEvent(toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == category).Key);
            ToolBase tool = toolbars.Toolbars["What"].Tools.Cast<ToolBase>().Where(t => t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False)
                .SelectMany(t => t is PopupMenuTool menu ? new[] { t }.Concat(menu.Tools.Cast<ToolBase>()) : new[] { t })
                .First(t => t.SharedProps.Caption == caption);
            window.InvokeToolClickEvent(tool.Key);
            return CyApp.ActiveDocument.ToolStack.Peek()?.GetType().Name;
        }
    }
}
