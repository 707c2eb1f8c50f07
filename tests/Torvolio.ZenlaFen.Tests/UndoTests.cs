using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class UndoTests
    {
        /// <summary>Four walls of a closed room drawn in a plan view ("Point by point" of the wall tool), taken
        /// by a selection rectangle and deleted with the Delete tool: Undo brings the four back where they were,
        /// each joined to its two neighbours again, and Redo deletes them again (a second Redo, with nothing left to
        /// redo, does nothing).</summary>
        [Fact]
        public void DeletedWallsComeBackWithUndoAndGoAgainWithRedo()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = StartWallTool(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Vector3[] corners = new[] { new System.Drawing.Point(100, 100), new System.Drawing.Point(300, 100),
                    new System.Drawing.Point(300, 250), new System.Drawing.Point(100, 250) }.Select(p => map.DCtoWC(p)).ToArray();
                foreach (Vector3 corner in corners.Concat(new[] { corners[0] }))
                    ProgramWindow.Point(corner.x, corner.y);
                // the first Escape ends the chain of walls, the second the wall tool
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                List<BaseWall> drawn = Walls(view);
                Assert.Equal(4, drawn.Count);
                string[] lines = drawn.Select(Line).ToArray();

                // a click gives the view the focus; a drag from outside the room to its far corner selects it
                view.Focus();
                ProgramWindow.Mouse(view, "MouseMove", 50, 50, MouseButtons.None);
                ProgramWindow.Mouse(view, "MouseDown", 50, 50);
                ProgramWindow.Mouse(view, "MouseMove", 200, 200, MouseButtons.Left);
                ProgramWindow.Mouse(view, "MouseMove", 350, 300, MouseButtons.Left);
                ProgramWindow.Mouse(view, "MouseUp", 350, 300);
                Assert.Equal(4, CyApp.ActiveDocument.SelectedObjects.Cast<object>().OfType<BaseWall>().Count());
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(Walls(view));

                window.InvokeToolClickEvent("Undo");
                List<BaseWall> back = Walls(view);
                Assert.Equal(lines.OrderBy(l => l), back.Select(Line).OrderBy(l => l));
                Assert.All(back, wall => Assert.Equal(2, wall.intersectedWalls.Count));

                window.InvokeToolClickEvent("Redo");
                Assert.Empty(Walls(view));
                window.InvokeToolClickEvent("Redo");
                Assert.Empty(Walls(view));
            });
        }

        /// <summary>Four walls of a closed room (its room and floor slab appear) deleted and brought back with Undo:
        /// the deleted room's floor slab goes with it, so after Undo the story holds the one floor slab of the room
        /// found again, not an orphan slab beside it.</summary>
        [Fact]
        public void UndoOfDeletedRoomWallsLeavesOneFloorSlab()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = StartWallTool(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Vector3[] corners = new[] { new System.Drawing.Point(100, 100), new System.Drawing.Point(300, 100),
                    new System.Drawing.Point(300, 250), new System.Drawing.Point(100, 250) }.Select(p => map.DCtoWC(p)).ToArray();
                foreach (Vector3 corner in corners.Concat(new[] { corners[0] }))
                    ProgramWindow.Point(corner.x, corner.y);
                // the first Escape ends the chain of walls, the second the wall tool
                ProgramWindow.Key(view, Keys.Escape);
                ProgramWindow.Key(view, Keys.Escape);
                Assert.Single(Floors(view));

                view.Focus();
                ProgramWindow.Mouse(view, "MouseMove", 50, 50, MouseButtons.None);
                ProgramWindow.Mouse(view, "MouseDown", 50, 50);
                ProgramWindow.Mouse(view, "MouseMove", 350, 300, MouseButtons.Left);
                ProgramWindow.Mouse(view, "MouseUp", 350, 300);
                window.InvokeToolClickEvent("Delete");
                Assert.Empty(Walls(view));
                Assert.Empty(Floors(view));

                window.InvokeToolClickEvent("Undo");
                Assert.Equal(4, Walls(view).Count);
                Assert.Single(Floors(view));
            });
        }

        /// <summary>A wall drawn in a plan view gets a new height as its properties dialog gives it on OK
        /// (InitializeUpdate, ApplyDataToObject of the dialog's edited data, FinalizeUpdate): Undo gives the old height
        /// back (the undo copy keeps the wall's identity, by which Undo finds the wall). The window's multi copy tool
        /// still makes a wall of its own identity.</summary>
        [Fact]
        public void PropertyChangeOfAWallIsUndoneAndACopyGetsItsOwnIdentity()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = StartWallTool(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Vector3 p1 = map.DCtoWC(new System.Drawing.Point(100, 100)), p2 = map.DCtoWC(new System.Drawing.Point(300, 100));
                ProgramWindow.Point(p1.x, p1.y);
                ProgramWindow.Point(p2.x, p2.y);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Walls(view).Single();
                double height = wall.Props.Height;

                bool suspended = wall.InitializeUpdate();
                System.Collections.IList data = wall.GetDataFromObject(true);
                Torvolio.CaltaRa.Elements.Wall.BaseWallProperties props = data.OfType<Torvolio.CaltaRa.Elements.Wall.BaseWallProperties>().Single();
                props.Height = height + 0.5;
                props.Changed = true; // as the dialog's page marks its edited data
                Assert.True(wall.ApplyDataToObject(data, null));
                wall.FinalizeUpdate(suspended);
                Assert.Equal(height + 0.5, Walls(view).Single().Props.Height, 6);

                window.InvokeToolClickEvent("Undo");
                BaseWall undone = Walls(view).Single();
                Assert.Equal(wall.ObjectGuid, undone.ObjectGuid);
                Assert.Equal(height, undone.Props.Height, 6);

                CyApp.ActiveDocument.SelectObject(undone, true);
                window.InvokeToolClickEvent("MultiCopySelection");
                Vector3 p3 = map.DCtoWC(new System.Drawing.Point(100, 200));
                ProgramWindow.Point(p1.x, p1.y);
                ProgramWindow.Point(p3.x, p3.y);
                List<BaseWall> walls = Walls(view);
                Assert.Equal(2, walls.Count);
                Assert.NotEqual(walls[0].ObjectGuid, walls[1].ObjectGuid);
            });
        }

        /// <summary>A wall drawn in a plan view, its properties dialog opened with Edit/Properties: the user chooses
        /// a height of its own on the wall's page and types 2.85 into its field; OK gives the wall that height. Text
        /// typed into the field instead ("abc") is not taken: the field goes back to the value it had, and OK leaves
        /// the wall's height as it was.</summary>
        [Fact]
        public void AHeightTypedOnTheWallsPageIsTheWallsHeightAfterOk()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = StartWallTool(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Vector3 p1 = map.DCtoWC(new System.Drawing.Point(100, 100)), p2 = map.DCtoWC(new System.Drawing.Point(300, 100));
                ProgramWindow.Point(p1.x, p1.y);
                ProgramWindow.Point(p2.x, p2.y);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = Walls(view).Single();
                Assert.NotEqual(2.85, wall.Props.Height, 6);

                foreach (string typed in new[] { "2.85", "abc" })
                {
                    CyApp.ActiveDocument.SelectObject(Walls(view).Single(), true);
                    string shown = null;
                    List<string> answered = ProgramWindow.Answering(form =>
                    {
                        Control page = ProgramWindow.AllControls(form).FirstOrDefault(c => c.GetType().Name == "WallPropertiesPage");
                        if (page == null)
                            return null;
                        ProgramWindow.AllControls(page).OfType<RadioButton>().Single(r => r.Name == "rbHeight").PerformClick();
                        TextBox field = ProgramWindow.AllControls(ProgramWindow.AllControls(page).Single(c => c.Name == "edtHeight")).OfType<TextBox>().Single();
                        Raise(field, "OnEnter");
                        field.Text = typed;
                        Raise(field, "OnLeave");
                        shown = field.Text;
                        return ProgramWindow.Confirm(form);
                    }, () => window.InvokeToolClickEvent("EditProperties"));
                    Assert.Single(answered);
                    Assert.Equal(2.85, Walls(view).Single().Props.Height, 6);
                    Assert.Equal(2.85, double.Parse(shown.Split(' ')[0], System.Globalization.CultureInfo.CurrentCulture), 6);
                }
            });
        }

        /// <summary>Three lines drawn: a click on the Standard toolbar's Undo button undoes the last line (it opened
        /// an empty drop-down); its arrow shows the list of actions, and a click on the second undoes the two left.</summary>
        [Fact]
        public void AClickOnTheUndoButtonUndoesTheLastLine()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                System.Windows.Forms.Application.DoEvents();
                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Line").Key);
                View2D view = (View2D)window.ActiveMdiChild;
                IList<IBaseObject> drawn = view.ActiveFoil.BaseObjectList.Cast<IBaseObject>().ToList();
                for (int i = 0; i < 3; i++)
                {
                    ProgramWindow.Point(0, i);
                    ProgramWindow.Point(1, i);
                }
                ProgramWindow.Key(view, Keys.Escape);
                Func<int> lines = () => view.ActiveFoil.BaseObjectList.Cast<IBaseObject>().Count(o => !drawn.Contains(o));
                Assert.Equal(3, lines());

                ToolStripItem undo = ProgramWindow.AllControls(window).OfType<ToolStrip>().SelectMany(s => s.Items.Cast<ToolStripItem>())
                    .Single(i => i.Tag is ToolBase t && t.Key == "Undo" && i.Available);
                // the Standard toolbar is wider than its place: Undo stands behind its overflow button
                if (undo.IsOnOverflow)
                    undo.Owner.OverflowButton.ShowDropDown();
                int y = undo.Bounds.Top + undo.Height / 2;
                ProgramWindow.Mouse(undo.GetCurrentParent(), "MouseMove", undo.Bounds.Left + 4, y, MouseButtons.None);
                ProgramWindow.Click(undo.GetCurrentParent(), undo.Bounds.Left + 4, y);
                Assert.Equal(2, lines());

                if (undo.IsOnOverflow)
                    undo.Owner.OverflowButton.ShowDropDown();
                ProgramWindow.Mouse(undo.GetCurrentParent(), "MouseMove", undo.Bounds.Right - 3, y, MouseButtons.None);
                ProgramWindow.Click(undo.GetCurrentParent(), undo.Bounds.Right - 3, y);
                ListBox list = ProgramWindow.AllControls(((ToolStripDropDownItem)undo).DropDown).OfType<ListBox>().Single();
                Assert.True(list.Visible && list.Items.Count >= 2);
                System.Drawing.Rectangle second = list.GetItemRectangle(1);
                ProgramWindow.Mouse(list, "MouseMove", second.X + 5, second.Y + 2, MouseButtons.None);
                ProgramWindow.Mouse(list, "MouseDown", second.X + 5, second.Y + 2);
                Assert.Equal(0, lines());
            });
        }

        /// <summary>A new document with a plan view, the constructional parts' wall tool started in it with its way
        /// of drawing "Point by point"; returns the view.</summary>
        internal static View2D StartWallTool(Torvolio.ZenlaFen.MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
            window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
            window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall").Key);
            window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                .First(t => t.SharedProps.Caption == "Point by point" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
            return (View2D)window.ActiveMdiChild;
        }

        /// <summary>Raises a focus event of a control (OnEnter, OnLeave) as the window system raises it.</summary>
        static void Raise(Control control, string what)
        {
            typeof(Control).GetMethod(what, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(control, new object[] { System.EventArgs.Empty });
        }

        static List<BaseWall> Walls(View2D view)
        {
            return view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BaseWall>().ToList();
        }

        /// <summary>The floor slabs on all layers of the view's story.</summary>
        static List<BaseFloor> Floors(View2D view)
        {
            Torvolio.CaltaRa.Model.BStory story = Torvolio.CaltaRa.AECManager.GetStoryFromFoil(CyApp.ActiveDocument, view.ActiveFoil);
            return story.Foils.BaseObjectList.Cast<BFoil>().SelectMany(f => f.BaseObjectList.Cast<object>().OfType<BaseFloor>()).ToList();
        }

        static string Line(BaseWall wall)
        {
            return wall.CenterLine.p1 + " " + wall.CenterLine.p2;
        }
    }
}
