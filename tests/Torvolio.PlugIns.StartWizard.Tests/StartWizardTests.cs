using System.Linq;
using FenviVan.MelvaTix.Elements.Roof;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.PlugIns.StartWizard.Tests
{
    public class StartWizardTests
    {
        /// <summary>Start > New project in a plan view of a new document: the project wizard is gone through with its
        /// proposals (Next to Finish), its contour tool takes the plan's place, and the story holds the plan's walls
        /// with a roof on them.</summary>
        [Fact(Skip = "Finish opens a 3D view when the document has none, and no 3D view opens here: its view map names its renderer by a hidden string, which stays undecoded (the exception is logged, so no contour tool starts)")]
        public void TheProjectWizardBuildsThePlansWallsAndRoof()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool start = toolbars.Toolbars["PlugInMenubar"].Tools.OfType<PopupMenuTool>().Single(t => t.SharedProps.Caption == "Start");
                ToolBase newProject = start.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "New project");
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => window.InvokeToolClickEvent(newProject.Key));
                ProgramWindow.Point(0, 0);

                BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);
                BStory story = environment.CurrentBuilding.Stories.Cast<BStory>().First();
                Assert.NotEmpty(environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseWall)));
                Assert.NotEmpty(environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseRoofShape), true));
            });
        }
    }
}
