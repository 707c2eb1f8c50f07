using System;
using System.Linq;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class MeasuringTests
{
    /// <summary>The polygon measuring with text, started on the active 2D view, writes the length of the clicked
    /// path into the drawing when a double click ends it; a path back to its start gets its area too.</summary>
    [Theory]
    [InlineData(new double[] { 0, 0, 3, 4 }, "5.000 m")]
    [InlineData(new double[] { 0, 0, 4, 0, 4, 3, 0, 3, 0, 0 }, "14.000 m\n12.00 m\u00B2")]
    public void PolygonMeasuringWritesLengthAndArea(double[] xy, string text)
    {
        GlobalConfig.Initialize();
        new UnitSettings().CopyValuesTo(Application.Settings.Unit);
        Document doc = Docs.New(out BFoil foil);
        using (var control = new View2DControl { Document = doc })
        {
            IView view = MainWindow.View = control.ViewMap.View;
            view.ActiveFoil = foil;
            doc.AddFoil(view.ViewMap.ViewFoil = new BView2D(view, doc, "Plan", new WorkingPlane("Plan")), true);
            try
            {
                Measuring.Measuring.OnMeasuringHow5Click(view);
                var tool = doc.ToolStack.Peek();
                for (int i = 0; i < xy.Length; i += 2)
                {
                    tool.CurrentTransferPoint = new Vector3(xy[i], xy[i + 1], 0);
                    tool.TransferPoint();
                }
                doc.ToolStack.OnDoubleClick(view, EventArgs.Empty, (IViewMapGeo)view.ViewMap);
                Assert.Equal(text, foil.BaseObjectList.OfType<BText>().Single().TextProps.Text);
            }
            finally
            {
                MainWindow.View = null;
                doc.ToolStack.AbortAllTools();
            }
        }
    }
}
