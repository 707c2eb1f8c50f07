using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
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
                StartUp();
                var viewer = new QuantitiesViewer();
                window.AddToolboxItem(new ToolboxItemData(viewer, ResourceHelper.GetString("strTabName"), ResourceHelper.LoadBitmap("imgTab")));
                try
                {
                    window.ActivateToolboxItem(viewer);
                    viewer.Document = CyApp.ActiveDocument;
                    var misplaced = new List<string>();
                    ProgramWindow.Misplaced(viewer, misplaced);
                    Assert.Empty(misplaced);
                    ProgramWindow.Answering(form =>
                    {
                        ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkShowDissectedVolumes").Checked = true;
                        thresholdOn = ProgramWindow.AllControls(form).Single(c => c.Name == "numDissectionThreshold").Enabled;
                        return ProgramWindow.Confirm(form);
                    }, () => ProgramWindow.AllControls(viewer).OfType<Button>().Single(b => b.Name == "btnSettings").PerformClick());
                    Assert.True(thresholdOn);
                }
                finally
                {
                    window.RemoveToolboxItem(viewer);
                }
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

        /// <summary>A new document, its plan (Window/New 2D view) and the constructional parts' wall tool ("Multi two
        /// points") clicked round the corners and back to the first; the room they close.</summary>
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
