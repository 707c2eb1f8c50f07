using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.PlugIns.Quantities.Export;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Quantities.Tests
{
    /// <summary>The apartment's WoflV page as the dialog fills it from its data and writes it back.</summary>
    class WoflVPage : ApartmentWoflVPropertiesPage
    {
        public CyGUI.Base.UpdateDialogDataResult Update(bool toData) { return UpdateDialogData(toData); }
    }

    public partial class QuantitiesTests
    {
        /// <summary>The apartment's WoflV page shows the enclosed flag of new WoflV data, writes the user's
        /// change back (the data is then kept: no longer new) and refuses data of another kind.</summary>
        [Fact]
        public void ApartmentWoflVPageEditsTheEnclosedFlag()
        {
            var props = new ApartmentWoflVProperties();
            var page = new WoflVPage();
            page.SetDataReference(props);
            var check = (System.Windows.Forms.CheckBox)page.Controls["chkIsEnclosed"];

            Assert.Equal(CyGUI.Base.UpdateDialogDataResult.InControls, page.Update(false));
            Assert.True(check.Checked);
            Assert.True(props.IsNew);

            check.Checked = false;
            Assert.Equal(CyGUI.Base.UpdateDialogDataResult.InData, page.Update(true));
            Assert.False(props.IsEnclosed);
            Assert.False(props.IsNew);

            page.SetDataReference(new ApartmentProperties());
            Assert.Equal(CyGUI.Base.UpdateDialogDataResult.Error, page.Update(false));
        }

        static void AddRoom(BStory story, string name, double width, double depth)
        {
            var contour = new Poly2(4, true);
            contour.Points.Add(new Vector2(0, 0));
            contour.Points.Add(new Vector2(0, depth));
            contour.Points.Add(new Vector2(width, depth));
            contour.Points.Add(new Vector2(width, 0));
            var room = new BRoom(story.Document, story, contour, new WallSegmentList());
            room.Props.ObjectName = name;
            story.AddRoom(room, story.CurrentFoil, Document.UndoMode.None);
        }

        /// <summary>The DIN 277 room book of two rooms (4 m x 5 m and 2 m x 3 m, 2.80 m high) exported to PDF holds
        /// each room with its area and volume, and the area and volume units.</summary>
        [Fact]
        public void RoomBookOfTwoRoomsIsExportedWithAreasAndVolumes()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                BStory story = AECManager.GetEnvironment(CyApp.ActiveDocument).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First();
                AddRoom(story, "Kitchen", 4, 5);
                AddRoom(story, "Bath", 2, 3);
                ExportRoomBook(folder);
            });
            try
            {
                string text = RoomBook(folder);
                Assert.StartsWith("%PDF", text);
                Assert.Contains("Area unit token: m\u00b2", text);
                Assert.Contains("Volume unit token: m\u00b3", text);
                string[] lines = text.Split('\n');
                string kitchen = Assert.Single(lines, l => l.Contains("| Kitchen |"));
                Assert.Contains("| 20 |", kitchen);
                Assert.Contains("| 56 |", kitchen);
                string bath = Assert.Single(lines, l => l.Contains("| Bath |"));
                Assert.Contains("| 6 |", bath);
                Assert.Contains("| 16.8 |", bath);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>The room book (living area or DIN 277) of two rooms, all of them ticked at first, with "Select none"
        /// clicked in its dialog, is exported without a room (the button did nothing: both rooms were exported).</summary>
        [Theory]
        [InlineData("ExportRoomBookWoflV")]
        [InlineData("ExportRoomBookDIN277")]
        public void SelectNoneLeavesTheRoomsOutOfTheRoomBook(string export)
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                BStory story = AECManager.GetEnvironment(CyApp.ActiveDocument).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First();
                AddRoom(story, "Kitchen", 4, 5);
                AddRoom(story, "Bath", 2, 3);
                ExportRoomBook(folder, export, "btnSelectNothing");
            });
            try
            {
                string text = RoomBook(folder);
                Assert.StartsWith("%PDF", text);
                Assert.DoesNotContain("Kitchen", text);
                Assert.DoesNotContain("Bath", text);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>The quantities panel (made as the plug-in's start-up makes it, behind its host check) on a new
        /// document: with the story and the walls' first area kind checked, Details lists that kind under its name.</summary>
        [Fact]
        public void DetailsListTheCheckedWallAreaUnderItsName()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                var defaults = new QuantitiesVisualizerProperties();
                defaults.ReadDefaults(new CyDialogDefaultsEventArgs(defaults, false));
                defaults.GetType().GetMethod("UpdateDissectionSettings", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(defaults, null);
                typeof(Quantities).GetField("s_DefaultProps", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, defaults);
                using (var host = new Form { Width = 400, Height = 600 })
                {
                    var viewer = new QuantitiesViewer { Dock = DockStyle.Fill };
                    host.Controls.Add(viewer);
                    host.Show();
                    viewer.Document = CyApp.ActiveDocument;
                    ProgramWindow.AllControls(viewer).OfType<AECModelTree>().Single().Nodes[0].Checked = true;
                    TreeNode wallArea = Flatten(ProgramWindow.AllControls(viewer).OfType<QuantitiesVisibilityTree>().Single().Nodes)
                        .First(n => n.Tag is Visibilities.WallVisibility);
                    wallArea.Checked = true;
                    string details = null;
                    ProgramWindow.Answering(form =>
                    {
                        details = ProgramWindow.AllControls(form).OfType<TextBox>().Single().Text;
                        form.BeginInvoke((MethodInvoker)form.Close);
                        return null;
                    }, () => ProgramWindow.AllControls(viewer).OfType<Button>().Single(b => b.Name == "btnDetails").PerformClick());
                    Assert.Contains(ResourceHelper.GetString("strContactArea"), details);
                }
            });
        }

        /// <summary>A 5 m wall drawn with the wall tool ("Point by point") in the plan of a new document, and the
        /// quantities panel on it: with the story and the walls' contact area checked, Details lists the wall's
        /// footprint, its length times its thickness.</summary>
        [Fact]
        public void DetailsListTheContactAreaOfADrawnWall()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
                window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                    .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(5, 0);
                var view = (Torvolio.ZenlaFen.View2D)window.ActiveMdiChild;
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                var wall = CyApp.ActiveDocument.FindBaseObjectsByType<Torvolio.CaltaRa.Elements.BaseWall>(false).Single();

                var defaults = new QuantitiesVisualizerProperties();
                defaults.ReadDefaults(new CyDialogDefaultsEventArgs(defaults, false));
                defaults.GetType().GetMethod("UpdateDissectionSettings", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(defaults, null);
                typeof(Quantities).GetField("s_DefaultProps", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, defaults);
                using (var host = new Form { Width = 400, Height = 600 })
                {
                    var viewer = new QuantitiesViewer { Dock = DockStyle.Fill };
                    host.Controls.Add(viewer);
                    host.Show();
                    viewer.Document = CyApp.ActiveDocument;
                    ProgramWindow.AllControls(viewer).OfType<AECModelTree>().Single().Nodes[0].Checked = true;
                    Flatten(ProgramWindow.AllControls(viewer).OfType<QuantitiesVisibilityTree>().Single().Nodes)
                        .First(n => n.Tag is Visibilities.WallVisibility).Checked = true;
                    string details = null;
                    ProgramWindow.Answering(form =>
                    {
                        details = ProgramWindow.AllControls(form).OfType<TextBox>().Single().Text;
                        form.BeginInvoke((MethodInvoker)form.Close);
                        return null;
                    }, () => ProgramWindow.AllControls(viewer).OfType<Button>().Single(b => b.Name == "btnDetails").PerformClick());
                    string area = ((Unit)GlobalConfig.Units[(int)UnitType.Area].Clone()).FormatValue(5 * wall.Thickness, false);
                    Assert.Contains("= " + area, details);
                }
            });
        }

        /// <summary>Four walls drawn with the wall tool as a closed room in the plan of a new document, and the quantities
        /// panel on it: with the story and the floors' volume checked, Details lists the room's floor slab with its
        /// area times its thickness, a positive volume.</summary>
        [Fact]
        public void DetailsListThePositiveVolumeOfARoomsFloor()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
                window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                    .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                foreach (var p in new[] { new Vector2(0, 0), new Vector2(5, 0), new Vector2(5, 4), new Vector2(0, 4), new Vector2(0, 0) })
                    ProgramWindow.Point(p.x, p.y);
                var view = (Torvolio.ZenlaFen.View2D)window.ActiveMdiChild;
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                BRoom room = CyApp.ActiveDocument.FindBaseObjectsByType<BRoom>(false).Single();

                var defaults = new QuantitiesVisualizerProperties();
                defaults.ReadDefaults(new CyDialogDefaultsEventArgs(defaults, false));
                defaults.GetType().GetMethod("UpdateDissectionSettings", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(defaults, null);
                typeof(Quantities).GetField("s_DefaultProps", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, defaults);
                using (var host = new Form { Width = 400, Height = 600 })
                {
                    var viewer = new QuantitiesViewer { Dock = DockStyle.Fill };
                    host.Controls.Add(viewer);
                    host.Show();
                    viewer.Document = CyApp.ActiveDocument;
                    ProgramWindow.AllControls(viewer).OfType<AECModelTree>().Single().Nodes[0].Checked = true;
                    Flatten(ProgramWindow.AllControls(viewer).OfType<QuantitiesVisibilityTree>().Single().Nodes)
                        .First(n => n.Tag is Visibilities.FloorVisibility && ((QuantitiesVisibility)n.Tag).QuantitiesType == QuantitiesType.Volume).Checked = true;
                    string details = null;
                    ProgramWindow.Answering(form =>
                    {
                        details = ProgramWindow.AllControls(form).OfType<TextBox>().Single().Text;
                        form.BeginInvoke((MethodInvoker)form.Close);
                        return null;
                    }, () => ProgramWindow.AllControls(viewer).OfType<Button>().Single(b => b.Name == "btnDetails").PerformClick());
                    string volume = ((Unit)GlobalConfig.Units[(int)UnitType.Volume].Clone()).FormatValue(room.Floor.GetArea() * room.Floor.Thickness, false);
                    Assert.Contains("= " + volume, details);
                    Assert.DoesNotContain("= -", details);
                }
            });
        }

        /// <summary>The DIN 277 (or another kind of) room book of the active view's rooms exported as roombook.pdf into
        /// the folder, the dialog's button of the given name clicked first: the plug-in refuses this host (its
        /// application guid is another), so it puts no menu entry in the window and the room book is started from the
        /// plug-in object the host created; the user leaves the file unopened.</summary>
        static void ExportRoomBook(string folder, string kind = "ExportRoomBookDIN277", string click = null)
        {
            IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is Quantities);
            MethodInfo export = plugIn.GetType().GetMethod(kind, BindingFlags.NonPublic | BindingFlags.Static);
            ProgramWindow.Answering(form =>
            {
                foreach (CheckBox launch in ProgramWindow.AllControls(form).OfType<CheckBox>().Where(c => c.Name == "chk_LaunchApp"))
                    launch.Checked = false;
                foreach (Button button in ProgramWindow.AllControls(form).OfType<Button>().Where(b => b.Name == click))
                    button.PerformClick();
                return ProgramWindow.Confirm(form, folder, "roombook.pdf");
            },
                () => export.Invoke(null, new object[] { CyApp.ActiveView, string.Empty }));
        }

        /// <summary>The room book's PDF, a PDF of text pages, its Latin-1 characters as their bytes.</summary>
        static string RoomBook(string folder)
        {
            return File.ReadAllText(Path.Combine(folder, "roombook.pdf"), Encoding.GetEncoding("ISO-8859-1"));
        }

        static IEnumerable<TreeNode> Flatten(TreeNodeCollection nodes)
        {
            return nodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(Flatten(n.Nodes)));
        }
    }
}
