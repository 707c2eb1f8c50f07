using System;
using System.Linq;
using System.Reflection;
using Brivelin.Plugins.Export3D.Collections;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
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

        /// <summary>A unique list of the 3D output's menu entries refuses a range that holds the same entry twice, as it refuses
        /// one already in the list, and stays unchanged; it takes a list with spare room while it holds a null.</summary>
        [Fact]
        public void AUniqueMenuEntryListRefusesARangeThatHoldsAnEntryTwice()
        {
            ProgramWindow.Run(window =>
            {
                IPlugIn plugIn = CyPlugInHost.PlugIns.Select(d => d.PlugIn).Single(p => p is Export3D);
                Export3DMenuEntry entry = ((Export3DMenuEntryList)typeof(Export3D).GetField("_menuEntries",
                    BindingFlags.NonPublic | BindingFlags.Instance).GetValue(plugIn))[0];
                Export3DMenuEntryList entries = new Export3DMenuEntryList();
                entries.IsUnique = true;
                Assert.Throws<NotSupportedException>(() => entries.AddRange(new[] { entry, entry }));
                Assert.Equal(0, entries.Count);

                entries.Add(null);
                Export3DMenuEntryList more = new Export3DMenuEntryList();
                more.Add(entry);
                entries.AddRange(more);
                Assert.Equal(2, entries.Count);
            });
        }
    }
}
