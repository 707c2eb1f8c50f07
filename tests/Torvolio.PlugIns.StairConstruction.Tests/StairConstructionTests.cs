using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.StairConstruction.Tests
{
    /// <summary>The start as Main and the window run it, a new document as NewDocument makes it; the window
    /// (IMDIParent) and the view the user draws in (IViewMapGeo) take every call and do nothing.</summary>
    class Model : RealProxy
    {
        Model(Type type) : base(type) { }

        public static T Of<T>() => (T)new Model(typeof(T)).GetTransparentProxy();

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            Type t = ((MethodInfo)call.MethodBase).ReturnType;
            return new ReturnMessage(t.IsValueType && t != typeof(void) ? Activator.CreateInstance(t) : null, null, 0, null, call);
        }

        public static BStory NewDocument()
        {
            PrilaZo.GlobalConfig.Initialize();
            PrilaZo.VersionResources.Initialize();
            PrilaZo.IO.IOManager.Initialize();
            PrilaZo.GlobalConfig.ReadExeConfigFile();
            Application.Initialize();
            Application.RegisterCoreBaseObjectTypes();
            Application.RegisterCoreBaseProperties();
            CyVisu.Public.SceneManager.StartupInitialize();
            Application.MDIParent = Model.Of<IMDIParent>();
            AECManager.Initialize();
            var doc = new Document();
            Application.DocList.Add(doc);
            doc.AddFoil(new BFoilInternal(doc, "Work", new WorkingPlane("Work")), true);
            doc.AddFoil(new BFoilShell(doc, new WorkingPlane("Shell")), true);
            doc.DocUndoManager.Activate();
            typeof(DocumentManager).GetMethod("OnDocumentCreated", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(Application.DocManager, new object[] { new DocumentEventArgs(doc) });
            return AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
        }
    }

    public class StairConstructionTests
    {
        static System.Collections.Generic.IEnumerable<Control> Flatten(Control c) =>
            new[] { c }.Concat(c.Controls.Cast<Control>().SelectMany(Flatten));

        /// <summary>The host finds and initializes the plug-in (stair type and its properties registered); its
        /// two-point tool takes a 3.5 m walking line, the stair dialog with the plug-in's pages is confirmed,
        /// and a 3 m high stair is inserted whose steps follow 2 * rise + going = 0.63: 15 risers of 0.2 on
        /// goings of 0.25.</summary>
        [Fact]
        public void TwoPointToolInsertsAStairWhoseStepsFollowTheRule()
        {
            BStory story = Model.NewDocument();
            Document doc = story.Document;
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(StairConstruction).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.StairConstruction.dll"));
            Application.PlugInHost.CollectPlugIns(dir);
            Application.InitializePlugIns();
            PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(StairConstruction).FullName);
            Assert.True(data.Initialized, string.Join("|", Application.PlugInHost.LoadErrors));

            var tool = new StairTool(doc, story.CurrentFoil, "Stair", null, Tool.ExclusiveMode.Exclusive, StairTool.CursorType.TwoPoints);
            typeof(Tool).GetField("currentViewMap", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(tool, Model.Of<IViewMapGeo>());
            tool.Poly.Points.Add(new Vector3(0, 0, 0));
            tool.Poly.Points.Add(new Vector3(3.5, 0, 0));

            BaseStair stair = null;
            int pages = 0;
            Document.InsertObjectsEventHandler inserted = (d, e) => stair = stair ?? e.Objects.OfType<BaseStair>().FirstOrDefault();
            Document.InsertedObjects += inserted;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                Form dialog = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                if (dialog == null) return;
                timer.Stop();
                pages = dialog.Controls.Cast<Control>().SelectMany(Flatten).Count(c => c.GetType().Assembly.GetName().Name == "Torvolio.PlugIns.StairConstruction");
                dialog.DialogResult = DialogResult.OK;
            };
            timer.Start();
            try
            {
                Assert.Equal(Tool.Result.Done, tool.Finish(false));
            }
            finally
            {
                timer.Stop();
                Document.InsertedObjects -= inserted;
                Directory.Delete(dir, true);
            }

            Assert.True(pages > 0);
            Assert.NotNull(stair);
            var props = (BaseStairProperties)stair.Properties.GetTypedObject(typeof(BaseStairProperties));
            Assert.Equal(story.Height, props.StairHeight, 6);
            Assert.Equal(2.8, props.StairHeight, 6);
            Assert.Equal(15, props.StairSteps);
            Assert.Equal(2.8 / 15, props.StepHeight, 6);
            Assert.Equal(0.25, props.Going, 6);
        }
    }
}
