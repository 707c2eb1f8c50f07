using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Graphics2D.Tests
{
    /// <summary>The main window (IMDIParent), the view the user clicks in (IView) and its view map take every
    /// call; a call the answer function knows gets its value, any other call does nothing.</summary>
    class Stand : RealProxy
    {
        readonly Func<IMethodCallMessage, object> answer;

        Stand(Type type, Func<IMethodCallMessage, object> answer) : base(type) { this.answer = answer; }

        public static T Of<T>(Func<IMethodCallMessage, object> answer = null) => (T)new Stand(typeof(T), answer).GetTransparentProxy();

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            Type t = ((MethodInfo)call.MethodBase).ReturnType;
            object value = answer?.Invoke(call) ?? (t.IsValueType && t != typeof(void) ? Activator.CreateInstance(t) : null);
            return new ReturnMessage(value, null, 0, null, call);
        }
    }

    public class Graphics2DTests
    {
        /// <summary>The host finds and initializes the plug-in from the plug-in folder; the line entry of the
        /// category it adds starts its line tool in the clicked view, and two points insert a 5 m line into
        /// the view's foil.</summary>
        [Fact]
        public void LineEntryOfTheCategoryInsertsALineIntoTheFoil()
        {
            CategoryToolsData category = null;
            PrilaZo.GlobalConfig.Initialize();
            PrilaZo.VersionResources.Initialize();
            PrilaZo.IO.IOManager.Initialize();
            PrilaZo.GlobalConfig.ReadExeConfigFile();
            Application.Initialize();
            Application.RegisterCoreBaseObjectTypes();
            Application.RegisterCoreBaseProperties();
            CyVisu.Public.SceneManager.StartupInitialize();
            Application.MDIParent = Stand.Of<IMDIParent>(call =>
            {
                if (call.MethodName == "CategoryAddTools") category = (CategoryToolsData)call.Args[0];
                return null;
            });
            var doc = new Document();
            Application.DocList.Add(doc);
            BFoil foil = new BFoilInternal(doc, "Work", new WorkingPlane("Work"));
            doc.AddFoil(foil, true);
            doc.DocUndoManager.Activate();

            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(Graphics2D).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.Graphics2D.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                Application.InitializePlugIns();
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(Graphics2D).FullName);
                Assert.True(data.Initialized, string.Join("|", Application.PlugInHost.LoadErrors));
                Assert.Equal("2D Graphics", data.PlugIn.Name);
            }
            finally
            {
                Directory.Delete(dir, true);
            }

            Guid lineId = ResourceHelper.GetGuid("LineHow1");
            ToolsData line = category.CategoryTools.Cast<ToolsData>().SelectMany(t => t.SubOrHowTools.Cast<ToolsData>()).Single(t => t.ToolID == lineId);
            IView view = Stand.Of<IView>(call =>
                call.MethodName == "get_IsGraphicView" ? true : call.MethodName == "get_Document" ? doc : call.MethodName == "get_ActiveFoil" ? (object)foil : null);
            line.ToolClickHandler(view, lineId);

            Tool tool = doc.ToolStack.Peek();
            Assert.IsType<LineTool>(tool);
            typeof(Tool).GetField("startViewMap", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(tool, Stand.Of<IViewMapGeo>());
            MethodInfo transferPoint = typeof(LineTool).GetMethod("TransferPoint", BindingFlags.NonPublic | BindingFlags.Instance);
            transferPoint.Invoke(tool, new object[] { new Vector3(1, 2, 0) });
            transferPoint.Invoke(tool, new object[] { new Vector3(4, 6, 0) });

            BaseLine inserted = foil.BaseObjectList.OfType<BaseLine>().Single();
            Assert.Equal(5.0, inserted.StartPoint.GetDistanceTo(inserted.EndPoint), 6);
            Assert.Equal(0, ((LineTool)tool).Count);
        }
    }
}
