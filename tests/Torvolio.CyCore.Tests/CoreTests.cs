using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Xunit;

namespace Torvolio.CyCore.Tests
{
    /// <summary>The main window as CyCore sees it (IMDIParent): a plain form that takes every IMDIParent call and
    /// does nothing; its active child is the view a test opens in it (<see cref="View"/>).</summary>
    class MainWindow : RealProxy, IRemotingTypeInfo
    {
        static bool set;
        static readonly System.Windows.Forms.Form form = new System.Windows.Forms.Form();
        public static IView View;

        MainWindow() : base(typeof(System.Windows.Forms.Form)) { }

        public string TypeName { get; set; }

        public bool CanCastTo(Type type, object o) => type == typeof(IMDIParent) || type.IsInstanceOfType(form);

        public static void Set()
        {
            if (!set) Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
            set = true;
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            if (call.MethodName == "get_ActiveMdiChild") return new ReturnMessage(View, null, 0, call.LogicalCallContext, call);
            if (call.MethodBase.DeclaringType != typeof(IMDIParent)) return RemotingServices.ExecuteMessage(form, call);
            Type type = ((MethodInfo)call.MethodBase).ReturnType;
            object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
            return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
        }
    }

    public class ProbePlugIn : IPlugIn
    {
        public string Name => "Probe";
        public string Author => "";
        public string Version => "";
        public string Description => "";
        public void Initialize(IPlugInHost host) => host.RegisterBaseObjectType("Probe plug-in", typeof(BaseLine), "Line");
        public void Dispose() { }
    }

    public class BrokenPlugIn : ProbePlugIn
    {
        public BrokenPlugIn() => throw new InvalidOperationException("broken");
    }

    public class CoreTests
    {
        [Fact]
        public void LicenceCheckAtStartLeavesAnExpiredDemo()
        {
            Application.Version.Demo = false;
            Application.Version.TrialDaysLeft = 5;
            Application.ReadGlobalDefaults_1();
            Assert.True(Application.Version.IsDemo);
            Assert.Equal(0, Application.Version.TrialDaysLeft);
        }

        /// <summary>The plug-in folder's *.dll files are loaded once each; a plug-in class is created, one that fails is
        /// reported, other files are skipped.</summary>
        [Fact]
        public void PlugInHostLoadsThePlugInsOfItsFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(ProbePlugIn).Assembly.Location, Path.Combine(dir, "Probe.dll"));
            File.Copy(typeof(Vector3).Assembly.Location, Path.Combine(dir, "Torvolio.CyMath.dll"));
            File.WriteAllText(Path.Combine(dir, "native.dll"), "no assembly");
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                Assert.EndsWith("BrokenPlugIn): broken", Assert.Single(Application.PlugInHost.LoadErrors));
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = Assert.Single(CyPlugInHost.PlugIns);
                Assert.Equal("Probe", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.True(data.Initialized);
                Assert.True(Application.CategoryDict.IndexOfKey("Probe plug-in") >= 0);
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void DocumentInsertUndoRedoSaveLoad()
        {
            MainWindow.Set();
            Document doc = new Document();
            Application.DocList.Add(doc);
            BFoil work = new BFoilInternal(doc, "Work", new WorkingPlane("Work"));
            doc.AddFoil(work, true);
            doc.DocUndoManager.Activate();
            BFoil foil = new BFoil(doc, "Foil", new WorkingPlane("Foil"));
            doc.AddFoil(foil, true);
            BaseLine line = new BaseLine(doc, false, new Vector3(1, 2, 0), new Vector3(4, 6, 0), new Line2DProperties(typeof(BaseLine)));
            doc.Insert(line, foil);
            Assert.Contains(line, foil.BaseObjectList.Cast<object>());
            doc.DocUndoManager.Undo();
            Assert.DoesNotContain(line, foil.BaseObjectList.Cast<object>());
            doc.DocUndoManager.Redo();
            Assert.Contains(line, foil.BaseObjectList.Cast<object>());

            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".tmp");
            DocumentWriter writer = new DocumentWriter();
            try
            {
                Assert.True(writer.Write(doc, file, true), writer.BugStack.ComposeMessage("write"));
                DocumentLoader loader = new DocumentLoader();
                Document loaded = loader.Load(writer.ValidateFileExtension(file), new EventHandlerList());
                Assert.True(loaded != null, loader.BugStack.ComposeMessage("load"));
                BFoil loadedFoil = loaded.DocumentGroup.BaseObjectList.OfType<BFoil>().Single(f => f.Name == "Foil");
                BaseLine loadedLine = loadedFoil.BaseObjectList.OfType<BaseLine>().Single();
                Assert.Equal(new Vector3(4, 6, 0), loadedLine.EndPoint);
            }
            finally
            {
                File.Delete(writer.ValidateFileExtension(file));
            }
        }

        /// <summary>A missing file and a file that is no document load as null with the error kept.</summary>
        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void LoaderRefusesWhatIsNoDocument(bool exists)
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".tmp");
            if (exists) File.WriteAllText(file, "no document");
            try
            {
                DocumentLoader loader = new DocumentLoader();
                Assert.Null(loader.Load(file, new EventHandlerList()));
                Assert.NotEmpty(loader.BugStack.Exceptions);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
