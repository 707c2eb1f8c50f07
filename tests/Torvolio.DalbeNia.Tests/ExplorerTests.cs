using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.Tests;
using Xunit;
using static Torvolio.DalbeNia.Tests.DocumentViewerTests;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.DalbeNia.Tests
{
    public class ExplorerTests
    {
        /// <summary>The explorer's tree fills its pane, and the context menu of a building names each entry by its
        /// own job.</summary>
        [Fact]
        public void TheContextMenuOfABuildingNamesItsEntries()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                UltraTree tree = Tree(viewer);
                Assert.Equal(viewer.ClientSize.Height, tree.Bounds.Bottom + viewer.Controls.OfType<UltraToolbarsDockArea>().Where(a => a.Dock == DockStyle.Bottom).Sum(a => a.Height));
                Assert.Equal(viewer.ClientSize.Width, tree.Bounds.Right + viewer.Controls.OfType<UltraToolbarsDockArea>().Where(a => a.Dock == DockStyle.Right).Sum(a => a.Width));

                tree.ActiveNode = Below(tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).First(n => n.Tag == building);
                System.Windows.Forms.Application.DoEvents();
                tree.ContextMenuStrip.Show(tree, System.Drawing.Point.Empty);
                string[] captions = tree.ContextMenuStrip.Items.Cast<ToolStripItem>().Where(i => i.Tag is ToolBase).Select(i => ((ToolBase)i.Tag).Key + "=" + i.Text.Replace("&", "")).ToArray();
                tree.ContextMenuStrip.Close();
                Assert.Equal(new[] { "SetCurrent=Set current", "Delete=Delete", "Rename=Rename", "Properties=Properties",
                    "NewStoryAbove=New story above", "NewStoryBelow=New story below", "NewApartment=New apartment" }, captions);
            });
        }
    }
}
