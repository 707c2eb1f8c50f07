using System.Linq;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyVisu.Files;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;

namespace Brivelin.Plugins.Export3D.Tests
{
    public class Export3DTests
    {
        /// <summary>Output > 3D output of the window lists each file type of the program's 3D object writer (among those of the other model writers); a click on
        /// one in a 2D view asks for nothing (the export takes a 3D view's model, and no 3D view opens here: its
        /// renderer is named by a hidden string).</summary>
        [Fact]
        public void The3DOutputMenuOffersEachModelFormat()
        {
            ProgramWindow.Run(window =>
            {
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool formats = (PopupMenuTool)((PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["OutputMenu"]).Tools["3DOutput"];
                IWriter writer = IOManager.IORegistry[CyFileType.Mesh].Writers.Cast<IWriter>().Single(w => w is CYGObjectWriter);
                Assert.Subset(formats.Tools.Cast<ToolBase>().Select(t => t.SharedProps.Caption).ToHashSet(),
                    writer.SupportedFileTypes.Cast<IFileTypeDescription>().Select(d => d.Description).ToHashSet());

                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Assert.Empty(ProgramWindow.Answering("Cancel", () => window.InvokeToolClickEvent(formats.Tools[0].Key)));
            });
        }
    }
}
