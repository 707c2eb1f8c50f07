using System;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.Tests;
using Xunit;
using Xunit.Abstractions;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolarPlants.Tests
{
    public class SolarPlantsTests
    {
        readonly ITestOutputHelper output;
        public SolarPlantsTests(ITestOutputHelper output) { this.output = output; }

        [Fact]
        public void Explore()
        {
            output.WriteLine("startup " + System.Windows.Forms.Application.StartupPath);
            ProgramWindow.Run(window =>
            {
                foreach (var e in CyApp.PlugInHost.LoadErrors) output.WriteLine("load error: " + e);
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                foreach (UltraToolbar tb in toolbars.Toolbars)
                    foreach (ToolBase t in tb.Tools)
                        output.WriteLine(tb.Key + ": " + t.Key + " '" + t.SharedProps.Caption + "' " + t.GetType().Name);
                foreach (Form f in window.MdiChildren) output.WriteLine("view " + f.Text + " " + f.GetType().Name);
            });
        }
    }
}
