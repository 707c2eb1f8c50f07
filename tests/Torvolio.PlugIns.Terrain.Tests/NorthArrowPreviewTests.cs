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
    }
}
