using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.ZenlaFen.Tests
{
    public class SettingsTests
    {
        /// <summary>The common settings button opens the settings dialog with the flags the window passes it: it has
        /// OK and Cancel and none of the buttons the dialog adds on request (Apply, Defaults, Help, presets, 3D
        /// preview); Cancel closes it.</summary>
        [Fact]
        public void CommonSettingsOpenWithOkAndCancelOnly()
        {
            ProgramWindow.Run(window =>
            {
                List<string> buttons = null;
                List<string> answered = ProgramWindow.Answering(form =>
                {
                    buttons = ProgramWindow.AllControls(form).Where(c => c.Name.StartsWith("btn")).Select(c => c.Name).ToList();
                    return form.CancelButton as Button;
                }, () => window.InvokeToolClickEvent("CommonSettings"));
                Assert.Single(answered);
                Assert.Equal(new[] { "btnCancel", "btnOk" }, buttons.OrderBy(b => b));
                Assert.DoesNotContain(System.Windows.Forms.Application.OpenForms.Cast<Form>(), f => f.Modal && f.Visible);
            });
        }
    }
}
