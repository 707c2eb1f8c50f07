using System.Linq;
using System.Windows.Forms;
using ProjectWizard;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.StartWizard.Tests
{
    public class WizardNorthArrowTests
    {
        /// <summary>
        /// Start > New project with the roof step's default hipped roof and the alignment 135° chosen in its list:
        /// the placed plan's north arrow is turned to 135°. (The preview's walls under a pitched roof reached half
        /// their height below their axis, so the preview put the roof on the ground, drew no walls and no arrow, and
        /// the alignment chosen was not kept.)
        /// </summary>
        [Fact]
        public void TheAlignmentChosenUnderAHippedRoofTurnsTheNorthArrow()
        {
            ProgramWindow.Run(window =>
            {
                while (Application.ActiveDocument != null)
                    ProgramWindow.Answering("No", () => window.InvokeToolClickEvent("Close"));
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = form as CyWizard;
                    if (wizard == null)
                        return ProgramWindow.Confirm(form);
                    CyWizardPage page = ProgramWindow.AllControls(wizard).OfType<CyWizardPage>().Single();
                    ProgramWindow.AllControls(page).OfType<CheckBox>().Where(c => c.Name == "chk3DView").ToList().ForEach(c => c.Checked = false);
                    if (page is NewRoofPage)
                        ProgramWindow.AllControls(page).OfType<ComboBox>().Single(c => c.Name == "cboAlignment").SelectedIndex = 135 / 5;
                    return wizard.btnNext;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuLoadProject").ToString()));

                Assert.Equal(Tool.Result.Finish, ProgramWindow.Point(0, 0));
                Assert.Equal(Util.DegreesToRadians(135.0), BNorthArrow.FindNorthArrow(Application.ActiveDocument).Props.Rotation, 6);
            });
        }
    }
}
