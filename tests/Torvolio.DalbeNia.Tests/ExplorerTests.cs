/*
 * Drives the running program window through its explorer tree, the UltraTree inside the single
 * DocumentViewer, and checks that tree, its context menus and the dialogs they open against the
 * document model. Each test starts a new document with File > New answered with OK, sometimes adds
 * plan views, and then finds nodes by comparing each node's Tag with a model object such as the
 * document, a building, a story, a foil or a view. Dialogs are handled by a callback given to
 * ProgramWindow.Answering or Click. The callback returns null for a form that lacks the expected
 * control, and otherwise sets fields and returns the button that closes the form. Assertions then
 * read the model, the view visibilities and the tree again.
 */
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
    /// <summary>
    /// Each test runs inside ProgramWindow.Run and reads state through Application.ActiveDocument,
    /// ActiveFoil and ActiveViewMap, so every step depends on the document and view that the
    /// earlier steps left active.
    /// </summary>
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
                // Single holds the test to a new document with exactly one building; zero or
                // several buildings throw here.
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                UltraTree tree = Tree(viewer);
                Assert.Equal(DockStyle.Fill, tree.Dock);

                // The building is searched for only below the document's node, and its node is
                // made active so that the menu shown next belongs to the building.
                tree.ActiveNode = Below(tree.Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).First(n => n.Tag == building);
                // Lets the messages queued by the activation run before the menu is shown.
                System.Windows.Forms.Application.DoEvents();
                tree.ContextMenuStrip.Show(tree, System.Drawing.Point.Empty);
                // Only items whose Tag is a ToolBase are kept, so separators and untagged items
                // drop out; each becomes Key=Text with the & mnemonic markers removed, for example
                // a Delete tool with text "&Delete" gives "Delete=Delete".
                string[] captions = tree.ContextMenuStrip.Items.Cast<ToolStripItem>().Where(i => i.Tag is ToolBase).Select(i => ((ToolBase)i.Tag).Key + "=" + i.Text.Replace("&", "")).ToArray();
                tree.ContextMenuStrip.Close();
                // Assert.Equal on arrays compares element by element, so the menu must list these
                // seven entries in exactly this order.
                Assert.Equal(new[] { "SetCurrent=Set current", "Delete=Delete", "Rename=Rename", "Properties=Properties",
                    "NewStoryAbove=New story above", "NewStoryBelow=New story below", "NewApartment=New apartment" }, captions);
            });
        }

        /// <summary>After File > New and a plan view the story's foil shows checked and enabled (the story counted
        /// as shown when one of its foils was left out); its box unticked leaves it out of the view, ticked takes it back.</summary>
        [Fact]
        public void AFoilsBoxLeavesItOutOfTheViewAndTakesItBack()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                // The plan view gives the program an active view map, whose visibilities the test
                // reads below.
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BFoil foil = Application.ActiveFoil;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                // A function rather than a stored node, so that each check looks the node up again
                // and reads the tree as it is at that moment.
                System.Func<UltraTreeNode> node = () => Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Single(n => n.Tag == foil);
                Assert.True(node().Enabled && node().Parent.Enabled);
                Assert.Equal(CheckState.Checked, node().CheckedState);
                // The same ExcludedFoils collection is held and checked after each change, so the
                // box is expected to edit this collection in place.
                var excluded = Application.ActiveViewMap.ViewMan.ViewVisibilities.ExcludedFoils;
                node().CheckedState = CheckState.Unchecked;
                Assert.True(excluded.Contains(foil));
                // Ticking again must remove the foil from the exclusions, and the box must stay
                // checked afterwards rather than flip back.
                node().CheckedState = CheckState.Checked;
                Assert.False(excluded.Contains(foil));
                Assert.Equal(CheckState.Checked, node().CheckedState);
            });
        }

        /// <summary>Right-click in the plan > Visibility, the story's foil cleared, OK: the plan leaves it out and its box
        /// in the explorer is clear; ticked again, OK: shown and ticked (the box showed what the view showed before).</summary>
        [Fact]
        public void AFoilsBoxShowsWhatTheVisibilityDialogLeftInTheView()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BFoil foil = Application.ActiveFoil;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                var excluded = Application.ActiveViewMap.ViewMan.ViewVisibilities.ExcludedFoils;
                // Two rounds: the first clears the foil in the Visibility dialog (shown false),
                // and the second ticks it again (shown true), checking the view and the explorer
                // after each round.
                foreach (bool shown in new[] { false, true })
                {
                    // A right-button mouse-up at (10,10) on the active view map fills this menu,
                    // and its Visibility item is then clicked.
                    ContextMenu menu = new ContextMenu();
                    ((ViewMapGeo)Application.ActiveViewMap).OnMouseUp(window.ActiveMdiChild, new MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0), menu);
                    ProgramWindow.Answering(form =>
                    {
                        // Searches the top-level nodes of every TreeView on the form for the foil;
                        // a form without such a node gets null instead of a button.
                        TreeNode box = ProgramWindow.AllControls(form).OfType<TreeView>().SelectMany(t => t.Nodes.Cast<TreeNode>()).FirstOrDefault(n => n.Tag == foil);
                        if (box == null)
                            return null;
                        box.Checked = shown;
                        return ProgramWindow.Confirm(form);
                    }, () => menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Visibility").PerformClick());
                    // With shown false the foil must be in ExcludedFoils and its explorer box
                    // unchecked; with shown true both are reversed.
                    Assert.Equal(!shown, excluded.Contains(foil));
                    Assert.Equal(shown ? CheckState.Checked : CheckState.Unchecked,
                        Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).Single(n => n.Tag == foil).CheckedState);
                }
            });
        }

        /// <summary>"Foil visibility" ticked on a foil's dialog and OK: opened again, the dialog shows it ticked, and
        /// OK keeps it (the page read back every value but this one, so OK cleared it).</summary>
        [Fact]
        public void TheFoilDialogShowsTheFoilVisibilitySet()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BFoilAEC foil = (BFoilAEC)AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single().CurrentFoil;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                // Stays null until the dialog has been answered. After both rounds it holds the
                // state that the second opening showed, which must be the tick set by the first
                // OK.
                bool? shown = null;
                // Opens the foil's Properties dialog twice: the first time ticks the box, and the
                // second time records whether it was still ticked, then ticks it again before OK.
                for (int time = 0; time < 2; time++)
                    Click(viewer, doc, foil, "Properties", form =>
                    {
                        CheckBox box = ProgramWindow.AllControls(form).OfType<CheckBox>().FirstOrDefault(c => c.Name == "chkFoilVisibility");
                        if (box == null)
                            return null;
                        shown = box.Checked;
                        box.Checked = true;
                        return ProgramWindow.Confirm(form);
                    });
                Assert.True(shown);
                // After the second OK the foil's props must still carry the setting.
                Assert.True(foil.Props.OnlyInOneFoilVisible);
            });
        }

        /// <summary>The document renamed on its properties dialog (the explorer's Properties, OK): the explorer, the
        /// document's view (its title and its node) and the window's title show the new name.</summary>
        [Fact]
        public void RenamingTheDocumentOnItsDialogRenamesItsViewsAndTheTitle()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                // The old name is kept so the test can check that it no longer appears in the
                // window title.
                string name = doc.DocumentName;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                Click(viewer, doc, doc, "Properties", form =>
                {
                    Control field = ProgramWindow.AllControls(form).FirstOrDefault(c => c.Name == "txtName");
                    if (field == null)
                        return null;
                    field.Text = "House";
                    return ProgramWindow.Confirm(form);
                });
                Assert.Equal("House", doc.DocumentName);
                UltraTreeNode docNode = Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc);
                Assert.Equal("House", docNode.Text);
                // Each view's form title, and that view's node under the document node, must begin
                // with the new name followed by the document's separator.
                Assert.All(doc.Views.Cast<Form>(), view =>
                {
                    Assert.StartsWith("House" + Document.docNameViewNameSeperator, view.Text);
                    Assert.StartsWith("House" + Document.docNameViewNameSeperator, Below(docNode).Single(n => n.Tag == view).Text);
                });
                // The main window title must start with the program caption followed by " -
                // House".
                Assert.StartsWith(Torvolio.PrilaZo.VersionResources.Caption + " - House", window.Text);
                Assert.DoesNotContain(name, window.Text);
            });
        }

        /// <summary>A new foil named on its dialog (the explorer's New foil on a story, OK), after a new story: one Undo
        /// takes the foil out and keeps the new story; a second Undo takes the story out.</summary>
        [Fact]
        public void OneUndoTakesANewFoilOut()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                BBuilding building = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                // Adds a story above; the test then takes the last story in the building as the
                // one just added.
                Click(viewer, doc, building, "NewStoryAbove");
                BStory story = building.Stories.Cast<BStory>().Last();
                // The new story must start with exactly one foil, which is kept so that the added
                // foil can be told apart from it.
                BFoil first = story.Foils.BaseObjectList.Cast<BFoil>().Single();
                Click(viewer, doc, story, "NewFoil", form =>
                {
                    Control field = ProgramWindow.AllControls(form).FirstOrDefault(c => c.Name == "edtName");
                    if (field == null)
                        return null;
                    field.Text = "Walls";
                    return ProgramWindow.Confirm(form);
                });
                // The one foil that is not the first is the new one; Single throws if the dialog
                // added none or more than one.
                BFoil added = story.Foils.BaseObjectList.Cast<BFoil>().Single(f => f != first);
                Assert.Equal("Walls", added.Name);

                // After the first Undo the foil must be gone from the document by its guid, the
                // building must still have two stories, and the last story must hold the very same
                // original foil object.
                window.InvokeToolClickEvent("Undo");
                Assert.Null(doc.FindBaseObjectByGuid(added.ObjectGuid));
                Assert.Equal(2, building.Stories.Count);
                Assert.Same(first, building.Stories.Cast<BStory>().Last().Foils.BaseObjectList.Cast<BFoil>().Single());
                // The second Undo must take out the added story, leaving one.
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(1, building.Stories.Count);
            });
        }

        /// <summary>A story's properties dialog (the explorer's Properties) grows to hold its page: the page's groups,
        /// with their fields at the right, and its sketch at the bottom lie inside the dialog.</summary>
        [Fact]
        public void TheStorysPropertiesDialogHoldsItsPage()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                // Both are filled inside the callback while the dialog is open, and checked after
                // it has closed.
                System.Drawing.Rectangle[] parts = null;
                System.Drawing.Rectangle dialog = System.Drawing.Rectangle.Empty;
                Click(viewer, doc, story, "Properties", form =>
                {
                    Control shown = ProgramWindow.AllControls(form).FirstOrDefault(c => c is StoryPropertiesPage);
                    if (shown == null)
                        return null;
                    // Each child's bounds go to screen coordinates through the page and back to
                    // the dialog's client coordinates, so they can be compared with the client
                    // rectangle however deeply the page is nested.
                    parts = shown.Controls.Cast<Control>().Select(c => form.RectangleToClient(shown.RectangleToScreen(c.Bounds))).ToArray();
                    dialog = form.ClientRectangle;
                    return ProgramWindow.Confirm(form);
                });
                // If the callback never found the page, parts stays null and Assert.All throws
                // instead of passing on nothing.
                Assert.All(parts, part => Assert.True(dialog.Contains(part), part + " in " + dialog));
            });
        }

        /// <summary>Two plan views: the explorer's Move up on the second one puts it before the first in the
        /// document's views too.</summary>
        [Fact]
        public void MovingAViewUpMovesItInTheDocument()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Document doc = Application.ActiveDocument;
                // A snapshot of the order before the move; the document may hold more views than
                // the two plans, so only the last two are compared as swapped.
                IView[] views = doc.Views.Cast<IView>().ToArray();
                Assert.True(views.Length >= 2);
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                // Move up on the last view must swap it with the one before it; for example views
                // A, B, C are expected to become A, C, B.
                Click(viewer, doc, views[views.Length - 1], "ViewMoveUp");
                IView[] moved = views.ToArray();
                moved[views.Length - 2] = views[views.Length - 1];
                moved[views.Length - 1] = views[views.Length - 2];
                Assert.Equal(moved, doc.Views.Cast<IView>());
            });
        }

        /// <summary>The explorer's New view category with a name typed in and the dialog cancelled adds no
        /// category.</summary>
        [Fact]
        public void CancellingANewViewCategoryAddsNone()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                DocumentViewer viewer = ProgramWindow.AllControls(window).OfType<DocumentViewer>().Single();
                // The node below the document whose Tag is a ViewCollList; its tag is the object
                // that New view category acts on.
                object views = Below(Tree(viewer).Nodes.Cast<UltraTreeNode>().Single(n => n.Tag == doc)).First(n => n.Tag is Torvolio.CyCore.Collections.ViewCollList).Tag;
                // The count before the dialog; cancelling must leave it unchanged.
                int count = doc.ViewCategories.Count;
                Click(viewer, doc, views, "NewCategory", form =>
                {
                    ProgramWindow.AllControls(form).OfType<Infragistics.Win.UltraWinEditors.UltraTextEditor>().Single().Text = "Plans";
                    // Returns the Cancel button (matched with & removed from its text) instead of
                    // confirming, so the typed name should not be accepted.
                    return ProgramWindow.AllControls(form).OfType<Button>().First(b => b.Text.Replace("&", "") == "Cancel");
                });
                Assert.Equal(count, doc.ViewCategories.Count);
            });
        }
    }
}
