using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.Plugins.Terrain;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Terrain.Tests
{
    /// <summary>The start as Main and the window run it, a new document as NewDocument makes it; the window
    /// (IMDIParent) and the view the user clicks in (IViewMapGeo) take every call and do nothing.</summary>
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

        public static Document NewDocument()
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
            return doc;
        }
    }

    public class TerrainTests
    {
        static System.Collections.Generic.IEnumerable<Control> Flatten(Control c) =>
            new[] { c }.Concat(c.Controls.Cast<Control>().SelectMany(Flatten));

        /// <summary>The host finds and initializes the plug-in (its tools and property objects registered); its
        /// height point tool takes a click at (10, 10) on the 100 x 100 terrain, the height point dialog with the
        /// plug-in's page is confirmed at a height of 3, and the terrain made from the height point and its
        /// corners becomes a pyramid: its volume grows by area * height / 3.</summary>
        [Fact]
        public void HeightPointToolRaisesTheTerrainByAPyramid()
        {
            Document doc = Model.NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(Torvolio.Plugins.Terrain.Terrain).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.Terrain.dll"));
            Application.PlugInHost.CollectPlugIns(dir);
            Application.InitializePlugIns();
            Directory.Delete(dir, true);
            PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(Torvolio.Plugins.Terrain.Terrain).FullName);
            Assert.True(data.Initialized, string.Join("|", Application.PlugInHost.LoadErrors));

            BaseTerrain terrain = AECManager.GetEnvironment(doc).Terrain.TerrainObject;
            var terrainProps = (BaseTerrainProperties)terrain.Properties.GetTypedObject(typeof(BaseTerrainProperties));
            double before = terrain.GetVolume();
            var tool = new TerrainFormHeightPointToolPoint(doc, terrain.Foil, "Height point", null, Tool.ExclusiveMode.Exclusive);
            typeof(Tool).GetField("currentViewMap", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(tool, Model.Of<IViewMapGeo>());
            typeof(Tool).GetField("currentTransferPoint", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(tool, new Vector3(10, 10, 0));
            int pages = 0;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                Form dialog = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                if (dialog == null) return;
                timer.Stop();
                var page = dialog.Controls.Cast<Control>().SelectMany(Flatten).OfType<TerrainFormHeightPointPropertiesPage>().ToList();
                pages = page.Count;
                // the user types the height into the page's height editor
                Control height = page.SelectMany(Flatten).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numHeight");
                Flatten(height).OfType<TextBoxBase>().First().Text = "3";
                dialog.DialogResult = DialogResult.OK;
            };
            timer.Start();
            try
            {
                Assert.Equal(Tool.Result.Done, tool.TransferPoint());
            }
            finally
            {
                timer.Stop();
            }

            Assert.Equal(1, pages);
            TerrainFormHeightPoint point = doc.FindBaseObjectsByType<TerrainFormHeightPoint>(false).Single();
            Assert.Equal(new Vector3(10, 10, 3), point.Props.Point);
            Assert.Equal(terrainProps.Width * terrainProps.Depth * 3.0 / 3.0, terrain.GetVolume() - before, 6);
        }
    }
}
