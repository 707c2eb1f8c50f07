using System.Collections;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.PrilaZo.Configuration;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.HtmlHelp.Tests
{
    public class HtmlHelpTests
    {
        /// <summary>
        /// Loads one entry of a help configuration the way Initialize does after its video card query (which
        /// Mono's System.Management does not serve) and asks for the help of the entry's button.
        /// </summary>
        static readonly HtmlHelp plugIn = new HtmlHelp();

        static HtmlHelpDialog RequestHelp(string buttonId, string link, bool hidden)
        {
            CyConfig config = new CyConfig("HtmlHelpTest", false, CyConfigStorageType.TempPath);
            typeof(HtmlHelp).GetField("HomeFilepath", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, config.Path);
            CyConfigCategory category = config.Categories[buttonId + "Help", true];
            category.SetValue("Link", link);
            category.SetValue("Name", "Walls");
            category.SetValue("ButtonId", buttonId);
            object entry = typeof(HtmlHelp).GetMethod("Parse", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(plugIn, new object[] { category });
            ((IList)typeof(HtmlHelp).GetField("Entries", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null)).Add(entry);
            Application.Settings.Message.MessageStates[buttonId + "Help"] = !hidden;

            Application.ShowHtmlHelp(buttonId, true);
            return System.Windows.Forms.Application.OpenForms.OfType<HtmlHelpDialog>().SingleOrDefault(f => !f.IsDisposed && f.Text == "Walls");
        }

        /// <summary>A help request for a button opens the help dialog with the page of the button's entry.</summary>
        [Fact]
        public void HelpRequestOpensTheEntrysPage()
        {
            HtmlHelpDialog dialog = RequestHelp("WallTool", "https://help.example.com/walls.html", false);
            try
            {
                Assert.NotNull(dialog);
                CefSharp.WinForms.ChromiumWebBrowser browser = dialog.Controls.Cast<Control>().SelectMany(c => c.Controls.Cast<Control>())
                    .OfType<CefSharp.WinForms.ChromiumWebBrowser>().Single();
                Assert.Equal("https://help.example.com/walls.html", browser.Address);
            }
            finally
            {
                dialog?.Dispose();
            }
        }

        /// <summary>No dialog for an entry whose hint the user turned off, nor for a link that is not absolute.</summary>
        [Theory]
        [InlineData("SlabTool", "https://help.example.com/slabs.html", true)]
        [InlineData("RoofTool", "roofs.html", false)]
        public void NoDialogForHiddenEntryOrRelativeLink(string buttonId, string link, bool hidden)
        {
            Assert.Null(RequestHelp(buttonId, link, hidden));
        }
    }
}
