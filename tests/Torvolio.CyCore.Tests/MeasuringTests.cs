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

    /// <summary>A measure through picked points split by its task into single measures: Undo takes back the removal
    /// of the measure first, then the single measures.</summary>
    [Fact]
    public void SplitMeasureIsUndoneStepByStep()
    {
        ProgramWindow.Run(window =>
        {
            Document doc = Docs.New(window, out BFoil foil);
            window.InvokeToolClickEvent("MultiMeasurementHow2");
            ProgramWindow.Point(0, 0);
            ProgramWindow.Point(2, 0);
            ProgramWindow.Point(5, 0);
            ProgramWindow.Key((System.Windows.Forms.Control)window.ActiveMdiChild, System.Windows.Forms.Keys.Return);
            ProgramWindow.Point(0, 1);
            Func<Measurement.BMeasure[]> measures = () => doc.DocumentGroup.BaseObjectList.Cast<BFoil>().SelectMany(f => f.BaseObjectList.OfType<Measurement.BMeasure>()).ToArray();
            Measurement.BMeasure multi = Assert.Single(measures());
            var tasks = new Collections.CustomTaskList();
            Assert.True(multi.AddCustomTasks(tasks));
            ((CustomTask)tasks[0]).OnClick(multi, EventArgs.Empty);
            Assert.Equal(2, measures().Count(m => m.Type == Measurement.MeasureType.Single));
            window.InvokeToolClickEvent("Undo");
            Assert.Equal(3, measures().Length);
            window.InvokeToolClickEvent("Undo");
            Assert.Same(multi, Assert.Single(measures()));
        });
    }
}
