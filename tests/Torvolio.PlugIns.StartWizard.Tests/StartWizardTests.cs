using System;
using System.Linq;
using System.Reflection;
using FenviVan.MelvaTix.Elements.Roof;
using ProjectWizard;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.PlugIns.StartWizard.Tests
{
    public class StartWizardTests
    {
        /// <summary>
        /// The wizard's finish (the contour tool's point) on a new document in the program's window: the plan's
        /// walls stand in the story and the hipped roof on it has one section per edge.
        /// </summary>
        [Fact]
        public void FinishBuildsWallsStoriesAndRoofOfThePlan()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;

                // the data as the plan and roof pages leave it
                NewPlanData plan = new NewPlanData();
                plan.RoomType = RoomType.Rectangle;
                plan.Height = 2.5;
                NewStoryData stories = new NewStoryData();
                stories.StoryData[0].Height = plan.Height;
                NewRoofData roof = new NewRoofData();
                roof.StoryIndex = 0;
                Poly2 outline = plan.BuildOutline(true);
                for (int i = 0; i < outline.Points.Count; i++)
                    roof.SectionPropertiesList.Add(new RoofSectionCreases(RoofSectionType.Hipped, true));

                StartWizard.InsertPlan(new Vector3(), outline, plan, stories, roof, null);

                BEnvironment environment = AECManager.GetEnvironment(doc);
                BBuilding building = environment.CurrentBuilding;
                Assert.Single(building.Stories);
                Assert.Equal(4, environment.GetObjects(ObjectSearchScope.GivenObject, building.Stories[0], typeof(BaseWall)).Count);
                // the walls close the plan's room
                Assert.Single(building.Stories[0].Rooms);
                BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.GivenObject, building.Stories[0], typeof(BaseRoofShape), true);
                BaseRoofShape roofShape = Assert.IsAssignableFrom<BaseRoofShape>(Assert.Single(roofs));
                Assert.Equal(4, roofShape.FindChildren(typeof(BaseRoofSection), false).Count);
            });
        }
    }
}
