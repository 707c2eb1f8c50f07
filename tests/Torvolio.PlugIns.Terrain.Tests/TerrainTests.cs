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
        [Fact]
        public void Explore()
        {
            Document doc = Model.NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(Torvolio.Plugins.Terrain.Terrain).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.Terrain.dll"));
            Application.PlugInHost.CollectPlugIns(dir);
            Application.InitializePlugIns();
            PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(Torvolio.Plugins.Terrain.Terrain).FullName);
            Assert.True(data.Initialized, string.Join("|", Application.PlugInHost.LoadErrors));
            BEnvironment env = AECManager.GetEnvironment(doc);
            BaseTerrain terrain = env.Terrain.TerrainObject;
            Console.WriteLine("terrain " + (terrain == null ? "null" : terrain.Foil?.GetType().Name + " vol " + terrain.GetVolume()));
        }
    }
}
