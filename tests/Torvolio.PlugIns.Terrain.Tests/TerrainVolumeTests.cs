/*
 * Checks that the terrain volume dialog works on a new drawing with two height points. The test
 * creates a document, activates its view and places each point through the height point dialog. It
 * then opens the terrain volume dialog and counts the rows bound to the grids on its volumes page.
 * The dialog handlers run while the triggering action is in progress, so the row count is captured
 * in a local variable and asserted after the dialog is confirmed.
 */
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PlugIns.Terrain.Excavation;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Terrain.Tests
{
    public class TerrainVolumeTests
    {
        /// <summary>Two height points placed with the height point button (3 m and 2 m), then the terrain volume button:
        /// its dialog opens within two minutes (the volume's pieces were merged again and again, each with itself)
        /// and its volumes page lists the volumes.</summary>
        [Fact]
        public void TheTerrainVolumeDialogOfATerrainWithTwoHeightPointsOpens()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                // The document just created by "New" is taken as the last entry of the
                // application's document list.
                Document doc = (Document)CyApp.DocList[CyApp.DocList.Count - 1];
                // The view showing that document is activated so that the following tool clicks
                // and point picks act on it.
                CyApp.ActivateView(window.MdiChildren.OfType<IView>().Last(v => v.Document == doc));
                // Each array holds x, y and height: two points at heights 3 and 2.
                foreach (double[] point in new[] { new[] { 10.0, 10, 3 }, new[] { 30.0, 20, 2 } })
                {
                    window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainContoursHow1").ToString());
                    ProgramWindow.Answering(dialog =>
                    {
                        var height = ProgramWindow.AllControls(dialog).OfType<CyGUI.Controls.NumericEditor>().Single(n => n.Name == "numHeight");
                        // The numeric editor is filled through its inner text box, the same way a
                        // user would type into it.
                        ProgramWindow.AllControls(height).OfType<TextBoxBase>().First().Text = point[2].ToString();
                        return ProgramWindow.Confirm(dialog);
                    }, () => ProgramWindow.Point(point[0], point[1]));
                }

                int rows = 0;
                ProgramWindow.Answering(dialog =>
                {
                    // Rows are counted through each grid's BindingSource and summed over every
                    // grid on every volumes page.
                    rows = ProgramWindow.AllControls(dialog).OfType<CyDialogPageContainer>().Single().PageNodes.Cast<CyPageNode>()
                        .Select(node => node.DialogPage).OfType<ExcavationVolumesPage>().SelectMany(ProgramWindow.AllControls)
                        .OfType<DataGridView>().Sum(grid => ((BindingSource)grid.DataSource).Count);
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("TerrainVolume").ToString()));
                Assert.True(rows >= 4, "volume rows: " + rows);
            }, 2);
        }
    }
}
