using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CySolid.Csg;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolidConstruction.Tools;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolidConstruction.Tests
{
    /// <summary>The window (IMDIParent) and the view the user clicks in (IViewMapGeo) take every call and do nothing.</summary>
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

        static bool started;

        /// <summary>A new document as NewDocument makes it, after the start (once a process).</summary>
        public static BFoil NewDocument()
        {
            if (!started)
            {
                PrilaZo.GlobalConfig.Initialize();
                PrilaZo.VersionResources.Initialize();
                PrilaZo.IO.IOManager.Initialize();
                PrilaZo.GlobalConfig.ReadExeConfigFile();
                Application.Initialize();
                Application.RegisterCoreBaseObjectTypes();
                Application.RegisterCoreBaseProperties();
                CyVisu.Public.SceneManager.StartupInitialize();
                Application.MDIParent = Of<IMDIParent>();
                AECManager.Initialize();
                started = true;
            }
            var doc = new Document();
            Application.DocList.Add(doc);
            var foil = new BFoilInternal(doc, "Work", new WorkingPlane("Work"));
            doc.AddFoil(foil, true);
            doc.DocUndoManager.Activate();
            return foil;
        }
    }

    public class SolidConstructionTests
    {
        static void Click(Tool tool, Vector3 point)
        {
            typeof(Tool).GetField("currentViewMap", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(tool, Model.Of<IViewMapGeo>());
            typeof(Tool).GetMethod("TransferPoint", BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { typeof(Vector3) }, null)
                .Invoke(tool, new object[] { point });
        }

        static List<BaseSolidConstruction> Solids(BFoil foil) => foil.BaseObjectList.OfType<BaseSolidConstruction>().ToList();

        /// <summary>The host finds and initializes the plug-in; its box tool places a box per click, and the
        /// difference tool replaces two boxes overlapping by half by one solid of half a box's volume.</summary>
        [Fact]
        public void BoxToolPlacesBoxesAndTheDifferenceToolCutsOneFromTheOther()
        {
            BFoil foil = Model.NewDocument();
            Document doc = foil.Document;
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(SolidConstruction).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.SolidConstruction.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                Application.InitializePlugIns();
            }
            finally
            {
                Directory.Delete(dir, true);
            }
            PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(SolidConstruction).FullName);
            Assert.True(data.Initialized, string.Join("|", Application.PlugInHost.LoadErrors));

            var boxTool = new SolidToolOnePoint(doc, foil, PrimitiveType.Box, false);
            Click(boxTool, new Vector3(0, 0, 0));
            BaseSolidConstruction first = Solids(foil).Single();
            IBounds box = first.Solids.GetBounds();
            double width = box.BoxMax.x - box.BoxMin.x, volume = first.Solids[0].Volume();
            Assert.True(volume > 0);
            Click(boxTool, new Vector3(width / 2, 0, 0));
            BaseSolidConstruction second = Solids(foil).Single(s => s != first);

            var difference = new BooleanTool(doc, foil, BooleanOperation.Difference, first);
            ((List<BaseSolidConstruction>)typeof(BooleanTool).GetField("otherOperands", BindingFlags.NonPublic | BindingFlags.Instance)
                .GetValue(difference)).Add(second);
            Assert.Equal(Tool.Result.Done, difference.Finish(false));

            BaseSolidConstruction result = Solids(foil).Single();
            Assert.Equal(volume / 2, result.Solids[0].Volume(), 6);
            Assert.Equal(box.BoxMin.x, result.Solids.GetBounds().BoxMin.x, 6);
            Assert.Equal(box.BoxMin.x + width / 2, result.Solids.GetBounds().BoxMax.x, 6);
        }

        /// <summary>The rectangle tool, given a vertical plane facing -x, builds a box whose base spans the
        /// rectangle drawn in that plane and whose height stands out along the plane's normal.</summary>
        [Fact]
        public void RectangleToolStandsTheBoxOnTheRectangleInItsPlane()
        {
            BFoil foil = Model.NewDocument();
            var tool = new SolidToolRectangle(foil.Document, foil, PrimitiveType.Box, false);
            tool.ResultingObject = new Plane(new Vector3(-1, 0, 0), new Vector3(0, 0, 0));
            tool.OnDataReceived(Tool.Result.Object);
            Click(tool, new Vector3(0, 0, 0));
            Click(tool, new Vector3(0, 2, 1));

            IBounds b = Solids(foil).Single().Solids.GetBounds();
            Assert.Equal(new[] { 0.0, 2, 0, 1, 0 }, new[] { b.BoxMin.y, b.BoxMax.y, b.BoxMin.z, b.BoxMax.z, b.BoxMax.x }.Select(v => Math.Round(v, 6) + 0.0));
            Assert.True(b.BoxMin.x < -0.1);
        }
    }
}
