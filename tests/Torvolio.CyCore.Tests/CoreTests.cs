using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyPlugIn;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CyCore.Tests
{
    public class ProbePlugIn : IPlugIn
    {
        public string Name => "Probe";
        public string Author => "";
        public string Version => "";
        public string Description => "";
        public void Initialize(IPlugInHost host) => host.RegisterBaseObjectType("Probe plug-in", typeof(BaseLine), "Line");
        public void Dispose() { }
    }

    public class BrokenPlugIn : ProbePlugIn
    {
        public BrokenPlugIn() => throw new InvalidOperationException("broken");
    }

    public class CoreTests
    {
        [Fact]
        public void LicenceCheckAtStartLeavesAnExpiredDemo()
        {
            Application.Version.Demo = false;
            Application.Version.TrialDaysLeft = 5;
            Application.ReadGlobalDefaults_1();
            Assert.True(Application.Version.IsDemo);
            Assert.Equal(0, Application.Version.TrialDaysLeft);
        }

        /// <summary>The plug-in folder's *.dll files are loaded once each; a plug-in class is created, one that fails is
        /// reported, other files are skipped. (The host of the running program collects them; its plug-ins stay
        /// initialized.)</summary>
        [Fact]
        public void PlugInHostLoadsThePlugInsOfItsFolder()
        {
            ProgramWindow.Window.GetType();
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.Copy(typeof(ProbePlugIn).Assembly.Location, Path.Combine(dir, "Probe.dll"));
            File.Copy(typeof(Vector3).Assembly.Location, Path.Combine(dir, "Torvolio.CyMath.dll"));
            File.WriteAllText(Path.Combine(dir, "native.dll"), "no assembly");
            try
            {
                Application.PlugInHost.CollectPlugIns(dir);
                Assert.EndsWith("BrokenPlugIn): broken", Assert.Single(Application.PlugInHost.LoadErrors));
                Application.PlugInHost.CollectPlugIns(dir);
                PlugInData data = Assert.Single(CyPlugInHost.PlugIns.Cast<PlugInData>(), d => d.AssemblyPath.StartsWith(dir));
                Assert.Equal("Probe", data.PlugIn.Name);
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        /// <summary>A line inserted into a new document's plan view is taken out by the window's Undo and put back
        /// by its Redo.</summary>
        [Fact]
        public void UndoAndRedoOfTheWindowTakeBackAnInsert()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = Docs.New(window, out BFoil foil);
                BaseLine line = Docs.Line(doc, 1, 2);
                doc.Insert(line, foil);
                window.InvokeToolClickEvent("Undo");
                Assert.DoesNotContain(line, foil.BaseObjectList.Cast<object>());
                window.InvokeToolClickEvent("Redo");
                Assert.Contains(line, foil.BaseObjectList.Cast<object>());
            });
        }

        /// <summary>Two lines selected and grouped with Edit > Group: a click on one of them in the plan view selects
        /// both. Ungroup (with Ungroup tried first on nothing selected, which does nothing) dissolves the group, and
        /// Undo of it groups the two lines again.</summary>
        [Fact]
        public void UndoOfUngroupGroupsTheObjectsAgain()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = Docs.New(window, out BFoil foil);
                BaseLine a = Docs.Line(doc, 0, 0), b = Docs.Line(doc, 0, 3);
                doc.Insert(a, foil);
                doc.Insert(b, foil);
                doc.SelectObjects(new SelectionList { new Selection(a, 0.0), new Selection(b, 0.0) }, true);
                window.InvokeToolClickEvent("GroupObjects");
                Assert.NotNull(a.Group);
                Assert.Same(a.Group, b.Group);

                doc.SelectObjects(null, true);
                window.InvokeToolClickEvent("UngroupObjects");
                Assert.NotNull(a.Group);
                System.Windows.Forms.Control view = (System.Windows.Forms.Control)window.ActiveMdiChild;
                System.Drawing.Point onA = ((IView)view).ViewMap.WCtoDC(new Vector3(1, 0.5, 0));
                view.Focus();
                ProgramWindow.Mouse(view, "MouseMove", onA.X, onA.Y, System.Windows.Forms.MouseButtons.None);
                ProgramWindow.Click(view, onA.X, onA.Y);
                ProgramWindow.Wait(System.Windows.Forms.SystemInformation.DoubleClickTime + 300);
                Assert.Equal(new object[] { a, b }.OrderBy(o => o.GetHashCode()), doc.SelectedObjects.Cast<object>().OrderBy(o => o.GetHashCode()));

                window.InvokeToolClickEvent("UngroupObjects");
                Assert.Null(a.Group);
                Assert.Null(b.Group);
                window.InvokeToolClickEvent("Undo");
                Assert.NotNull(a.Group);
                Assert.Same(a.Group, b.Group);
                Assert.Contains(a.Group, foil.BaseObjectList.Cast<object>());
            });
        }

        /// <summary>A missing file and a file that is no document load as null with the error kept.</summary>
        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void LoaderRefusesWhatIsNoDocument(bool exists)
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".tmp");
            if (exists) File.WriteAllText(file, "no document");
            try
            {
                DocumentLoader loader = new DocumentLoader();
                Assert.Null(loader.Load(file, new EventHandlerList()));
                Assert.NotEmpty(loader.BugStack.Exceptions);
            }
            finally
            {
                File.Delete(file);
            }
        }

        /// <summary>A document written into the documents' folder and closed opens again by its name given relative to
        /// that folder.</summary>
        [Fact]
        public void DocumentOpensByItsNameInTheDocumentsFolder()
        {
            ProgramWindow.Run(window =>
            {
                Document doc = Docs.New(window, out _);
                IORegister reg = IOManager.IORegistry[CyFileType.Document];
                IDocumentWriter writer = (IDocumentWriter)reg.Writers[0];
                string name = Guid.NewGuid().ToString("N") + writer.SupportedFileTypes[0].DefaultExtension;
                string file = Path.Combine(reg.DefaultPaths[0].Path, name);
                try
                {
                    Assert.True(writer.Write(doc, file, true));
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                    ProgramWindow.Answering("OK", () => Application.DocManager.OpenDocument(GlobalConfig.RelativePathAsteriskChar + name));
                    Assert.Same(Application.ActiveDocument, Assert.Single(Application.DocList.Cast<Document>(), d => d.DocumentFileName == file));
                }
                finally
                {
                    File.Delete(file);
                }
            });
        }

        /// <summary>A multi-line view object's drawing rect is its box widened by the line width on each side, the
        /// same on every redraw; its box stays.</summary>
        [Fact]
        public void MultiLinesDrawingRectWidensTheBoxOnce()
        {
            var multi = new V2DMultiLines(new Line2List { new Line2(0, 0, 4, 3) }, new LineProperties(2f, System.Drawing.Color.Black), V2DObjectBehaviorFlags.Default);
            for (int redraw = 0; redraw < 2; redraw++)
            {
                V2DBoundingBox rect = multi.GetDrawingRect(null, null);
                Assert.Equal(new[] { -0.002, -0.002, 4.002, 3.002 }, new[] { rect.min.x, rect.min.y, rect.max.x, rect.max.y }.Select(v => Math.Round(v, 9)));
            }
            Assert.Equal(0.0, multi.GetBoundingBox(null, null).min.x);
        }
    }
}
