using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyPlugIn;
using Torvolio.CyCore.PlugIn;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ItemList2D.Tests
{
    public class ItemList2DTests
    {
        /// <summary>A square symbol file saved by the program's symbol writer, under the logical name a user gives
        /// it in the catalog (the catalog's name dialog writes it into the file's preview chunk so).</summary>
        static string WriteSymbol(string folder, string logicalName)
        {
            var lines = new V2DObjectList();
            foreach (var l in new[] { new Line2(0, 0, 1, 0), new Line2(1, 0, 1, 1), new Line2(1, 1, 0, 1), new Line2(0, 1, 0, 0) })
                lines.Add(new V2DLine(l, new LineProperties(), V2DObjectBehaviorFlags.Default));
            string file = Path.Combine(folder, logicalName + ".cys");
            using (var preview = new Bitmap(16, 16))
            {
                Assert.True(new SymbolWriter().Write(new PersistentSymbol(lines), file, preview));
                Assert.True(TorvolioFile.ReplaceChunkInFile(file, TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW, TorvolioFile.CreatePreviewChunk(preview, logicalName).ChunkData));
            }
            return file;
        }

        /// <summary>Two chairs and a table placed from their symbol files in the 2D view: the item list of the
        /// whole project, exported to PDF, lists each symbol's name with its count.</summary>
        [Fact]
        public void ItemListOfPlacedSymbolsIsExportedWithNamesAndCounts()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                ProgramWindow.Run(window =>
                {
                    ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                    string chair = WriteSymbol(folder, "Chair"), table = WriteSymbol(folder, "Table");
                    // each placed as the catalog places a symbol file: the view's insertion tool, then a click
                    foreach (var place in new[] { Tuple.Create(chair, 1.0), Tuple.Create(chair, 3.0), Tuple.Create(table, 6.0) })
                    {
                        var viewMap = (IViewMapGeo)CyApp.ActiveViewMap;
                        viewMap.StartInsertionTool(place.Item1, CyFileType.Symbol, 0);
                        ProgramWindow.Point(place.Item2, 2);
                        if (!CyApp.ActiveDocument.ToolStack.IsEmpty)
                            CyApp.ActiveDocument.ToolStack.OnKeyDown(null, new KeyEventArgs(Keys.Escape), viewMap);
                    }
                    Assert.Equal(3, CyApp.ActiveDocument.FindBaseObjectsByType<BSymbol>(true).Count());

                    // The window does not place the plug-in's menu entry yet: the command is started from the
                    // plug-in object the host created. The user keeps the whole project, leaves the file unopened
                    // and saves it as symbols.pdf.
                    IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is ItemList2D);
                    MethodInfo command = plugIn.GetType().GetMethod("OnMenuItemClicked", BindingFlags.NonPublic | BindingFlags.Instance);
                    ProgramWindow.Answering(form =>
                    {
                        foreach (CheckBox launch in ProgramWindow.AllControls(form).OfType<CheckBox>().Where(c => c.Name == "chk_LaunchApp"))
                            launch.Checked = false;
                        return ProgramWindow.Confirm(form, folder, "symbols.pdf");
                    }, () => command.Invoke(plugIn, new object[] { CyApp.ActiveView, string.Empty }));
                });

                string[] lines = File.ReadAllLines(Path.Combine(folder, "symbols.pdf"), Encoding.GetEncoding("ISO-8859-1"));
                Assert.EndsWith("| Chair | 2) Tj T*", Assert.Single(lines, l => l.Contains("| Chair |")));
                Assert.EndsWith("| Table | 1) Tj T*", Assert.Single(lines, l => l.Contains("| Table |")));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
