using System.Linq;
using Torvolio.CyCore.Guides;
using Torvolio.CyMath;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class GuideTests
{
    static void Click(ToolGuide tool, params double[] xy)
    {
        for (int i = 0; i < xy.Length; i += 2)
        {
            tool.CurrentTransferPoint = new Vector3(xy[i], xy[i + 1], 0);
            tool.TransferPoint();
        }
    }

    /// <summary>The perpendicular from a point ends at its foot on the line of two others; the circle
    /// inscribed in the 3-4-5 triangle has centre (1,1), radius 1; one undo takes one construction.</summary>
    [Fact]
    public void GuideToolBuildsPerpendicularAndInscribedCircle()
    {
        Document doc = Docs.New(out BFoil foil);
        Click(new ToolGuide(doc, foil, ToolGuide.GuideHow.Perpendicular, "GuideRange"), 0, 0, 4, 0, 1, 3);
        BGuide guide = foil.BaseObjectList.OfType<BGuide>().Single();
        Assert.Equal(new Vector3(1, 3, 0), guide.P1);
        Assert.Equal(new Vector3(1, 0, 0), guide.P2);

        var circle = new ToolGuide(doc, foil, ToolGuide.GuideHow.CircleInscribed, "GuideRange");
        Click(circle, 0, 0, 4, 0);
        Assert.Empty(foil.BaseObjectList.OfType<BGuideEllipse>());
        Click(circle, 0, 3);
        var ellipse = foil.BaseObjectList.OfType<BGuideEllipse>().Single().Ellipse;
        Assert.Equal(new Vector3(1, 1, 0), ellipse.Center);
        Assert.Equal(1, ellipse.RadiusX, 9);
        Assert.Equal(1, ellipse.RadiusY, 9);

        doc.DocUndoManager.Undo();
        Assert.Same(guide, Assert.Single(foil.BaseObjectList.Cast<object>()));
    }
}
