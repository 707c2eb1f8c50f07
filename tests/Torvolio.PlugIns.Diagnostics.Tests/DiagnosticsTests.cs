using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Infragistics.Win.UltraWinTree;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Diagnostics.Tests
{
    /// <summary>The start as Main runs it; the window (IMDIParent) keeps the categories the plug-ins add and the
    /// views they hand it, and otherwise does nothing; a new document as NewDocument makes it, made the active one.</summary>
    class MainWindow : RealProxy
    {
        MainWindow() : base(typeof(IMDIParent)) { }

        public static readonly List<CategoryToolsData> Categories = new List<CategoryToolsData>();
        public static readonly List<CyBaseChild> Views = new List<CyBaseChild>();

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            if (call.MethodName == "CategoryAddTools")
                Categories.Add((CategoryToolsData)call.Args[0]);
            else if (call.MethodName == "AddCustomView")
                Views.Add((CyBaseChild)call.Args[0]);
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

    public class DiagnosticsTests
    {
        /// <summary>The host finds the plug-in built into the program's plug-in folder (bin/PlugIns) and initializes
        /// it: its category holds the doc browser, log file and hardware menus; the doc browser entry hands the
        /// window a doc browser, which lists the open document with its building, story and views.</summary>
        [Fact]
        public void HostAddsTheDiagnosticsMenusWhoseDocBrowserListsTheDocument()
        {
            Document doc = MainWindow.NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string plugIns = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "PlugIns");
            File.Copy(Path.Combine(plugIns, "Torvolio.PlugIns.Diagnostics.dll"), Path.Combine(dir, "Torvolio.PlugIns.Diagnostics.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(Diagnostics).FullName);
                Assert.Equal("Diagnostics Plug-In", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.True(data.Initialized);

                CategoryToolsData category = MainWindow.Categories.Single(c => c.CategoryPlugIn == data.PlugIn);
                Assert.Equal("Diagnostics", category.CategoryName);
                Assert.Equal(new[] { "Doc browser", "Log file", "Hardware diagnostics" },
                    category.CategoryTools.Cast<ToolsData>().Select(t => t.ToolName).ToArray());

                ToolsData docBrowserTool = category.CategoryTools.Cast<ToolsData>().First().SubOrHowTools.Cast<ToolsData>().Single();
                docBrowserTool.ToolClickHandler(null, docBrowserTool.ToolID);
                var browser = (DocBrowser)MainWindow.Views.Single();
                browser.Show();
                try
                {
                    var tree = (UltraTree)browser.Controls["docTree"];
                    UltraTreeNode docNode = tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc);
                    Assert.Equal(doc.DocumentName, docNode.Text);
                    UltraTreeNode building = docNode.Nodes.Cast<UltraTreeNode>().First();
                    Assert.IsAssignableFrom<Torvolio.CaltaRa.Model.BBuilding>(building.Tag);
                    Assert.IsAssignableFrom<Torvolio.CaltaRa.Model.BStory>(building.Nodes.Cast<UltraTreeNode>().Single().Tag);
                    Assert.Contains(docNode.Nodes.Cast<UltraTreeNode>(), n => n.Text == "Views" && n.Tag == doc.Views);
                }
                finally
                {
                    browser.Close();
                }
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }
    }
}
