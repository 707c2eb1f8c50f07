using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Tests
{
    /// <summary>The start as Main and the window run it; a new document as NewDocument makes it.
    /// The window (IMDIParent) takes every call and does nothing.</summary>
    public class Model : RealProxy
    {
        Model() : base(typeof(IMDIParent)) { }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            Type t = ((MethodInfo)call.MethodBase).ReturnType;
            return new ReturnMessage(t.IsValueType && t != typeof(void) ? Activator.CreateInstance(t) : null, null, 0, null, call);
        }

        static bool started;

        public static void Start()
        {
            if (started) return;
            started = true;
            PrilaZo.GlobalConfig.Initialize();
            PrilaZo.VersionResources.Initialize();
            PrilaZo.IO.IOManager.Initialize();
            PrilaZo.GlobalConfig.ReadExeConfigFile();
            Application.Initialize();
            Application.RegisterCoreBaseObjectTypes();
            Application.RegisterCoreBaseProperties();
            CyVisu.Public.SceneManager.StartupInitialize();
            Application.MDIParent = (IMDIParent)new Model().GetTransparentProxy();
            AECManager.Initialize();
        }

        public static BStory NewDocument()
        {
            Start();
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
}
