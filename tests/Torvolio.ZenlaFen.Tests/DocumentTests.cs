using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.ZenlaFen.Tests
{
    public class DocumentTests
    {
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

        /// <summary>Answers a box with No where it asks so, else with OK.</summary>
        static Button NoOrOK(Form form)
        {
            return ProgramWindow.AllControls(form).OfType<Button>().OrderBy(b => b.Text.Replace("&", "") == "No" ? 0 : 1)
                .FirstOrDefault(b => b.Text.Replace("&", "") == "No" || b.Text.Replace("&", "") == "OK");
        }
    }
}
