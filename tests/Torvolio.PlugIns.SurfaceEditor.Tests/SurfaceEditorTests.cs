using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SurfaceEditor.Tests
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

        public static BFoil Foil;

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
            Foil = new BFoilInternal(doc, "Work", new WorkingPlane("Work"));
            doc.AddFoil(Foil, true);
            doc.AddFoil(new BFoilShell(doc, new WorkingPlane("Shell")), true);
            doc.DocUndoManager.Activate();
            typeof(DocumentManager).GetMethod("OnDocumentCreated", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(Application.DocManager, new object[] { new DocumentEventArgs(doc) });
            typeof(Application).GetField("_activeDoc", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, doc);
            return doc;
        }
    }

    public class SurfaceEditorTests
    {
        static Poly3ExList Panel(double width, double height, double angle)
        {
            double c = Math.Cos(angle), s = Math.Sin(angle);
            var poly = new Poly3();
            poly.Points.Add(new Vector3(0, 0, 0));
            poly.Points.Add(new Vector3(width * c, width * s, 0));
            poly.Points.Add(new Vector3(width * c, width * s, height));
            poly.Points.Add(new Vector3(0, 0, height));
            poly.Closed = true;
            return new Poly3ExList { new Poly3Ex(poly) };
        }

        /// <summary>A surface made from a standing 3 x 2 panel turned by 30 degrees takes the panel's size in its own
        /// plane as its width and height.</summary>
        [Fact]
        public void SurfaceTakesThePanelsSizeInItsPlane()
        {
            Document doc = MainWindow.NewDocument();
            Poly3ExList contours = Panel(3, 2, Math.PI / 6);

            var surface = new BaseSurface(doc, contours, new SurfaceProperties(), new List<Guid>(), new Plane(contours[0].Contours[0]));

            var props = (SurfaceProperties)surface.Props;
            Assert.Equal(3.0, props.Width, 6);
            Assert.Equal(2.0, props.Height, 6);
        }

        /// <summary>A surface standing on another object follows it when the document moves the object.</summary>
        [Fact]
        public void SurfaceFollowsTheObjectItStandsOn()
        {
            Document doc = MainWindow.NewDocument();
            Poly3ExList baseContours = Panel(4, 3, 0);
            var parent = new BaseSurface(doc, baseContours, new SurfaceProperties(), new List<Guid>(), new Plane(baseContours[0].Contours[0]));
            doc.Insert(parent, MainWindow.Foil, Document.UndoMode.None);
            Poly3ExList contours = Panel(3, 2, 0);
            var surface = new BaseSurface(doc, contours, new SurfaceProperties(), new List<Guid> { parent.ObjectGuid }, new Plane(contours[0].Contours[0]));
            doc.Insert(surface, MainWindow.Foil, Document.UndoMode.None);

            doc.MoveObject(parent, new Vector3(1, 0, 0), false);

            Assert.Equal(1.0, surface.Contours[0].Contours[0].Points[0].x, 6);
        }
    }
}
