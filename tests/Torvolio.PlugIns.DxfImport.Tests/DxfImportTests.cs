using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TeighaX;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.DxfImport.Tests
{
    public partial class DxfImportTests
    {
        /// <summary>The plug-in the program loaded refuses this application. Behind its check (the drawing server and
        /// the DXF loader as Initialize makes them), its File > Import command in a new document's view takes a DXF
        /// with layers, a line, a polyline, a circle and a text through the open dialog and the import dialog, and the
        /// drawing is placed at the point given: one drawing of the four objects in the active foil.</summary>
        [Fact]
        public void ImportPlacesTheDxfAsADrawing()
        {
            BAcadDrawing drawing = Import(
                "0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER",
                "0", "LAYER", "2", "WALLS", "62", "1", "0", "LAYER", "2", "NOTES", "62", "3", "0", "ENDTAB", "0", "ENDSEC",
                "0", "SECTION", "2", "ENTITIES",
                "0", "LINE", "8", "WALLS", "10", "0.0", "20", "0.0", "30", "0.0", "11", "4.0", "21", "0.0", "31", "0.0",
                "0", "LWPOLYLINE", "8", "WALLS", "90", "3", "70", "1", "10", "0", "20", "0", "10", "4", "20", "0", "10", "4", "20", "2",
                "0", "CIRCLE", "8", "NOTES", "10", "2.0", "20", "1.0", "30", "0.0", "40", "0.5",
                "0", "TEXT", "8", "NOTES", "10", "1.0", "20", "1.0", "30", "0.0", "40", "0.25", "1", "Room 1",
                "0", "ENDSEC", "0", "EOF");
            Assert.Equal(4, drawing.V2DObjects.Count);
        }

        /// <summary>Texts land where the file puts them beside its lines: a left text's box starts at its insertion
        /// point, a middle-centred multiline text's box is centred on its point (the import turns the point into the
        /// box's top-left corner; the text is not shifted by its alignment a second time).</summary>
        [Fact]
        public void ImportedTextsStandWhereTheFileSetsThem()
        {
            BAcadDrawing drawing = Import(
                "0", "SECTION", "2", "ENTITIES",
                "0", "LINE", "8", "0", "10", "0.0", "20", "0.0", "30", "0.0", "11", "4.0", "21", "0.0", "31", "0.0",
                "0", "TEXT", "8", "0", "10", "0.0", "20", "0.0", "30", "0.0", "40", "0.25", "1", "Room 1",
                "0", "MTEXT", "8", "0", "10", "2.0", "20", "1.0", "30", "0.0", "40", "0.25", "41", "2.0", "71", "5", "1", "Living",
                "0", "ENDSEC", "0", "EOF");
            V2DBoundingBox line = drawing.V2DObjects.OfType<V2DLine>().Single().GetBoundingBox(null, null);
            V2DBoundingBox text = drawing.V2DObjects.OfType<V2DText>().Single(t => t.Text == "Room 1").GetBoundingBox(null, null);
            V2DBoundingBox mtext = drawing.V2DObjects.OfType<V2DText>().Single(t => t.Text == "Living").GetBoundingBox(null, null);
            Assert.Equal(line.min.x, text.min.x, 6);
            Assert.Equal(line.min.y, text.min.y, 6);
            Assert.Equal(line.min.x + 2.0, (mtext.min.x + mtext.max.x) / 2, 6);
            Assert.Equal(line.min.y + 1.0, (mtext.min.y + mtext.max.y) / 2, 6);
        }

        /// <summary>A drawing in millimetres is imported in metres: in the import dialog the user opens Options, types
        /// the scale 0.001 and leaves the field; a line of 4000 lands 4 m long (the options' popup is made by its
        /// Opening handler on the first open).</summary>
        [Fact]
        public void TheOptionsScaleScalesTheImport()
        {
            BAcadDrawing drawing = Import(form =>
            {
                Infragistics.Win.Misc.UltraDropDownButton options = ProgramWindow.AllControls(form).OfType<Infragistics.Win.Misc.UltraDropDownButton>().Single();
                options.PerformClick();
                Control popup = ((Infragistics.Win.Misc.UltraPopupControlContainer)options.PopupItem).PopupControl;
                TextBox scale = ProgramWindow.AllControls(popup).OfType<TextBox>().Single();
                scale.Focus();
                scale.Text = "0.001";
                ProgramWindow.Key(scale, Keys.Tab);
            },
                "0", "SECTION", "2", "ENTITIES",
                "0", "LINE", "8", "0", "10", "0.0", "20", "0.0", "30", "0.0", "11", "4000.0", "21", "0.0", "31", "0.0",
                "0", "ENDSEC", "0", "EOF");
            V2DBoundingBox line = drawing.V2DObjects.OfType<V2DLine>().Single().GetBoundingBox(null, null);
            Assert.Equal(4.0, line.Width, 6);
        }

        /// <summary>A layer the user unchecks in the import dialog's layer list is left out with its block insert
        /// (the insert's layer is linked like its drawing's); a text on the other layer comes in as high as the file
        /// sets it.</summary>
        [Fact]
        public void AnUncheckedLayerLeavesOutItsBlockInsert()
        {
            BAcadDrawing drawing = Import(form =>
            {
                CheckedListBox layers = ProgramWindow.AllControls(form).OfType<CheckedListBox>().First();
                layers.SetItemChecked(layers.Items.Cast<object>().Select(l => l.ToString()).ToList().IndexOf("NOTES"), false);
            },
                "0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER",
                "0", "LAYER", "2", "WALLS", "62", "1", "0", "LAYER", "2", "NOTES", "62", "3", "0", "ENDTAB", "0", "ENDSEC",
                "0", "SECTION", "2", "BLOCKS",
                "0", "BLOCK", "8", "0", "2", "DOOR", "70", "0", "10", "0.0", "20", "0.0", "30", "0.0",
                "0", "LINE", "8", "0", "10", "0.0", "20", "0.0", "30", "0.0", "11", "1.0", "21", "0.0", "31", "0.0",
                "0", "ENDBLK", "8", "0", "0", "ENDSEC",
                "0", "SECTION", "2", "ENTITIES",
                "0", "LINE", "8", "WALLS", "10", "0.0", "20", "0.0", "30", "0.0", "11", "4.0", "21", "0.0", "31", "0.0",
                "0", "TEXT", "8", "WALLS", "10", "1.0", "20", "1.0", "30", "0.0", "40", "0.25", "1", "Room 1",
                "0", "INSERT", "8", "NOTES", "2", "DOOR", "10", "2.0", "20", "2.0", "30", "0.0",
                "0", "ENDSEC", "0", "EOF");
            Assert.Single(drawing.V2DObjects.OfType<V2DLine>());
            Assert.Equal(0.25, drawing.V2DObjects.OfType<V2DText>().Single().GetBoundingBox(null, null).Height, 3);
        }

        /// <summary>A dimension whose arrows are dots ($DIMBLK DOT) comes in with a circle at each end of its line
        /// (they came in as ticks).</summary>
        [Fact]
        public void DotArrowsOfADimensionComeInAsCircles()
        {
            BAcadDrawing drawing = Import(
                "0", "SECTION", "2", "HEADER", "9", "$DIMBLK", "1", "DOT", "0", "ENDSEC",
                "0", "SECTION", "2", "ENTITIES",
                "0", "DIMENSION", "8", "0", "70", "0", "10", "4.0", "20", "1.0", "30", "0.0", "11", "2.0", "21", "1.0", "31", "0.0",
                "13", "0.0", "23", "0.0", "33", "0.0", "14", "4.0", "24", "0.0", "34", "0.0",
                "0", "ENDSEC", "0", "EOF");
            V2DDimLine dimension = Assert.Single(drawing.V2DObjects.OfType<V2DDimLine>());
            // the dimension line, its two extension lines and a circle of 16 sides at each end
            Assert.Equal(3 + 2 * 16, dimension.Lines.Count);
        }

        private static BAcadDrawing Import(params string[] lines)
        {
            return Import(null, lines);
        }

        /// <summary>Imports a DXF of the given lines through the plug-in's File > Import command in a new document's
        /// view (open dialog, import dialog, where the user does <paramref name="inDialog"/> first) and places it at a
        /// point; answers the drawing placed.</summary>
        private static BAcadDrawing Import(Action<Form> inDialog, params string[] lines)
        {
            string file = Guid.NewGuid().ToString("N") + ".dxf";
            File.WriteAllText(file, string.Join("\n", lines) + "\n");
            BAcadDrawing drawing = null;
            try
            {
                ProgramWindow.Run(window =>
                {
                    PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is DxfImport);
                    Assert.False(data.Initialized);
                    OdaHostApp host = (OdaHostApp)ProgIdActivator.CreateInstance("TeighaX.OdaHostApp");
                    typeof(DxfImport).GetField("acadApplication", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, ((IOdaHostApp3)host).Application);
                    LoaderList loaders = IOManager.IORegistry[CyFileType.Graphics2D].Loaders;
                    if (!loaders.Cast<ILoader>().Any(l => l is AcadDrawingLoader))
                        loaders.Add(new AcadDrawingLoader());

                    ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                    BFoil foil = Application.ActiveFoil;
                    MethodInfo command = typeof(DxfImport).GetMethod("OnImportMenu", BindingFlags.NonPublic | BindingFlags.Instance);
                    ProgramWindow.Answering(form =>
                    {
                        if (!(form is CyOpenFileDialog))
                        {
                            inDialog?.Invoke(form);
                            return ProgramWindow.Confirm(form);
                        }
                        ProgramWindow.AllControls(form).Single(c => c.Name == "cboFile").Text = Path.GetFullPath(file);
                        return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Name == "btnOk");
                    }, () => command.Invoke(data.PlugIn, new object[] { Application.ActiveView, null }));
                    ProgramWindow.Point(1, 1);

                    drawing = Assert.Single(foil.BaseObjectList.OfType<BAcadDrawing>());
                });
            }
            finally
            {
                File.Delete(file);
            }
            return drawing;
        }
    }
}
