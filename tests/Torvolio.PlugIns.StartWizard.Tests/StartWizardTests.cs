using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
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
using Xunit;

namespace Torvolio.PlugIns.StartWizard.Tests
{
    /// <summary>The main window as CyCore sees it (IMDIParent): it takes every call and does nothing.</summary>
    class MainWindow : RealProxy
    {
        MainWindow() : base(typeof(IMDIParent)) { }

        public static void Set()
        {
            if (Application.MDIParent == null) Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            Type type = ((MethodInfo)call.MethodBase).ReturnType;
            object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
            return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
        }
    }

    public class StartWizardTests
    {
        /// <summary>
        /// The wizard's finish (the contour tool's point) on a new document: the plan's walls stand in the story
        /// and the hipped roof on it has one section per edge. (A further story of the story data is added in
        /// the active view, which needs the main window: not here.)
        /// </summary>
        [Fact]
        public void FinishBuildsWallsStoriesAndRoofOfThePlan()
        {
            // the start as Main runs it, up to the building model
            Torvolio.PrilaZo.GlobalConfig.Initialize();
            Torvolio.PrilaZo.VersionResources.Initialize();
            Torvolio.PrilaZo.IO.IOManager.Initialize();
            Torvolio.PrilaZo.GlobalConfig.ReadExeConfigFile();
            Application.Initialize();
            Application.RegisterCoreBaseObjectTypes();
            Application.RegisterCoreBaseProperties();
            MainWindow.Set();
            Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
            AECManager.Initialize();
            Document doc = new Document();
            Application.DocList.Add(doc);
            doc.AddFoil(new BFoilInternal(doc, "Work", new WorkingPlane("Work")), true);
            doc.AddFoil(new BFoilShell(doc, new WorkingPlane("Shell")), true);
            // as the building model does for a new document: environment, building, story, terrain
            typeof(AECManager).GetNestedType("AECManagerDocumentHandling", BindingFlags.NonPublic)
                .GetMethod("OnDocumentCreated").Invoke(null, new object[] { new DocumentEventArgs(doc) });
            typeof(Application).GetField("_activeDoc", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, doc);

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
            BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.GivenObject, building.Stories[0], typeof(BaseRoofShape), true);
            BaseRoofShape roofShape = Assert.IsAssignableFrom<BaseRoofShape>(Assert.Single(roofs));
            Assert.Equal(4, roofShape.FindChildren(typeof(BaseRoofSection), false).Count);
        }
    }
}
