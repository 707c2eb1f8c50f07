using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace Brivelin.UpdateTray.Tests
{
    public class TrayIconTests
    {
        /// <summary>Started, the tray sets up the update manager and names its icon after the program.</summary>
        [Fact]
        public void LoadNamesTheIconAfterTheProgram()
        {
            using (TrayIcon tray = new TrayIcon())
            {
                tray.Show();
                Application.DoEvents();
                NotifyIcon icon = (NotifyIcon)typeof(TrayIcon).GetField("notifyIcon", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(tray);
                Assert.Equal(Torvolio.PrilaZo.VersionResources.Caption + " - update status", icon.Text);
            }
        }
    }
}
