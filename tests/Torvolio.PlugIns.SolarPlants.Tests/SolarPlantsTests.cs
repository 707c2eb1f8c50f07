using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.SolarPlants.Tests
{
    public class SolarPlantsTests
    {
        /// <summary>The value a yield dialog shows in the numeric field of the given name.</summary>
        static string Shown(Form form, string field)
        {
            Control editor = ProgramWindow.AllControls(form).Single(c => c.Name == field);
            return ProgramWindow.AllControls(editor).OfType<TextBox>().Single().Text;
        }

        /// <summary>The evaluation tool clicked in the window on a new document: the plug-in, initialized in the
        /// window, computes the document's solar yield and shows it in its dialog (no modules: no energy, no
        /// peak power); confirmed, the empty yield data is not left in the document.</summary>
        [Fact]
        public void EvaluationToolShowsTheComputedYield()
        {
            ProgramWindow.Run(window =>
            {
                Assert.DoesNotContain(CyApp.PlugInHost.LoadErrors, e => e.Contains("Torvolio.PlugIns.SolarPlants.dll ("));
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                string modules = null, energy = null, peak = null;
                List<string> shown = ProgramWindow.Answering(form =>
                {
                    modules = Shown(form, "numNumberOfModules");
                    energy = Shown(form, "numEnergyPerYear");
                    peak = Shown(form, "numSumPeakPower");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("500023ba-d15b-4f2d-a097-b9cb6f473520"));

                Assert.Single(shown);
                Assert.Equal("0", modules);
                Assert.Equal("0.00", energy);
                Assert.Equal("0.00", peak);
                Assert.Empty(CyApp.ActiveDocument.FoilInternal.BaseObjectList.OfType<BaseSolarData>());
            });
        }
    }
}
