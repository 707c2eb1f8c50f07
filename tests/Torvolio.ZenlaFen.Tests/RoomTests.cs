using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class RoomTests
    {
        /// <summary>Four walls drawn as a closed room make a room with its text in the plan: the text is in the
        /// room's layer and shows the room's name.</summary>
        [Fact]
        public void AClosedRoomGetsItsTextInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window);
                BRoomText text = room.FindChildText();
                Assert.NotNull(text);
                Assert.Equal(room.Props.ObjectName, text.TextProps.Text);
            });
        }

        /// <summary>The room selected and its properties dialog opened with Edit/Properties: the dialog comes up
        /// with the room's name (its pages, with the area page, are built) and is answered with OK. Once the
        /// quantities control has been made, selecting a room selects its floor and text too, and the dialog is still
        /// the room's own.</summary>
        [Fact]
        public void TheRoomsDialogOpensFromEditProperties()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window);
                CyApp.ActiveDocument.SelectObject(room, true);
                List<string> answered = ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => window.InvokeToolClickEvent("EditProperties"));
                Assert.Contains(room.Props.ObjectName, Assert.Single(answered));
            });
        }

        /// <summary>The room's text selected alone and Edit/Properties: the room's dialog opens (the text is one of
        /// the room's dialog fellows), and a name typed there and OK rename the room and its text.</summary>
        [Fact]
        public void ARoomsTextSelectedAloneOpensItsRoomsDialog()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window);
                CyApp.ActiveDocument.SelectObject(room.FindChildText(), true);
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).Single(c => c.Name == "txtName").Text = "Kitchen";
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));

                Assert.Single(answered);
                Assert.Equal("Kitchen", room.Props.ObjectName);
                Assert.Equal("Kitchen", room.FindChildText().TextProps.Text);
            });
        }

        /// <summary>The room renamed as its properties dialog renames it on OK (InitializeUpdate, ApplyDataToObject of
        /// the dialog's edited room data, FinalizeUpdate), then Edit/Undo: the room put back by the undo has the old
        /// name, and it is the one the story lists, the one the room's text in the plan belongs to and shows, and the
        /// one its floor slab (still there) belongs to. Edit/Redo gives the new name back to all of them.</summary>
        [Fact]
        public void UndoOfARenameGivesTheOldNameBackToTheStorysRoomAndItsText()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window);
                BStory story = room.Story;
                string name = room.Props.ObjectName;
                bool suspended = room.InitializeUpdate();
                System.Collections.IList data = room.GetDataFromObject(true);
                RoomProperties props = data.OfType<RoomProperties>().Single();
                props.ObjectName = "Kitchen";
                props.Changed = true; // as the dialog's page marks its edited data
                Assert.True(room.ApplyDataToObject(data, null));
                room.FinalizeUpdate(suspended);
                Assert.Equal("Kitchen", room.FindChildText().TextProps.Text);

                foreach (string expected in new[] { name, "Kitchen" })
                {
                    window.InvokeToolClickEvent(expected == name ? "Undo" : "Redo");
                    BRoom listed = Assert.Single(story.Rooms.Cast<BRoom>());
                    Assert.Equal(expected, listed.Props.ObjectName);
                    Assert.Same(listed, Assert.Single(RoomObjects<BRoom>(story)));
                    Assert.Equal(expected, Assert.Single(RoomObjects<BRoomText>(story)).TextProps.Text);
                    Assert.Same(listed, listed.FindChildText().Parent);
                    Assert.Same(listed, Assert.Single(RoomObjects<Torvolio.CaltaRa.Elements.BaseFloor>(story)).Room);
                }
            });
        }

        /// <summary>Six walls drawn round an L, 10 by 10 on their centre lines with a leg 4 and an arm 5 wide: the room
        /// has the inside outline's area and, as a rectangular room, that area times its clear height of 2.6 (the
        /// story's 2.8 less floor slab and ceiling) as its volume. (The room's solid turned its faces by the outline's
        /// centre, which lies beyond the inner corner's face: that face stood inward and the volume came out short.)</summary>
        [Fact]
        public void AnLShapedRoomsVolumeIsItsAreaTimesItsClearHeight()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = UndoTests.StartWallTool(window);
                foreach (double[] corner in new[] { new[] { 0.0, 0 }, new[] { 10.0, 0 }, new[] { 10.0, 4 }, new[] { 5.0, 4 }, new[] { 5.0, 10 }, new[] { 0.0, 10 }, new[] { 0.0, 0 } })
                    ProgramWindow.Point(corner[0], corner[1]);
                ProgramWindow.Key(view, Keys.Escape);
                BRoom room = Assert.Single(AECManager.GetStoryFromFoil(CyApp.ActiveDocument, view.ActiveFoil).Rooms.Cast<BRoom>());
                double area = 9.635 * 3.635 + 4.635 * 6;
                Assert.Equal(area, room.GetArea(), 6);
                Assert.Equal(area * 2.6, room.GetVolume(), 6);
            });
        }

        /// <summary>The mouse left to rest in the plan shows the tooltip of what is under it: inside a closed room the
        /// floor slab's, its kind, the room's name and the layer on lines of their own (the texts' &lt;br/&gt;); on
        /// the end of a selected line (drawn with the 2D graphics' Line tool below the room) the hint to drag it. Nothing
        /// showed them.</summary>
        [Fact]
        public void TheMouseRestingOverAnObjectOrADragPointShowsItsTooltip()
        {
            ProgramWindow.Run(window =>
            {
                BRoom room = DrawRoom(window);
                View2D view = (View2D)window.ActiveMdiChild;
                ProgramWindow.Key(view, Keys.Escape);
                string nl = System.Environment.NewLine;
                Assert.Equal("Floor," + nl + room.Props.ObjectName + "," + nl + view.ActiveFoil.NameExtended, ProgramWindow.Rest(view, 150, 130));

                Infragistics.Win.UltraWinToolbars.UltraToolbarsManager bars = window.Controls.OfType<Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<Infragistics.Win.UltraWinToolbars.ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<Infragistics.Win.UltraWinToolbars.ToolBase>().Single(t => t.SharedProps.Caption == "Line").Key);
                foreach (Vector3 end in new[] { new System.Drawing.Point(100, 320), new System.Drawing.Point(300, 320) }.Select(p => ((ViewMap2D)view.ViewMap).DCtoWC(p)))
                    ProgramWindow.Point(end.x, end.y);
                ProgramWindow.Key(view, Keys.Escape);
                view.Focus();
                ProgramWindow.Mouse(view, "MouseMove", 200, 320, MouseButtons.None);
                ProgramWindow.Click(view, 200, 320);
                Assert.StartsWith("Move point" + nl + "- Click and drag: move freely" + nl, ProgramWindow.Rest(view, 300, 320));
            });
        }

        /// <summary>The objects of a kind on all layers of the story.</summary>
        static List<T> RoomObjects<T>(BStory story)
        {
            return story.Foils.BaseObjectList.Cast<BFoil>().SelectMany(f => f.BaseObjectList.Cast<object>().OfType<T>()).ToList();
        }

        /// <summary>A new document whose plan holds four walls drawn as a closed room; the room found in its story.</summary>
        static BRoom DrawRoom(MDIParent window)
        {
            View2D view = UndoTests.StartWallTool(window);
            ViewMap2D map = (ViewMap2D)view.ViewMap;
            Vector3[] corners = new[] { new System.Drawing.Point(100, 100), new System.Drawing.Point(300, 100),
                new System.Drawing.Point(300, 250), new System.Drawing.Point(100, 250) }.Select(p => map.DCtoWC(p)).ToArray();
            foreach (Vector3 corner in corners.Concat(new[] { corners[0] }))
                ProgramWindow.Point(corner.x, corner.y);
            ProgramWindow.Key(view, Keys.Escape);
            return Assert.Single(AECManager.GetStoryFromFoil(CyApp.ActiveDocument, view.ActiveFoil).Rooms.Cast<BRoom>());
        }
    }
}
