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

                Entry(view, "Change wall dir").PerformClick();
                Assert.True(wall.CenterLine.p1.GetDistanceTo(new Vector3(6, 0, 0)) < 1e-6, "wall from " + wall.CenterLine.p1);
                Assert.True(wall.CenterLine.p2.GetDistanceTo(new Vector3(0, 0, 0)) < 1e-6, "wall to " + wall.CenterLine.p2);

                Assert.Single(ProgramWindow.Answering(form => ProgramWindow.Confirm(form), Entry(view, "Change layout").PerformClick));
                Assert.Equal(wall.Thickness, inner.Thickness, 6);
            });
        }
    }
}
