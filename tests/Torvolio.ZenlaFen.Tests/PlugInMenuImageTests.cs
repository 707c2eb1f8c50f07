using System.Linq;
using Infragistics.Win.UltraWinToolbars;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.ZenlaFen.Tests
{
    public class PlugInMenuImageTests
    {
        /// <summary>A plug-in's menu entry shows the image the plug-in gave it: the web plug-in's "Training videos" in
        /// the Help menu (its image was kept by the plug-in host, and the window looked for it in its own menu images,
        /// which it had none of).</summary>
        [Fact]
        public void APlugInsHelpMenuEntryShowsItsImage()
        {
            ProgramWindow.Run(window =>
            {
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                PopupMenuTool help = (PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["HelpMenu"];
                ToolBase videos = help.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Training videos");
                Assert.NotNull(videos.SharedProps.AppearancesSmall.Appearance.Image);
            });
        }
    }
}
