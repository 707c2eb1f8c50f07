using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyMath;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PrilaZo;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;
using View2D = Torvolio.ZenlaFen.View2D;

namespace Torvolio.PlugIns.QuantitySurvey.Tests
{
    public class QuantitySurveyTests
    {
        /// <summary>The plug-in the program loaded refuses this application, whose guid is not the one it asks for.</summary>
        [Fact]
        public void ThePlugInRefusesThisApplication()
        {
            ProgramWindow.Run(window => Assert.False(CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is QuantitySurvey).Initialized));
        }

        /// <summary>The survey's entry of a 5 m outer wall (inserted as the wall tool does, in a plan view) lists its volume:
        /// length times thickness times height.</summary>
        [Fact]
        public void WallEntryListsTheWallsVolume()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                BStory story = AECManager.GetEnvironment(Application.ActiveDocument).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
                Document doc = story.Document;
                BasePropertiesCollList props = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)WallType.Outer);
                // the layer's material, as the material catalog gives it
                var layout = (BaseLayoutProperties)props.GetTypedObject(typeof(BaseLayoutProperties));
                layout.Materials.Clear();
                layout.Materials.Add(new AECMaterial("Brick", "B1"));
                var wall = new BaseWall(doc, story, new Vector3(0, 0, 0), new Vector3(5, 0, 0), 0, 0, props);
                doc.Insert(wall, story.CurrentFoil, "Wall");

                var node = (QuantityNode)QuantitySurvey.GetElementList().Single(n => n.Type == typeof(BaseWall));
                node.GetQuantities(wall);

                string volume = ((Unit)GlobalConfig.Units[(int)UnitType.Volume].Clone()).FormatValue(5 * wall.Thickness * wall.Height, false);
                Assert.Equal(volume, node.OutDataList.Single(i => i.Text == "Volume").Content);
            });
        }
            /// <summary>Walls drawn with the wall tool ("Point by point") through the given points in the plan of a new document.</summary>
        static void DrawWalls(Torvolio.ZenlaFen.MDIParent window, params double[] xy)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
            window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
            window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
            window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
            for (int i = 0; i < xy.Length; i += 2)
                ProgramWindow.Point(xy[i], xy[i + 1]);
            // the first Escape ends the chain of walls, the second the wall tool
            ProgramWindow.Key((View2D)window.ActiveMdiChild, Keys.Escape);
            ProgramWindow.Key((View2D)window.ActiveMdiChild, Keys.Escape);
        }

        /// <summary>A 5 m wall drawn and selected, its facade areas asked for (the plan's context menu entry) and the
        /// opening-area dialog confirmed with its box ticked: the survey deducts openings above the size shown. Asked
        /// again and cancelled, the dialog leaves that setting as it was and opens no facade.</summary>
        [Fact]
        public void CancelledOpeningAreaDialogKeepsTheOpeningSetting()
        {
            ProgramWindow.Run(window =>
            {
                DrawWalls(window, 0, 0, 5, 0);
                Application.ActiveDocument.SelectObject(Application.ActiveDocument.FindBaseObjectsByType<BaseWall>(false).Single(), true);
                var selection = (Export.PrintSelection)typeof(QuantitySurvey).GetProperty("PrintSelection", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
                MethodInfo facadeAreas = typeof(QuantitySurvey).GetMethod("CalculateFacadeAreas_Click", BindingFlags.NonPublic | BindingFlags.Static);
                double size = 0;
                ProgramWindow.Answering(form =>
                {
                    if (!(form is Dialogs.CheckForDisregardedOpeningAreas))
                        return form.CancelButton as Button;
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "cbPartialDifference").Checked = true;
                    size = ProgramWindow.AllControls(form).OfType<Torvolio.CyGUI.Controls.NumericEditor>().Single().Value;
                    return ProgramWindow.Confirm(form);
                }, () => facadeAreas.Invoke(null, new object[] { null, System.EventArgs.Empty }));
                Assert.False(selection.IsOpeningDisregarded);
                Assert.Equal(size, selection.DisregardedOpeningSize);

                Assert.Single(ProgramWindow.Answering("Cancel", () => facadeAreas.Invoke(null, new object[] { null, System.EventArgs.Empty })));
                Assert.False(selection.IsOpeningDisregarded);
                Assert.Equal(size, selection.DisregardedOpeningSize);
            });
        }

        /// <summary>The survey's list (the dock window the plug-in makes behind its host check) on the active document,
        /// the object's entry clicked; returns the value shown in the details under the given name.</summary>
        static double ClickEntry(BaseObject obj, string name)
        {
            using (var host = new Form { Width = 400, Height = 600 })
            {
                var dock = new QuantitySelectionControl { Dock = DockStyle.Fill };
                host.Controls.Add(dock);
                host.Show();
                dock.Document = Application.ActiveDocument;
                TreeView tree = ProgramWindow.AllControls(dock).OfType<TreeView>().Single();
                tree.ExpandAll();
                TreeNode node = tree.Nodes.Find(obj.ObjectGuid.ToString(), true).Single();
                node.EnsureVisible();
                ProgramWindow.Click(tree, node.Bounds.X + 5, node.Bounds.Y + node.Bounds.Height / 2);
                Assert.Contains(obj, Application.ActiveDocument.SelectedObjects.Cast<object>());
                ListViewItem item = ProgramWindow.AllControls(dock).OfType<ListView>().Single(l => l.Columns.Count == 2)
                    .Items.Cast<ListViewItem>().Single(i => i.Text == name);
                return double.Parse(item.SubItems[1].Text.Split(' ')[0], CultureInfo.CurrentCulture);
            }
        }

        /// <summary>A 5 m outer wall drawn with the wall tool, its entry clicked in the survey's list: the wall is selected
        /// in the plan and its side area is the area of its two long sides.</summary>
        [Fact]
        public void ClickedWallEntryShowsTheWallsSideArea()
        {
            ProgramWindow.Run(window =>
            {
                DrawWalls(window, 0, 0, 5, 0);
                BaseWall wall = Application.ActiveDocument.FindBaseObjectsByType<BaseWall>(false).Single();
                Assert.Equal(wall.GetWallSideArea(0, true) + wall.GetWallSideArea(2, true), ClickEntry(wall, "Side area"), 2);
            });
        }

        /// <summary>Four walls drawn as a closed room (its ceiling cuts into their inner half), the first wall's entry
        /// clicked in the survey's list: its outer side, the wall's length plus its thickness at the two corners, shows
        /// that length times the wall's height as its area.</summary>
        [Fact]
        public void ClickedEntryOfARoomsWallShowsTheAreaOfItsOuterSide()
        {
            ProgramWindow.Run(window =>
            {
                DrawWalls(window, 0, 0, 5, 0, 5, 4, 0, 4, 0, 0);
                BaseWall wall = Application.ActiveDocument.FindBaseObjectsByType<BaseWall>(false).First(w => w.Length > 4.5);
                using (var host = new Form { Width = 400, Height = 600 })
                {
                    var dock = new QuantitySelectionControl { Dock = DockStyle.Fill };
                    host.Controls.Add(dock);
                    host.Show();
                    dock.Document = Application.ActiveDocument;
                    TreeView tree = ProgramWindow.AllControls(dock).OfType<TreeView>().Single();
                    tree.ExpandAll();
                    TreeNode node = tree.Nodes.Find(wall.ObjectGuid.ToString(), true).Single();
                    node.EnsureVisible();
                    ProgramWindow.Click(tree, node.Bounds.X + 5, node.Bounds.Y + node.Bounds.Height / 2);
                    var rows = ProgramWindow.AllControls(dock).OfType<ListView>().Single(l => l.Columns.Count == 2)
                        .Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text.Trim()).ToList();
                    int outer = rows.FindIndex(r => r.StartsWith("Right side"));
                    double length = double.Parse(rows[outer].Split(' ')[2], CultureInfo.CurrentCulture);
                    double area = double.Parse(rows[outer + 1].Split(' ')[1], CultureInfo.CurrentCulture);
                    Assert.Equal(wall.Length + wall.Thickness, length, 2);
                    Assert.Equal(length * wall.Height, area, 1);
                }
            });
        }

        /// <summary>Four walls drawn as a closed room, the room's entry clicked in the survey's list: its ceiling area
        /// (its floor area less ceiling openings; the ceiling has none) is the room's area.</summary>
        [Fact]
        public void ClickedRoomEntryShowsTheRoomsArea()
        {
            ProgramWindow.Run(window =>
            {
                DrawWalls(window, 0, 0, 5, 0, 5, 4, 0, 4, 0, 0);
                BRoom room = Application.ActiveDocument.FindBaseObjectsByType<BRoom>(false).Single();
                Assert.Equal(room.GetAreaResult().Area, ClickEntry(room, "Ceiling area"), 2);
            });
        }

        /// <summary>Four walls drawn as a closed room and the survey's list open: a click into the room in the plan
        /// selects the room with its floor slab and its text, and Edit/Properties opens the room's dialog once. The
        /// name typed there on OK is the room's, and its text in the plan shows it.</summary>
        [Fact]
        public void ARoomClickedInThePlanIsRenamedInItsOwnDialogWithItsText()
        {
            ProgramWindow.Run(window =>
            {
                DrawWalls(window, 0, 0, 5, 0, 5, 4, 0, 4, 0, 0);
                BRoom room = Application.ActiveDocument.FindBaseObjectsByType<BRoom>(false).Single();
                using (var host = new Form { Width = 400, Height = 600 })
                {
                    host.Controls.Add(new QuantitySelectionControl { Dock = DockStyle.Fill, Document = Application.ActiveDocument });
                    host.Show();
                    var view = (View2D)window.ActiveMdiChild;
                    System.Drawing.Point inside = view.ViewMap.WCtoDC(new Vector3(1, 3, 0));
                    view.Focus();
                    ProgramWindow.Mouse(view, "MouseMove", inside.X, inside.Y, MouseButtons.None);
                    ProgramWindow.Click(view, inside.X, inside.Y);
                    ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                    Assert.Equal(3, Application.ActiveDocument.SelectedObjects.Count);

                    var answered = ProgramWindow.Answering(form =>
                    {
                        ProgramWindow.AllControls(form).OfType<TextBox>().Single(box => box.Name == "txtName").Text = "Kitchen";
                        return ProgramWindow.Confirm(form);
                    }, () => window.InvokeToolClickEvent("EditProperties"));
                    Assert.Single(answered);
                }
                Assert.Equal("Kitchen", room.Props.ObjectName);
                Assert.Equal("Kitchen", room.FindChildText().TextProps.Text);
            });
        }
    }
}
