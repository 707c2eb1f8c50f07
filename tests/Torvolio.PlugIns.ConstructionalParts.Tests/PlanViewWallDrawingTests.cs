using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;

namespace Torvolio.PlugIns.ConstructionalParts.Tests
{
    /// <summary>Walls as the plan view draws them.</summary>
    public class PlanViewWallDrawingTests
    {
        /// <summary>"Point by point" (0,0), (6,0), (6,4.5): the plan view draws the first wall's two faces, half its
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

        /// <summary>A free-standing inner wall (0.8,3.5)-(2,3.5) in a room of outer walls (7.5 m x 5.5 m): the plan shows it
        /// as the room's walls, the room's floor drawn under the walls, along the wall's centre line the colour of the front
        /// wall's inside, not the floor's hatch.</summary>
        [Fact]
        public void ThePlanViewDrawsAFreeStandingWallInARoom()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = ConstructionalPartsTests.NewDocument(window);
                ConstructionalPartsTests.ClickPlugInTool(window, view, "WallOuter", "WallHow1");
                double[] xy = { 0, 0, 7.5, 0, 7.5, 5.5, 0, 5.5, 0, 0 };
                for (int i = 0; i < xy.Length; i += 2)
                    ProgramWindow.Point(xy[i], xy[i + 1]);
                ProgramWindow.Key(view, Keys.Escape);
                ConstructionalPartsTests.ClickPlugInTool(window, view, "WallCarryingInner", "WallHow1");
                ProgramWindow.Point(0.8, 3.5);
                ProgramWindow.Point(2, 3.5);
                ProgramWindow.Key(view, Keys.Escape);
                // the plan draws its objects in this order: the floor first, under every wall
                BaseObjectV2DObjectListDictionary drawn = ((ViewMan2D)view.ViewMap.ViewMan).ObjectV2DDictionary;
                BaseFloor floor = Assert.Single(ConstructionalPartsTests.Inserted<Torvolio.CaltaRa.Model.BRoom>(view)).Floor;
                Assert.All(ConstructionalPartsTests.Inserted<BaseWall>(view), w => Assert.True(drawn.IndexOfKey(w) > drawn.IndexOfKey(floor)));
                using (Bitmap shot = ProgramWindow.Screenshot(view))
                {
                    ViewMapGeo map = (ViewMapGeo)view.ViewMap;
                    Point inside = map.WCtoDC(new Vector3(3.75, 0, 0)), from = map.WCtoDC(new Vector3(0.9, 3.5, 0)), to = map.WCtoDC(new Vector3(1.9, 3.5, 0));
                    for (int x = from.X; x <= to.X; x++)
                        Assert.Equal(shot.GetPixel(inside.X, inside.Y), shot.GetPixel(x, from.Y));
                }
            });
        }
    }
}
