using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Tests
{
    /// <summary>The start as MDIParent.Main and the window's RegisterFileTypeHandlers run it, and a new
    /// document as DocumentManager.NewDocument makes it (work and shell foils, then DocumentCreated).</summary>
    public static class Model
    {
        class MainWindow : RealProxy
        {
            public MainWindow() : base(typeof(IMDIParent)) { }
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                Type type = ((MethodInfo)call.MethodBase).ReturnType;
                object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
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
            Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
            // the 2D graphics category, which the DXF import plug-in registers when the plug-ins are collected
            Application.Categories.FindCategoryByName(CyCore.ResourceHelper.GetString("strCatGraphics2D"), true);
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
