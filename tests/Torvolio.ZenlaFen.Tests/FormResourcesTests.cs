using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.DalbeNia;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    /// <summary>The forms and pages that read their layout and texts from resources, as a user opens them.</summary>
    public class FormResourcesTests
    {
        /// <summary>Every form, page and control of the program and its plug-ins that can be created without
        /// arguments finds the resources its InitializeComponent (or resource manager) reads.</summary>
        [Fact]
        public void EveryFormPageAndControlFindsItsResources()
        {
            List<string> missing = new List<string>();
            int created = 0;
            // Constructors that tell something in a message box (no dongle...) are answered with its first button.
            ProgramWindow.Run(window => ProgramWindow.Answering(form => ProgramWindow.AllControls(form).OfType<Button>().FirstOrDefault(), () =>
            {
                string bin = ProgramWindow.ProgramFolder;
                IEnumerable<string> files = Directory.GetFiles(bin, "*.dll").Concat(Directory.GetFiles(bin, "*.exe"))
                    .Concat(Directory.GetFiles(Path.Combine(bin, "PlugIns"), "*.dll"))
                    .Where(f => File.Exists(Path.ChangeExtension(f, ".pdb")));
                foreach (string file in files)
                {
                    string name = Path.GetFileNameWithoutExtension(file);
                    Assembly assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name)
                        ?? Assembly.LoadFrom(file);
                    Type[] types;
                    try { types = assembly.GetTypes(); }
                    catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null).ToArray(); }
                    foreach (Type type in types.Where(t => typeof(Control).IsAssignableFrom(t) && !t.IsAbstract && !t.ContainsGenericParameters))
                    {
                        ConstructorInfo constructor = type.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, Type.EmptyTypes, null);
                        if (constructor == null)
                            continue;
                        try
                        {
                            ((Control)constructor.Invoke(null)).Dispose();
                            created++;
                        }
                        catch (Exception e)
                        {
                            for (Exception inner = e; inner != null; inner = inner.InnerException)
                                // Resources the code names by a hidden ('#'-id) name are not decoded, so they are not found.
                                if (inner is MissingManifestResourceException && !inner.Message.Contains("\"#"))
                                {
                                    missing.Add(type.FullName + ": " + inner.Message);
                                    break;
                                }
                        }
                    }
                }
            }), 15);
            Assert.True(created > 300, created + " created");
            Assert.Empty(missing);
        }

        /// <summary>File > Document Properties opens the document's page, showing the document's name; a name typed
        /// there renames the document with OK, and an empty one is taken as typed (the page checks none), the title
        /// bar (program - document - [active view]), the views ("name::2D view") and the explorer's node showing it, as
        /// after the explorer's Properties.</summary>
        [Fact]
        public void DocumentPropertiesRenameTheDocument()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                foreach (string name in new[] { "Haus Berger", "" })
                {
                    string shown = null;
                    List<string> answered = ProgramWindow.Answering(form =>
                    {
                        Control page = ProgramWindow.AllControls(form).First(c => c.GetType().Name == "DocumentDataPage");
                        TextBox txtName = ProgramWindow.AllControls(page).OfType<TextBox>().First(t => t.Name == "txtName");
                        shown = txtName.Text;
                        txtName.Text = name;
                        return ProgramWindow.AllControls(form).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK");
                    }, () => window.InvokeToolClickEvent("DocumentProperties"));
                    Assert.Single(answered);
                    Assert.NotEqual(name, shown);
                    Assert.Equal(name, CyApp.ActiveDocument.DocumentName);
                    Assert.Contains(" - " + name + " - [", window.Text);
                    Assert.All(CyApp.ActiveDocument.Views.Cast<Torvolio.CyCore.IView>(), v => Assert.StartsWith(name + "::", v.ViewName));
                    DocumentViewer explorer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                    Assert.Equal(name, explorer.Nodes().First(n => n.Tag == CyApp.ActiveDocument).Text);
                }
            });
        }

        /// <summary>The document explorer's Properties on a building, a story and a foil opens their pages.</summary>
        [Fact]
        public void ExplorerPropertiesOpenBuildingStoryAndFoilPages()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                DocumentViewer explorer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                foreach (Type node in new[] { typeof(BBuilding), typeof(BStory), typeof(BFoilAEC) })
                {
                    List<Control> pages = ClickOn(explorer, Node(explorer, node), "Properties");
                    Assert.Contains(pages, p => p.GetType().Name == (node == typeof(BFoilAEC) ? "FoilAECPropertiesPage" : node.Name.Substring(1) + "PropertiesPage"));
                }
            });
        }

        /// <summary>New story above, New foil and New building in the document explorer add theirs after their
        /// dialog's OK.</summary>
        [Fact]
        public void ExplorerAddsStoryAboveFoilAndBuilding()
        {
            ProgramWindow.Run(window =>
            {
                NewDocument(window);
                DocumentViewer explorer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                BBuilding building = (BBuilding)Node(explorer, typeof(BBuilding)).Tag;
                int stories = building.Stories.Count;
                ClickOn(explorer, Node(explorer, typeof(BBuilding)), "NewStoryAbove");
                Assert.Equal(stories + 1, building.Stories.Count);

                BStory story = (BStory)Node(explorer, typeof(BStory)).Tag;
                int foils = story.Foils.BaseObjectList.Count;
                ClickOn(explorer, Node(explorer, typeof(BStory)), "NewFoil");
                Assert.Equal(foils + 1, story.Foils.BaseObjectList.Count);

                int buildings = explorer.Nodes().Count(n => n.Tag is BBuilding);
                ClickOn(explorer, Node(explorer, typeof(Torvolio.CyCore.Document)), "NewBuilding");
                Assert.Equal(buildings + 1, explorer.Nodes().Count(n => n.Tag is BBuilding));
            });
        }

        static void NewDocument(MDIParent window)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>The first node of the explorer's tree whose object is of the type.</summary>
        static UltraTreeNode Node(DocumentViewer explorer, Type tag)
        {
            return explorer.Nodes().First(n => tag.IsInstanceOfType(n.Tag));
        }

        /// <summary>Makes the node active and clicks the explorer's tool; answers the dialog that opens with OK and
        /// returns its controls.</summary>
        static List<Control> ClickOn(DocumentViewer explorer, UltraTreeNode node, string tool)
        {
            UltraTree tree = ProgramWindow.AllControls(explorer).OfType<UltraTree>().First(t => t.Nodes.Cast<UltraTreeNode>().Contains(node.Root()));
            tree.ActiveNode = node;
            System.Windows.Forms.Application.DoEvents();
            List<Control> seen = new List<Control>();
            // The tool on the explorer's toolbars, else in the tree's context menu (a right click).
            ToolStripItem item = ProgramWindow.AllControls(explorer).OfType<ToolStrip>().SelectMany(s => s.Items.Cast<ToolStripItem>())
                .FirstOrDefault(i => i.Tag is ToolBase t && t.Key == tool && i.Available);
            if (item == null)
            {
                tree.ContextMenuStrip.Show(tree, System.Drawing.Point.Empty);
                item = tree.ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Tag is ToolBase t && t.Key == tool);
                tree.ContextMenuStrip.Close();
            }
            List<string> answered = ProgramWindow.Answering(form =>
            {
                seen.AddRange(ProgramWindow.AllControls(form));
                return ProgramWindow.AllControls(form).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK");
            }, item.PerformClick);
            Assert.Single(answered);
            return seen;
        }
    }

    static class TreeNodes
    {
        /// <summary>Every node of the explorer's trees, depth first.</summary>
        public static IEnumerable<UltraTreeNode> Nodes(this DocumentViewer explorer)
        {
            return ProgramWindow.AllControls(explorer).OfType<UltraTree>().SelectMany(t => All(t.Nodes.Cast<UltraTreeNode>()));
        }

        static IEnumerable<UltraTreeNode> All(IEnumerable<UltraTreeNode> nodes)
        {
            foreach (UltraTreeNode node in nodes)
            {
                yield return node;
                foreach (UltraTreeNode child in All(node.Nodes.Cast<UltraTreeNode>()))
                    yield return child;
            }
        }

        public static UltraTreeNode Root(this UltraTreeNode node)
        {
            while (node.Parent != null)
                node = node.Parent;
            return node;
        }
    }
}
