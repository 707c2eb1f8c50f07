using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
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
        /// document of the window, a sheet of A3 at 1:100 is made as the plan tool makes it (its border 42 x 29.7 drawing units) and
        /// a 10 x 6 frame is placed on it as the add tool does: the frame shows a top view at fixed scale, so its
        /// view port is the frame times the view's scale (50) over the sheet's (100): 5 x 3.</summary>
        [Fact]
        public void SheetTakesAViewFrameWhoseViewPortFollowsTheScales()
        {
            ProgramWindow.Run(window =>
            {
                Assert.False(CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is PlanComposition).Initialized);
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                var props = new BasePropertiesCollList(null, 2);
                props.Add(new ViewPlanProperties { ObjectName = "Sheet", Scale = 100 });
                props.Add(new ViewPlanSheetProperties { SheetSize = new System.Drawing.SizeF(0.42f, 0.297f) });
                IView view = PlanComposition.CreatePlanView(doc, props);
                var sheet = (ViewMapPlan)view.ViewMap;
                var foil = (BViewPlan)sheet.ViewFoil;
                Assert.Equal(42.0, foil.PlanWidth, 4);
                Assert.Equal(29.7, foil.PlanHeight, 4);

                var frame = new BPlanChild2D(doc, new Vector3(5, 5, 0), new Vector3(15, 11, 0), sheet);
                doc.InsertExclusively(frame, sheet, "Add");
                Assert.Contains(frame, foil.BaseObjectList.Cast<object>());
                BViewPlanChild childFoil = doc.DocumentGroup.BaseObjectList.OfType<BViewPlanChild>().Single();
                Assert.Same(childFoil, frame.ViewMapChild.ViewFoil);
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
