using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.IO;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.PowerPlan.Tests
{
    /// <summary>The start as Main runs it; the window (IMDIParent) takes every call and does nothing;
    /// a new document as NewDocument makes it, with its building's one story.</summary>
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
                PrilaZo.GlobalConfig.Initialize();
                PrilaZo.VersionResources.Initialize();
                IOManager.Initialize();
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
            return AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
        }
    }

    public class PowerPlanTests
    {
        static PlugInData LoadPlugIn(string dir)
        {
            File.Copy(typeof(PowerPlan).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.PowerPlan.dll"));
            Application.PlugInHost.CollectPlugIns(dir);
            return CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(PowerPlan).FullName);
        }

        /// <summary>The host finds, creates and initializes the plug-in from the plug-in folder; the
        /// catalog's power symbols are then placed by the plug-in's own tool.</summary>
        [Fact]
        public void HostCreatesAndInitializesThePlugIn()
        {
            MainWindow.NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                PlugInData data = LoadPlugIn(dir);
                Assert.Equal("Power Plan", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.True(data.Initialized);
                Assert.Equal("PowerSymbolPlaceTool", ToolPlaceObject.SpecializedToolTypes[IOManager.IOCategories[AECCategoryType.PowerSymbols]].Name);
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>A catalog symbol placed on the story by the placing tool becomes a placed power
        /// symbol of the kind its catalog entry names; a double socket keeps the offset of its
        /// dividing line from the symbol's middle.</summary>
        [Fact]
        public void PlacingACatalogSymbolPutsAPowerSymbolOnTheStory()
        {
            BStory story = MainWindow.NewDocument();
            Document doc = story.Document;
            PowerPlan.PowerItemList.Add(new PowerItemInfo { Name = "Socket2", File = "Socket2.cys" });
            var lines = new V2DObjectList();
            foreach (var l in new[] { new Line2(-0.2, -0.1, 0.2, -0.1), new Line2(0.2, -0.1, 0.2, 0.1), new Line2(0.2, 0.1, -0.2, 0.1), new Line2(-0.2, 0.1, -0.2, -0.1), new Line2(0.1, -0.1, 0.1, 0.1) })
                lines.Add(new V2DLine(l, new LineProperties(), V2DObjectBehaviorFlags.Default));
            Type toolType = typeof(PowerPlan).Assembly.GetType("PowerPlacement.PowerSymbolPlaceTool");
            var tool = (Tool)Activator.CreateInstance(toolType, new BSymbol(doc, lines, "Socket2.cys"), doc, story.CurrentFoil, "", Tool.ExclusiveMode.Exclusive);

            toolType.GetMethod("TransferPoint", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(tool, new object[] { new Vector3(2, 3, 0) });

            PowerSymbol placed = doc.FindBaseObjectsByType<PowerSymbol>(true).Single();
            Assert.Equal(PowerSymbolType.Socket2, placed.PowerSymbolType);
            Assert.True(placed.IsPlaced && placed.IsSocket);
            Assert.True(placed.Transformation.ExtractTranslate().NearEqual(new Vector3(2, 3, 0)));
            Assert.Equal(0.1, placed.OffsetCenter, 6);
        }
    }
}
