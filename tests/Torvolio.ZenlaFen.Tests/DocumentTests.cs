using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class DocumentTests
    {
        /// <summary>A folder of the tests' own: the open dialog lists the folder it was last in, and a full temp
        /// folder makes that slow.</summary>
        static readonly string Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;

        /// <summary>A new document with lines, a rectangle, walls and the thermal bridge detail of its view is
        /// written as the code's writer writes it behind the demo check (Save itself refuses in the demo), closed,
        /// and read back by File/Open through the program's open dialog (full path typed, OK): the same objects, the
        /// detail in its 2D view, shown and active.</summary>
        [Fact]
        public void AWrittenDocumentIsReadBackThroughTheOpenDialog()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                BFoil foil = CyApp.ActiveFoil;
                doc.Insert(new BaseLine(doc, false, new Vector3(0, 0, 0), new Vector3(4, 0, 0), new Line2DProperties(typeof(BaseLine))), foil);
                doc.Insert(new BaseLine(doc, false, new Vector3(0, 1, 0), new Vector3(4, 1, 0), new Line2DProperties(typeof(BaseLine))), foil);
                doc.Insert(new BaseRect(doc, false, new Vector3(0, 0, 0), new Vector3(2, 0, 0), new Vector3(2, 1, 0), new Vector3(0, 1, 0),
                    new Filled2DProperties(typeof(BaseRect), 0, Filled2DType.Rectangle)), foil);
                BStory story = AECManager.GetEnvironment(doc).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().First();
                BasePropertiesCollList wallProps = CyApp.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)WallType.Outer);
                doc.Insert(new BaseWall(doc, story, new Vector3(0, 0, 0), new Vector3(5, 0, 0), 0, 0, wallProps), story.CurrentFoil, "Wall");
                doc.Insert(new BaseWall(doc, story, new Vector3(5, 0, 0), new Vector3(5, 4, 0), 0, 0, wallProps), story.CurrentFoil, "Wall");
                string[] objects = ObjectTypes(doc);

                IDocumentWriter writer = (IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0];
                string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + writer.SupportedFileTypes[0].DefaultExtension);
                try
                {
                    Assert.True(writer.Write(doc, file, true));
                    ProgramWindow.Answering(NoOrOK, () => window.InvokeToolClickEvent("Close"));
                    Assert.DoesNotContain(doc, CyApp.DocList.Cast<Document>());

                    List<string> boxes = ProgramWindow.Answering(TypeInOpenDialog(file), () => window.InvokeToolClickEvent("Open"));

                    Assert.Contains(boxes, b => b.StartsWith("Select file"));
                    Document back = Assert.Single(CyApp.DocList.Cast<Document>(), d => !string.IsNullOrEmpty(d.DocumentFileName) && Path.GetFullPath(d.DocumentFileName) == file);
                    Assert.Same(back, CyApp.ActiveDocument);
                    Assert.Equal(objects, ObjectTypes(back));
                    View2D view = Assert.IsType<View2D>(Assert.Single(back.Views.Cast<IView>()));
                    Assert.True(view.Visible);
                    Assert.Contains(view.ViewMap.ViewFoil.BaseObjectList.Cast<object>(), o => o.GetType().FullName == "Brivelin.PlugIns.PsiTherm.Elements.PsiDetailElement");
                }
                finally
                {
                    File.Delete(file);
                }
            });
        }

        /// <summary>File/Open of a name that is no file says so and keeps its dialog open (the user cancels it); a
        /// text file under the document's extension gives the loader's error. Neither opens a document.</summary>
        [Fact]
        public void OpeningAMissingOrATextFileGivesTheCodesMessages()
        {
            ProgramWindow.Run(window =>
            {
                string extension = ((IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0]).SupportedFileTypes[0].DefaultExtension;
                string missing = Path.Combine(Folder, Guid.NewGuid().ToString("N") + extension);
                string text = Path.Combine(Folder, Guid.NewGuid().ToString("N") + extension);
                File.WriteAllText(text, "not a document");
                int documents = CyApp.DocList.Count;
                try
                {
                    List<string> boxes = ProgramWindow.Answering(TypeInOpenDialog(missing, true), () => window.InvokeToolClickEvent("Open"));
                    Assert.Contains(boxes, b => b.EndsWith(Torvolio.CyGUI.ResourceHelper.GetString("msgFileDoesntExist")));

                    boxes = ProgramWindow.Answering(TypeInOpenDialog(text), () => window.InvokeToolClickEvent("Open"));
                    Assert.Contains(boxes, b => b.Contains(Torvolio.CyCore.ResourceHelper.GetString("CyDoc_DocumentOpenErrorMsg")) && b.Contains("No file data"));
                    Assert.Equal(documents, CyApp.DocList.Count);
                }
                finally
                {
                    File.Delete(text);
                }
            });
        }

        /// <summary>A document opened with File/Open is in the File menu's recent files; closed, its entry opens it
        /// again. Once the file is gone, the entry says which file was not found and opens nothing.</summary>
        [Fact]
        public void ARecentFileOpensFromTheFileMenuAndAGoneOneIsNamed()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                IDocumentWriter writer = (IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0];
                string file = Path.Combine(Folder, Guid.NewGuid().ToString("N") + writer.SupportedFileTypes[0].DefaultExtension);
                Assert.True(writer.Write(CyApp.ActiveDocument, file, true));
                ProgramWindow.Answering(NoOrOK, () => window.InvokeToolClickEvent("Close"));
                ProgramWindow.Answering(TypeInOpenDialog(file), () => window.InvokeToolClickEvent("Open"));
                ProgramWindow.Answering(NoOrOK, () => window.InvokeToolClickEvent("Close"));

                ProgramWindow.Answering("OK", () => ClickRecentFile(window, file));
                Document back = Assert.Single(CyApp.DocList.Cast<Document>(), d => d.DocumentFileName == file);
                Assert.Same(back, CyApp.ActiveDocument);
                ProgramWindow.Answering(NoOrOK, () => window.InvokeToolClickEvent("Close"));

                File.Delete(file);
                int documents = CyApp.DocList.Count;
                List<string> boxes = ProgramWindow.Answering("OK", () => ClickRecentFile(window, file));
                Assert.Contains(boxes, b => b.Contains(Torvolio.CyCore.ResourceHelper.GetString("CyDoc_DocumentOpenErrorMsg")) && b.Contains(file));
                Assert.Equal(documents, CyApp.DocList.Count);
            });
        }

        /// <summary>Opens the main menu's File menu and clicks the file's entry in its recent files.</summary>
        static void ClickRecentFile(MDIParent window, string file)
        {
            MenuStrip menus = ProgramWindow.AllControls(window).OfType<MenuStrip>().First(m => m.Items.Cast<ToolStripItem>().Any(i => i.Text == "&File"));
            ToolStripMenuItem fileMenu = menus.Items.OfType<ToolStripMenuItem>().Single(i => i.Text == "&File");
            fileMenu.ShowDropDown();
            fileMenu.DropDownItems.Cast<ToolStripItem>().Single(i => i.Text == Path.GetFileName(file)).PerformClick();
            fileMenu.HideDropDown();
        }

        /// <summary>File/New cancelled in its project dialog adds no document: none without a view is left in the
        /// list, to be asked about when the program closes.</summary>
        [Fact]
        public void ANewProjectCancelledLeavesNoDocument()
        {
            ProgramWindow.Run(window =>
            {
                Document[] before = CyApp.DocList.Cast<Document>().ToArray();
                // The project dialog is cancelled; a warning of the thermal bridge plug-in, when more details are open, is OKed.
                List<string> asked = ProgramWindow.Answering(form => ProgramWindow.AllControls(form).OfType<Button>().OrderBy(b => b.Text.Replace("&", "") == "Cancel" ? 0 : 1)
                    .FirstOrDefault(b => b.Text.Replace("&", "") == "Cancel" || b.Text.Replace("&", "") == "OK"), () => window.InvokeToolClickEvent("New"));
                Assert.Contains(asked, b => b.StartsWith("New project"));
                Assert.Equal(before, CyApp.DocList.Cast<Document>().ToArray());
            });
        }

        /// <summary>Closing a document's last view takes the document out of the list (its save question
        /// answered No); the active document is no longer it.</summary>
        [Fact]
        public void ClosingTheLastViewClosesTheDocument()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                doc.Insert(new BaseLine(doc, false, new Vector3(0, 0, 0), new Vector3(4, 0, 0), new Line2DProperties(typeof(BaseLine))), CyApp.ActiveFoil);
                Form view = (Form)doc.Views[0];
                // The view's objects and the document's save question: OK, No.
                List<string> asked = ProgramWindow.Answering(NoOrOK, view.Close);
                Assert.Equal(2, asked.Count);
                Assert.True(view.IsDisposed || !view.Visible);
                Assert.DoesNotContain(doc, CyApp.DocList.Cast<Document>());
                Assert.NotSame(doc, CyApp.ActiveDocument);
            });
        }

        /// <summary>Window/New 2D View opens a second view of the active document and makes it the active one.</summary>
        [Fact]
        public void ANew2DViewIsTheActiveView()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = CyApp.ActiveDocument;
                IView first = (IView)window.ActiveMdiChild;
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                Assert.Equal(2, doc.Views.Count);
                IView second = doc.Views.Cast<IView>().Single(v => v != first);
                Assert.Same(second, window.ActiveMdiChild);
                Assert.Same(doc, CyApp.ActiveDocument);
            });
        }

        /// <summary>A line cut from one document (Edit > Cut) is pasted into a second one made with File/New; the
        /// first document's tab brings its view back to the front, and Paste there puts the line back into the
        /// first document.</summary>
        [Fact]
        public void ALineCutInOneDocumentIsPastedIntoAnotherAndBack()
        {
            ProgramWindow.Run(window =>
            {
                Document first = NewDocumentWithLine(window, out View2D firstView);
                Assert.Empty(firstView.ActiveFoil.BaseObjectList.OfType<BaseLine>());

                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                System.Windows.Forms.Application.DoEvents();
                View2D secondView = (View2D)window.ActiveMdiChild;
                window.InvokeToolClickEvent("Paste");
                ProgramWindow.Key(secondView, Keys.Escape);
                Assert.Same(secondView.Document, Assert.Single(secondView.ActiveFoil.BaseObjectList.OfType<BaseLine>()).Document);

                TabControl tabs = window.Controls.OfType<TabControl>().Single();
                tabs.SelectedTab = tabs.TabPages.Cast<TabPage>().Single(t => t.Tag == firstView);
                System.Windows.Forms.Application.DoEvents();
                Assert.Same(first, CyApp.ActiveDocument);
                window.InvokeToolClickEvent("Paste");
                ProgramWindow.Key(firstView, Keys.Escape);
                Assert.Same(first, Assert.Single(firstView.ActiveFoil.BaseObjectList.OfType<BaseLine>()).Document);
                Assert.Single(secondView.ActiveFoil.BaseObjectList.OfType<BaseLine>());
            });
        }

        /// <summary>A new document with a plan view, a line drawn in it with the 2D graphics' Line tool, selected and
        /// cut.</summary>
        static Document NewDocumentWithLine(MDIParent window, out View2D view)
        {
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            window.InvokeToolClickEvent("New2DView");
            System.Windows.Forms.Application.DoEvents();
            view = (View2D)window.ActiveMdiChild;
            Infragistics.Win.UltraWinToolbars.UltraToolbarsManager bars = window.Controls.OfType<Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea>().First().ToolbarsManager;
            window.InvokeToolClickEvent(bars.Toolbars["PlugIn"].Tools.Cast<Infragistics.Win.UltraWinToolbars.ToolBase>().First(t => t.SharedProps.Caption == "2D Graphics").Key);
            window.InvokeToolClickEvent(bars.Toolbars["What"].Tools.Cast<Infragistics.Win.UltraWinToolbars.ToolBase>().Single(t => t.SharedProps.Caption == "Line").Key);
            ProgramWindow.Point(0, 0);
            ProgramWindow.Point(3, 0);
            ProgramWindow.Key(view, Keys.Escape);
            Document doc = view.Document;
            doc.SelectObjects(new SelectionList { new Selection(view.ActiveFoil.BaseObjectList.OfType<BaseLine>().Single(), 0.0) }, true);
            window.InvokeToolClickEvent("Cut");
            return doc;
        }

        /// <summary>Answers a box with No where it asks so, else with OK.</summary>
        static Button NoOrOK(Form form)
        {
            return ProgramWindow.AllControls(form).OfType<Button>().OrderBy(b => b.Text.Replace("&", "") == "No" ? 0 : 1)
                .FirstOrDefault(b => b.Text.Replace("&", "") == "No" || b.Text.Replace("&", "") == "OK");
        }

        /// <summary>The user of the open dialog: types the name and clicks OK, and cancels the dialog when it comes
        /// back after a message (other boxes: their first button).</summary>
        static Func<Form, Button> TypeInOpenDialog(string file, bool thenCancel = false)
        {
            bool told = false;
            return form =>
            {
                if (form is CyOpenFileDialog)
                {
                    if (told && thenCancel)
                        return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Name == "btnCancel");
                    ProgramWindow.AllControls(form).Single(c => c.Name == "cboFile").Text = file;
                    return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Name == "btnOk");
                }
                told = true;
                return ProgramWindow.AllControls(form).OfType<Button>().First();
            };
        }

        static string[] ObjectTypes(Document doc)
        {
            return doc.GetSelectableFoils().Cast<BFoil>().SelectMany(f => f.BaseObjectList.Cast<object>())
                .Select(o => o.GetType().Name).OrderBy(n => n).ToArray();
        }
    }
}
