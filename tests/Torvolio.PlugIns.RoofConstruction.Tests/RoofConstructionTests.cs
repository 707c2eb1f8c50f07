using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.CyRoof;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.RoofConstruction.Tests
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

    public class RoofConstructionTests
    {
        static System.Collections.Generic.IEnumerable<Control> Flatten(Control c) =>
            new[] { c }.Concat(c.Controls.Cast<Control>().SelectMany(Flatten));

        /// <summary>The host finds and initializes the plug-in; its rectangle tool takes the corners of a
        /// 10 m x 8 m plan, the roof dialog with the plug-in's pages is confirmed, and a roof of four sections
        /// is inserted. It is hipped (equal pitches): its ridge is as long as the long side less the short side
        /// (10 - 8 = 2), and its timber structure has one hip rafter per corner, all four alike, and a ridge
        /// purlin.</summary>
        [Fact]
        public void RectangleToolInsertsAHippedRoofWithItsTimberStructure()
        {
            BStory story = Model.NewDocument();
            Document doc = story.Document;
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(RoofConstruction).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.RoofConstruction.dll"));
            Application.PlugInHost.CollectPlugIns(dir);
            Application.InitializePlugIns();
            PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(RoofConstruction).FullName);
            Assert.True(data.Initialized, string.Join("|", Application.PlugInHost.LoadErrors));

            var tool = new RoofToolRect(doc, story.CurrentFoil, "Roof", null, Tool.ExclusiveMode.Exclusive);
            typeof(Tool).GetField("currentViewMap", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(tool, Model.Of<IViewMapGeo>());

            BaseRoofShape roof = null;
            int pages = 0;
            Document.InsertObjectsEventHandler inserted = (d, e) => roof = roof ?? e.Objects.OfType<BaseRoofShape>().FirstOrDefault();
            Document.InsertedObjects += inserted;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                Form dialog = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                if (dialog == null) return;
                timer.Stop();
                pages = dialog.Controls.Cast<Control>().SelectMany(Flatten).Count(c => c.GetType().Assembly.GetName().Name == "Torvolio.PlugIns.RoofConstruction");
                dialog.DialogResult = DialogResult.OK;
            };
            timer.Start();
            try
            {
                tool.CurrentTransferPoint = new Vector3(0, 0, 0);
                Assert.Equal(Tool.Result.GoOn, tool.TransferPoint());
                tool.CurrentTransferPoint = new Vector3(10, 8, 0);
                Assert.Equal(Tool.Result.Done, tool.TransferPoint());
            }
            finally
            {
                timer.Stop();
                Document.InsertedObjects -= inserted;
                Directory.Delete(dir, true);
            }

            Assert.True(pages > 0);
            Assert.NotNull(roof);
            Assert.Equal(4, roof.RoofProps.RoofSections.Count);

            var parts = new TimberList(roof.CreateRoofStructureTree()).Create().Cast<TimberPart>().ToList();
            var ridges = roof.Roof.GetRoofPolygons().Cast<CyRoofSurface>().SelectMany(f => f.GetEdges(true).Rays.Cast<RayXYZ>())
                .Where(r => ((CyRoofEdge)r.Tag).Info.TypeID == CyRoofEdgeInfo.EDGE_Ridge).ToList();
            Assert.NotEmpty(ridges);
            Assert.All(ridges, r => Assert.Equal(2.0, r.Dir.Length, 6));
            TimberPart hips = Assert.Single(parts, p => p.NodeRef.Typ == 10019);
            Assert.Equal(4, hips.Cnt);
            Assert.Contains(parts, p => p.NodeRef.Name == Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin"));
        }
    }
}
