using System;
using System.Linq;
using Torvolio.CyCore.Text;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class MeasuringTests
{
    /// <summary>The polygon measuring with text of the window, in a plan view, writes the length of the clicked path
    /// into the drawing when a double click ends it; a path back to its start gets its area too.</summary>
    [Theory]
    [InlineData(new double[] { 0, 0, 3, 4 }, "5.000 m")]
    [InlineData(new double[] { 0, 0, 4, 0, 4, 3, 0, 3, 0, 0 }, "14.000 m\n12.00 m\u00B2")]
    public void PolygonMeasuringWritesLengthAndArea(double[] xy, string text)
    {
        ProgramWindow.Run(window =>
        {
            Document doc = Docs.New(window, out BFoil foil);
            IView view = (IView)window.ActiveMdiChild;
            window.InvokeToolClickEvent("MeasuringDistancePolygonText");
            for (int i = 0; i < xy.Length; i += 2)
                ProgramWindow.Point(xy[i], xy[i + 1]);
            doc.ToolStack.OnDoubleClick(view, EventArgs.Empty, (IViewMapGeo)view.ViewMap);
            Assert.Equal(text, foil.BaseObjectList.OfType<BText>().Single().TextProps.Text);
        });
    }

    /// <summary>The cumulative measure along a line is placed by the window's command with four clicks (its two
    /// points, the position of its line, the point of the chain).</summary>
    [Fact]
    public void CumulativeMeasureAlongALineIsPlaced()
    {
        ProgramWindow.Run(window =>
        {
            Document doc = Docs.New(window, out BFoil foil);
            window.InvokeToolClickEvent("CumulativeMeasurementHow1");
            ProgramWindow.Point(0, 0);
            ProgramWindow.Point(4, 0);
            ProgramWindow.Point(0, 1);
            ProgramWindow.Point(4, 1);
            Assert.Single(doc.DocumentGroup.BaseObjectList.Cast<BFoil>().SelectMany(f => f.BaseObjectList.OfType<Measurement.BMeasureCumulative>()));
        });
    }
}
