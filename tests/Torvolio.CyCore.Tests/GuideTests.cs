using System.Linq;
using Torvolio.CyCore.Guides;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class GuideTests
{
    static void Points(params double[] xy)
    {
        for (int i = 0; i < xy.Length; i += 2)
            ProgramWindow.Point(xy[i], xy[i + 1]);
    }

    /// <summary>Guides > range, perpendicular: the perpendicular from a point ends at its foot on the line of two
    /// others; Guides > circle, inscribed: the circle inscribed in the 3-4-5 triangle has centre (1,1), radius 1;
    /// one Undo takes one construction.</summary>
    [Fact]
    public void GuideToolBuildsPerpendicularAndInscribedCircle()
    {
        ProgramWindow.Run(window =>
        {
            Document doc = Docs.New(window, out BFoil foil);
            window.InvokeToolClickEvent("GuideRange");
            window.InvokeToolClickEvent("GuideHow5");
            Points(0, 0, 4, 0, 1, 3);
            BGuide guide = foil.BaseObjectList.OfType<BGuide>().Single();
            Assert.Equal(new Vector3(1, 3, 0), guide.P1);
            Assert.Equal(new Vector3(1, 0, 0), guide.P2);

            doc.ToolStack.AbortAllTools();
            window.InvokeToolClickEvent("GuideCircle");
            window.InvokeToolClickEvent("GuideCircleHow4");
            Points(0, 0, 4, 0);
            Assert.Empty(foil.BaseObjectList.OfType<BGuideEllipse>());
            Points(0, 3);
            var ellipse = foil.BaseObjectList.OfType<BGuideEllipse>().Single().Ellipse;
            Assert.Equal(new Vector3(1, 1, 0), ellipse.Center);
            Assert.Equal(1, ellipse.RadiusX, 9);
            Assert.Equal(1, ellipse.RadiusY, 9);

            doc.ToolStack.AbortAllTools();
            window.InvokeToolClickEvent("Undo");
            Assert.Empty(foil.BaseObjectList.OfType<BGuideEllipse>());
            Assert.Same(guide, foil.BaseObjectList.OfType<BGuide>().Single());
        });
    }
}
