/*
 * Lists factories for the core, start wizard, address search and converter dialogs, two of which
 * need objects that only reflection reaches. ConverterPlugIn returns the host's converter plug-in
 * after filling its static settings field, and ConverterReplacementHandler builds a replacement
 * handler in its Create working mode. Both helpers run only when Check calls their entry's lambda,
 * as part of the first list that TheCoreDialogsShowEachControlInItsPlace checks.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore.PlugIn;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Core =
        {
            () => Create("Torvolio.PlugIns.StartWizard.StartWizardDialog", new Dictionary<Image, string>()),
            () => new Torvolio.CyCore.Views.ChooseViewsPage(),
            () => new Torvolio.CyCatalog.Addresses.AddressSearchForm(new Torvolio.CyCatalog.Addresses.AddressDataFilter()),
            () => Create("Torvolio.PlugIns.Converter.ReplacementDialog", ConverterReplacementHandler()),
            () => Create("Torvolio.PlugIns.Converter.FilterDialog"),
            () => Create("Torvolio.PlugIns.Converter.FilterEditRuleDialog"),
            () => Create("Torvolio.PlugIns.Converter.SceneGraphTree"),
            () => Create("Torvolio.PlugIns.Converter.ConvertTexToMatSettingsPage"),
            () => Create("Torvolio.PlugIns.Converter.ConvertTexToObjSettingsPage"),
            () => Create("Torvolio.PlugIns.Converter.ObjectConvertPage"),
            () => Create("Torvolio.PlugIns.Converter.ConvControl", ConverterPlugIn()),
            () => Create("Torvolio.CaltaRa.Elements.Openings.OpeningElementChunkPage", new object[] { null }),
            () => Create("Torvolio.CaltaRa.FoilFillPropertiesDialog"),
        };

        /// <summary>The converter plug-in object that the host created, its settings registered as its start-up
        /// registers them behind its host check (which refuses this application).</summary>
        static object ConverterPlugIn()
        {
            // First throws if no plug-in the host holds has this full type name, so the converter
            // plug-in has to be loaded before this runs.
            object plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).First(p => p.GetType().FullName == "Torvolio.PlugIns.Converter.Converter");
            FieldInfo settings = plugIn.GetType().GetField("_settings", BindingFlags.NonPublic | BindingFlags.Static);
            // _settings is static, so a value that is already set is kept and this method
            // registers the config category at most once per process.
            if (settings.GetValue(null) == null)
                settings.SetValue(null, Torvolio.CyCore.Application.PlugInHost.RegisterConfigCategory(plugIn));
            return plugIn;
        }

        /// <summary>The converter's handler of replacement symbols, as its Create tool makes it.</summary>
        static object ConverterReplacementHandler()
        {
            Type handler = AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType("Torvolio.PlugIns.Converter.ReplacementHandler")).First(t => t != null);
            // The WorkingMode value is parsed by name from the nested enum and passed boxed as the
            // constructor's only argument. Unlike Create, a type that is not loaded here throws
            // from First rather than failing with a named assertion.
            return Activator.CreateInstance(handler, Enum.Parse(handler.GetNestedType("WorkingMode"), "Create"));
        }
    }
}
