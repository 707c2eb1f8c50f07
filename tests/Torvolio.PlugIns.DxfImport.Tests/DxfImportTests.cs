using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using TeighaX;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.DxfImport.Tests
{
    /// <summary>The main window as CyCore sees it (IMDIParent): it takes every call and does nothing.</summary>
    class MainWindow : RealProxy
    {
        MainWindow() : base(typeof(IMDIParent)) { }

        public static void Set()
        {
            if (Application.MDIParent == null) Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            Type type = ((MethodInfo)call.MethodBase).ReturnType;
            object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
            return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
        }
    }

    public class DxfImportTests
    {
        /// <summary>The host finds and creates the plug-in; its Initialize refuses a host that is not its application.</summary>
        [Fact]
        public void HostCreatesThePlugInWhichRefusesAnotherApplication()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(DxfImport).Assembly.Location, Path.Combine(dir, "Torvolio.PlugIns.DxfImport.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(DxfImport).FullName);
                Assert.Equal("DXF/DWG Import", data.PlugIn.Name);
                Application.InitializePlugIns();
                Assert.False(data.Initialized);
                Assert.Contains(Application.PlugInHost.LoadErrors, e => e.Contains("does not belong to this application"));
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>A DXF with layers, a line, a polyline, a circle and a text becomes a drawing symbol in a document.</summary>
        [Fact]
        public void ImportTurnsDxfIntoDrawingInDocument()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".dxf");
            File.WriteAllText(file, string.Join("\n",
                "0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER",
                "0", "LAYER", "2", "WALLS", "62", "1", "0", "LAYER", "2", "NOTES", "62", "3", "0", "ENDTAB", "0", "ENDSEC",
                "0", "SECTION", "2", "ENTITIES",
                "0", "LINE", "8", "WALLS", "10", "0.0", "20", "0.0", "30", "0.0", "11", "4.0", "21", "0.0", "31", "0.0",
                "0", "LWPOLYLINE", "8", "WALLS", "90", "3", "70", "1", "10", "0", "20", "0", "10", "4", "20", "0", "10", "4", "20", "2",
                "0", "CIRCLE", "8", "NOTES", "10", "2.0", "20", "1.0", "30", "0.0", "40", "0.5",
                "0", "TEXT", "8", "NOTES", "10", "1.0", "20", "1.0", "30", "0.0", "40", "0.25", "1", "Room 1",
                "0", "ENDSEC", "0", "EOF") + "\n");
            // behind the host check: the drawing server as Initialize makes it
            OdaHostApp host = (OdaHostApp)ProgIdActivator.CreateInstance("TeighaX.OdaHostApp");
            typeof(DxfImport).GetField("acadApplication", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, ((IOdaHostApp3)host).Application);
            try
            {
                MainWindow.Set();
                AcadImportData data = new AcadImportData(file, null);
                data.Initialize();
                Assert.Equal(new[] { "WALLS", "NOTES" }, data.LayerList.Select(l => l.Name).Intersect(new[] { "WALLS", "NOTES" }));
                Assert.Equal(4, data.EntityCount);

                // what ImportFile does once the dialog is confirmed
                data.BlockList.RestoreReferences(data.LayerList);
                AcadDrawingLoader loader = new AcadDrawingLoader();
                typeof(AcadDrawingLoader).GetProperty("ImportData", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(loader, data);
                V2DObjectList objects = loader.Load(file);
                Assert.Equal(4, objects.Count);
                Assert.Contains(objects.Cast<V2DObject>(), o => o is V2DText);
                // centred on the drawing's box (0..4, 0..2)
                V2DBoundingBox box = objects.GetBoundingBox();
                Assert.Equal(-2.0, box.min.x, 6);
                Assert.Equal(1.0, box.max.y, 6);

                Document doc = new Document();
                BFoil foil = new BFoil(doc, "Foil", new WorkingPlane("Foil"));
                doc.AddFoil(foil, true);
                BAcadDrawing drawing = new BAcadDrawing(doc, objects, file);
                doc.Insert(drawing, foil);
                Assert.Contains(drawing, foil.BaseObjectList.Cast<object>());
                Assert.Null(loader.Load(file));
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
