using System;
using System.Windows.Forms;
using Torvolio.PrilaZo.IO;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Gui =
        {
            () => new Torvolio.CyGUI.CyOpenFileDialog(CyFileType.TORVOLIODocument, IOManager.IORegistry[CyFileType.TORVOLIODocument].Loaders),
            () => new Torvolio.CyGUI.CySaveFileDialog(CyFileType.TORVOLIODocument, IOManager.IORegistry[CyFileType.TORVOLIODocument].Writers, (string)null),
            () => new Torvolio.CyGUI.CyProgressDialog { Text = "Update", ShowBothBars = false },
            () => new Torvolio.CyGUI.Drawing.FillPropertiesPage(),
            () => new Torvolio.CyGUI.Drawing.LinePropertiesDialog(),
            () => new Torvolio.CyGUI.Drawing.SegmentDialog(),
            () => new Torvolio.CyGUI.Controls.BoundsEditor(),
            () => new Torvolio.CyGUI.Controls.TransformEditor(),
            () => new Torvolio.CyGUI.Controls.TextDataControl(),
            () => new Torvolio.CyGUI.Controls.ProductDetailsControl(),
            () => Create("Torvolio.PlugIns.Graphics2D.Point2DPropertyPage"),
            () => Create("Torvolio.PlugIns.Graphics2D.Line2DPropertyPage"),
            () => Create("Torvolio.PlugIns.Graphics2D.Image2DPropertyPage"),
            () => Create("Torvolio.PlugIns.Graphics2D.SymbolPropertiesPage"),
            () => Create("Torvolio.PlugIns.Graphics2D.Arrows.ArrowPropertiesPage"),
            () => Create("Torvolio.PlugIns.Graphics2D.BaseRectRoundedPropertiesPage"),
            () => Create("Torvolio.PlugIns.Graphics2D.Editing.ToolCopyParallelOptionsControl"),
            // the text tool's dialog (a click in the plan with Text)
            () => new Torvolio.CyGUI.EditTextDialog("") { Title = Torvolio.CyCore.ResourceHelper.GetString("textTextDialogTitle") },
            // the dialog that asks for one value (the DXF import's scale: the real length of a measured distance)
            () => new Torvolio.CyGUI.EditValueDialog(1) { Text = Torvolio.CyCore.ResourceHelper.GetString("strScaleTitle") + " 1.00 m",
                Description = Torvolio.CyCore.ResourceHelper.GetString("strScaleDescription") },
            // the coordinate dialog (K, Absolute, in a drawing tool) and the parallel line and polygon tools' options
            () => new Torvolio.CyGUI.EditPointDialog(new Torvolio.CyMath.Vector3()),
            () => Create("Torvolio.PlugIns.Graphics2D.DistanceOptionsControl", new object[] { null }),
        };
    }
}
