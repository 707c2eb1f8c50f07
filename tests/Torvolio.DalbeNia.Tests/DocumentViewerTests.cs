using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Infragistics.Win.UltraWinTree;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Xunit;

namespace Torvolio.DalbeNia.Tests
{
    /// <summary>The main window as CyCore sees it (IMDIParent): it takes every call and does nothing.</summary>
    class MainWindow : RealProxy
    {
        static bool set;

        MainWindow() : base(typeof(IMDIParent)) { }

        public static void Set()
        {
            if (!set) Application.MDIParent = (IMDIParent)new MainWindow().GetTransparentProxy();
            set = true;
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            Type type = ((MethodInfo)call.MethodBase).ReturnType;
            object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
            return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
        }
    }

    public class DocumentViewerTests
    {
        static IEnumerable<UltraTreeNode> Below(UltraTreeNode node) =>
            node.Nodes.Cast<UltraTreeNode>().SelectMany(child => new[] { child }.Concat(Below(child)));

        /// <summary>A loaded document is listed in the viewer's tree: its node holds the building,
        /// its story and the story's foil, and the document's shell foil.</summary>
        [Fact]
        public void LoadedDocumentIsListedWithItsModelAndFoils()
        {
            MainWindow.Set();
            // as Main starts the scene manager: its base material factory gives the model's materials their look
            Torvolio.CyVisu.Public.SceneManager.StartupInitialize();
            Document doc = new Document();
            Application.DocList.Add(doc);
            doc.AddFoil(new BFoilInternal(doc, "Work", new WorkingPlane("Work")), true);
            doc.AddFoil(new BFoilShell(doc, new WorkingPlane("Shell")), true);
            // the building model's handler of DocumentManager.DocumentCreated gives the new document
            // its project hierarchy: environment, building, story, terrain
            typeof(AECManager).GetNestedType("AECManagerDocumentHandling", BindingFlags.NonPublic)
                .GetMethod("OnDocumentCreated").Invoke(null, new object[] { new DocumentEventArgs(doc) });
            BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
            BStory story = building.Stories.Cast<BStory>().Single();

            using (DocumentViewer viewer = new DocumentViewer())
            {
                // the viewer's handler of DocumentManager.DocumentLoaded
                typeof(DocumentViewer).GetMethod("OnDocumentLoaded", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(viewer, new object[] { new DocumentEventArgs(doc) });
                UltraTree tree = (UltraTree)typeof(DocumentViewer).GetField("tree", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(viewer);

                UltraTreeNode docNode = tree.Nodes.Cast<UltraTreeNode>().Single();
                Assert.Same(doc, docNode.Tag);
                List<object> tags = Below(docNode).Select(node => node.Tag).ToList();
                Assert.Contains(building, tags);
                Assert.Contains(story, tags);
                Assert.Contains(story.CurrentFoil, tags);
                Assert.Contains(doc.FoilShell, tags);
            }
        }
    }
}
