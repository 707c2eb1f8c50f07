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
        /// <summary>Four walls of a closed room drawn in a plan view ("Multi two points" of the wall tool), taken
        /// by a selection rectangle and deleted with the Delete tool: Undo brings the four back where they were,
        /// each joined to its two neighbours again, and Redo deletes them again (a second Redo, with nothing left to
        /// redo, does nothing).</summary>
        [Fact]
        public void DeletedWallsComeBackWithUndoAndGoAgainWithRedo()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                ViewMap2D map = (ViewMap2D)view.ViewMap;

                UltraToolbarsManager bars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Constructional parts").Key);
                window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Wall tool").Key);
                window.InvokeToolClickEvent(bars.Toolbars["How"].Tools.Cast<ToolBase>()
                    .First(t => t.SharedProps.Caption == "Multi two points" && t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).Key);
                Vector3[] corners = new[] { new System.Drawing.Point(100, 100), new System.Drawing.Point(300, 100),
                    new System.Drawing.Point(300, 250), new System.Drawing.Point(100, 250) }.Select(p => map.DCtoWC(p)).ToArray();
                foreach (Vector3 corner in corners.Concat(new[] { corners[0] }))
                    ProgramWindow.Point(corner.x, corner.y);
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

        static List<BaseWall> Walls(View2D view)
        {
            return view.ActiveFoil.BaseObjectList.Cast<object>().OfType<BaseWall>().ToList();
        }

        static string Line(BaseWall wall)
        {
            return wall.CenterLine.p1 + " " + wall.CenterLine.p2;
        }
    }
}
