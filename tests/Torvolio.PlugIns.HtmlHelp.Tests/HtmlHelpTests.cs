using System.Collections;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.HtmlHelp.Tests
{
    /// <summary>The help plug-in in the program's window.</summary>
    public class HtmlHelpTests
    {
        /// <summary>The help plug-in that the program's host created and initialized (its video card query
        /// answered on this machine); fails when the host did not initialize it.</summary>
        static HtmlHelp PlugIn()
        {
            PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn.GetType().FullName == typeof(HtmlHelp).FullName);
            Assert.True(data.Initialized, string.Join("|", CyApp.PlugInHost.LoadErrors.Cast<object>().Where(e => e.ToString().Contains("HtmlHelp"))));
            return (HtmlHelp)data.PlugIn;
        }

        /// <summary>Adds a help entry for a button as Initialize loads the entries of the help configuration.</summary>
        static void AddEntry(HtmlHelp plugIn, string buttonId, string link, bool hidden)
        {
            CyConfig config = new CyConfig("HtmlHelpTest", false, CyConfigStorageType.TempPath);
            CyConfigCategory category = config.Categories[buttonId + "Help", true];
            category.SetValue("Link", link);
            category.SetValue("Name", buttonId + " help");
            category.SetValue("ButtonId", buttonId);
            object entry = plugIn.GetType().GetMethod("Parse", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(plugIn, new object[] { category });
            ((IList)plugIn.GetType().GetField("Entries", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null)).Add(entry);
            CyApp.Settings.Message.MessageStates[buttonId + "Help"] = !hidden;
        }

        static Form[] HelpDialogs(string title) =>
            System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => !f.IsDisposed && f.Visible && f.Text == title).ToArray();

        /// <summary>The host initializes the help plug-in in the window; the stair tool clicked in a new
        /// document asks for its help ("InsertStair"), and the help window opens with the entry's page.</summary>
        [Fact]
        public void HelpRequestOfAToolOpensItsPage()
        {
            ProgramWindow.Run(window =>
            {
                AddEntry(PlugIn(), "InsertStair", "https://help.example.com/stairs.html", false);
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = (Document)CyApp.DocList[CyApp.DocList.Count - 1];
                CyApp.ActivateView(window.MdiChildren.OfType<IView>().Last(v => v.Document == doc));
                System.Windows.Forms.Application.DoEvents();

                window.InvokeToolClickEvent(StairConstruction.ResourceHelper.GetGuid("StairConstruction").ToString());
                window.InvokeToolClickEvent(StairConstruction.ResourceHelper.GetGuid("StairConObject").ToString());
                window.InvokeToolClickEvent(StairConstruction.ResourceHelper.GetGuid("StairConObjectHow1").ToString());

                Form[] dialogs = HelpDialogs("InsertStair help");
                try
                {
                    Assert.NotEmpty(dialogs);
                    Assert.All(dialogs, dialog => Assert.Equal("https://help.example.com/stairs.html",
                        ProgramWindow.AllControls(dialog).OfType<CefSharp.WinForms.ChromiumWebBrowser>().Single().Address));
                }
                finally
                {
                    foreach (Form dialog in dialogs)
                        dialog.Dispose();
                    doc.ToolStack.Pop(CyCore.Tools.Tool.Result.Exit);
                }
            });
        }

        /// <summary>No help window for an entry whose hint the user turned off, nor for a link that is not
        /// absolute.</summary>
        [Theory]
        [InlineData("SlabTool", "https://help.example.com/slabs.html", true)]
        [InlineData("RoofTool", "roofs.html", false)]
        public void NoHelpForHiddenEntryOrRelativeLink(string buttonId, string link, bool hidden)
        {
            ProgramWindow.Run(window =>
            {
                AddEntry(PlugIn(), buttonId, link, hidden);
                CyApp.ShowHtmlHelp(buttonId, true);
                Assert.Empty(HelpDialogs(buttonId + " help"));
            });
        }

        /// <summary>The help entries and their checked states that the help settings write (as the help window does
        /// when it closes) are read back as the plug-in reads them at start.</summary>
        [Fact]
        public void SavedHelpEntriesAreReadBack()
        {
            ProgramWindow.Run(window =>
            {
                HtmlHelpSettings saved = new HtmlHelpSettings();
                saved.DisplayHelpList.Add(new CheckableHtmlHelpEntry("InsertStairHelp", "https://help.example.com/stairs.html", "Stairs", null, true, "InsertStair"));
                saved.DisplayHelpList.Add(new CheckableHtmlHelpEntry("RoofToolHelp", "https://help.example.com/roofs.html", "Roofs", null, false, "RoofTool"));
                Assert.True(saved.WriteDefaults(new CyDialogDefaultsEventArgs(saved, true)));

                HtmlHelpSettings read = new HtmlHelpSettings();
                Assert.True(read.ReadDefaults(new CyDialogDefaultsEventArgs(read, true)));
                Assert.Equal(new[] { ("InsertStairHelp", true), ("RoofToolHelp", false) }, read.DisplayHelpList.Select(e => (e.Id, e.Checked)));
            });
        }
    }
}
