using System;
using System.IO;
using System.Linq;
using System.Reflection;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyPlugIn;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.RoofConstruction.Tests
{
    public class RoofEavesTests
    {
        /// <summary>A hipped roof 11 m x 7.5 m drawn with the rectangle tool, its dialog confirmed, is built without an
        /// error in the program's log: its eaves have no principal cornice (the default), whose boards were read all
        /// the same at each eaves edge.</summary>
        [Fact]
        public void AHippedRoofIsBuiltWithoutAnErrorAtItsEaves()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is RoofConstruction);
                plugIn.GetType().GetMethod("OnHowRoofRect", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
                string log = Torvolio.PrilaZo.LogFileWriter.GetLogFileName();
                long logged = File.Exists(log) ? new FileInfo(log).Length : 0;
                ProgramWindow.Point(0, 0);
                ProgramWindow.Answering(form => ProgramWindow.Confirm(form), () => Assert.Equal(Tool.Result.Finished, ProgramWindow.Point(11, 7.5)));

                Assert.Single(CyApp.ActiveDocument.FindBaseObjectsByType<BaseRoofShape>(false));
                string written = File.ReadAllText(log).Substring((int)logged);
                Assert.DoesNotContain("RoofPrincipalCorniceDetails", written);
            });
        }
    }
}
