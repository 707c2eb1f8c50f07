using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FenviVan.MelvaTix.Elements.Roof;
using ProjectWizard;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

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

        /// <summary>
        /// Two stories of 2.5 under a ridge at 8: the top story, at level 2.5, is raised up to the ridge, 5.5 high (it
        /// was 8 high, measured from the ground story's level, and stood far above the ridge).
        /// </summary>
        [Fact]
        public void TheTopStoryIsRaisedUpToTheRidge()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                NewPlanData plan = new NewPlanData();
                plan.RoomType = RoomType.Rectangle;
                plan.Height = 2.5;
                NewStoryData stories = new NewStoryData();
                stories.StoryData[0].Height = plan.Height;
                stories.StoryData.Add(new StoryInfo("2", plan.Height));
                NewRoofData roof = new NewRoofData();
                roof.RoofType = RoofWizardType.Flat;
                roof.RidgeHeight = 8;

                StartWizard.InsertPlan(new Vector3(), plan.BuildOutline(true), plan, stories, roof, null);

                BBuilding building = AECManager.GetEnvironment(Application.ActiveDocument).CurrentBuilding;
                Assert.Equal(2, building.Stories.Count);
                Assert.Equal(8 - 2.5, building.Stories[1].Height, 6);
            });
        }

        /// <summary>
        /// Start > New project with the L-shape (left) of lengths 10, 4, 5 and 6 and walls 0.3 thick under the roof
        /// step's hipped roof: the ground floor's room and its floor slab have the inside outline's area, 9.4 x 3.4 +
        /// 5.4 x 5. (The roof's planes held over the whole outline: those of the inner corner's walls reached on under
        /// the other wing, down through the ground floor, and cut its room and slab.)
        /// </summary>
        [Fact]
        public void AnLShapedPlansRoomAndFloorSlabHaveTheInsideArea()
        {
            ProgramWindow.Run(window =>
            {
                while (Application.ActiveDocument != null)
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = form as CyWizard;
                    if (wizard == null)
                        return ProgramWindow.Confirm(form);
                    Func<string, Control> field = name => wizard.Controls.Find(name, true).FirstOrDefault();
                    ProgramWindow.AllControls(wizard).OfType<CheckBox>().Where(c => c.Name == "chk3DView").ToList().ForEach(c => c.Checked = false);
                    if (field("optsetRoomType") is Infragistics.Win.UltraWinEditors.UltraOptionSet types && types.Visible)
                        types.CheckedIndex = (int)RoomType.LShapedLeft;
                    if (field("numL1") is Control first && first.Visible)
                    {
                        string[] names = { "numL1", "numL2", "numL3", "numL4", "numWallDepth" };
                        double[] values = { 10, 4, 5, 6, 0.3 };
                        for (int i = 0; i < names.Length; i++)
                            ((Torvolio.CyGUI.Controls.NumericEditor)field(names[i])).Value = values[i];
                    }
                    return wizard.btnNext;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuLoadProject").ToString()));

                Assert.Equal(Tool.Result.Finish, ProgramWindow.Point(0, 0));
                BRoom room = (BRoom)Assert.Single(AECManager.GetEnvironment(Application.ActiveDocument).CurrentBuilding.Stories[0].Rooms);
                Assert.Equal(9.4 * 3.4 + 5.4 * 5, room.GetArea(), 6);
                Assert.Equal(9.4 * 3.4 + 5.4 * 5, room.Floor.GetArea(), 6);
            });
        }

        /// <summary>
        /// Start > New project with the pitch roof chosen on the roof step of a plain (no hall) building: the roof's
        /// pitched side gets the normal pitch of 45 degrees (the field loaded the hall pitch, 15 degrees).
        /// </summary>
        [Fact]
        public void APitchRoofGetsTheNormalPitch()
        {
            ProgramWindow.Run(window =>
            {
                while (Application.ActiveDocument != null)
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = form as CyWizard;
                    if (wizard == null)
                        return ProgramWindow.Confirm(form);
                    List<Control> controls = ProgramWindow.AllControls(wizard).ToList();
                    controls.OfType<CheckBox>().Where(c => c.Name == "chk3DView").ToList().ForEach(c => c.Checked = false);
                    controls.OfType<RadioButton>().Where(c => c.Name == "optPitchRoof").ToList().ForEach(c => c.Checked = true);
                    return wizard.btnNext;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuLoadProject").ToString()));

                Assert.Equal(Tool.Result.Finish, ProgramWindow.Point(0, 0));
                BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);
                BaseRoofShape roof = (BaseRoofShape)Assert.Single(environment.GetObjects(ObjectSearchScope.GivenObject, environment.CurrentBuilding.Stories[1], typeof(BaseRoofShape), true));
                List<RoofSection> sections = roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().Select(s => (RoofSection)s.SectionProperties.Data).ToList();
                // the other sides stand upright
                RoofSection pitched = Assert.Single(sections, s => s.RoofCreases[0].Pitch < Math.PI / 2 - 1e-6);
                Assert.Equal(Math.PI / 4, pitched.RoofCreases[0].Pitch, 6);
            });
        }

        /// <summary>
        /// "Don't show again" ticked in the start dialog (Start > Select project) is what the settings read at the
        /// next start.
        /// </summary>
        [Fact]
        public void TheStartDialogsDontShowAgainIsReadAtTheNextStart()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering(form =>
                {
                    ProgramWindow.AllControls(form).OfType<CheckBox>().Single(c => c.Name == "chkHideDialog").Checked = true;
                    return form.CancelButton as Button;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuSelectProjects").ToString()));

                AppSettings next = new AppSettings();
                next.ReadDefaults_1();
                Assert.False(next.Message.MessageStates[StartWizard.ShowWizardMessageId]);
            });
        }

        /// <summary>
        /// The start dialog, opened as Start > Select project opens it: its picture, last projects, "New project",
        /// "Training videos", "Do not show at start" and "Close" lie inside it, none over another (all stood at its
        /// corner, the buttons under the last projects' panel and the picture).
        /// </summary>
        [Fact]
        public void TheStartDialogsButtonsCanBeSeenAndClicked()
        {
            ProgramWindow.Run(window =>
            {
                List<string> misplaced = new List<string>();
                List<string> shown = ProgramWindow.Answering(form =>
                {
                    ProgramWindow.Misplaced(form, misplaced);
                    return form.CancelButton as Button;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuSelectProjects").ToString()));

                Assert.StartsWith("Start:", Assert.Single(shown));
                Assert.True(misplaced.Count == 0, string.Join("\n", misplaced));
            });
        }

        /// <summary>
        /// Start > New project without a 3D view and without an open document: the steps are numbered 2 to 4 of 4,
        /// the floor plan step with its default values reports no error, the roof step previews the roof on the plan's
        /// walls (the ground, three faces along each wall and the roof) without an error in the program's log, and
        /// after Finish a click places the plan: four walls in the first story, drawn in the project's plan as the wall
        /// tool's are, and the hipped roof on the story the roof step adds, which has
        /// its room. The north arrow is turned and back in the plan. (The project opened in a thermal bridge detail
        /// view, which shows none of the building; the attic got no floor for its room and the arrow was taken out of
        /// the plan and lost. The preview roof's edges had no link to the surfaces next to them, so its hip rafters
        /// failed; built, a sawn hip rafter, a node of two materials, failed the preview.) A gable roof chosen on the
        /// roof step is placed with two gable ends and two pitched sides, each with its crease (its pitched sides got
        /// no crease, so its preview failed and no roof was placed).
        /// </summary>
        [Theory]
        [InlineData("optHippedRoof", 0)]
        [InlineData("optGableEnd", 2)]
        public void TheProjectWizardsFinishPlacesWallsAndRoofOfThePlan(string roofType, int gableEnds)
        {
            ProgramWindow.Run(window =>
            {
                while (Application.ActiveDocument != null)
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                List<string> pages = new List<string>();
                int roofPreview = 0;
                string log = Torvolio.PrilaZo.LogFileWriter.GetLogFileName();
                long logged = File.Exists(log) ? new FileInfo(log).Length : 0;
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = form as CyWizard;
                    if (wizard == null)
                        return ProgramWindow.Confirm(form);
                    CyWizardPage page = ProgramWindow.AllControls(wizard).OfType<CyWizardPage>().Single();
                    List<Control> controls = ProgramWindow.AllControls(page).ToList();
                    controls.OfType<CheckBox>().Where(c => c.Name == "chk3DView").ToList().ForEach(c => c.Checked = false);
                    pages.Add(page.Text + string.Concat(controls.OfType<Label>().Where(l => l.Name.StartsWith("lblError")).Select(l => l.Text)));
                    if (page is NewRoofPage)
                        controls.OfType<RadioButton>().Single(c => c.Name == roofType).Checked = true;
                    if (page is NewRoofPage)
                        roofPreview = ((NewRoofPage)page).Preview.CurrentObject.ChildCount;
                    return wizard.btnNext;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuLoadProject").ToString()));

                Assert.Equal(new[] { "Project", "Step 2 of 4: Project settings", "Step 3 of 4: Floor plan", "Step 4 of 4: Roof" }, pages);
                Assert.Equal(1 + 3 * 4 + 1, roofPreview);
                Assert.DoesNotContain("Exception", File.ReadAllText(log).Substring((int)logged));
                Assert.Equal(Tool.Result.Finish, ProgramWindow.Point(0, 0));
                BEnvironment environment = AECManager.GetEnvironment(Application.ActiveDocument);
                BBuilding building = environment.CurrentBuilding;
                BaseObjectCollList walls = environment.GetObjects(ObjectSearchScope.GivenObject, building.Stories[0], typeof(BaseWall));
                Assert.Equal(4, walls.Count);
                BaseRoofShape roof = (BaseRoofShape)Assert.Single(environment.GetObjects(ObjectSearchScope.GivenObject, building.Stories[1], typeof(BaseRoofShape), true));
                List<RoofSection> sections = roof.FindChildren(typeof(BaseRoofSection), false).Cast<BaseRoofSection>().Select(s => (RoofSection)s.SectionProperties.Data).ToList();
                Assert.Equal(4, sections.Count);
                Assert.All(sections, s => Assert.Single(s.RoofCreases));
                Assert.Equal(gableEnds, sections.Count(s => s.Type == RoofSectionType.GableEnd));
                Assert.Single(building.Stories[1].Rooms);
                ViewMan2D plan = (ViewMan2D)Application.ActiveView.ViewMap.ViewMan;
                foreach (BaseWall wall in walls)
                    Assert.Contains(plan.ObjectV2DDictionary[wall]?.Cast<V2DObject>() ?? Enumerable.Empty<V2DObject>(), l => l is V2DLine && l.Visible);
                BNorthArrow arrow = BNorthArrow.FindNorthArrow(Application.ActiveDocument);
                Assert.True(plan.ObjectV2DDictionary.ContainsKey(arrow));
            });
        }
    }
}
