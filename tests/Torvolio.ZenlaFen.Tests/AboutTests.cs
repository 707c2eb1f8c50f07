/*
 * Inside the running program window, clicks the Help tool and answers the dialog that opens. The
 * test checks that exactly one box appeared and that the about page was among its visible pages.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.ZenlaFen.Tests
{
    public class AboutTests
    {
        /// <summary>Help > About... opens the about dialog with its pages listed, the first one shown; OK closes it.</summary>
        [Fact]
        public void HelpAboutOpensTheDialogWithItsPage()
        {
            ProgramWindow.Run(window =>
            {
                List<CyDialogPage> shown = new List<CyDialogPage>();
                // For each box that opens, the handler records its visible pages before confirming
                // it, so the pages are read while the dialog is still up.
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    shown.AddRange(ProgramWindow.AllControls(form).OfType<CyDialogPage>().Where(p => p.Visible));
                    return ProgramWindow.Confirm(form);
                }, () => window.InvokeToolClickEvent("HelpInfo"));
                Assert.Single(answered);
                Assert.Contains(shown, p => p.GetType().Name == "AboutTorvolioPage");
            });
        }
    }
}
