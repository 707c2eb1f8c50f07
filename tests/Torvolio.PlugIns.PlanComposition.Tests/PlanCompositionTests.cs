using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PlugIns.PlanComposition.Plan;
using Torvolio.PrilaZo.IO;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.PlanComposition.Tests
{
    public class PlanCompositionTests
    {
        /// <summary>The plug-in the program loaded refuses this application (its AppGuid check); behind it, in a new
        /// document of the window, its plan tool opens a sheet view (1:100 chosen in its properties dialog) and
        /// its 2D frame tool takes the corners of a 10 x 6 frame: the frame shows a top view at 1:50, so its view port
        /// is the frame times 50 over the sheet's 100: 5 x 3.</summary>
        [Fact]
        public void ThePlanToolsMakeASheetWithAViewFrame()
        {
            ProgramWindow.Run(window =>
            {
                PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is PlanComposition);
                Assert.False(data.Initialized);
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                Document doc = Application.ActiveDocument;
                ProgramWindow.Answering(form =>
                {
                    foreach (ComboBox scale in ProgramWindow.AllControls(form).OfType<ComboBox>().Where(c => c.Name == "cboScale"))
                        scale.SelectedItem = "1:100";
                    return ProgramWindow.Confirm(form);
                }, () => typeof(PlanComposition).GetMethod("OnPlanTool", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(data.PlugIn, new object[] { Application.ActiveView, Guid.Empty }));
                IView view = Application.ActiveView;
                var foil = (BViewPlan)((ViewMapPlan)view.ViewMap).ViewFoil;
                Assert.Equal(100.0, foil.Scale);

                typeof(PlanComposition).GetMethod("OnPlanChild2DTool", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { view, Guid.Empty });
                ProgramWindow.Point(5, 5);
                ProgramWindow.Point(15, 11);
                BPlanChild2D frame = Assert.Single(foil.BaseObjectList.OfType<BPlanChild2D>());
                Assert.Contains(frame.ViewMapChild.ViewMan, doc.ViewManContainer.Cast<ViewMan>());
                Vector3 min = new Vector3(), max = new Vector3();
                frame.ViewMapChild.GetType().GetMethod("GetViewPort").Invoke(frame.ViewMapChild, new object[] { min, max });
                Assert.Equal(5.0, max.x - min.x, 6);
                Assert.Equal(3.0, max.y - min.y, 6);

                // Undo takes the frame and its view out; Redo puts both back
                window.InvokeToolClickEvent("Undo");
                Assert.Empty(foil.BaseObjectList.OfType<BPlanChild2D>());
                Assert.DoesNotContain(frame.ViewMapChild.ViewMan, doc.ViewManContainer.Cast<ViewMan>());
                window.InvokeToolClickEvent("Redo");
                Assert.Same(frame, Assert.Single(foil.BaseObjectList.OfType<BPlanChild2D>()));
                Assert.Contains(frame.ViewMapChild.ViewMan, doc.ViewManContainer.Cast<ViewMan>());
                ProgramWindow.Answering("OK", ((Form)view).Close);
            });
        }

        /// <summary>A frame clicked in the sheet is the active one, and the plug-in's delete tool takes it out with
        /// its view; Undo puts both back, Redo takes them out again.</summary>
        [Fact]
        public void TheDeleteToolTakesTheClickedFrameOutAndUndoPutsItBack()
        {
            ProgramWindow.Run(window =>
            {
                Document doc;
                IView view = NewSheet(window, out doc);
                var plan = (ViewMapPlan)view.ViewMap;
                var foil = (BViewPlan)plan.ViewFoil;
                BPlanChild2D frame = Frame(view, 5, 5, 15, 11);
                ViewMan frameView = frame.ViewMapChild.ViewMan;
                System.Drawing.Rectangle rect = frame.ChildRect;
                Control form = (Control)view;
                form.Focus();
                ProgramWindow.Mouse(form, "MouseMove", rect.X + rect.Width / 2, rect.Y + rect.Height / 2, MouseButtons.None);
                ProgramWindow.Click(form, rect.X + rect.Width / 2, rect.Y + rect.Height / 2);
                ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                Assert.Same(frame, plan.ActivePlanChild);

                typeof(PlanComposition).GetMethod("OnPlanChildDeleteTool", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { view, Guid.Empty });
                Assert.Empty(foil.BaseObjectList.OfType<BPlanChild2D>());
                Assert.DoesNotContain(frameView, doc.ViewManContainer.Cast<ViewMan>());
                window.InvokeToolClickEvent("Undo");
                Assert.Same(frame, Assert.Single(foil.BaseObjectList.OfType<BPlanChild2D>()));
                Assert.Contains(frameView, doc.ViewManContainer.Cast<ViewMan>());
                window.InvokeToolClickEvent("Redo");
                Assert.Empty(foil.BaseObjectList.OfType<BPlanChild2D>());
                Assert.DoesNotContain(frameView, doc.ViewManContainer.Cast<ViewMan>());
                ProgramWindow.Answering("OK", ((Form)view).Close);
            });
        }

        /// <summary>The frame's properties dialog (Edit/Properties on the selected frame) sets its scale to 1:25:
        /// the 10 x 6 frame on the 1:100 sheet shows 2.5 x 1.5 of the model; Undo shows the 1:50 view of 5 x 3
        /// again, Redo the 1:25 one.</summary>
        [Fact]
        public void UndoTakesBackTheScaleChosenInTheFramesDialog()
        {
            ProgramWindow.Run(window =>
            {
                Document doc;
                IView view = NewSheet(window, out doc);
                var foil = (BViewPlan)((ViewMapPlan)view.ViewMap).ViewFoil;
                BPlanChild2D frame = Frame(view, 5, 5, 15, 11);
                doc.SelectObject(frame, true);
                ProgramWindow.Answering(form =>
                {
                    var dialog = (CyPageDialog)form;
                    dialog.PageContainer.SelectedPageNode = dialog.PageContainer.PageNodes.Cast<CyPageNode>().Single(n => n.DialogPage is PlanChild2DPropertiesPage);
                    ProgramWindow.AllControls(form).OfType<ComboBox>().Single(c => c.Name == "cboScale").SelectedItem = "1:25";
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("EditProperties"));
                Func<double> shown = () =>
                {
                    BPlanChild2D current = foil.BaseObjectList.OfType<BPlanChild2D>().Single();
                    Vector3 min = new Vector3(), max = new Vector3();
                    current.ViewMapChild.GetType().GetMethod("GetViewPort").Invoke(current.ViewMapChild, new object[] { min, max });
                    Assert.Equal((max.x - min.x) * 100 / 10, ((ViewMan2D)current.ViewMapChild.ViewMan).Scale, 6);
                    return max.x - min.x;
                };
                Assert.Equal(2.5, shown(), 6);
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(5.0, shown(), 6);
                window.InvokeToolClickEvent("Redo");
                Assert.Equal(2.5, shown(), 6);
                ProgramWindow.Answering("OK", ((Form)view).Close);
            });
        }

        /// <summary>A click on a corner of the active 10 x 6 frame starts its resize, and the corner point taken makes
        /// it 20 x 10: at 1:50 on the 1:100 sheet it shows 10 x 5 of the model; Undo shows the 5 x 3 of the frame
        /// as it was again, Redo the 10 x 5.</summary>
        [Fact]
        public void UndoTakesBackAFramesNewSize()
        {
            ProgramWindow.Run(window =>
            {
                Document doc;
                IView view = NewSheet(window, out doc);
                var plan = (ViewMapPlan)view.ViewMap;
                BPlanChild2D frame = Frame(view, 5, 5, 15, 11);
                plan.ActivePlanChild = frame;
                System.Drawing.Point corner = plan.WCtoDC(new Vector3(15, 11, 0));
                ProgramWindow.Mouse((Control)view, "MouseMove", corner.X, corner.Y, MouseButtons.None);
                ProgramWindow.Click((Control)view, corner.X, corner.Y);
                ProgramWindow.Wait(SystemInformation.DoubleClickTime + 300);
                ProgramWindow.Point(25, 15);
                Func<double> shown = () =>
                {
                    BPlanChild2D current = ((BViewPlan)plan.ViewFoil).BaseObjectList.OfType<BPlanChild2D>().Single();
                    Vector3 min = new Vector3(), max = new Vector3();
                    current.ViewMapChild.GetType().GetMethod("GetViewPort").Invoke(current.ViewMapChild, new object[] { min, max });
                    return max.x - min.x;
                };
                Assert.Equal(10.0, shown(), 6);
                window.InvokeToolClickEvent("Undo");
                Assert.Equal(5.0, shown(), 6);
                window.InvokeToolClickEvent("Redo");
                Assert.Equal(10.0, shown(), 6);
                ProgramWindow.Answering("OK", ((Form)view).Close);
            });
        }

        /// <summary>A document with a sheet and a 10 x 6 frame on it is written as the program's writer writes it
        /// (Save itself refuses in the demo), closed, and read back by File/Open through the open dialog: the sheet
        /// holds the frame again, its view registered and showing 5 x 3 at 1:50.</summary>
        [Fact]
        public void ASheetWithAFrameIsWrittenAndReadBack()
        {
            ProgramWindow.Run(window =>
            {
                Document doc;
                NewSheet(window, out doc);
                Frame(Application.ActiveView, 5, 5, 15, 11);
                IDocumentWriter writer = (IDocumentWriter)IOManager.IORegistry[CyFileType.Document].Writers[0];
                string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") + writer.SupportedFileTypes[0].DefaultExtension);
                try
                {
                    Assert.True(writer.Write(doc, file, true));
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                    ProgramWindow.Answering(form =>
                    {
                        if (!(form is CyOpenFileDialog))
                            return ProgramWindow.AllControls(form).OfType<Button>().First();
                        ProgramWindow.AllControls(form).Single(c => c.Name == "cboFile").Text = file;
                        return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Name == "btnOk");
                    }, () => window.InvokeToolClickEvent("Open"));

                    Document back = Application.ActiveDocument;
                    Assert.Equal(file, back.DocumentFileName);
                    BPlanChild2D frame = Assert.Single(back.Views.Cast<IView>().Select(v => v.ViewMap.ViewFoil).OfType<BViewPlan>()
                        .SelectMany(sheet => sheet.BaseObjectList.OfType<BPlanChild2D>()));
                    Assert.Contains(frame.ViewMapChild.ViewMan, back.ViewManContainer.Cast<ViewMan>());
                    Vector3 min = new Vector3(), max = new Vector3();
                    frame.ViewMapChild.GetType().GetMethod("GetViewPort").Invoke(frame.ViewMapChild, new object[] { min, max });
                    Assert.Equal(5.0, max.x - min.x, 6);
                    Assert.Equal(3.0, max.y - min.y, 6);
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                }
                finally
                {
                    System.IO.File.Delete(file);
                }
            });
        }

        /// <summary>A new document with a sheet at 1:100 made by the plan tool.</summary>
        static IView NewSheet(Torvolio.ZenlaFen.MDIParent window, out Document doc)
        {
            PlugInData data = CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is PlanComposition);
            ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
            doc = Application.ActiveDocument;
            ProgramWindow.Answering(form =>
            {
                ProgramWindow.AllControls(form).OfType<ComboBox>().Single(c => c.Name == "cboScale").SelectedItem = "1:100";
                return ProgramWindow.Confirm(form);
            }, () => typeof(PlanComposition).GetMethod("OnPlanTool", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(data.PlugIn, new object[] { Application.ActiveView, Guid.Empty }));
            return Application.ActiveView;
        }

        /// <summary>A frame drawn with the 2D frame tool between two corners.</summary>
        static BPlanChild2D Frame(IView view, double x1, double y1, double x2, double y2)
        {
            typeof(PlanComposition).GetMethod("OnPlanChild2DTool", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { view, Guid.Empty });
            ProgramWindow.Point(x1, y1);
            ProgramWindow.Point(x2, y2);
            return ((BViewPlan)((ViewMapPlan)view.ViewMap).ViewFoil).BaseObjectList.OfType<BPlanChild2D>().Single();
        }
    }
}
