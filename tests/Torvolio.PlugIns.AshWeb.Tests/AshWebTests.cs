using System.Linq;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.CyCore.PlugIn;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.PlugIns.AshWeb.Tests
{
    public class AshWebTests
    {
        /// <summary>The plug-in the program loaded puts its Online menu in the window's plug-in menu bar and its account tab
        /// in the ribbon; the menu lists the registration library's web links, and the plug-in's help entry (Training
        /// videos) shows its image.</summary>
        [Fact]
        public void TheWindowShowsThePlugInsOnlineMenuAndAccountTab()
        {
            ProgramWindow.Run(window =>
            {
                Assert.True(CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(AshWeb).FullName).Initialized);
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool online = toolbars.Toolbars["PlugInMenubar"].Tools.OfType<PopupMenuTool>().Single(t => t.SharedProps.Caption == "Online");
                Assert.Equal(new[] { "Homepage", "Products", "Support", "Newsletter", "Today's offers" },
                    online.Tools.Cast<ToolBase>().Select(t => t.SharedProps.Caption));
                ToolBase[] videos = toolbars.Tools.Cast<ToolBase>().Where(t => t.SharedProps.Caption == "Training videos").ToArray();
                Assert.NotEmpty(videos);
                Assert.All(videos, t => Assert.NotNull(t.SharedProps.AppearancesSmall.Appearance.Image));
                Assert.Contains(toolbars.Ribbon.Tabs.Cast<RibbonTab>(), t => t.Caption == "My Account");
            });
        }
    }
}
