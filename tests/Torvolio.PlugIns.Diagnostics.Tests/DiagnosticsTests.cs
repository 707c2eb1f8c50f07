/*
 * Drives the Diagnostics plug-in inside the program window. Its tools are reached by caption
 * through the toolbar manager: first the category button in the "PlugIn" toolbar, then the popup
 * entries it shows in the "What" toolbar. One test compares the document browser's tree with the
 * active document. The other clicks a command of the test dialog while every document is closed.
 */
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Torvolio.CyCore;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Diagnostics.Tests
{
    public class DiagnosticsTests
    {
        /// <summary>The window's Diagnostics category holds the doc browser, log file and hardware tools; a click on the
        /// doc browser opens it, and it lists the new document with its building, story and views.</summary>
        [Fact]
        public void TheDocBrowserListsTheDocument()
        {
            ProgramWindow.Run(window =>
            {
                // A new document is created, with OK given to any dialog that comes up, so the
                // browser has a known document to list.
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
                window.InvokeToolClickEvent(toolbars.Toolbars["PlugIn"].Tools.Cast<ToolBase>().First(t => t.SharedProps.Caption == "Diagnostics").Key);
                // Only popups not hidden by the category are kept.
                PopupMenuTool[] tools = toolbars.Toolbars["What"].Tools.OfType<PopupMenuTool>().Where(t => t.InstanceProps.Visible != Infragistics.Win.DefaultableBoolean.False).ToArray();
                // Assert.Subset takes the larger set first: all three names must be among the
                // visible captions, and others may be too.
                Assert.Subset(tools.Select(t => t.SharedProps.Caption).ToHashSet(), new[] { "Doc browser", "Log file", "Hardware diagnostics" }.ToHashSet());
                // The popup's first entry is the command that opens the browser.
                window.InvokeToolClickEvent(tools.Single(t => t.SharedProps.Caption == "Doc browser").Tools[0].Key);

                DocBrowser browser = System.Windows.Forms.Application.OpenForms.OfType<DocBrowser>().Single();
                try
                {
                    UltraTree tree = (UltraTree)browser.Controls["docTree"];
                    // The document node is found by its Tag holding the document itself, not by
                    // its text.
                    UltraTreeNode docNode = tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc);
                    Assert.Equal(doc.DocumentName, docNode.Text);
                    UltraTreeNode building = docNode.Nodes.Cast<UltraTreeNode>().First();
                    Assert.IsAssignableFrom<Torvolio.CaltaRa.Model.BBuilding>(building.Tag);
                    // The first building holds exactly one story.
                    Assert.IsAssignableFrom<Torvolio.CaltaRa.Model.BStory>(building.Nodes.Cast<UltraTreeNode>().Single().Tag);
                    Assert.Contains(docNode.Nodes.Cast<UltraTreeNode>(), n => n.Text == "Views" && n.Tag == doc.Views);
                }
                finally
                {
                    // Closed in finally so a failed assertion does not leave the browser open for
                    // later tests.
                    browser.Close();
                }
            });
        }

        /// <summary>The program check dialog's "delete unused sections" clicked while no document is open does
        /// nothing.</summary>
        [Fact]
        public void DeletingUnusedSectionsWithNoDocumentOpenDoesNothing()
        {
            ProgramWindow.Run(window =>
            {
                // Iterates a copy, since each Close shrinks DocList; every pass closes the active
                // document and answers No to saving.
                foreach (Document open in Application.DocList.Cast<Document>().ToList())
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                Assert.Null(Application.ActiveDocument);
                using (TestDialog dialog = new TestDialog())
                {
                    // Shown modeless, so the test keeps running while the dialog is open.
                    dialog.Show(window);
                    TabControl tabs = ProgramWindow.AllControls(dialog).OfType<TabControl>().Single();
                    tabs.SelectedTab = tabs.TabPages["tabPageTest"];
                    ((Button)ProgramWindow.AllControls(dialog).Single(c => c.Name == "btnDeleteUnusedSections")).PerformClick();
                    // The dialog is still shown after the click.
                    Assert.True(dialog.Visible);
                }
            });
        }
    }
}
