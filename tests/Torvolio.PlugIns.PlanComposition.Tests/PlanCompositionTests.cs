using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PlugIns.PlanComposition.Plan;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.PlanComposition.Tests
{
    /// <summary>A 2D view window as the main window makes one for RecreateView: its view map comes from the view manager,
    /// shown with the plain 2D extent (the sheet's view map widens it to the sheet).</summary>
    class SheetView : Form, IView
    {
        public SheetView(Document doc, ViewMan viewMan) { Document = doc; ViewMap = viewMan.CreateViewMap(this); }
        public Guid ViewGuid { get; } = Guid.NewGuid();
        public bool IsGraphicView => true;
        public Document Document { get; set; }
        public BFoil ActiveFoil { get => ViewMap.ActiveFoil; set => ViewMap.ActiveFoil = value; }
        public IViewMap ViewMap { get; set; }
        public string ViewName { get; set; }
        public ICyPersistFormProps FormProps => null;
        public Timer FormTimer { get; } = new Timer();
        public ViewMapHookDelegate ViewMapHook { set { } }
    }

    /// <summary>The window (IMDIParent): RecreateView opens a SheetView on the foil; every other call does nothing.</summary>
    class Window : RealProxy
    {
        Window() : base(typeof(IMDIParent)) { }
        public static IMDIParent Make() => (IMDIParent)new Window().GetTransparentProxy();

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            object ret = null;
            if (call.MethodName == "RecreateView")
            {
                var view = new SheetView((Document)call.Args[0], (ViewMan)call.Args[1]);
                view.ViewMap.ActiveFoil = (BFoil)view.Document.FindBaseObjectByGuid((Guid)call.Args[4]);
                view.ViewMap.ViewFoil = (BView)call.Args[5];
                view.Document.Views.Add(view);
                view.ClientSize = new Size(800, 600);
                view.Show();
                ((ViewMapGeo)view.ViewMap).InitViewMap(new Vector3(-1, -1, 0), new Vector3(7, 7, 0));
                ret = view;
            }
            Type t = ((MethodInfo)call.MethodBase).ReturnType;
            if (ret == null && t.IsValueType && t != typeof(void)) ret = Activator.CreateInstance(t);
            return new ReturnMessage(ret, null, 0, null, call);
        }
    }

    public class PlanCompositionTests
    {
        static Document NewDocument()
        {
            PrilaZo.GlobalConfig.Initialize();
            PrilaZo.VersionResources.Initialize();
            PrilaZo.IO.IOManager.Initialize();
            PrilaZo.GlobalConfig.ReadExeConfigFile();
            Application.Initialize();
            Application.RegisterCoreBaseObjectTypes();
            Application.RegisterCoreBaseProperties();
            CyVisu.Public.SceneManager.StartupInitialize();
            Application.MDIParent = Window.Make();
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

        /// <summary>The host creates the plug-in, whose Initialize refuses this application (its AppGuid check);
        /// behind it, a sheet of A3 at 1:100 is made as the plan tool makes it (its border 42 x 29.7 drawing units) and
        /// a 10 x 6 frame is placed on it as the add tool does: the frame shows a top view at fixed scale, so its
        /// view port is the frame times the view's scale (50) over the sheet's (100): 5 x 3.</summary>
        [Fact]
        public void SheetTakesAViewFrameWhoseViewPortFollowsTheScales()
        {
            Document doc = NewDocument();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                File.Copy(typeof(PlanComposition).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.PlanComposition.dll"));
                Application.PlugInHost.CollectPlugIns(dir);
                Application.InitializePlugIns();
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(PlanComposition).FullName);
                Assert.False(data.Initialized);
            }
            finally
            {
                Directory.Delete(dir, true);
            }

            var props = new BasePropertiesCollList(null, 2);
            props.Add(new ViewPlanProperties { ObjectName = "Sheet", Scale = 100 });
            props.Add(new ViewPlanSheetProperties { SheetSize = new SizeF(0.42f, 0.297f) });
            IView view = PlanComposition.CreatePlanView(doc, props);
            var sheet = (ViewMapPlan)view.ViewMap;
            var foil = (BViewPlan)sheet.ViewFoil;
            Assert.Equal(42.0, foil.PlanWidth, 4);
            Assert.Equal(29.7, foil.PlanHeight, 4);

            var frame = new BPlanChild2D(doc, new Vector3(5, 5, 0), new Vector3(15, 11, 0), sheet);
            doc.InsertExclusively(frame, sheet, "Add");
            Assert.Contains(frame, foil.BaseObjectList.Cast<object>());
            BViewPlanChild childFoil = doc.DocumentGroup.BaseObjectList.OfType<BViewPlanChild>().Single();
            Assert.Same(childFoil, frame.ViewMapChild.ViewFoil);
            Assert.Contains(frame.ViewMapChild.ViewMan, doc.ViewManContainer.Cast<ViewMan>());

            Vector3 min = new Vector3(), max = new Vector3();
            frame.ViewMapChild.GetType().GetMethod("GetViewPort").Invoke(frame.ViewMapChild, new object[] { min, max });
            Assert.Equal(5.0, max.x - min.x, 6);
            Assert.Equal(3.0, max.y - min.y, 6);
            ((Form)view).Dispose();
        }
    }
}
