using System.Linq;
using System.Windows.Forms;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.PlugIns.HtmlHelp.Tests
{
    public class HelpMenuTests
    {
        /// <summary>Help > Contents, Index and Search each open the help window with their page, from the help
        /// entries that ship beside the program.</summary>
        [Fact]
        public void TheHelpMenuShowsItsPages()
        {
            ProgramWindow.Run(window =>
            {
                foreach (string[] entry in new[] { new[] { "HelpContent", "Contents", "contents" }, new[] { "HelpIndex", "Index", "index" },
                    new[] { "HelpFind", "Search", "search" } })
                {
                    window.InvokeToolClickEvent(entry[0]);
                    // the plug-in's types are those of the assembly that the host loaded
                    Form dialog = System.Windows.Forms.Application.OpenForms.Cast<Form>().Single(f => f.Visible && f.GetType().FullName == typeof(HtmlHelpDialog).FullName);
                    try
                    {
                        Assert.Equal(entry[1], dialog.Text);
                        Assert.Equal("https://help.example.com/" + entry[2] + ".html",
                            ProgramWindow.AllControls(dialog).OfType<CefSharp.WinForms.ChromiumWebBrowser>().Single().Address);
                    }
                    finally
                    {
                        dialog.Close();
                    }
                }
            });
        }
    }
}
