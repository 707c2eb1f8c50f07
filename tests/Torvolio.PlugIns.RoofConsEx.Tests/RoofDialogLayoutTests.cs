using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.RoofConsEx.Tests
{
    public class RoofDialogLayoutTests
    {
        /// <summary>The new roof's dialog (roof shape rectangle): on its section page and its wood dimensions page
        /// each visible control lies inside its group and the page, and no field over another. (Their resources held
        /// only texts: every group, field and label lay at the page's corner, the "Copy roof" button over the
        /// pitch.) Each lies in the part of the page that the dialog shows.</summary>
        [Fact]
        public void TheSectionAndWoodDimensionsPagesShowEachFieldInItsPlace()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                IPlugIn plugIn = CyPlugInHost.PlugIns.Cast<PlugInData>().Select(d => d.PlugIn).Single(p => p is Torvolio.PlugIns.RoofConstruction.RoofConstruction);
                plugIn.GetType().GetMethod("OnHowRoofRect", BindingFlags.NonPublic | BindingFlags.Static)
                    .Invoke(null, new object[] { CyApp.ActiveView, Guid.Empty });
                ProgramWindow.Point(0, 0);
                List<string> misplaced = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    Control[] pages = { RoofConsExTests.Page<Torvolio.PlugIns.RoofConstruction.RoofSectionPage>((CyPageDialog)form),
                        RoofConsExTests.Page<Torvolio.PlugIns.RoofConstruction.WoodDimensionsPage>((CyPageDialog)form) };
                    foreach (Control page in pages)
                    {
                        ProgramWindow.Misplaced(page, misplaced);
                        // the part of the page that the dialog shows
                        var shown = new System.Drawing.Rectangle(0, 0, page.Parent.ClientSize.Width - page.Left, page.Parent.ClientSize.Height - page.Top);
                        misplaced.AddRange(page.Controls.Cast<Control>().Where(c => c.Visible && !shown.Contains(c.Bounds)).Select(c => page.Name + "." + c.Name + c.Bounds + " not in " + shown));
                    }
                    return ProgramWindow.Confirm(form);
                }, () => ProgramWindow.Point(9.6, 6.4));
                Assert.Empty(misplaced);
            });
        }
    }
}
