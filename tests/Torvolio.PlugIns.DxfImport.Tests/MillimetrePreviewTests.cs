using System.Linq;
using System.Windows.Forms;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.PlugIns.DxfImport.Tests
{
    public partial class DxfImportTests
    {
        /// <summary>A drawing in millimetres (a 6000 by 4500 outline and a line across it) is too large for the
        /// preview to be zoomed to: the view refuses the zoom with a beep, and the import dialog still counts the
        /// drawing's elements, 2 of 2.</summary>
        [Fact]
        public void TheImportDialogCountsTheElementsOfAMillimetreDrawing()
        {
            string count = null;
            Import(form => count = ProgramWindow.AllControls(form).Single(c => c.Name == "lblElementCountValue").Text,
                "0", "SECTION", "2", "ENTITIES",
                "0", "LWPOLYLINE", "8", "0", "90", "4", "70", "1", "10", "0", "20", "0", "10", "6000", "20", "0",
                "10", "6000", "20", "4500", "10", "0", "20", "4500",
                "0", "LINE", "8", "0", "10", "0.0", "20", "0.0", "30", "0.0", "11", "6000.0", "21", "4500.0", "31", "0.0",
                "0", "ENDSEC", "0", "EOF");
            Assert.Equal("2/2", count);
        }
    }
}
