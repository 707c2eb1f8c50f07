using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Torvolio.CyCatalog;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageTextTests
    {
        static readonly Tuple<Func<Control>, string[]>[] Core =
        {
            Page(() => new Torvolio.CyGUI.EditPointDialog()),
            // the text tool's dialog (a click in the plan with Text)
            Page(() => new Torvolio.CyGUI.EditTextDialog("") { Title = Torvolio.CyCore.ResourceHelper.GetString("textTextDialogTitle") }),
            // the dialog that asks for one value (the diagnostics' wall covering thickness)
            Page(() => new Torvolio.CyGUI.EditValueDialog(0) { ValueType = NumericValueType.Length }),
            // the open and save dialogs (File > Open, Save as), the progress window of an export, the fill page, the
            // line and segment dialogs, the bounds, transform and text editors, a wizard and the document's page
            Page(() => new Torvolio.CyGUI.CyOpenFileDialog(CyFileType.TORVOLIODocument, IOManager.IORegistry[CyFileType.TORVOLIODocument].Loaders),
                "lblPathValue", "lblNameValue", "lblDetailsValue"),
            Page(() => new Torvolio.CyGUI.CySaveFileDialog(CyFileType.TORVOLIODocument, IOManager.IORegistry[CyFileType.TORVOLIODocument].Writers, (string)null),
                "lblPathValue", "lblNameValue", "lblDetailsValue"),
            Page(() =>
            {
                Torvolio.CyGUI.CyProgressDialog progress = new Torvolio.CyGUI.CyProgressDialog { ShowBothBars = false };
                progress.SetCancelButtonVisible();
                return progress;
            }, "lblOverallProgress"),
            Page(() => new Torvolio.CyGUI.Drawing.FillPropertiesPage(), "pickImage", "lblImagePath"),
            Page(() => new Torvolio.CyGUI.Drawing.LinePropertiesDialog(), "lblLineNameValue"),
            Page(() => new Torvolio.CyGUI.Drawing.SegmentDialog()),
            // the line type dialog, as the line properties dialog's New line type opens it
            Page(() => new Torvolio.CyGUI.Drawing.UserPenTypeDialog(-1, false)),
            Page(() => new Torvolio.CyGUI.Controls.BoundsEditor()),
            Page(() => new Torvolio.CyGUI.Controls.TransformEditor()),
            Page(() => new Torvolio.CyGUI.Controls.TextDataControl()),
            Page(() => new CyWizard(), "lblDescription", "lblText"),
            Page(() => new Torvolio.CyCore.DocumentDataPage()),
            Page(() => new Torvolio.CyCore.Export.ReportDataPage(), "lbl_TemplateFile"),
            Page(() => new Torvolio.CyCore.Graphics3D.BaseMaterialDataPage()),
            Page(() => new Torvolio.CyCore.Settings.GeneralSettingsPage(), "#43048"),
            // the catalog's texture info and search dialogs
            Page(() => new InfoTexture(Path.Combine(GlobalConfig.CatalogPath, "Textures", "Basics", "Bricks.jpg"), "Bricks",
                ImageData.ReadImageData(Path.Combine(GlobalConfig.CatalogPath, "Textures", "Basics", "Bricks.jpg"), true), null,
                (IProductDetails)typeof(InfoTexture).Assembly.GetType("Torvolio.CyCatalog.ProducerCatalogHandler").GetMethod("GetImageData")
                    .Invoke(null, new object[] { Path.Combine(GlobalConfig.CatalogPath, "Textures", "Basics") })),
                "lblProductValue", "lblCompanyValue", "lnkProductLink", "lnkCompanyLink", "lblPathValue", "lblDetailsValue"),
            Page(() => new ProducerSearchForm(), "grpBackground"),
            Page(() => new ProductSearchForm(), "grpBackground"),
            // the building model's dialogs and pages: a window bar's position, a facade grid, a foil's and a sub
            // shell's page, a foil's fill, a view's building elements
            Page(() => new Torvolio.CaltaRa.Controls.OpeningConstruction.BarPositionDialog(true)),
            Page(() => new Torvolio.CaltaRa.Elements.Grids.SurfaceGridControl(), "catalogFileSelectorProfileH", "catalogFileSelectorProfileV"),
            Page(() => new Torvolio.CaltaRa.FoilAECPropertiesPage()),
            Page(() => new Torvolio.CaltaRa.FoilFillPropertiesDialog()),
            Page(() => new Torvolio.CaltaRa.FoilSubShellPropertiesPage()),
            Page(() => new Torvolio.CaltaRa.ViewAECPropertiesPage()),
            // a story's insert and transfer choices, an opening's choice when its wall changed, a casement's filling and
            // type (the construction page's drop-downs)
            Page(() => new Torvolio.CaltaRa.Model.InsertStoryDialog(true)),
            Page(() => new Torvolio.CaltaRa.Model.StoryTransferPropertiesPage()),
            Page(() => new Torvolio.CaltaRa.Elements.Openings.RemoveOrMoveOpeningsDialog()),
            Page(() => new Torvolio.CaltaRa.Controls.OpeningConstruction.CasementFillingControl()),
            Page(() => new Torvolio.CaltaRa.Controls.OpeningConstruction.CasementTypeControl()),
            // the plug-ins' pages and dialogs: a bar's page, the flat roof's warning, a grid's rotation, the converter's
            // settings and scene, the 2D line, symbol and arrow, the reports' pages, the equip rooms wizard, the quantities
            // panel's settings, a wall's 2D representation
            Page(() => Create("DortaRo.Elements.Pages.BarEleBasePage"), "textNote"),
            Page(() => Create("DortaRo.Elements.Pages.BarElePositionPage")),
            Page(() => Create("FenviVan.MelvaTix.Elements.FlatRoof.FlatRoofWarning1055", "The roof's pitch is 6.0°.", "Flat roof"), "lbMessage"),
            Page(() => Create("GridTools.GridRotationDialog")),
            Page(() =>
            {
                Control page = Create("Torvolio.PlugIns.Converter.ObjectConvertPage", true);
                ((ISupportPreInitialize)page).PostInitialize();
                return page;
            }, "edtDocument"),
            Page(() => Create("Torvolio.PlugIns.Converter.SceneGraphTree")),
            Page(() => Create("Torvolio.PlugIns.Graphics2D.Line2DPropertyPage"), "lblLineNameValue"),
            Page(() => Create("Torvolio.PlugIns.Graphics2D.SymbolPropertiesPage")),
            Page(() => Create("Torvolio.PlugIns.Graphics2D.Arrows.ArrowPropertiesPage")),
            Page(() => Create("Torvolio.PlugIns.ItemList2D.Export.ItemList2DReportDataPage"), "lbl_TemplateFile"),
            Page(() => Create("Torvolio.PlugIns.PowerPlan.Wizard.PowerPlanWizard")),
            Page(() => Create("Torvolio.PlugIns.Quantities.Export.RoomBookDataPage"), "lbl_TemplateFile"),
            Page(() => Create("Torvolio.PlugIns.Quantities.Export.RoomBookDin277Page"), "lbl_TemplateFile"),
            Page(() => Create("Torvolio.PlugIns.Quantities.QuantitiesVisualizerPropertiesPage"), "dropDownButton"),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.EditLayoutRepDialog")),
        };

        /// <summary>File > Open's "All Supported Files" names the file types that the dialog opens (it named image
        /// files: "*.jpg, *.gif, *.png, *.bmp, *.tiff", whatever the dialog opened).</summary>
        [Fact]
        public void TheOpenDialogsAllSupportedFilesNamesTheTypesItOpens()
        {
            ProgramWindow.Run(window =>
            {
                var loaders = IOManager.IORegistry[CyFileType.TORVOLIODocument].Loaders;
                string patterns = string.Join(";", Enumerable.Range(0, loaders.Count).SelectMany(i => loaders[i].SupportedFileTypes.Cast<IFileTypeDescription>())
                    .SelectMany(t => t.Extensions).Select(e => "*" + e));
                using (Form dialog = new Torvolio.CyGUI.CyOpenFileDialog(CyFileType.TORVOLIODocument, loaders))
                    Assert.Equal("All Supported Files (" + patterns + ")|" + patterns,
                        ProgramWindow.AllControls(dialog).OfType<ComboBox>().Single(c => c.Name == "cboFilter").Items[0].ToString());
            });
        }

        /// <summary>The transform editor, as a solid's page drops it down from its transform button, shows its X, Y and
        /// Z labels: Mono gave the drop-down its 11 pt menu font, 18 pixels high, and drew the 17-pixel labels empty.</summary>
        [Fact]
        public void TheTransformEditorsDropDownShowsItsLabels()
        {
            ProgramWindow.Run(window =>
            {
                using (Form page = new Form { ShowInTaskbar = false })
                {
                    TransformSelector selector = new TransformSelector();
                    page.Controls.Add(selector);
                    page.Show();
                    typeof(DropDownSplitButton).GetMethod("ShowDropDown", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(selector, null);
                    System.Windows.Forms.Application.DoEvents();
                    Assert.All(ProgramWindow.AllControls(selector.ControlContainer.Control).OfType<Label>().Where(l => l.Visible),
                        l => Assert.True(l.Font.Height <= l.Height, l.Name + " '" + l.Text + "': " + l.Font.Height + " px font in " + l.Height + " px"));
                    selector.ControlContainer.Close();
                }
            });
        }
    }
}
