using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.PlugIn;
using Torvolio.PlugIns.ItemList2D.Export;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ItemList2D.Tests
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

        public static Document NewDocument()
        {
            if (!started)
            {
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
            return doc;
        }
    }

    public class ItemList2DTests
    {
        /// <summary>The host finds, creates and initializes the plug-in from the plug-in folder.</summary>
        [Fact]
        public void HostCreatesAndInitializesThePlugIn()
        {
            MainWindow.NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(ItemList2D).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.ItemList2D.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(ItemList2D).FullName);
                Assert.Equal("2D Symbol List", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.True(data.Initialized);
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>The symbol list of a project without symbols is counted (no rows) and handed through the
        /// List &amp; Label wrapper to the engine, which has no designer to open.</summary>
        [Fact]
        public void ReportOfTheWholeProjectGoesToTheReportEngine()
        {
            MainWindow.NewDocument();
            var data = new ItemList2DReportData { SearchOptions = ItemList2DSearchOptions.All };
            Assert.Equal("ItemList2D.rtf", data.TemplateFile);
            data.TemplateFile = Path.GetTempFileName();
            var writer = new ItemList2DReportWriter(data);

            Assert.Equal(ExportError.None, writer.Write(ExportMode.Designer));
            Assert.Equal(0, writer.ExportVariables["Komplett"]);
        }
    }
}
