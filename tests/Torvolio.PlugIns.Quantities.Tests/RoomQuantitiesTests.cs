using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.Tests;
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
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall tool").Key);
                window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                    .First(t => t.SharedProps.Caption == "Multi two points" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                foreach (var p in new[] { new Vector2(0, 0), new Vector2(5, 0), new Vector2(5, 4), new Vector2(0, 4), new Vector2(0, 0) })
                    ProgramWindow.Point(p.x, p.y);
                var view = (Torvolio.ZenlaFen.View2D)window.ActiveMdiChild;
                ProgramWindow.Key(view, Keys.Escape);
                BRoom room = CyApp.ActiveDocument.FindBaseObjectsByType<BRoom>(false).Single();
                double height = room.GetVolume() / room.Contour.Area;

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
                    foreach (TreeNode node in Flatten(ProgramWindow.AllControls(viewer).OfType<QuantitiesVisibilityTree>().Single().Nodes)
                        .Where(n => n.Tag is Visibilities.RoomVisibility && ((QuantitiesVisibility)n.Tag).QuantitiesType == QuantitiesType.Area
                            && new[] { BRoom.AreaType.Ceiling, BRoom.AreaType.Walls }.Contains((BRoom.AreaType)((QuantitiesVisibility)n.Tag).Params[0])))
                        node.Checked = true;
                    string details = null;
                    ProgramWindow.Answering(form =>
                    {
                        details = ProgramWindow.AllControls(form).OfType<TextBox>().Single().Text;
                        form.BeginInvoke((MethodInvoker)form.Close);
                        return null;
                    }, () => ProgramWindow.AllControls(viewer).OfType<Button>().Single(b => b.Name == "btnDetails").PerformClick());
                    Unit area = (Unit)GlobalConfig.Units[(int)UnitType.Area].Clone();
                    Assert.Contains("= " + area.FormatValue(room.Contour.Area, false), details);
                    Assert.Contains("= " + area.FormatValue(room.Contour.Length * height, false), details);
                }
            });
        }
    }
}
