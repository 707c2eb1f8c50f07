/*
 * Two tests of the PDF converter plug-in. The first collects the plug-in from a temporary folder
 * and checks that, with no licence and an expired trial, the host leaves it uninitialized. The
 * second writes a shell script named PDF2DXF.exe into a temporary folder and points the plug-in's
 * ArconosDir field there. It then runs PdfLoader.Convert on a dummy PDF and checks the DXF names
 * the loader collects and the argument the script received.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PdfConverter.Tests
{
    public class PdfConverterTests
    {
        /// <summary>The host finds and creates the plug-in; without a licence its trial counts as expired and Initialize refuses.</summary>
        [Fact]
        public void HostCreatesThePlugInWhoseLicenceCheckRefuses()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(PdfConverter).Assembly.Location, Path.Combine(dir, "Brivelin.PlugIns.PdfConverter.dll"));
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = CyPlugInHost.PlugIns.Single(d => d.PlugIn.GetType().FullName == typeof(PdfConverter).FullName);
                Assert.Equal("PDF Converter", data.PlugIn.Name);
                // A separate instance is checked here, not the one the host created.
                PdfConverter plugIn = new PdfConverter();
                Assert.False(plugIn.IsLicensed);
                Assert.True(plugIn.TrialExpired);
                Application.InitializePlugIns();
                Assert.False(data.Initialized);
            }
            finally
            {
                Application.FinalizePlugIns();
                Directory.Delete(dir, true);
            }
        }

        /// <summary>Behind the check: the converter program turns the PDF into one DXF file or one per page (name0001.dxf, ...), which the loader collects in page order.</summary>
        [Theory]
        [InlineData(0)]
        [InlineData(3)]
        public void ConvertCollectsTheConvertersDxfFiles(int pages)
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // the outside converter: writes the single file, or one file per page
            string converter = Path.Combine(dir, "PDF2DXF.exe");
            // The script writes its third argument to "$2.args". With 0 pages it writes "$2"
            // itself. Otherwise it strips .dxf from "$2" and appends a four-digit number: for 3
            // pages and .../plan.dxf it writes plan0001.dxf, plan0002.dxf and plan0003.dxf.
            File.WriteAllText(converter, "#!/bin/sh\necho \"$3\" > \"$2.args\"\n" + (pages == 0
                ? "echo 0 > \"$2\"\n"
                : "for i in $(seq -f %04g 1 " + pages + "); do echo 0 > \"${2%.dxf}$i.dxf\"; done\n"));
            // The execute bit lets the script run as a program; the shebang makes it run under sh.
            Process.Start("chmod", "+x \"" + converter + "\"").WaitForExit();
            string pdf = Path.Combine(dir, "plan.pdf");
            File.WriteAllText(pdf, "%PDF-1.4");
            // Sets a private static field, so the value stays set for any later test in the same
            // process.
            typeof(PdfConverter).GetField("ArconosDir", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, dir);
            PdfLoader loader = new PdfLoader();
            // The non-public ImportData property is read by reflection so the test can set the PDF
            // name and later read OutputFileNames.
            PdfImportData importData = (PdfImportData)typeof(PdfLoader).GetProperty("ImportData", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(loader);
            importData.FileName = pdf;
            try
            {
                loader.Convert();

                Assert.Equal(pages == 0 ? new[] { "plan.dxf" } : new[] { "plan0001.dxf", "plan0002.dxf", "plan0003.dxf" },
                    importData.OutputFileNames.Cast<string>().Select(Path.GetFileName));
                // texts stay texts unless the option says otherwise
                Assert.Equal("false", File.ReadAllText(Path.Combine(Path.GetDirectoryName(importData.OutputFileNames[0]), "plan.dxf.args")).Trim());
            }
            finally
            {
                // The output folder is taken from the first output file and is deleted only when
                // the converter produced any output.
                if (importData.OutputFileNames.Count > 0) Directory.Delete(Path.GetDirectoryName(importData.OutputFileNames[0]), true);
                Directory.Delete(dir, true);
            }
        }
    }
}
