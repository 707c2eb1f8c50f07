using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyMath;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PrilaZo;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.QuantitySurvey.Tests
{
    /// <summary>The start as Main runs it; the window (IMDIParent) takes every call and does nothing;
    /// a new document as NewDocument makes it, made the active one as activating its view does.</summary>
    class MainWindow : RealProxy
    {
        MainWindow() : base(typeof(IMDIParent)) { }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            Type t = ((MethodInfo)call.MethodBase).ReturnType;
            return new ReturnMessage(t.IsValueType && t != typeof(void) ? Activator.CreateInstance(t) : null, null, 0, null, call);
        }

        static bool started;

        public static BStory NewDocument()
        {
            if (!started)
            {
                started = true;
                GlobalConfig.Initialize();
                VersionResources.Initialize();
                PrilaZo.IO.IOManager.Initialize();
                GlobalConfig.ReadExeConfigFile();
                Application.Initialize();
                Application.RegisterCoreBaseObjectTypes();
                Application.RegisterCoreBaseProperties();
                CyVisu.Public.SceneManager.StartupInitialize();
                Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
                AECManager.Initialize();
            }
            var doc = new Document();
            Application.DocList.Add(doc);
            doc.AddFoil(new BFoilInternal(doc, "Work", new WorkingPlane("Work")), true);
            doc.AddFoil(new BFoilShell(doc, new WorkingPlane("Shell")), true);
            doc.DocUndoManager.Activate();
            typeof(DocumentManager).GetMethod("OnDocumentCreated", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(Application.DocManager, new object[] { new DocumentEventArgs(doc) });
            typeof(Application).GetField("_activeDoc", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, doc);
            return AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
        }
    }

    public class QuantitySurveyTests
    {
        /// <summary>The host finds and creates the plug-in from the plug-in folder; its Initialize refuses
        /// this host, whose application guid is not the one the plug-in asks for.</summary>
        [Fact]
        public void HostCreatesThePlugInWhoseHostCheckRefusesThisApplication()
        {
            MainWindow.NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(QuantitySurvey).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.QuantitySurvey.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(QuantitySurvey).FullName);
                Assert.Equal("Quantity survey", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.False(data.Initialized);
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>The survey's entry of a 5 m outer wall (inserted as the wall tool does) lists its volume:
        /// length times thickness times height.</summary>
        [Fact]
        public void WallEntryListsTheWallsVolume()
        {
            BStory story = MainWindow.NewDocument();
            Document doc = story.Document;
            BasePropertiesCollList props = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)WallType.Outer);
            if (props.Count == 0)
            {
                props.Add(new BaseWallProperties(typeof(BaseWall), (int)WallType.Outer, false));
                props.Add(new BaseLayoutProperties(typeof(BaseWall), (int)WallType.Outer, false));
            }
            var wallProps = (BaseWallProperties)props.GetTypedObject(typeof(BaseWallProperties));
            if (wallProps.Materials.Count == 0)
                wallProps.CreateDefaultMaterials();
            // the layer's material, as the material catalog gives it
            var layout = (BaseLayoutProperties)props.GetTypedObject(typeof(BaseLayoutProperties));
            layout.Materials.Clear();
            layout.Materials.Add(new AECMaterial("Brick", "B1"));
            var wall = new BaseWall(doc, story, new Vector3(0, 0, 0), new Vector3(5, 0, 0), 0, 0, props);
            doc.Insert(wall, story.CurrentFoil, "Wall");

            var node = (QuantityNode)QuantitySurvey.GetElementList().Single(n => n.Type == typeof(BaseWall));
            node.GetQuantities(wall);

            string volume = ((Unit)GlobalConfig.Units[(int)UnitType.Volume].Clone()).FormatValue(5 * wall.Thickness * wall.Height, false);
            Assert.Equal(volume, node.OutDataList.Single(i => i.Text == "Volume").Content);
        }
    }
}
