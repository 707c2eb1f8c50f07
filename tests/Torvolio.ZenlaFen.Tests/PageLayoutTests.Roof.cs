using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Roof =
        {
            () => Create("Torvolio.PlugIns.RoofConstruction.CommonPage"),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.WoodConstructionPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.RafterPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.EavesDetails", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.VergeDetailsPropertiesPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.RoofMaterialsPropertiesPage", true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.RoofCladdingPropertiesPage", true)),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerMainPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerWallPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerTrianglePage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerTrapezPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerArcPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerEyebrowPage"),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.JampSillPropertiesPage", null, 0, true)),
            () => Shown(Create("Torvolio.PlugIns.RoofConstruction.JampSillInfPurlinPropertiesPage", null, null, 0, true)),
            () => Create("Torvolio.PlugIns.RoofConstruction.Openings.RoofWindowPropertiesPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.Openings.RoofWindowRepTopViewPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.RoofPanels.SolarPanelRepTopViewPage"),
            () => Create("Torvolio.PlugIns.RoofConstruction.RoofPanels.PanelMatrixOptionsControl", new object[] { null }),
            () => Create("DortaRo.Elements.Pages.BarEleBasePage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.EditLayoutRepDialog"),
        };

        /// <summary>A page made to be initialized when its dialog shows it, initialized as the dialog does.</summary>
        static Control Shown(Control page)
        {
            ((Torvolio.CyGUI.Base.ISupportPreInitialize)page).PostInitialize();
            return page;
        }
    }
}
