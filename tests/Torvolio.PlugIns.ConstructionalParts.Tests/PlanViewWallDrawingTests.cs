using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath.Geo2D;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;

namespace Torvolio.PlugIns.ConstructionalParts.Tests
{
    /// <summary>Walls as the plan view draws them.</summary>
    public class PlanViewWallDrawingTests
    {
        /// <summary>"Multi two points" (0,0), (6,0), (6,4.5): the plan view draws the first wall's two faces, half its
        /// thickness on either side of its centre line. (The wall's drawing marks its lines visible under a name that
        /// the view did not read, so the plan showed nothing of the walls.)</summary>
        [Fact]
        public void ThePlanViewDrawsBothFacesOfAWall()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                ConstructionalPartsTests.ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(6, 0);
                ProgramWindow.Point(6, 4.5);
                ProgramWindow.Key(view, Keys.Escape);
                BaseWall wall = ConstructionalPartsTests.Inserted<BaseWall>(view).Single(w => w.CenterLine.p2.y == 0);
                List<Line2> drawn = ((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary[wall].Cast<V2DObject>()
                    .OfType<V2DLine>().Where(l => l.Visible).Select(l => l.Line).ToList();
                foreach (double y in new[] { -wall.Thickness / 2, wall.Thickness / 2 })
                    Assert.Contains(drawn, l => Math.Abs(l.p1.y - y) < 1e-6 && Math.Abs(l.p2.y - y) < 1e-6 && Math.Abs(l.p2.x - l.p1.x) > 5.5);
            });
        }
    }
}
