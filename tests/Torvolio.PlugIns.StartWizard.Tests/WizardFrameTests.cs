using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.PlugIns.StartWizard.Tests
{
    public class WizardFrameTests
    {
        /// <summary>
        /// Start > New project: on each step the wizard's frame shows the step's title in its header, the step's
        /// page under it and Back, Next (Finish on the last step) and Cancel with their texts in its footer, each
        /// inside the window and none over another. (The frame's resources were empty: header, page, divider and
        /// footer all lay at the window's corner, 200 x 100, one over the other, and Back and Cancel had no text.)
        /// On steps 2 to 4 each control of the page lies inside its group and the page, and no field over another.
        /// (The pages' resources held only texts: their groups, fields and labels all lay at the page's corner.)
        /// </summary>
        [Fact]
        public void EachStepShowsItsTitlePageAndButtons()
        {
            ProgramWindow.Run(window =>
            {
                List<string> steps = new List<string>();
                List<string> misplaced = new List<string>();
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = form as CyWizard;
                    if (wizard == null)
                        return ProgramWindow.Confirm(form);
                    Func<string, Control> frame = name => wizard.Controls.Find(name, true).First();
                    Control header = frame("panelHeader"), page = frame("panelPage"), footer = frame("panelFooter");
                    Label title = (Label)frame("lblText");
                    Button[] buttons = { wizard.btnBack, wizard.btnNext, wizard.btnCancel };
                    // from the top: header, page, divider and footer, each the window's width, the footer at its bottom
                    Control[] parts = { header, page, frame("grpDivider"), footer };
                    int top = 0;
                    foreach (Control part in parts)
                    {
                        if (part.Top != top || part.Left != 0 || part.Width != wizard.ClientSize.Width || part.Height < 2)
                            misplaced.Add(part.Name + part.Bounds);
                        top = part.Bottom;
                    }
                    if (top != wizard.ClientSize.Height || page.Controls.Count != 1 || page.Controls[0].Size != page.ClientSize)
                        misplaced.Add("page" + page.Bounds + " in " + wizard.ClientSize);
                    if (!header.ClientRectangle.Contains(title.Bounds) || title.Width < 300)
                        misplaced.Add(title.Name + title.Bounds);
                    foreach (Button button in buttons)
                        if (!footer.ClientRectangle.Contains(button.Bounds) || buttons.Any(b => b != button && b.Bounds.IntersectsWith(button.Bounds)))
                            misplaced.Add(button.Name + button.Bounds);
                    steps.Add(title.Text + ": " + string.Join(" ", buttons.Select(b => b.Text)));
                    if (steps.Count > 1)
                        ProgramWindow.Misplaced(page.Controls[0], misplaced);
                    return wizard.btnNext.Text == "Finish" ? wizard.btnCancel : wizard.btnNext;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuLoadProject").ToString()));

                Assert.Equal(new[] { "Project: < Back Next > Cancel", "Step 2 of 4: Project settings: < Back Next > Cancel",
                    "Step 3 of 4: Floor plan: < Back Next > Cancel", "Step 4 of 4: Roof: < Back Finish Cancel" }, steps);
                Assert.Empty(misplaced);
            });
        }

        /// <summary>An L-shaped room whose fourth length (12) is longer than its first (10): the floor plan step shows
        /// the red message and Finish on the roof step is refused; Back then goes back to the floor plan step, and one
        /// Cancel closes the wizard. (The refused Finish disposed the roof step's preview, so Back failed on it, and
        /// the next Cancel was taken as Finish and refused.)</summary>
        [Fact]
        public void BackAfterARefusedFinishGoesBack()
        {
            ProgramWindow.Run(window =>
            {
                List<string> steps = new List<string>();
                string error = null;
                bool busy = false;
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = form as CyWizard;
                    if (wizard == null)
                        return ProgramWindow.Confirm(form);
                    // the roof step's preview lets the window run while it is built: the wizard is answered once per click
                    if (busy)
                        return null;
                    Func<string, Control> field = name => wizard.Controls.Find(name, true).FirstOrDefault();
                    string step = field("lblText").Text;
                    steps.Add(step);
                    if (field("optsetRoomType") is Infragistics.Win.UltraWinEditors.UltraOptionSet types && types.Visible)
                        types.CheckedIndex = 1; // L-shaped, left
                    if (field("numL1") is Control first && first.Visible && error == null)
                    {
                        Type(first, "10");
                        Type(field("numL4"), "12");
                        error = field("lblErrorInput").Text;
                    }
                    Button click = wizard.btnNext;
                    if (steps.Count(s => s == step) > 1)
                        click = wizard.btnNext.Text == "Finish" ? wizard.btnBack : wizard.btnCancel;
                    // a wizard that refuses every Cancel is put away
                    if (steps.Count > 8)
                    {
                        wizard.Hide();
                        return null;
                    }
                    busy = true;
                    wizard.BeginInvoke((MethodInvoker)delegate
                    {
                        try { click.PerformClick(); }
                        finally { busy = false; }
                    });
                    return null;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuLoadProject").ToString()));

                Assert.NotEmpty(error);
                Assert.Equal(new[] { "Project", "Step 2 of 4: Project settings", "Step 3 of 4: Floor plan", "Step 4 of 4: Roof",
                    "Step 4 of 4: Roof", "Step 3 of 4: Floor plan" }, steps);
            });
        }

        /// <summary>Text typed into a numeric field as a user types it: the field entered, the text put in, left.</summary>
        static void Type(Control field, string text)
        {
            TextBox box = ProgramWindow.AllControls(field).OfType<TextBox>().Single();
            System.Reflection.BindingFlags flags = System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic;
            typeof(Control).GetMethod("OnEnter", flags).Invoke(box, new object[] { EventArgs.Empty });
            box.Text = text;
            typeof(Control).GetMethod("OnLeave", flags).Invoke(box, new object[] { EventArgs.Empty });
        }

        /// <summary>The rectangle picked on step 2: the floor plan step shows only the lengths 1 and 2, as its
        /// picture, and takes them in metres (it hid lengths 3 and 4 for a room type of another name that nothing wrote,
        /// and showed the unit "-").</summary>
        [Fact]
        public void TheRectangleAsksForTwoLengths()
        {
            ProgramWindow.Run(window =>
            {
                string[] shown = null;
                ProgramWindow.Answering(form =>
                {
                    CyWizard wizard = form as CyWizard;
                    if (wizard == null)
                        return ProgramWindow.Confirm(form);
                    Func<string, Control> field = name => wizard.Controls.Find(name, true).FirstOrDefault();
                    if (field("optsetRoomType") is Infragistics.Win.UltraWinEditors.UltraOptionSet types && types.Visible)
                        types.CheckedIndex = 0;
                    if (field("numL1") is Control first && first.Visible)
                    {
                        shown = new[] { "numL1", "numL2", "numL3", "numL4", "numL5" }.Where(n => field(n).Visible)
                            .Select(n => n + " " + field(n).Controls.Find("lblUnit", true).Single().Text).ToArray();
                        return wizard.btnCancel;
                    }
                    return wizard.btnNext;
                }, () => window.InvokeToolClickEvent(ResourceHelper.GetGuid("PlugInMenuLoadProject").ToString()));

                Assert.Equal(new[] { "numL1 m", "numL2 m" }, shown);
            });
        }
    }
}
