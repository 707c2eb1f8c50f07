using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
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
            BaseWall outer = Draw(window, view, "WallOuter", 0, 0, 6, 0);
            inner = Draw(window, view, "WallCarryingInner", 0, 3, 4, 3);
            CyApp.ActiveDocument.SelectObject(outer, true);
            return outer;
        }

        /// <summary>Walls of a kind drawn with the wall tool through the points (x, y, x, y...), then Escape; the last
        /// wall drawn.</summary>
        static BaseWall Draw(MDIParent window, View2D view, string what, params double[] points)
        {
            ConstructionalPartsTests.ClickPlugInTool(window, view, what, "WallHow1");
            for (int i = 0; i < points.Length; i += 2)
                ProgramWindow.Point(points[i], points[i + 1]);
            ProgramWindow.Key(view, Keys.Escape);
            ProgramWindow.Key(view, Keys.Escape);
            return ConstructionalPartsTests.Inserted<BaseWall>(view).Last();
        }

        /// <summary>Change layout from the selected wall (its menu): the user's clicks in the dialog one after the
        /// other, then OK.</summary>
        static void ChangeLayout(View2D view, params Action<Form>[] clicks)
        {
            int done = 0;
            Assert.Single(ProgramWindow.Answering(form =>
            {
                if (done == clicks.Length)
                    return ProgramWindow.Confirm(form);
                Action<Form> click = clicks[done++];
                form.BeginInvoke((MethodInvoker)(() => click(form)));
                return null;
            }, Entry(view, "Change layout").PerformClick));
        }

        /// <summary>A click on the dialog's row of walls of a type, or (no type) on the header of its type column (the
        /// button pressed, released and the click).</summary>
        static Action<Form> Row(WallType? type)
        {
            return form =>
            {
                DataGridView walls = ProgramWindow.AllControls(form).OfType<DataGridView>().Single(g => g.Name == "dgvTargetWalls");
                int row = type == null ? -1 : walls.Rows.Cast<DataGridViewRow>()
                    .Single(r => (string)r.Cells[0].Value == BaseWallProperties.GetTypeDescription((int)type)).Index;
                Rectangle cell = walls.GetCellDisplayRectangle(0, row, false);
                ProgramWindow.Click(walls, cell.X + cell.Width / 2, cell.Y + cell.Height / 2);
                ProgramWindow.Mouse(walls, "MouseClick", cell.X + cell.Width / 2, cell.Y + cell.Height / 2);
            };
        }

        /// <summary>The dark pixels of a control as the screen shows it.</summary>
        static int Dark(Control control)
        {
            control.Refresh();
            using (Bitmap shot = ProgramWindow.Screenshot(control))
            {
                return Enumerable.Range(0, shot.Width * shot.Height).Count(i => shot.GetPixel(i % shot.Width, i / shot.Width).GetBrightness() < 0.5f);
            }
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

        /// <summary>Change layout keeps the line that its choice names: the outer walls of a closed plan, given the
        /// carrying inner wall's layout with "Inner", keep their inner faces, with "Outer" their outer faces, and a
        /// free-standing not carrying wall, given it with "Axis" (the default), keeps its axis. Undo gives the joined
        /// walls and their room back as they were, Redo the change. (Axis moved the wall and Inner kept the outer face:
        /// the dialog's values stood under names of their own, which the step that applies them did not read as theirs,
        /// and that step took Inside for the outer face. Redo took the walls and their room out of the plan: the change
        /// recorded a wall again, already changed, as the neighbour of the next; after Outer, Undo stopped half way: a
        /// wall put back had an empty list of the materials its layers point into.)</summary>
        [Fact]
        public void ChangeLayoutKeepsTheAxisOrTheFaceItsChoiceNames()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                BaseWall free = Draw(window, view, "WallNotCarryingInner", 0, -2, 4, -2);
                Draw(window, view, "WallOuter", 0, 0, 6, 0, 6, 4, 0, 4, 0, 0);
                Func<BaseWall> outer = () => ConstructionalPartsTests.Inserted<BaseWall>(view).Single(w => w.CenterLine.p1.y == w.CenterLine.p2.y && Math.Abs(w.CenterLine.p1.y) < 1);
                double innerFace = outer().Thickness / 2;
                BaseWall carrying = Draw(window, view, "WallCarryingInner", 1, 2, 5, 2);
                CyApp.ActiveDocument.SelectObject(carrying, true);
                Func<string> state = () => string.Join("; ", ConstructionalPartsTests.Inserted<BaseWall>(view).Select(w => w.CenterLine.p1 + "-" + w.CenterLine.p2 + " " + w.Thickness)
                    .OrderBy(t => t).Concat(ConstructionalPartsTests.Inserted<Torvolio.CaltaRa.Model.BRoom>(view).Select(r => r.Contour.Area.ToString("0.0000"))));
                string drawn = state();

                foreach (int side in new[] { 1, -1 })
                {
                    ChangeLayout(view, Row(WallType.Outer), form => ProgramWindow.AllControls(form).OfType<RadioButton>().Single(o => o.Name == (side > 0 ? "optInner" : "optOuter")).PerformClick());
                    Assert.Equal(carrying.Thickness, outer().Thickness, 6);
                    Assert.Equal(side * innerFace, outer().CenterLine.p1.y + side * outer().Thickness / 2, 6);
                    string changed = state();
                    foreach (string step in new[] { "Undo", "Redo", "Undo" })
                    {
                        window.InvokeToolClickEvent(step);
                        Assert.Equal(step + ": " + (step == "Redo" ? changed : drawn), step + ": " + state());
                    }
                }

                ChangeLayout(view, Row(WallType.NotCarryingInner));
                Assert.Equal(carrying.Thickness, free.Thickness, 6);
                Assert.Equal(-2, free.CenterLine.p1.y, 6);
            });
        }

        /// <summary>Change layout from the carrying inner wall, its dialog's walls sorted by their type (a click on the
        /// column's header) and the not carrying row chosen: the not carrying wall takes the layout, the outer wall
        /// keeps its own; the dialog's preview draws the layout passed on. (The chosen row's place was taken as the
        /// type's place in the list of types, so the outer wall took it; the preview stayed white, drawing nothing.)</summary>
        [Fact]
        public void ChangeLayoutChangesTheWallsOfTheRowChosen()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                BaseWall carrying;
                BaseWall outer = TwoWalls(window, view, out carrying);
                double thickness = outer.Thickness;
                BaseWall notCarrying = Draw(window, view, "WallNotCarryingInner", 0, 2, 4, 2);
                CyApp.ActiveDocument.SelectObject(carrying, true);
                int drawn = -1;

                ChangeLayout(view, form => drawn = Dark(ProgramWindow.AllControls(form).OfType<Torvolio.CaltaRa.Controls.Layer.LayoutPreview>().Single()),
                    Row(null), Row(WallType.NotCarryingInner));
                Assert.Equal(thickness, outer.Thickness, 6);
                Assert.Equal(carrying.Thickness, notCarrying.Thickness, 6);
                Assert.True(drawn > 100, drawn + " dark pixels in the preview");
            });
        }

        /// <summary>The wall's Edit 2D representation: its dialog, titled as the entry, draws the wall's layer in its
        /// preview; a click on the layer's row opens its fill, where Hatch and the seventh hatch style are chosen; OK in
        /// both gives the wall that fill and its plan draws it. (The wall kept its fill: its material took no values from
        /// an equal material; the preview's lines were not drawn; the dialog read "Edit layout rep" and its check box
        /// "Transfer2D rep".)</summary>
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
                string texts = null;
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
                        texts = form.Text + " / " + controls.OfType<CheckBox>().Single(c => c.Name == "chkTransfer2DRep").Text;
                        // the preview as the screen shows it once the dialog is up: the dark pixels of the layer's lines
                        drawn = Dark(controls.OfType<Torvolio.CaltaRa.Controls.Layer.LayoutPreview>().Single());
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
                Assert.Equal("Edit 2D representation / Transfer the 2D representation", texts);
                Assert.True(drawn > 100, drawn + " dark pixels in the preview");

                FillProperties fill = wall.LayoutProps.Materials[0].FillStyle;
                Assert.Equal(FillStyle.Hatch, fill.FillStyle);
                Assert.Equal(chosen, fill.HatchStyle);
                Assert.Contains(((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[wall].Cast<V2DObject>(),
                    o => o.Visible && o.FillProps != null && o.FillProps.FillStyle == FillStyle.Hatch && o.FillProps.HatchStyle == chosen);
            });
        }

        /// <summary>Edit 2D representation of one of two outer walls, with Transfer ticked, then "only the same type"
        /// ticked and Transfer unticked again: the fill chosen for the layer is the selected wall's only; the other
        /// outer wall keeps its own. (The same-type box, left ticked while greyed out, passed the fill on to the other
        /// wall although transfer was switched off.)</summary>
        [Fact]
        public void EditTwoDRepresentationWithTransferSwitchedOffLeavesTheOtherWallsFill()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                BaseWall other = Draw(window, view, "WallOuter", 0, 5, 6, 5);
                BaseWall wall = Draw(window, view, "WallOuter", 0, 0, 6, 0);
                CyApp.ActiveDocument.SelectObject(wall, true);
                FillStyle before = other.LayoutProps.Materials[0].FillStyle.FillStyle;
                bool clicked = false;
                ProgramWindow.Answering(form =>
                {
                    List<Control> controls = ProgramWindow.AllControls(form).ToList();
                    if (form is Torvolio.CyGUI.Base.CyPageDialog)
                    {
                        controls.OfType<Infragistics.Win.UltraWinEditors.UltraOptionSet>().Single(c => c.Name == "optFillStyle").Value = (int)FillStyle.Hatch;
                        return ProgramWindow.Confirm(form);
                    }
                    Wall.WallLayoutWizard.EditLayoutRepDialog dialog = (Wall.WallLayoutWizard.EditLayoutRepDialog)form;
                    if (!clicked)
                    {
                        CheckBox transfer = controls.OfType<CheckBox>().Single(c => c.Name == "chkTransfer2DRep");
                        transfer.Checked = true;
                        controls.OfType<CheckBox>().Single(c => c.Name == "chkTransferSameType").Checked = true;
                        transfer.Checked = false;
                        DataGridView layers = controls.OfType<DataGridView>().Single();
                        Rectangle cell = layers.GetCellDisplayRectangle(0, 0, false);
                        clicked = true;
                        form.BeginInvoke((MethodInvoker)(() => ProgramWindow.Click(layers, cell.X + cell.Width / 2, cell.Y + cell.Height / 2)));
                        return null;
                    }
                    return dialog.LayoutProps.Materials[0].FillStyle.FillStyle == FillStyle.Hatch ? ProgramWindow.Confirm(form) : null;
                }, Entry(view, "Edit 2D representation").PerformClick);

                Assert.Equal(FillStyle.Hatch, wall.LayoutProps.Materials[0].FillStyle.FillStyle);
                Assert.NotEqual(FillStyle.Hatch, before);
                Assert.Equal(before, other.LayoutProps.Materials[0].FillStyle.FillStyle);
            });
        }

        /// <summary>Edit 2D representation with "Transfer the 2D representation" ticked passes the fill chosen for the
        /// selected wall on to another wall of its kind; Undo gives that wall its fill back and leaves both walls in
        /// the plan. (The walls passed on to were in no undo entry: Undo took back the drawing of the selected
        /// wall.)</summary>
        [Fact]
        public void UndoTakesBackTheTwoDRepresentationPassedOnToAnotherWall()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                BaseWall other = Draw(window, view, "WallOuter", 0, 3, 4, 3);
                BaseWall wall = Draw(window, view, "WallOuter", 0, 0, 6, 0);
                CyApp.ActiveDocument.SelectObject(wall, true);
                FillStyle before = other.LayoutProps.Materials[0].FillStyle.FillStyle;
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
                        controls.OfType<CheckBox>().Single(c => c.Name == "chkTransfer2DRep").Checked = true;
                        DataGridView layers = controls.OfType<DataGridView>().Single();
                        Rectangle cell = layers.GetCellDisplayRectangle(0, 0, false);
                        clicked = true;
                        form.BeginInvoke((MethodInvoker)(() => ProgramWindow.Click(layers, cell.X + cell.Width / 2, cell.Y + cell.Height / 2)));
                        return null;
                    }
                    return dialog.LayoutProps.Materials[0].FillStyle.FillStyle == FillStyle.Hatch ? ProgramWindow.Confirm(form) : null;
                }, Entry(view, "Edit 2D representation").PerformClick);
                Assert.Equal(2, answered.Count);
                Assert.NotEqual(FillStyle.Hatch, before);
                Assert.Equal(FillStyle.Hatch, other.LayoutProps.Materials[0].FillStyle.FillStyle);
                Assert.Equal(chosen, other.LayoutProps.Materials[0].FillStyle.HatchStyle);

                window.InvokeToolClickEvent("Undo");
                List<BaseWall> walls = ConstructionalPartsTests.Inserted<BaseWall>(view);
                Assert.Equal(2, walls.Count);
                BaseWall undone = (BaseWall)CyApp.ActiveDocument.FindBaseObjectByGuid(other.ObjectGuid);
                Assert.Contains(undone, walls);
                Assert.Equal(before, undone.LayoutProps.Materials[0].FillStyle.FillStyle);
            });
        }
    }
}
