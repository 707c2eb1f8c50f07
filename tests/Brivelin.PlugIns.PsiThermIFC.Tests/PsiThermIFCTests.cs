using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MelviZa.Controls;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyPlugIn;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiThermIFC.Tests
{
    public class PsiThermIFCTests
    {
        /// <summary>The import command on an IFC file the user chose before: the expired demo refuses it with the
        /// plug-in's licence message; behind that check, the import dialog the command makes opens with the section
        /// modeler control on that file, whose model stays empty and says why (the engine stand-in reads no IFC).</summary>
        [Fact]
        public void ImportCommandIsRefusedUnlicensedAndItsDialogHostsTheModelerOnTheFile()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".ifc");
            File.WriteAllText(file, "ISO-10303-21;\nHEADER;\nFILE_SCHEMA(('IFC2X3'));\nENDSEC;\nDATA;\n#1=IFCWALL('0001',$,'Wall',$,$,$,$,$);\nENDSEC;\nEND-ISO-10303-21;\n");
            try
            {
                ProgramWindow.Run(window =>
                {
                    ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                    PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is PsiThermIFC);
                    Assert.True(data.Initialized);
                    IPlugIn plugIn = data.PlugIn;

                    // the menu entry's command
                    MethodInfo command = plugIn.GetType().GetMethod("menuClick", BindingFlags.NonPublic | BindingFlags.Instance);
                    var answered = ProgramWindow.Answering("OK", () => command.Invoke(plugIn, new object[] { CyApp.ActiveView, string.Empty }));
                    // one box, the licence message (no caption), and no import dialog
                    Assert.Equal(": The IFC import of the thermal bridge module is not licensed.", Assert.Single(answered));
                    Assert.Null(plugIn.GetType().GetField("importDlg", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(plugIn));

                    // behind the check: the dialog as the command makes it on the remembered file
                    string shownFile = null, status = null;
                    int entities = -1;
                    using (var dlg = new ImportDialog(file))
                    {
                        DialogResult result = DialogResult.None;
                        ProgramWindow.Answering(form =>
                        {
                            var ctrl = ProgramWindow.AllControls(form).OfType<IfcSectionModelerCrtl>().SingleOrDefault();
                            if (ctrl == null)
                                return null;
                            shownFile = ctrl.DefaultFilename;
                            status = ctrl.Status;
                            entities = ctrl.Model.Entities.Count;
                            return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.DialogResult == DialogResult.Cancel);
                        }, () => result = dlg.ShowDialog(window));
                        Assert.Equal(DialogResult.Cancel, result);
                        Assert.False(dlg.SaveModel(Path.ChangeExtension(file, ".copy.ifc")));
                    }
                    Assert.Equal(file, shownFile);
                    Assert.Equal(0, entities);
                    Assert.Contains(Path.GetFileName(file), status);
                });
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
