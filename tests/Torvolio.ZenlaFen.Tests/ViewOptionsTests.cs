using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyCore.Guides;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class ViewOptionsTests
    {
        /// <summary>A guide drawn in a plan view (Guides > range, perpendicular) is shown; View > Show guides
        /// takes it out of the view, a second click brings it back.</summary>
        [Fact]
        public void ShowGuidesHidesAndShowsTheDrawnGuides()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                window.InvokeToolClickEvent("GuideRange");
                window.InvokeToolClickEvent("GuideHow5");
                foreach (double[] p in new[] { new[] { 0.0, 0.0 }, new[] { 4.0, 0.0 }, new[] { 1.0, 3.0 } })
                    ProgramWindow.Point(p[0], p[1]);
                CyApp.ActiveDocument.ToolStack.AbortAllTools();
                BGuide guide = view.ActiveFoil.BaseObjectList.OfType<BGuide>().Single();
                ViewMan2D viewMan = (ViewMan2D)view.ViewMap.ViewMan;
                bool shown = CyApp.Settings.Common.ShowGuides;
                Assert.Equal(shown, viewMan.ObjectV2DDictionary.ContainsKey(guide));

                window.InvokeToolClickEvent("ShowGuides");
                Assert.Equal(!shown, CyApp.Settings.Common.ShowGuides);
                Assert.Equal(!shown, viewMan.ObjectV2DDictionary.ContainsKey(guide));
                window.InvokeToolClickEvent("ShowGuides");
                Assert.Equal(shown, viewMan.ObjectV2DDictionary.ContainsKey(guide));
            });
        }

        /// <summary>View > Refresh view repaints the active plan view.</summary>
        [Fact]
        public void RefreshViewRepaintsTheActiveView()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D view = (View2D)window.ActiveMdiChild;
                int paints = 0;
                ((ViewMap2D)view.ViewMap).ViewControl.Paint += (sender, e) => paints++;
                window.InvokeToolClickEvent("RefreshView");
                Assert.True(paints > 0);
            });
        }
    }
}
