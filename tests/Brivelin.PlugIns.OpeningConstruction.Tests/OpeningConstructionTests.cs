using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.OpeningConstruction.Tests
{
    /// <summary>
    /// The opening construction plug-in in the program's window. The host creates it from its plug-in folder and its
    /// Initialize refuses this application (the plug-in asks for another application guid), so its tools are not on
    /// the window; its jobs are run from the plug-in object the host created, as its tool handlers run them.
    /// </summary>
    public class OpeningConstructionTests
    {
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;

        static PlugInData PlugIn
        {
            get { return CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == "Brivelin.PlugIns.OpeningConstruction.OpeningConstruction"); }
        }

        static object Call(Type type, object target, string method, params object[] args)
        {
            return type.GetMethod(method, Any).Invoke(target, args);
        }

        /// <summary>File/New: the plan view of the new document.</summary>
        static View2D NewPlan(MDIParent window)
        {
            var before = window.MdiChildren.ToList();
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            System.Windows.Forms.Application.DoEvents();
            return window.MdiChildren.Except(before).OfType<View2D>().Single();
        }

        /// <summary>The id of one of the plug-in's tools (its resources).</summary>
        static Guid ToolGuid(string name)
        {
            return (Guid)Call(PlugIn.PlugIn.GetType().Assembly.GetType("Brivelin.PlugIns.OpeningConstruction.ResourceHelper"), null, "GetGuid", name);
        }

        /// <summary>A new construction view (New window in a new plan) with one of the plug-in's tools started in it
        /// by its handler, and the user's mouse over the view.</summary>
        static View2D StartTool(MDIParent window, string handler, string toolId)
        {
            View2D plan = NewPlan(window);
            Type plugIn = PlugIn.PlugIn.GetType();
            Call(plugIn, null, "ConstructionTool_Click", plan, ToolGuid("ToolNew"));
            View2D view = (View2D)plan.Document.Views[plan.Document.Views.Count - 1];
            Call(plugIn, null, handler, view, ToolGuid(toolId));
            ProgramWindow.Mouse(view, "MouseMove", 20, 20, System.Windows.Forms.MouseButtons.None);
            return view;
        }

        static string[] ObjectsOf(BFoil foil)
        {
            return foil.BaseObjectList.Cast<object>().Select(o => o.GetType().Name).ToArray();
        }

        [Fact]
        public void TheHostCreatesThePlugInWhoseHostCheckRefusesThisApplication()
        {
            ProgramWindow.Run(window =>
            {
                PlugInData data = PlugIn;
                Assert.False(data.Initialized);
                Assert.Contains(CyApp.PlugInHost.LoadErrors, e => e.Contains("(Brivelin.PlugIns.OpeningConstruction.OpeningConstruction)")
                    && e.EndsWith(new InvalidHostAppException().Message));
            });
        }

        /// <summary>New window: a construction view opens beside the plan with the default construction, a raster of
        /// three by three fields of 1 m, its raster and its frame placed in it.</summary>
        [Fact]
        public void TheNewWindowToolOpensAConstructionViewWithItsRasterAndFrame()
        {
            ProgramWindow.Run(window =>
            {
                View2D plan = NewPlan(window);
                Document doc = plan.Document;
                int views = doc.Views.Count;

                Call(PlugIn.PlugIn.GetType(), null, "ConstructionTool_Click", plan, ToolGuid("ToolNew"));

                Assert.Equal(views + 1, doc.Views.Count);
                BFoil foil = (BFoil)doc.Views[doc.Views.Count - 1].ViewMap.ViewFoil;
                Assert.Equal("BViewConstruction", foil.GetType().Name);
                Construction construction = (Construction)foil.GetType().GetProperty("Construction").GetValue(foil);
                Assert.Equal(3.0, construction.Raster.Width, 6);
                Assert.Equal(3.0, construction.Raster.Height, 6);
                string[] objects = ObjectsOf(foil);
                Assert.Equal(1, objects.Count(n => n == "RasterObject"));
                Assert.Equal(1, objects.Count(n => n == "FrameObject"));
                Assert.DoesNotContain("CasementObject", objects);
            });
        }

        /// <summary>Casement, rectangle: in the new construction view (a raster of three by three fields of 1 m) the
        /// user's mouse comes over the view and two raster nodes are picked; a casement is placed over the fields
        /// between them, and the tool stays for the next casement.</summary>
        [Fact]
        public void TheCasementToolPlacesACasementOverThePickedFields()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = StartTool(window, "ToolCasementRectangular", "CasementTools");
                BFoil foil = (BFoil)view.ViewMap.ViewFoil;
                ProgramWindow.Point(2, 1);
                ProgramWindow.Point(0, 0);

                object casementObject = foil.BaseObjectList.Cast<object>().Single(o => o.GetType().Name == "CasementObject");
                Casement casement = (Casement)casementObject.GetType().GetProperty("Casement").GetValue(casementObject);
                Assert.Equal(new[] { 0, 0, 2, 1 }, new[] { casement.NodeLeftBottom.NodeX, casement.NodeLeftBottom.NodeY,
                    casement.NodeRightTop.NodeX, casement.NodeRightTop.NodeY });
                Assert.Equal("CasementTool", view.Document.ToolStack.Peek().GetType().Name);
            });
        }

        /// <summary>Element, mullion: in the new construction view two raster nodes one above the other are picked; a
        /// mullion of the frame is placed between them.</summary>
        [Fact]
        public void TheElementToolPlacesAMullionBetweenThePickedNodes()
        {
            ProgramWindow.Run(window =>
            {
                View2D view = StartTool(window, "ToolElementMullion", "ElementTools");
                ProgramWindow.Point(1, 0);
                ProgramWindow.Point(1, 3);

                object elementObject = ((BFoil)view.ViewMap.ViewFoil).BaseObjectList.Cast<object>().Single(o => o.GetType().Name == "ElementObject");
                ElementFrame mullion = Assert.IsType<ElementFrameMullion>(elementObject.GetType().GetProperty("Element").GetValue(elementObject));
                Assert.Equal(new[] { 1, 0, 1, 3 }, new[] { mullion.Node1.NodeX, mullion.Node1.NodeY, mullion.Node2.NodeX, mullion.Node2.NodeY });
            });
        }

        /// <summary>Open: a construction file (.afm) of 120 by 120 cm (its width and height dimensions) with two raster
        /// fields of 60 cm, a blank first bar and a mullion between the fields in its frame and a turn-tilt casement over the
        /// left field is read by the plug-in's loader and placed as the open tool places it after its file
        /// dialog: a construction view with the raster, the frame and the casement.</summary>
        [Fact]
        public void AnOpenedConstructionFilePlacesItsCasement()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".afm");
            File.WriteAllLines(file, new[]
            {
                "[Allgemeines]", "Name=Window 60", "Tuer=false",
                "[Achsen]", "X1=60", "X2=60", "Y1=120",
                "[Masz1]", "Name=Breite", "Laenge=120,40", "Knoten1=0,0", "Knoten2=2,0",
                "[Masz2]", "Name=Hoehe", "Laenge=120,40", "Knoten1=0,0", "Knoten2=0,1",
                "[Rahmen]", "Rahmendicke=6", "RahmenDefaults=7,0,0,0,0,0", "Z1=", "Z2=1,0,1,1,7,6,0,0,0,0,0",
                "[Fluegel1]", "Name=Left", "Typ=1,1", "Knoten1=0,0", "Knoten2=1,1", "Gangart=DK",
            });
            try
            {
                ProgramWindow.Run(window =>
                {
                    View2D plan = NewPlan(window);
                    Document doc = plan.Document;
                    Type plugIn = PlugIn.PlugIn.GetType();
                    object loader = Activator.CreateInstance(plugIn.Assembly.GetType("Brivelin.PlugIns.OpeningConstruction.AfmFileLoader"));
                    Construction construction = (Construction)Call(loader.GetType(), loader, "Load", file);
                    Assert.Equal("Window 60", construction.Name);
                    Assert.IsType<ElementFrameMullion>(Assert.Single(construction.Frame.Elements.Cast<object>()));

                    IView view = (IView)Call(plugIn, null, "CreateConstructionView", doc, construction);
                    object foil = Call(plugIn, null, "GetConstructionViewFoil", view);
                    Call(foil.GetType(), foil, "CreateConstructionObjects");

                    object casementObject = ((BFoil)foil).BaseObjectList.Cast<object>().Single(o => o.GetType().Name == "CasementObject");
                    Casement casement = (Casement)casementObject.GetType().GetProperty("Casement").GetValue(casementObject);
                    Assert.IsType<CasementRectangle>(casement);
                    Assert.Equal("Left", casement.Name);
                    Assert.Equal(CasementType.TurnTilt, casement.Type);
                    Assert.Equal(1, casement.NodeRightTop.NodeX);
                    Assert.Equal(1, casement.NodeRightTop.NodeY);
                    Assert.Equal(1.2, construction.Raster.Width, 6);
                    Assert.Equal(1, ObjectsOf((BFoil)foil).Count(n => n == "FrameObject"));
                });
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
