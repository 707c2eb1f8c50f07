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
            OnUiThread(ShowMainWindow);
        }

        static void OnUiThread(ThreadStart start)
        {
            Exception failure = null;
            Thread ui = new Thread(() =>
            {
                try { start(); }
                catch (Exception e) { failure = e; }
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            Assert.True(ui.Join(300000), "the main window did not come up");
            if (failure != null)
                throw new Exception("the main window failed", failure);
        }

        static void ShowMainWindow()
        {
            // The start as MDIParent.Main runs it before it builds the window.
            Torvolio.PrilaZo.GlobalConfig.Initialize();
            Torvolio.PrilaZo.VersionResources.Initialize();
            Torvolio.PrilaZo.IO.IOManager.Initialize();
            Torvolio.PrilaZo.GlobalConfig.ReadExeConfigFile();
            CyApp.Initialize();
            Torvolio.PrilaZo.Update.UpdateManager.Initialize();
            SplashScreen.ShowSplashScreen();
            // The runner's folder is not the program's: the plug-ins of the program's folder are collected, and the
            // libraries they name are found there, as the program finds them beside its exe.
            string programFolder = Path.Combine(Path.GetDirectoryName(typeof(StartTests).Assembly.Location), "..", "..");
            AppDomain.CurrentDomain.AssemblyResolve += (sender, args) =>
            {
                string file = Path.Combine(programFolder, new System.Reflection.AssemblyName(args.Name).Name + ".dll");
                return File.Exists(file) ? System.Reflection.Assembly.LoadFrom(file) : null;
            };
            CyApp.PlugInHost.CollectPlugIns(Path.Combine(Path.GetDirectoryName(typeof(StartTests).Assembly.Location), "..", "..", "PlugIns"));
            CyApp.RegisterCoreBaseObjectTypes();
            CyApp.RegisterCoreBaseProperties();
            Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
            CyApp.OnAppInitialized();

            System.Windows.Forms.Application.EnableVisualStyles();
            using (MDIParent window = new MDIParent())
            {
                // The first show reports plug-ins that failed to load and expired trials in modal boxes: OK them.
                System.Windows.Forms.Timer user = new System.Windows.Forms.Timer { Interval = 100 };
                user.Tick += (s, e) =>
                {
                    foreach (Form box in System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                        box.Controls.OfType<Button>().First(b => b.Text == "OK").PerformClick();
                };
                user.Start();
                window.StartPosition = FormStartPosition.CenterScreen;
                window.Show();
                user.Stop();
                System.Windows.Forms.Application.DoEvents();
                Assert.Null(SplashScreen.SplashForm);

                List<Control> controls = AllControls(window).ToList();
                Assert.True(window.IsMdiContainer);
                Assert.True(window.Visible);

                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                Assert.True(toolbars.Toolbars.Exists("MainMenubar"));
                PopupMenuTool fileMenu = (PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["FileMenu"];
                Assert.True(fileMenu.Tools.Exists("New"));
                Assert.Contains(toolbars.Toolbars.Cast<UltraToolbar>(), t => t.Visible && t.Key != "MainMenubar");

                Assert.NotEmpty(controls.OfType<UltraStatusBar>().Single().Panels);
                Assert.True(controls.OfType<Catalog>().Single().Visible);
                DocumentViewer documents = controls.OfType<DocumentViewer>().Single();

                // With the plug-ins' kinds of project registered, File/New asks for one: OK takes the first.
                user.Start();
                window.InvokeToolClickEvent("New");
                user.Stop();
                System.Windows.Forms.Application.DoEvents();

                // File/New brings the document viewer's panel to the front.
                Assert.True(documents.Visible);
                View2D view = Assert.Single(window.MdiChildren.OfType<View2D>());
                Assert.True(view.Visible);
                Assert.Same(CyApp.ActiveDocument, view.Document);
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
            }
        }

        static IEnumerable<Control> AllControls(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                yield return control;
                foreach (Control child in AllControls(control))
                    yield return child;
            }
        }
    }
}
