using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Quantities.Tests
{
    public partial class QuantitiesTests
    {
        /// <summary>Four walls drawn with the wall tool as a closed 5 m x 4 m room, and the quantities panel on it: with
        /// the story and the rooms' ceiling and walls checked, Details lists the room's ceiling, its floor area, and its
        /// walls, the room's outline times its height.</summary>
        [Fact]
        public void DetailsListTheCeilingAndWallsOfARoom()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window, new Vector2(0, 0), new Vector2(5, 0), new Vector2(5, 4), new Vector2(0, 4));
                double height = room.GetVolume() / room.Contour.Area;
                string details = RoomDetails(QuantitiesType.Area, BRoom.AreaType.Ceiling, BRoom.AreaType.Walls);
                Unit area = (Unit)GlobalConfig.Units[(int)UnitType.Area].Clone();
                Assert.Contains("= " + area.FormatValue(room.Contour.Area, false), details);
                Assert.Contains("= " + area.FormatValue(room.Contour.Length * height, false), details);
            });
        }

        /// <summary>A closed 5 m x 4 m room drawn with the wall tool and the quantities panel on it: the rooms' "Total" and
        /// "Used space" areas, each checked alone, list the room with its area in Details (they listed its name
        /// only).</summary>
        [Fact]
        public void DetailsListTheTotalAndUsedSpaceAreasOfARoom()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window, new Vector2(0, 0), new Vector2(5, 0), new Vector2(5, 4), new Vector2(0, 4));
                string area = "= " + ((Unit)GlobalConfig.Units[(int)UnitType.Area].Clone()).FormatValue(room.GetArea(), false);
                Assert.Contains(area, RoomDetails(QuantitiesType.Area, BRoom.AreaType.Total));
                Assert.Contains(area, RoomDetails(QuantitiesType.Area, BRoom.AreaType.UsedSpace));
            });
        }

        /// <summary>A closed 5 m x 4 m room drawn with the wall tool: its copy for undo (and its plain copy) keeps the room's
        /// number, so an undo does not bring the room back as number 0.</summary>
        [Fact]
        public void ARoomsCopyKeepsItsNumber()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window, new Vector2(0, 0), new Vector2(5, 0), new Vector2(5, 4), new Vector2(0, 4));
                Assert.NotEqual(0, room.Number);
                Assert.Equal(room.Number, ((BRoom)room.CloneUndo()).Number);
                Assert.Equal(room.Number, ((BRoom)room.Clone()).Number);
            });
        }

        /// <summary>Six walls drawn round an L of 8 m x 7 m (legs 3 m and 4 m wide on their centre lines), the quantities
        /// panel docked in the window as the plug-in's start-up docks it (each of its controls in its place: its list of
        /// quantities ran off the pane over the Settings button), "Show dissected volumes" ticked in the dialog that its
        /// Settings button opens (its dissection threshold is then on: it stayed off), OK, and the DIN 277 room book
        /// exported: the room's volume formula is the sum of the L's two parts and multiplies out to its volume (it
        /// multiplied the long part's height by a piece of its side; the button threw and opened no dialog).</summary>
        [Fact]
        public void TheRoomBooksVolumeFormulaOfAnLShapedRoomGivesItsVolume()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string name = null;
            double volume = 0;
            bool thresholdOn = false;
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window, new Vector2(0, 0), new Vector2(8, 0), new Vector2(8, 3), new Vector2(4, 3), new Vector2(4, 7), new Vector2(0, 7));
                name = room.Props.ObjectName;
                volume = room.GetVolume();
                Docked(window, viewer =>
                {
                    var misplaced = new List<string>();
                    ProgramWindow.Misplaced(viewer, misplaced);
                    Assert.Empty(misplaced);
                    Settings(viewer, form =>
                    {
                        ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkShowDissectedVolumes").Checked = true;
                        thresholdOn = ProgramWindow.AllControls(form).Single(c => c.Name == "numDissectionThreshold").Enabled;
                    });
                    Assert.True(thresholdOn);
                });
                ExportRoomBook(folder);
            });
            try
            {
                string row = Assert.Single(RoomBook(folder).Split('\n'), l => l.Contains("| " + name + " |"));
                string formula = row.Substring(row.LastIndexOf(" | ") + 3).Replace(") Tj T*", "").Trim();
                Assert.Equal(2, formula.Split('+').Length);
                double product = formula.Split('+').Sum(term => term.Split('*').Aggregate(1.0, (p, f) => p * double.Parse(f, CultureInfo.InvariantCulture)));
                Assert.True(Math.Abs(volume - product) < 0.01, formula + " = " + product + ", not " + volume);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>A closed room of 7 m x 5 m drawn with the wall tool and the quantities panel docked: with the story and the
        /// rooms' "Total" area ticked, the plan draws the area over the room (its objects were in the plan's view but not
        /// visible: the screen showed the walls only); unticked, the area goes.</summary>
        [Fact]
        public void ATickedAreaIsDrawnInThePlanAndGoesWhenUnticked()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoom(window, new Vector2(0, 0), new Vector2(7, 0), new Vector2(7, 5), new Vector2(0, 5));
                var view = (View2D)window.ActiveMdiChild;
                Docked(window, viewer =>
                {
                    Point inside = ((ViewMap2D)view.ViewMap).WCtoDC(new Vector3(1.5, 1.5, 0));
                    Color empty = ProgramWindow.Screenshot(view).GetPixel(inside.X, inside.Y);
                    TreeNode total = TickTotalArea(viewer);
                    BQuantitiesVisualizer visualizer = CyApp.ActiveDocument.FoilInternal.BaseObjectList.OfType<BQuantitiesVisualizer>().Single();
                    Assert.All(((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[visualizer].Cast<V2DObject>(), drawn => Assert.True(drawn.Visible));
                    Assert.NotEqual(empty, ProgramWindow.Screenshot(view).GetPixel(inside.X, inside.Y));
                    total.Checked = false;
                    Assert.Empty(CyApp.ActiveDocument.FoilInternal.BaseObjectList.OfType<BQuantitiesVisualizer>());
                    Assert.Equal(empty, ProgramWindow.Screenshot(view).GetPixel(inside.X, inside.Y));
                });
            });
        }

        /// <summary>A closed room drawn with the wall tool in the first of two stories and the quantities panel docked: with
        /// the building (both stories) and the walls' area ticked, the walls leave the plan; with the first story unticked
        /// and the second still ticked, they are drawn again (they stayed out of the plan).</summary>
        [Fact]
        public void TheWallsOfAStoryUntickedInThePanelAreDrawnAgain()
        {
            ProgramWindow.Run(window =>
            {
                DrawRoom(window, new Vector2(0, 0), new Vector2(7, 0), new Vector2(7, 5), new Vector2(0, 5));
                var view = (View2D)window.ActiveMdiChild;
                BBuilding building = Torvolio.CaltaRa.AECManager.GetEnvironment(CyApp.ActiveDocument).Buildings.Cast<BBuilding>().Single();
                BStory first = building.CurrentStory;
                building.AddStory();
                building.CurrentStory = first;
                var wall = CyApp.ActiveDocument.FindBaseObjectsByType<Torvolio.CaltaRa.Elements.BaseWall>(false).First();
                Func<bool> drawn = () => ((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary.ContainsKey(wall);
                Assert.True(drawn());
                Docked(window, viewer =>
                {
                    TreeNode buildingNode = ProgramWindow.AllControls(viewer).OfType<AECModelTree>().Single().Nodes[0];
                    buildingNode.Checked = true;
                    Flatten(ProgramWindow.AllControls(viewer).OfType<QuantitiesVisibilityTree>().Single().Nodes)
                        .First(n => n.Tag is Visibilities.WallVisibility).Checked = true;
                    Assert.False(drawn());
                    buildingNode.Nodes.Cast<TreeNode>().Single(n => n.Tag == first).Checked = false;
                    Assert.True(drawn());
                });
            });
        }

        /// <summary>The same room, and an L (legs 4 wide), with "Show dissected areas" and "Show area formula" ticked in the panel's
        /// Settings dialog and the rooms' "Total" area ticked: each piece (the room's one, the L's two legs) is labelled in the
        /// plan with its formula, the sides inside the walls' axes multiplied, in dark letters on the piece (no piece got a
        /// formula: the pieces lost the formulas of the dissection, a formula was sized for paper, not for the plan, and the
        /// L was cut into four triangles). With the row ticked, "Show area formula" unticked in Settings and OK takes the
        /// labels out of the plan, ticked and Cancel leaves them out, ticked and OK puts them back (the plan kept what it
        /// drew until the row was ticked again).</summary>
        [Fact]
        public void ThePieceOfATickedAreaIsLabelledWithItsFormula()
        {
            ProgramWindow.Run(window =>
            {
                foreach (var room in new[] {
                    Tuple.Create(new[] { new Vector2(0, 0), new Vector2(7, 0), new Vector2(7, 5), new Vector2(0, 5) }, new[] { "4.635*6.635" }),
                    Tuple.Create(new[] { new Vector2(0, 0), new Vector2(10, 0), new Vector2(10, 4), new Vector2(4, 4), new Vector2(4, 7), new Vector2(0, 7) },
                        new[] { "3.635*6.635", "6.000*3.635" }) })
                {
                    DrawRoom(window, room.Item1);
                    var view = (View2D)window.ActiveMdiChild;
                    Docked(window, viewer =>
                    {
                        Settings(viewer, form =>
                        {
                            foreach (string box in new[] { "chkShowDissectedAreas", "chkShowAreaFormula" })
                                ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == box).Checked = true;
                        });
                        TickTotalArea(viewer);
                        BQuantitiesVisualizer visualizer = CyApp.ActiveDocument.FoilInternal.BaseObjectList.OfType<BQuantitiesVisualizer>().Single();
                        Func<V2DText[]> labels = () => ((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[visualizer].Cast<V2DObject>().OfType<V2DText>().ToArray();
                        V2DText[] formulas = labels();
                        Assert.Equal(room.Item2, formulas.Select(t => t.Text).OrderBy(t => t));
                        Bitmap shot = ProgramWindow.Screenshot(view);
                        foreach (V2DText formula in formulas)
                        {
                            Point[] box = formula.GetCorners().Select(((ViewMap2D)view.ViewMap).ViewManCtoDC).ToArray();
                            Assert.Contains(Enumerable.Range(box.Min(p => p.X), box.Max(p => p.X) - box.Min(p => p.X) + 1)
                                .SelectMany(x => Enumerable.Range(box.Min(p => p.Y), box.Max(p => p.Y) - box.Min(p => p.Y) + 1).Select(y => shot.GetPixel(x, y))),
                                pixel => pixel.B < 128);
                        }
                        Action<bool, bool> showFormula = (shown, ok) => Settings(viewer, form =>
                            ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkShowAreaFormula").Checked = shown, ok);
                        showFormula(false, true);
                        Assert.Empty(labels());
                        showFormula(true, false);
                        Assert.Empty(labels());
                        showFormula(true, true);
                        Assert.Equal(room.Item2, labels().Select(t => t.Text).OrderBy(t => t));
                    });
                }
            });
        }

        /// <summary>The quantities panel docked in the window as the plug-in's start-up docks it, on the active document, for
        /// the job.</summary>
        static void Docked(MDIParent window, Action<QuantitiesViewer> job)
        {
            StartUp();
            var viewer = new QuantitiesViewer();
            window.AddToolboxItem(new ToolboxItemData(viewer, ResourceHelper.GetString("strTabName"), ResourceHelper.LoadBitmap("imgTab")));
            try
            {
                window.ActivateToolboxItem(viewer);
                viewer.Document = CyApp.ActiveDocument;
                job(viewer);
            }
            finally
            {
                window.RemoveToolboxItem(viewer);
            }
        }

        /// <summary>The dialog the panel's Settings button opens, set as the user sets it, and OK (or Cancel).</summary>
        static void Settings(QuantitiesViewer viewer, Action<Form> set, bool ok = true)
        {
            ProgramWindow.Answering(form =>
            {
                set(form);
                return ok ? ProgramWindow.Confirm(form) : form.CancelButton as Button;
            }, () => ProgramWindow.AllControls(viewer).OfType<Button>().Single(b => b.Name == "btnSettings").PerformClick());
        }

        /// <summary>The story and the rooms' "Total" area ticked in the panel; the row.</summary>
        static TreeNode TickTotalArea(QuantitiesViewer viewer)
        {
            ProgramWindow.AllControls(viewer).OfType<AECModelTree>().Single().Nodes[0].Checked = true;
            TreeNode total = Flatten(ProgramWindow.AllControls(viewer).OfType<QuantitiesVisibilityTree>().Single().Nodes).First(n => n.Tag is Visibilities.RoomVisibility
                && ((QuantitiesVisibility)n.Tag).QuantitiesType == QuantitiesType.Area && Equals(((QuantitiesVisibility)n.Tag).Params[0], BRoom.AreaType.Total));
            total.Checked = true;
            return total;
        }

        /// <summary>A new document, its plan (Window/New 2D view) and the constructional parts' wall tool ("Point by
        /// point") clicked round the corners and back to the first; the room they close.</summary>
        static BRoom DrawRoom(MDIParent window, params Vector2[] corners)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
            window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
            window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
            window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
            foreach (Vector2 p in corners.Concat(new[] { corners[0] }))
                ProgramWindow.Point(p.x, p.y);
            ProgramWindow.Key((View2D)window.ActiveMdiChild, Keys.Escape);
            return CyApp.ActiveDocument.FindBaseObjectsByType<BRoom>(false).Single();
        }

        /// <summary>The plug-in's start-up (behind its host check): its defaults read and its dissection settings
        /// applied.</summary>
        static void StartUp()
        {
            var defaults = new QuantitiesVisualizerProperties();
            defaults.ReadDefaults(new CyDialogDefaultsEventArgs(defaults, false));
            defaults.GetType().GetMethod("UpdateDissectionSettings", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(defaults, null);
            typeof(Quantities).GetField("s_DefaultProps", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, defaults);
        }

        /// <summary>The quantities panel (made as the plug-in's start-up makes it, behind its host check) on the active
        /// document: the story and the rooms' rows of the given kinds checked, the text its Details button shows.</summary>
        static string RoomDetails(QuantitiesType quantities, params object[] kinds)
        {
            StartUp();
            using (var host = new Form { Width = 400, Height = 600 })
            {
                var viewer = new QuantitiesViewer { Dock = DockStyle.Fill };
                host.Controls.Add(viewer);
                host.Show();
                viewer.Document = CyApp.ActiveDocument;
                ProgramWindow.AllControls(viewer).OfType<AECModelTree>().Single().Nodes[0].Checked = true;
                foreach (TreeNode node in Flatten(ProgramWindow.AllControls(viewer).OfType<QuantitiesVisibilityTree>().Single().Nodes)
                    .Where(n => n.Tag is Visibilities.RoomVisibility))
                    node.Checked = ((QuantitiesVisibility)node.Tag).QuantitiesType == quantities && kinds.Contains(((QuantitiesVisibility)node.Tag).Params[0]);
                string details = null;
                ProgramWindow.Answering(form =>
                {
                    details = ProgramWindow.AllControls(form).OfType<TextBox>().Single().Text;
                    form.BeginInvoke((MethodInvoker)form.Close);
                    return null;
                }, () => ProgramWindow.AllControls(viewer).OfType<Button>().Single(b => b.Name == "btnDetails").PerformClick());
                return details;
            }
        }
    }
}
