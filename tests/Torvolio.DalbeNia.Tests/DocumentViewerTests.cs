using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Infragistics.Win.UltraWinTree;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.DalbeNia.Tests
{
    public class DocumentViewerTests
    {
        static IEnumerable<UltraTreeNode> Below(UltraTreeNode node) =>
            node.Nodes.Cast<UltraTreeNode>().SelectMany(child => new[] { child }.Concat(Below(child)));

        /// <summary>A document of File/New is listed in the window's document viewer: its node holds the building,
        /// its story and the story's foil, and the document's shell foil.</summary>
        [Fact]
        public void ANewDocumentIsListedWithItsModelAndFoils()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                BStory story = building.Stories.Cast<BStory>().Single();

                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                UltraTree tree = (UltraTree)typeof(DocumentViewer).GetField("tree", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(viewer);
                UltraTreeNode docNode = tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc);
                List<object> tags = Below(docNode).Select(node => node.Tag).ToList();
                Assert.Contains(building, tags);
                Assert.Contains(story, tags);
                Assert.Contains(story.CurrentFoil, tags);
                Assert.Contains(doc.FoilShell, tags);
            });
        }
    }
}
