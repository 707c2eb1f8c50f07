using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ConstructionalParts.Tests
{
    /// <summary>Rooms that walls drawn with the wall tool enclose in the plan of a new document.</summary>
    public partial class ConstructionalPartsTests
    {
        /// <summary>Outer walls drawn with "Point by point" through the given points.</summary>
        static void Walls(MDIParent window, View2D view, params double[] xy)
        {
            ClickPlugInTool(window, view, "WallOuter", "WallHow1");
            for (int i = 0; i < xy.Length; i += 2)
                ProgramWindow.Point(xy[i], xy[i + 1]);
            ProgramWindow.Key(view, Keys.Escape);
        }

        /// <summary>Edit/Properties of a wall that bounds a room opens the wall's dialog; its list of wall faces names
        /// the room's face with its side.</summary>
        [Fact]
        public void TheWallDialogOfARoomsWallListsTheRoomsFace()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Walls(window, view, 0, 0, 5, 0, 5, 4, 0, 4, 0, 0);
                BRoom room = Assert.Single(Inserted<BRoom>(view));
                CyApp.ActiveDocument.SelectObject(Inserted<BaseWall>(view).First(), true);
                List<string> faces = null;
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    CyGUI.Base.CyPageDialog dialog = (CyGUI.Base.CyPageDialog)form;
                    dialog.PageContainer.SelectedPageNode = Nodes(dialog.PageContainer.PageNodes)
                        .First(n => { dialog.PageContainer.SelectedPageNode = n; return ProgramWindow.AllControls(form).Any(c => c.Name == "cboWallFace"); });
                    faces = ProgramWindow.AllControls(form).OfType<ComboBox>().Single(c => c.Name == "cboWallFace").Items.Cast<object>().Select(o => o.ToString()).ToList();
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Single(answered);
                Assert.Contains(faces, f => f.StartsWith(room.Props.ObjectName + " ("));
            });
        }

        /// <summary>Two rooms of separate walls side by side (5 m x 4 m and 3 m x 3.5 m): each gets a ceiling of its own,
        /// which cuts the room's height, as in a story of one room.</summary>
        [Fact]
        public void TwoRoomsOfSeparateWallsGetACeilingEach()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Walls(window, view, 0, 0, 5, 0, 5, 4, 0, 4, 0, 0);
                Walls(window, view, 6, 0, 9, 0, 9, 3.5, 6, 3.5, 6, 0);
                List<BRoom> rooms = Inserted<BRoom>(view);
                Assert.Equal(2, rooms.Count);
                List<BaseCeiling> ceilings = Inserted<BaseCeiling>(view);
                Assert.Equal(2, ceilings.Count);
                double height = rooms[0].GetVolume() / rooms[0].Contour.Area;
                Assert.True(height < rooms[0].Story.Height - 0.1, "the first room is " + height + " high");
                Assert.Equal(height, rooms[1].GetVolume() / rooms[1].Contour.Area, 6);
            });
        }

        /// <summary>Three doors placed "free" in the back wall of a room of four walls (9 m x 7 m), the first clicked on the
        /// wall's centre line, one in the room's half of the wall, one in its outer half: the room's floor takes in each
        /// door's niche towards the room and keeps the whole room, the room's floor area and its floor slab's area those of
        /// the room's outline and the niches.</summary>
        [Fact]
        public void ADoorInARoomsWallKeepsTheRoomsFloor()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                ViewMap2D map = (ViewMap2D)view.ViewMap;
                Walls(window, view, 0, 0, 9, 0, 9, 7, 0, 7, 0, 0);
                BRoom room = Assert.Single(Inserted<BRoom>(view));
                Assert.Equal(room.Contour.Area, room.Floor.GetArea(), 6);
                for (int step = 0; step < 20 && !view.ClientRectangle.Contains(map.WCtoDC(new Vector3(9, 7, 0))); step++)
                    window.InvokeToolClickEvent("ZoomOut");
                ClickPlugInTool(window, view, "DoorToolDefault", "DoorHowFree");
                double quarter = Inserted<BaseWall>(view).First().Thickness / 4;
                Click(view, map.WCtoDC(new Vector3(4.5, 7, 0)));
                Click(view, map.WCtoDC(new Vector3(2.5, 7 - quarter, 0)));
                Click(view, map.WCtoDC(new Vector3(6.5, 7 + quarter, 0)));
                ProgramWindow.Key(view, Keys.Escape);
                List<BaseDoor> doors = Inserted<BaseDoor>(view);
                Assert.Equal(3, doors.Count);
                room = Assert.Single(Inserted<BRoom>(view));
                double area = room.Contour.Area + doors.Sum(d => d.Width * d.GetNicheDepth(d.RefNormalPointsInside));
                Assert.Equal(area, room.GetArea(BRoom.AreaType.FloorArea), 6);
                Assert.Equal(area, room.Floor.GetArea(), 6);
            });
        }

        /// <summary>A room of four walls (9 m x 7 m), an inner wall drawn up to its front wall, which ends it at the
        /// front wall's inner face, and one drawn from its back wall: a height of 2.45 typed for the front wall in its
        /// dialog (OK), its Undo and its Redo each leave both inner walls as long as they were and the room's area as
        /// it was (the front wall's change joins all walls again, the back wall's joint too).</summary>
        [Fact]
        public void TheFrontWallsHeightChangedAndUndoneKeepsTheInnerWallsJoint()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Walls(window, view, 0, 0, 9, 0, 9, 7, 0, 7, 0, 0);
                ClickPlugInTool(window, view, "WallCarryingInner", "WallHow1");
                ProgramWindow.Point(4, 4.2);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Key(view, Keys.Escape);
                ClickPlugInTool(window, view, "WallCarryingInner", "WallHow1");
                ProgramWindow.Point(6, 7);
                ProgramWindow.Point(6, 3);
                ProgramWindow.Key(view, Keys.Escape);
                System.Func<BaseWall> front = () => Inserted<BaseWall>(view).Single(w => w.CenterLine.p1.y == 0 && w.CenterLine.p2.y == 0);
                System.Func<BaseWall> inner = () => Inserted<BaseWall>(view).Single(w => w.CenterLine.p1.x == 4);
                System.Func<BaseWall> fromBack = () => Inserted<BaseWall>(view).Single(w => w.CenterLine.p1.x == 6);
                double height = front().Height, length = inner().Length, area = Assert.Single(Inserted<BRoom>(view)).Contour.Area;
                Assert.Equal(4.2 - front().Thickness / 2, length, 6);
                Assert.Equal(4 - front().Thickness / 2, fromBack().Length, 6);
                TypeHeight(window, front(), 2.45);

                foreach (string step in new[] { "OK", "Undo", "Redo" })
                {
                    if (step != "OK")
                        window.InvokeToolClickEvent(step);
                    Assert.Equal(step == "Undo" ? height : 2.45, front().Height, 6);
                    Assert.Equal(length, inner().Length, 6);
                    Assert.Equal(4 - front().Thickness / 2, fromBack().Length, 6);
                    Assert.Equal(area, Assert.Single(Inserted<BRoom>(view)).Contour.Area, 6);
                }
            });
        }

        /// <summary>A height typed for a wall in its dialog (Edit/Properties, OK).</summary>
        static void TypeHeight(MDIParent window, BaseWall wall, double height)
        {
            CyApp.ActiveDocument.SelectObject(wall, true);
            Assert.Single(ProgramWindow.Answering(form =>
            {
                Control page = ProgramWindow.AllControls(form).FirstOrDefault(c => c.GetType().Name == "WallPropertiesPage");
                if (page == null)
                    return null;
                ProgramWindow.AllControls(page).OfType<RadioButton>().Single(r => r.Name == "rbHeight").PerformClick();
                TextBox field = ProgramWindow.AllControls(ProgramWindow.AllControls(page).Single(c => c.Name == "edtHeight")).OfType<TextBox>().Single();
                Raise(field, "OnEnter");
                field.Text = height.ToString(System.Globalization.CultureInfo.CurrentCulture);
                Raise(field, "OnLeave");
                return ProgramWindow.Confirm(form);
            }, () => window.InvokeToolClickEvent("EditProperties")));
        }

        /// <summary>A room of outer walls (7.5 m x 5.5 m), a partition from its front to its back wall at x = 3 and an
        /// inner wall from the partition to the right wall at y = 2.5 (T joints at both ends of each): the front wall's
        /// height 2.5, the back wall's 3.1 and the partition's 3, each with OK, Undo and Redo, leave every wall as long
        /// as it was and both rooms as they were.</summary>
        [Fact]
        public void HeightsOfWallsJoinedAtBothEndsChangedAndUndoneKeepTheWallsAndRooms()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Walls(window, view, 0, 0, 7.5, 0, 7.5, 5.5, 0, 5.5, 0, 0);
                foreach (double[] line in new[] { new double[] { 3, 0, 3, 5.5 }, new double[] { 3, 2.5, 7.5, 2.5 } })
                {
                    ClickPlugInTool(window, view, "WallCarryingInner", "WallHow1");
                    ProgramWindow.Point(line[0], line[1]);
                    ProgramWindow.Point(line[2], line[3]);
                    ProgramWindow.Key(view, Keys.Escape);
                }
                System.Func<string> state = () => string.Join("; ", Inserted<BaseWall>(view).Select(w => w.CenterLine.p1 + "-" + w.CenterLine.p2 + ": " + w.Length.ToString("0.0000"))
                    .OrderBy(t => t).Concat(Inserted<BRoom>(view).Select(r => r.Contour.Area.ToString("0.0000")).OrderBy(t => t)));
                string drawn = state();
                foreach (double[] change in new[] { new double[] { 0, 2.5 }, new double[] { 5.5, 3.1 }, new double[] { 3, 3 } })
                {
                    BaseWall wall = Inserted<BaseWall>(view).Single(w => change[0] == 3 ? w.CenterLine.p1.x == 3 && w.CenterLine.p2.x == 3
                        : w.CenterLine.p1.y == change[0] && w.CenterLine.p2.y == change[0]);
                    TypeHeight(window, wall, change[1]);
                    foreach (string step in new[] { "OK", "Undo", "Redo" })
                    {
                        if (step != "OK")
                            window.InvokeToolClickEvent(step);
                        Assert.Equal(step + " " + change[1] + ": " + drawn, step + " " + change[1] + ": " + state());
                    }
                }
            });
        }

        /// <summary>A room of four walls (9 m x 7 m) with a free-standing inner wall in it: the floor slab's area is the
        /// room's floor area, round the wall's footprint.</summary>
        [Fact]
        public void AFreeStandingInnerWallKeepsTheFloorSlabsArea()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = NewDocument(window);
                Walls(window, view, 0, 0, 9, 0, 9, 7, 0, 7, 0, 0);
                ClickPlugInTool(window, view, "WallCarryingInner", "WallHow1");
                ProgramWindow.Point(3, 3);
                ProgramWindow.Point(6, 3);
                ProgramWindow.Key(view, Keys.Escape);
                BRoom room = Assert.Single(Inserted<BRoom>(view));
                BaseWall inner = Inserted<BaseWall>(view).Single(w => w.CenterLine.p1.y == 3);
                double area = room.Contour.Area - inner.Length * inner.Thickness;
                Assert.Equal(area, room.GetArea(BRoom.AreaType.FloorArea), 6);
                Assert.Equal(area, room.Floor.GetArea(), 6);
            });
        }
    }
}
