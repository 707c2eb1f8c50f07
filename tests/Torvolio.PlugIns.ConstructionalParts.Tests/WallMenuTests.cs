using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ConstructionalParts.Tests
{
    /// <summary>The wall's own entries of the plan's right-click menu.</summary>
    public class WallMenuTests
    {
        /// <summary>An outer wall (0,0)-(6,0) drawn with the wall tool, Escape, and a carrying inner wall (0,3)-(4,3);
        /// the outer wall is selected.</summary>
        static BaseWall TwoWalls(MDIParent window, View2D view, out BaseWall inner)
        {
            ConstructionalPartsTests.ClickPlugInTool(window, view, "WallOuter", "WallHow1");
            ProgramWindow.Point(0, 0);
            ProgramWindow.Point(6, 0);
            ProgramWindow.Key(view, Keys.Escape);
            ProgramWindow.Key(view, Keys.Escape);
            ConstructionalPartsTests.ClickPlugInTool(window, view, "WallCarryingInner", "WallHow1");
            ProgramWindow.Point(0, 3);
            ProgramWindow.Point(4, 3);
            ProgramWindow.Key(view, Keys.Escape);
            ProgramWindow.Key(view, Keys.Escape);
            List<BaseWall> walls = ConstructionalPartsTests.Inserted<BaseWall>(view);
            BaseWall outer = walls.Single(w => w.CenterLine.p1.y == 0);
            inner = walls.Single(w => w != outer);
            CyApp.ActiveDocument.SelectObject(outer, true);
            return outer;
        }

        /// <summary>The entry of the menu that a right click in the plan opens, as the view has it built.</summary>
        static MenuItem Entry(View2D view, string text)
        {
            ContextMenu menu = new ContextMenu();
            ((ViewMapGeo)view.ViewMap).OnMouseUp(view, new MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0), menu);
            return Assert.Single(menu.MenuItems.Cast<MenuItem>(), m => m.Text == text);
        }

        /// <summary>A selected wall's menu offers its wall entries (no entry was offered: the wall had no section line).
        /// Create wall section puts a section across the middle of the wall, from face to face; Change wall direction
        /// turns the wall round; Change layout gives the inner wall the outer wall's layout.</summary>
        [Fact]
        public void TheWallsMenuMakesASectionTurnsTheWallAndPassesItsLayoutOn()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                BaseWall inner;
                BaseWall wall = TwoWalls(window, view, out inner);
                double half = wall.Thickness / 2;

                Entry(view, "Create wall section").PerformClick();
                Torvolio.CyCore.Sections.BSection section = Assert.Single(CyApp.ActiveDocument
                    .FindBaseObjectsByType<Torvolio.CyCore.Sections.BSection>(false, null).Cast<Torvolio.CyCore.Sections.BSection>());
                Assert.True(section.P1.GetDistanceTo(new Vector3(3, half, 0)) < 1e-6, "section from " + section.P1);
                Assert.True(section.P2.GetDistanceTo(new Vector3(3, -half, 0)) < 1e-6, "section to " + section.P2);

                Entry(view, "Change wall direction").PerformClick();
                Assert.True(wall.CenterLine.p1.GetDistanceTo(new Vector3(6, 0, 0)) < 1e-6, "wall from " + wall.CenterLine.p1);
                Assert.True(wall.CenterLine.p2.GetDistanceTo(new Vector3(0, 0, 0)) < 1e-6, "wall to " + wall.CenterLine.p2);

                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form), Entry(view, "Change layout").PerformClick));
                Assert.Equal(wall.Thickness, inner.Thickness, 6);
            });
        }

        /// <summary>The wall's Edit 2D representation: its dialog's preview draws the wall's layer; a click on the layer's
        /// row opens its fill, where Hatch and the seventh hatch style are chosen; OK in both gives the wall that fill and
        /// its plan draws it. (The wall kept its fill: its material took no values from an equal material; the preview's
        /// lines were not drawn.)</summary>
        [Fact]
        public void EditTwoDRepresentationGivesTheWallAndItsPlanTheChosenFill()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                BaseWall inner;
                BaseWall wall = TwoWalls(window, view, out inner);
                int drawn = -1;
                bool clicked = false;
                System.Drawing.Drawing2D.HatchStyle chosen = 0;
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    if (form is Torvolio.CyGUI.Base.CyPageDialog)
                    {
                        controls.OfType<Infragistics.Win.UltraWinEditors.UltraOptionSet>().Single(c => c.Name == "optFillStyle").Value = (int)FillStyle.Hatch;
                        Torvolio.CyGUI.Controls.HatchStyleComboBox hatches = controls.OfType<Torvolio.CyGUI.Controls.HatchStyleComboBox>().Single();
                        hatches.SelectedIndex = 6;
                        chosen = hatches.SelectedHatchStyle;
                        return ProgramWindow.Confirm(form);
                    }
                    Wall.WallLayoutWizard.EditLayoutRepDialog dialog = (Wall.WallLayoutWizard.EditLayoutRepDialog)form;
                    if (!clicked)
                    {
                        // the preview as the screen shows it once the dialog is up: the dark pixels of the layer's lines
                        ProgramWindow.Wait(300);
                        Control preview = controls.OfType<Torvolio.CaltaRa.Controls.Layer.LayoutPreview>().Single();
                        preview.Refresh();
                        Rectangle screen = preview.RectangleToScreen(preview.ClientRectangle);
                        using (Bitmap shot = new Bitmap(screen.Width, screen.Height))
                        {
                            using (Graphics graphics = Graphics.FromImage(shot))
                                graphics.CopyFromScreen(screen.Location, Point.Empty, screen.Size);
                            drawn = Enumerable.Range(0, shot.Width * shot.Height).Count(i => shot.GetPixel(i % shot.Width, i / shot.Width).GetBrightness() < 0.5f);
                        }
                        DataGridView layers = controls.OfType<DataGridView>().Single();
                        Rectangle cell = layers.GetCellDisplayRectangle(0, 0, false);
                        clicked = true;
                        form.BeginInvoke((MethodInvoker)(() => ProgramWindow.Click(layers, cell.X + cell.Width / 2, cell.Y + cell.Height / 2)));
                        return null;
                    }
                    // OK once the chosen fill is back in the dialog's layout
                    return dialog.LayoutProps.Materials[0].FillStyle.FillStyle == FillStyle.Hatch ? ProgramWindow.Confirm(form) : null;
                }, Entry(view, "Edit 2D representation").PerformClick);
                Assert.Equal(2, answered.Count);
                Assert.True(drawn > 100, drawn + " dark pixels in the preview");

                FillProperties fill = wall.LayoutProps.Materials[0].FillStyle;
                Assert.Equal(FillStyle.Hatch, fill.FillStyle);
                Assert.Equal(chosen, fill.HatchStyle);
                Assert.Contains(((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[wall].Cast<V2DObject>(),
                    o => o.Visible && o.FillProps != null && o.FillProps.FillStyle == FillStyle.Hatch && o.FillProps.HatchStyle == chosen);
            });
        }
    }
}
