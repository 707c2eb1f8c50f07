using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.Tests;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Terrain.Tests
{
    public class NorthArrowPreviewTests
    {
        /// <summary>The north arrow button in a plan view opens the north arrow's dialog, whose preview shows the plan
        /// with the arrow in green: the arrow's lines are recoloured (its "N" was a text, which has no line, and the
        /// preview stopped there).</summary>
        [Fact]
        public void TheNorthArrowsPreviewShowsTheArrowInGreen()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                int green = 0;
                ProgramWindow.Answering(dialog =>
                {
                    View2DControl preview = ProgramWindow.AllControls(dialog).OfType<View2DControl>().Single();
                    using (Bitmap image = (Bitmap)preview.GetImage(200, 200))
                        for (int x = 0; x < image.Width; x++)
                            for (int y = 0; y < image.Height; y++)
                                if (image.GetPixel(x, y).ToArgb() == Color.Green.ToArgb())
                                    green++;
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("NorthArrow").ToString()));
                Assert.True(green > 0);
            });
        }

        /// <summary>The north arrow's dialog with the fixed direction of 90 degrees chosen, "Proportional" unticked and a
        /// width of 3 typed and left (the height staying 1): the preview shows the arrow turned across the plan, 3 wide
        /// along the plan's y axis and 1 (and its "N") along the x axis, so its green is higher than wide (the arrow was
        /// turned first and scaled after along the plan's axes: it came 3 long along x and 1 wide).</summary>
        [Fact]
        public void TheNorthArrowsPreviewScalesTheArrowBeforeItTurnsIt()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                Rectangle green = Rectangle.Empty;
                ProgramWindow.Answering(dialog =>
                {
                    var controls = ProgramWindow.AllControls(dialog).ToList();
                    controls.OfType<ComboBox>().Single(c => c.Name == "cboRot").SelectedIndex = 18;
                    controls.OfType<CheckBox>().Single(c => c.Name == "checkProportional").Checked = false;
                    TextBoxBase width = ProgramWindow.AllControls(controls.Single(c => c.Name == "numWidth")).OfType<TextBoxBase>().First();
                    width.Text = "3";
                    // the user leaves the field
                    typeof(Control).GetMethod("OnLeave", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(width, new object[] { System.EventArgs.Empty });
                    View2DControl preview = controls.OfType<View2DControl>().Single();
                    using (Bitmap image = (Bitmap)preview.GetImage(200, 200))
                    {
                        int left = image.Width, top = image.Height, right = -1, bottom = -1;
                        for (int x = 0; x < image.Width; x++)
                            for (int y = 0; y < image.Height; y++)
                                if (image.GetPixel(x, y).ToArgb() == Color.Green.ToArgb())
                                {
                                    left = System.Math.Min(left, x);
                                    right = System.Math.Max(right, x);
                                    top = System.Math.Min(top, y);
                                    bottom = System.Math.Max(bottom, y);
                                }
                        green = Rectangle.FromLTRB(left, top, right + 1, bottom + 1);
                    }
                    return ProgramWindow.Confirm(dialog);
                }, () => window.InvokeToolClickEvent(Torvolio.Plugins.Terrain.ResourceHelper.GetGuid("NorthArrow").ToString()));
                Assert.True(green.Height > green.Width, "green: " + green);
            });
        }
    }
}
