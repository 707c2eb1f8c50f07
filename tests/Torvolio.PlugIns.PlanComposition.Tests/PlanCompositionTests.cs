using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyMath;
using Torvolio.PlugIns.PlanComposition.Plan;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.PlanComposition.Tests
{
    public class PlanCompositionTests
    {
        /// <summary>The plug-in the program loaded refuses this application (its AppGuid check); behind it, in a new
        /// document of the window, its plan tool opens a sheet view (1:100 chosen in its properties dialog) and
        /// its 2D frame tool takes the corners of a 10 x 6 frame: the frame shows a top view at 1:50, so its view port
        /// is the frame times 50 over the sheet's 100: 5 x 3.</summary>
        [Fact]
        public void ThePlanToolsMakeASheetWithAViewFrame()
        {
            ProgramWindow.Run(window =>
            {
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is PlanComposition);
                Assert.False(data.Initialized);
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                ProgramWindow.Answering(form =>
                {
                    foreach (ComboBox scale in ProgramWindow.AllControls(form).OfType<ComboBox>().Where(c => c.Name == "cboScale"))
                        scale.SelectedItem = "1:100";
                    return ProgramWindow.Confirm(form);
                }, () => typeof(PlanComposition).GetMethod("OnPlanTool", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(data.PlugIn, new object[] { Application.ActiveView, Guid.Empty }));
                IView view = Application.ActiveView;
                var foil = (BViewPlan)((ViewMapPlan)view.ViewMap).ViewFoil;
                Assert.Equal(100.0, foil.Scale);

                typeof(PlanComposition).GetMethod("OnPlanChild2DTool", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { view, Guid.Empty });
                ProgramWindow.Point(5, 5);
                ProgramWindow.Point(15, 11);
                BPlanChild2D frame = Assert.Single(foil.BaseObjectList.OfType<BPlanChild2D>());
                Assert.Contains(frame.ViewMapChild.ViewMan, doc.ViewManContainer.Cast<ViewMan>());
                Vector3 min = new Vector3(), max = new Vector3();
                frame.ViewMapChild.GetType().GetMethod("GetViewPort").Invoke(frame.ViewMapChild, new object[] { min, max });
                Assert.Equal(5.0, max.x - min.x, 6);
                Assert.Equal(3.0, max.y - min.y, 6);
                ProgramWindow.Answering("OK", ((Form)view).Close);
            });
        }
    }
}
