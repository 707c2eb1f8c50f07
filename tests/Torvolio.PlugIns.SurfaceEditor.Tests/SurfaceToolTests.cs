using System;
using System.Linq;
using System.Reflection;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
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

        /// <summary>File/New and Window > New 2D view, and one of the plug-in's surface tools started in that plan
        /// view by its handler.</summary>
        static View2D StartTool(MDIParent window, string handler)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            var before = window.MdiChildren.ToList();
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            View2D plan = window.MdiChildren.Except(before).OfType<View2D>().Single();
            Type plugIn = PlugIn.PlugIn.GetType();
            Guid selectionTool = (Guid)plugIn.Assembly.GetType("Torvolio.PlugIns.SurfaceEditor.ResourceHelper")
                .GetMethod("GetGuid").Invoke(null, new object[] { "SelectionTool" });
            plugIn.GetMethod(handler, Any).Invoke(null, new object[] { plan, selectionTool });
            return plan;
        }

        /// <summary>A user's pick in the plan: the mouse comes over the point in the view and the point is fed to the
        /// running tool.</summary>
        static Tool.Result Pick(View2D view, double x, double y)
        {
            System.Drawing.Point pixel = ((IViewMapGeo)view.ViewMap).WCtoDC(new Vector3(x, y, 0));
            ProgramWindow.Mouse(view, "MouseMove", pixel.X, pixel.Y, System.Windows.Forms.MouseButtons.None);
            return ProgramWindow.Point(x, y);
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
        /// outline are picked and the first one picked again to close it; the surface dialog comes up and is
        /// confirmed, and the surface of the outline's area is in the plan.</summary>
        [Fact]
        public void ThePolygonToolPutsASurfaceOfThePickedOutlineInThePlan()
        {
            ProgramWindow.Run(window =>
            {
                View2D plan = StartTool(window, "SurfacePolygonToolClick");
                Assert.Equal("ToolDistance", plan.Document.ToolStack.Peek().GetType().Name);
                Pick(plan, 0, 0);
                Assert.Equal("ToolSurfacePolygon", plan.Document.ToolStack.Peek().GetType().Name);
                Pick(plan, 0, 0);
                Pick(plan, 4, 0);
                Pick(plan, 4, 3);
                Pick(plan, 0, 3);
                var answered = ProgramWindow.Answering("OK", () => Pick(plan, 0, 0));

                Assert.Single(answered);
                Assert.Equal(12.0, Assert.Single(SurfaceAreas(plan.Document)), 6);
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
                Pick(plan, 0, 0);
                Pick(plan, 1, 1);
                var answered = ProgramWindow.Answering("Cancel", () => Pick(plan, 6, 3));

                Assert.Single(answered);
                Assert.Empty(SurfaceAreas(plan.Document));
            });
        }

        /// <summary>Surface, rectangle, its points given through the tool's input as the numeric input gives them, with the
        /// mouse away from the view: the plane's point, then the corners (20,0) and (24,3) make a surface of 12 m2 (all of
        /// them were put at the cursor, and the surface had no area).</summary>
        [Fact]
        public void TheRectangleToolTakesThePointsGivenToIt()
        {
            ProgramWindow.Run(window =>
            {
                View2D plan = StartTool(window, "SurfaceRectangleToolClick");
                ProgramWindow.Point(20, 0);
                ProgramWindow.Point(20, 0);
                var answered = ProgramWindow.Answering("OK", () => ProgramWindow.Point(24, 3));

                Assert.Single(answered);
                Assert.Equal(12.0, Assert.Single(SurfaceAreas(plan.Document)), 6);
            });
        }

        /// <summary>The surface dialog's size fields are whole numbers without a unit (their value type Integer):
        /// the 5 x 2 m rectangle's area shows as 10, with no area unit at it, and so does its height field.</summary>
        [Fact]
        public void TheSurfaceDialogsIntegerFieldsShowNoUnit()
        {
            ProgramWindow.Run(window =>
            {
                View2D plan = StartTool(window, "SurfaceRectangleToolClick");
                Pick(plan, 0, 0);
                Pick(plan, 1, 1);
                string[] area = null, height = null;
                ProgramWindow.Answering(form =>
                {
                    area = Shown(form, "numArea");
                    height = Shown(form, "numHeight");
                    return ProgramWindow.AllControls(form).OfType<System.Windows.Forms.Button>().First(b => b.Text == "Cancel");
                }, () => Pick(plan, 6, 3));

                Assert.Equal(new[] { "10", "-" }, area);
                Assert.Equal("-", height[1]);
            });
        }

        /// <summary>The text and the unit a numeric field of a dialog shows.</summary>
        static string[] Shown(System.Windows.Forms.Form form, string field)
        {
            var editor = ProgramWindow.AllControls(form).Single(c => c.Name == field);
            return new[] { ProgramWindow.AllControls(editor).OfType<System.Windows.Forms.TextBox>().Single().Text,
                ProgramWindow.AllControls(editor).Single(c => c.Name == "lblUnit").Text };
        }
    }
}
