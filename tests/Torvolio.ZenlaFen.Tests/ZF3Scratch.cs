using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Xunit;
using Xunit.Abstractions;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class ZF3Scratch
    {
        readonly ITestOutputHelper o;
        public ZF3Scratch(ITestOutputHelper o) { this.o = o; }
        [Fact]
        public void Scratch()
        {
            Exception failure = null;
            Thread ui = new Thread(() => { try { Run(); } catch (Exception e) { failure = e; } });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            Assert.True(ui.Join(300000));
            if (failure != null) throw new Exception("x", failure);
        }
        void Run()
        {
            Torvolio.PrilaZo.GlobalConfig.Initialize();
            Torvolio.PrilaZo.VersionResources.Initialize();
            Torvolio.PrilaZo.IO.IOManager.Initialize();
            Torvolio.PrilaZo.GlobalConfig.ReadExeConfigFile();
            CyApp.Initialize();
            Torvolio.PrilaZo.Update.UpdateManager.Initialize();
            SplashScreen.ShowSplashScreen();
            string testDir = Path.GetDirectoryName(typeof(StartTests).Assembly.Location);
            string plugIns = Path.GetFullPath(Path.Combine(testDir, "..", "..", "PlugIns"));
            o.WriteLine("AppPlugInPath " + Torvolio.PrilaZo.GlobalConfig.AppPlugInPath);
            CyApp.PlugInHost.CollectPlugIns(plugIns);
            foreach (var d in Torvolio.CyCore.PlugIn.CyPlugInHost.PlugIns) o.WriteLine("plugin " + d.PlugIn.GetType().FullName + " " + d.PlugIn.GetType().Assembly.Location);
            foreach (var e in CyApp.PlugInHost.LoadErrors) o.WriteLine("collect error " + e);
            CyApp.RegisterCoreBaseObjectTypes();
            CyApp.RegisterCoreBaseProperties();
            Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
            CyApp.OnAppInitialized();
            System.Windows.Forms.Application.EnableVisualStyles();
            using (MDIParent window = new MDIParent())
            {
                var timer = new System.Windows.Forms.Timer { Interval = 200 };
                timer.Tick += (s, e) =>
                {
                    foreach (Form f in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                        if (f != window) { o.WriteLine("open form " + f.GetType() + " '" + f.Text + "' modal " + f.Modal + " buttons " + f.Controls.OfType<Button>().Count());
                            var b = f.Controls.OfType<Button>().FirstOrDefault(); if (b != null) b.PerformClick(); }
                };
                timer.Start();
                window.StartPosition = FormStartPosition.CenterScreen;
                window.Show();
                System.Windows.Forms.Application.DoEvents();
                timer.Stop();
                foreach (var e in CyApp.PlugInHost.LoadErrors) o.WriteLine("error " + e);
                foreach (var d in Torvolio.CyCore.PlugIn.CyPlugInHost.PlugIns) o.WriteLine("plugin " + d.PlugIn.GetType().Name + " init " + d.Initialized);
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                foreach (UltraToolbar t in toolbars.Toolbars)
                {
                    o.WriteLine("toolbar " + t.Key + " visible " + t.Visible + " tools " + t.Tools.Count);
                    foreach (ToolBase tool in t.Tools) o.WriteLine("   " + tool.GetType().Name + " " + tool.Key + " '" + tool.SharedProps.Caption + "' vis " + tool.InstanceProps.Visible);
                }
                foreach (ToolBase tool in toolbars.Tools) o.WriteLine("tool " + tool.GetType().Name + " " + tool.Key + " '" + tool.SharedProps.Caption + "'");
            }
        }
    }
}
