using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Infragistics.Win.UltraWinStatusBar;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCatalog;
using Torvolio.DalbeNia;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class StartTests
    {
        /// <summary>The program as it is started: Main builds the window, the registration check refuses and the
        /// program ends without entering the message loop.</summary>
        [Fact]
        public void TheStartEndsAtTheRegistrationCheck()
        {
            string testDir = Path.GetDirectoryName(typeof(StartTests).Assembly.Location);
            string exe = Path.GetFullPath(Path.Combine(testDir, "..", "..", "Torvolio.ZenlaFen.exe"));
            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\"")
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                WorkingDirectory = Path.GetDirectoryName(exe),
            };
            using (Process program = Process.Start(start))
            {
                var errors = program.StandardError.ReadToEndAsync();
                bool ended = program.WaitForExit(120000);
                if (!ended)
                    program.Kill();
                Assert.True(ended, "the program did not end at the registration check");
                Assert.Equal(0, program.ExitCode);
                Assert.DoesNotContain("Unhandled", errors.Result);
            }
        }

        /// <summary>Behind the check: the start as Main runs it up to the window, the window shown with its menus,
        /// toolbars, status bar and panels, then File/New opens a document in a 2D view.</summary>
        [Fact]
        public void TheMainWindowShowsANewDocumentInA2DView()
        {
            ProgramWindow.Run(window =>
            {
                Assert.Null(SplashScreen.SplashForm);
                List<Control> controls = ProgramWindow.AllControls(window).ToList();
                Assert.True(window.IsMdiContainer);
                Assert.True(window.Visible);

                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                Assert.True(toolbars.Toolbars.Exists("MainMenubar"));
                PopupMenuTool fileMenu = (PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["FileMenu"];
                Assert.True(fileMenu.Tools.Exists("New"));
                Assert.Contains(toolbars.Toolbars.Cast<UltraToolbar>(), t => t.Visible && t.Key != "MainMenubar");

                Assert.NotEmpty(controls.OfType<UltraStatusBar>().Single().Panels);
                // The catalog's panel is in front until a File/New (of a test run before this one) brings the documents'.
                Assert.True(controls.OfType<Catalog>().Single().Visible || CyApp.DocList.Count > 0);
                DocumentViewer documents = controls.OfType<DocumentViewer>().Single();

                // With the plug-ins' kinds of project registered, File/New asks for one: OK takes the first.
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                System.Windows.Forms.Application.DoEvents();

                // File/New brings the document viewer's panel to the front.
                Assert.True(documents.Visible);
                View2D view = Assert.Single(window.MdiChildren.OfType<View2D>(), v => v.Document == CyApp.ActiveDocument);
                Assert.True(view.Visible);
                Assert.NotNull(view.ViewMap);
                // The first kind is the thermal bridge plug-in's: the new view's foil holds its detail.
                Assert.Contains(view.ViewMap.ViewFoil.BaseObjectList.Cast<object>(), o => o.GetType().Name == "PsiDetailElement");

                // Plug-ins that initialize put their categories in the window; a category shows its tools.
                UltraToolbar categories = toolbars.Toolbars["PlugIn"];
                string[] names = categories.Tools.Cast<ToolBase>().Select(t => t.SharedProps.Caption).ToArray();
                Assert.Subset(new HashSet<string>(names), new HashSet<string> { "2D Graphics", "Stairs", "Terrain", "Roof" });
                window.InvokeToolClickEvent(categories.Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
                ToolBase line = toolbars.Toolbars["What"].Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Line");
                Assert.Equal(Infragistics.Win.DefaultableBoolean.True, line.InstanceProps.Visible);
                window.InvokeToolClickEvent(line.Key);
                Assert.Equal("LineTool", CyApp.ActiveDocument.ToolStack.Peek().GetType().Name);
            });
        }

        /// <summary>Each toolbar of the window is seen: it lies inside its dock area and over no other toolbar (a
        /// toolbar second in its row, or wider than the window, stood at the area's corner under the menu bar).</summary>
        [Fact]
        public void EachToolbarLiesInItsDockAreaOverNoOther()
        {
            ProgramWindow.Run(window =>
            {
                System.Windows.Forms.Application.DoEvents();
                List<string> misplaced = new List<string>();
                foreach (UltraToolbarsDockArea area in window.Controls.OfType<UltraToolbarsDockArea>())
                {
                    List<ToolStrip> strips = area.Controls.OfType<ToolStrip>().Where(s => s.Visible).ToList();
                    misplaced.AddRange(strips.Where(s => !area.ClientRectangle.Contains(s.Bounds)
                        || strips.Any(o => o != s && o.Bounds.IntersectsWith(s.Bounds))).Select(s => area.Dock + " " + s.Text + s.Bounds));
                }
                Assert.True(misplaced.Count == 0, string.Join("\n", misplaced));
            });
        }
    }
}
