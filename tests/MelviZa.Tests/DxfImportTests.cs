using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinListView;
using MelviZa.Dxf.Forms;
using Torvolio.CyCore.V2D;
using Torvolio.Tests;
using Xunit;

namespace MelviZa.Tests
{
    public class DxfImportTests
    {
        /// <summary>
        /// A drawing in millimetres: a 4 x 3 m outline with a middle line, a circle and a polyline arc on layer
        /// "Walls", a note above it on layer "Notes", and a long line on the layer "Hidden", which the file turns off.
        /// </summary>
        static string WriteDrawing()
        {
            string path = Path.Combine(Path.GetTempPath(), "plan" + System.Guid.NewGuid().ToString("N") + ".dxf");
            string[] groups =
            {
                "0", "SECTION", "2", "HEADER", "9", "$INSUNITS", "70", "4", "0", "ENDSEC",
                "0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER",
                "0", "LAYER", "2", "Walls", "70", "0", "62", "1",
                "0", "LAYER", "2", "Notes", "70", "0", "62", "7",
                "0", "LAYER", "2", "Hidden", "70", "0", "62", "-3",
                "0", "ENDTAB", "0", "ENDSEC",
                "0", "SECTION", "2", "ENTITIES",
                "0", "LWPOLYLINE", "8", "Walls", "90", "4", "70", "1", "10", "0", "20", "0", "10", "4000", "20", "0", "10", "4000", "20", "3000", "10", "0", "20", "3000",
                "0", "LINE", "8", "Walls", "10", "0", "20", "1500", "30", "0", "11", "4000", "21", "1500", "31", "0",
                "0", "CIRCLE", "8", "Walls", "10", "2000", "20", "1500", "30", "0", "40", "500",
                "0", "LWPOLYLINE", "8", "Walls", "90", "2", "70", "0", "10", "1000", "20", "500", "42", "-1", "10", "3000", "20", "500",
                "0", "TEXT", "8", "Notes", "10", "500", "20", "3200", "30", "0", "40", "250", "1", "Room 1",
                "0", "LINE", "8", "Hidden", "10", "-5000", "20", "-5000", "30", "0", "11", "9000", "21", "9000", "31", "0",
                "0", "ENDSEC", "0", "EOF",
            };
            File.WriteAllLines(path, groups);
            return path;
        }

        /// <summary>
        /// The DXF import dialog reads the file with the reader the drawing makes, lists its layers, measures the
        /// drawing on the visible layers in metres and reports the composite curve it does not convert; with the
        /// note's and the turned-off layer unchecked, OK converts the outline, the line, the circle and the polyline's arc (not the
        /// note, not the turned-off layer) into drawing objects in metres.
        /// </summary>
        [Fact]
        public void DialogImportsTheCheckedLayersInMetres()
        {
            string path = WriteDrawing();
            var dialog = new ImportDlg3(A.LX.L(path), null, path);
            dialog.Show();
            List<Control> controls = ProgramWindow.AllControls(dialog).ToList();
            UltraListView layers = controls.OfType<UltraListView>().Single();
            UltraLabel width = controls.OfType<UltraLabel>().Single(l => l.Name == "#9245");
            UltraLabel height = controls.OfType<UltraLabel>().Single(l => l.Name == "#9226");
            UltraButton protocol = controls.OfType<UltraButton>().Single(b => b.Name == "#9633");

            Assert.Equal(new[] { "Walls", "Notes", "Hidden" }, layers.Items.Cast<UltraListViewItem>().Select(i => i.Text));
            Assert.Equal("4#8999", width.Text);
            Assert.Equal("3.2#8999", height.Text);
            Assert.True(protocol.Enabled);
            var lines = new List<string>();
            ProgramWindow.Answering(form =>
            {
                lines.AddRange(ProgramWindow.AllControls(form).OfType<ListBox>().Single().Items.Cast<string>());
                form.Close();
                return null;
            }, protocol.PerformClick);
            Assert.Equal(5, lines.Count);

            // the list shows every layer checked, so a change of the checks shows the turned-off layer too
            layers.Items.Cast<UltraListViewItem>().Single(i => i.Text == "Notes").CheckState = CheckState.Unchecked;
            Assert.Equal("14#8999", height.Text);
            layers.Items.Cast<UltraListViewItem>().Single(i => i.Text == "Hidden").CheckState = CheckState.Unchecked;
            Assert.Equal("4#8999", width.Text);
            Assert.Equal("3#8999", height.Text);
            controls.OfType<UltraButton>().Single(b => b.Name == "#9071").PerformClick();

            V2DObjectList imported = dialog.V2dObjects;
            Assert.Equal(new[] { "V2DArc", "V2DArc", "V2DLine", "V2DPolygon" }, imported.Cast<object>().Select(o => o.GetType().Name).OrderBy(n => n));
            V2DBoundingBox box = imported.GetBoundingBox();
            Assert.Equal(4.0, box.Width, 6);
            Assert.Equal(3.0, box.Height, 6);
            File.Delete(path);
        }

        /// <summary>A drawing in feet is converted to metres at 0.3048 m per foot.</summary>
        [Fact]
        public void FeetAreConvertedToMetres()
        {
            using (var design = new devDept.Eyeshot.Control.Design())
            {
                design.CurrentBlock.Units = devDept.Geometry.linearUnitsType.Feet;
                Assert.Equal(0.3048, A.DxfDrawing.GetUnitScale(design), 10);
            }
        }
    }
}
