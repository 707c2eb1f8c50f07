using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Tools;
using Torvolio.CyPlugIn;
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

        /// <summary>A handler of the plug-in object the host created, of the given plug-in type.</summary>
        static MethodInfo Handler(string plugIn, string name)
        {
            Type type = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn.GetType()).Single(t => t.FullName == plugIn);
            return type.GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static);
        }

        /// <summary>On a new document's hipped roof over a 10 m x 8 m plan (drawn with the roof plug-in's rectangle
        /// tool), the "On roof" tool places nothing beside the roof and fills the roof surface the user clicks with
        /// solar modules (the default module of the module articles, 300 Wp); the evaluation tool then shows their
        /// number, their peak power and the energy a year the code computes for them.</summary>
        [Fact]
        public void OnRoofToolPlacesModulesOnTheRoofAndTheirYieldIsShown()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                // building elements are drawn in a plan view (the new document's own view is a thermal bridge detail)
                window.InvokeToolClickEvent("New2DView");
                Document doc = CyApp.ActiveDocument;
                // The window gives the roof plug-in's tools (their kind) no button yet, and passes no tool id to the
                // solar tool's handler: both are started by the handlers of their buttons, on the plug-in objects.
                Handler("Torvolio.PlugIns.RoofConstruction.RoofConstruction", "OnHowRoofRect").Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
                Assert.Equal(Tool.Result.GoOn, ProgramWindow.Point(0, 0));
                ProgramWindow.Answering("OK", () => Assert.Equal(Tool.Result.Done, ProgramWindow.Point(10, 8)));

                Handler("Torvolio.PlugIns.SolarPlants.SolarPlants", "SolarPlantRoof_ToolClick")
                    .Invoke(null, new object[] { CyApp.ActiveView, new Guid("{4D4E054D-7C30-5D4A-AD9A-2B0DD9EE38E3}") });
                // a click beside the roof places nothing, and the tool goes on
                Assert.Equal(Tool.Result.GoOn, ProgramWindow.Point(20, 20));
                Assert.Empty(doc.FindBaseObjectsByType<BaseSolarPlant>(false, null));
                Assert.Equal(Tool.Result.Done, ProgramWindow.Point(5, 1.5));

                BaseSolarPlant plant = Assert.Single(doc.FindBaseObjectsByType<BaseSolarPlant>(false, null));
                int count = plant.PlantProps.GetNumberOfModules();
                Assert.True(count > 0);
                string modules = null, peak = null, energy = null;
                ProgramWindow.Answering(form =>
                {
                    modules = Shown(form, "numNumberOfModules");
                    peak = Shown(form, "numSumPeakPower");
                    energy = Shown(form, "numEnergyPerYear");
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("500023ba-d15b-4f2d-a097-b9cb6f473520"));
                Assert.Equal(count.ToString(), modules);
                Assert.Equal((count * 300.0).ToString("0.00"), peak);
                Assert.True(double.Parse(energy) > 0);
            });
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
