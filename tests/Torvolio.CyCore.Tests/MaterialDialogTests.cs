/*
 * Opens the dialog of a new material modally and drives it from a WinForms timer. Once the dialog
 * is open, the tick renames the edited data and presses OK or Cancel. The test then checks the
 * returned result and whether the rename reached the material.
 */
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu.Public;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class MaterialDialogTests
{
    /// <summary>The material dialog edits a copy of the values: OK gives the edit to the material,
    /// Cancel drops it.</summary>
    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void MaterialDialogAppliesOnOkAndDropsOnCancel(bool ok)
    {
        SceneManager.StartupInitialize();
        IMaterial material = SceneManager.CreateBaseMaterial();
        material.Name = "Stone";
        // A WinForms timer ticks on the UI thread's message loop, which keeps running during
        // ShowDialog, so its handler can reach the modal dialog.
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            var dialog = System.Windows.Forms.Application.OpenForms.OfType<CyPageDialog>().FirstOrDefault();
            // Early ticks can come before the dialog is open; the next tick tries again.
            if (dialog == null) return;
            // Stopped first, so no later tick presses a button a second time.
            timer.Stop();
            ((BaseMaterialData)dialog.PageContainer.SelectedPageNode.DialogPage.Data).Name = "Marble";
            (ok ? dialog.AcceptButton : dialog.CancelButton).PerformClick();
        };
        timer.Start();
        DialogResult result = new MaterialHandler(material).ShowDialog(null, DialogCreateFlags.ApplyButton);
        // ShowDialog returns only after a button is pressed, so the timer is no longer needed
        // here.
        timer.Dispose();
        Assert.Equal(ok ? DialogResult.OK : DialogResult.Cancel, result);
        Assert.Equal(ok ? "Marble" : "Stone", material.Name);
    }
}
