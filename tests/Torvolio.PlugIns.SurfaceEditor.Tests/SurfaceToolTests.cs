using System;
using System.Linq;
using System.Reflection;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SurfaceEditor.Tests
{
    /// <summary>
    /// The surface editor plug-in in the program's window. The host creates it from its plug-in folder and its
    /// Initialize refuses this application (the plug-in asks for another application guid), so its tools are not on
    /// the window; its jobs are run from the plug-in object the host created, as the window runs a sub tool's handler
    /// (with the id of its parent tool, the selection tool).
    /// </summary>
    public class SurfaceToolTests
    {
        const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;

        static PlugInData PlugIn
        {
            get { return CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == "Brivelin.PlugIns.SurfaceEditor.SurfaceEditor"); }
        }

        /// <summary>File/New, and one of the plug-in's surface tools started in the new plan view by its handler.</summary>
        static View2D StartTool(MDIParent window, string handler)
        {
            var before = window.MdiChildren.ToList();
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            System.Windows.Forms.Application.DoEvents();
            View2D plan = window.MdiChildren.Except(before).OfType<View2D>().Single();
            Type plugIn = PlugIn.PlugIn.GetType();
            Guid selectionTool = (Guid)plugIn.Assembly.GetType("Torvolio.PlugIns.SurfaceEditor.ResourceHelper")
                .GetMethod("GetGuid").Invoke(null, new object[] { "SelectionTool" });
            plugIn.GetMethod(handler, Any).Invoke(null, new object[] { plan, selectionTool });
            return plan;
        }

        /// <summary>The surfaces (the plug-in's BaseSurface, as the host loaded it) of the document's foils with the
        /// areas of their outlines.</summary>
        static double[] SurfaceAreas(Document doc)
        {
            return doc.GetSelectableFoils().Cast<BFoil>().SelectMany(f => f.BaseObjectList.Cast<object>())
                .Where(o => o.GetType().FullName == "Torvolio.PlugIns.SurfaceEditor.BaseSurface").Cast<BaseSurfaceArea>()
                .Select(s => Math.Round(s.Contours.Area, 6)).ToArray();
        }

        [Fact]
        public void TheHostCreatesThePlugInWhoseHostCheckRefusesThisApplication()
        {
            ProgramWindow.Run(window =>
            {
                Assert.False(PlugIn.Initialized);
                Assert.Contains(CyApp.PlugInHost.LoadErrors, e => e.Contains("(Brivelin.PlugIns.SurfaceEditor.SurfaceEditor)")
                    && e.EndsWith(new InvalidHostAppException().Message));
            });
        }

        /// <summary>Surface, polygon: the first point sets the surface's plane, then the four corners of a 4 x 3 m
        /// outline are picked and the first one picked again to close it; the surface dialog shows its area and is
        /// confirmed, and the surface is in the plan.</summary>
        [Fact]
        public void ThePolygonToolPutsASurfaceOfThePickedOutlineInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                View2D plan = StartTool(window, "SurfacePolygonToolClick");
                Assert.Equal("ToolDistance", plan.Document.ToolStack.Peek().GetType().Name);
                ProgramWindow.Point(0, 0);
                Assert.Equal("ToolSurfacePolygon", plan.Document.ToolStack.Peek().GetType().Name);
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(4, 0);
                ProgramWindow.Point(4, 3);
                ProgramWindow.Point(0, 3);
                var answered = ProgramWindow.Answering("OK", () => ProgramWindow.Point(0, 0));

                Assert.Single(answered);
                Assert.Contains("12", answered[0]);
                Assert.Equal(new[] { 12.0 }, SurfaceAreas(plan.Document));
            });
        }

        /// <summary>Surface, rectangle: the plane's point, then two corners 5 x 2 m apart; the dialog is cancelled and
        /// no surface is put in the plan.</summary>
        [Fact]
        public void TheRectangleToolsSurfaceIsDroppedWhenItsDialogIsCancelled()
        {
            ProgramWindow.Run(window =>
            {
                View2D plan = StartTool(window, "SurfaceRectangleToolClick");
                ProgramWindow.Point(0, 0);
                ProgramWindow.Point(1, 1);
                var answered = ProgramWindow.Answering("Cancel", () => ProgramWindow.Point(6, 3));

                Assert.Single(answered);
                Assert.Empty(SurfaceAreas(plan.Document));
            });
        }
    }
}
