/*
 * Supplies the building-related half of the page list that PageTextTests checks. Each entry pairs
 * a factory, which builds a page by its full type name through Create, with the names of controls
 * that Read must skip because their text is set at run time. Parts holds the control names shared
 * by most pages. WithTextures extends Parts for pages that also carry texture selectors. Pages
 * that need more add their own names to one of these arrays. The factories are only lambdas, so no
 * page exists until Check calls each one in turn, shows it and closes it.
 */
using System;
using System.Linq;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageTextTests
    {
        /// <summary>Parts of the shared editors and selectors whose text their code sets (a unit, a file, a material,
        /// a size), and a dialog's button bar.</summary>
        static readonly string[] Parts =
        {
            "numDropDown", "lblUnit", "defaultGroup", "dropDownButton", "catalogFileSelector", "boundsSelector", "transformSelector",
            "profileFileSelector", "cfsObjFile", "cfsFinalFile", "materialSelector", "foundationMaterialSelector", "topMaterialSelector",
            "cmbSegmentMaterial", "cmbSPosts", "selMatCladding", "cmbVBars", "cfsSegmentCatalog", "cmbHandrailMaterial",
        };

        /// <summary>The parts, and the texture selectors' unnamed "..." buttons.</summary>
        static readonly string[] WithTextures = Parts.Concat(new[] { "" }).ToArray();

        /// <summary>
        /// Entries are checked in this order. Arguments after the type name go to
        /// PageLayoutTests.Create unchanged. A lone null is cast to object so that params builds a
        /// one-element array holding null rather than passing a null array; new object[] { null }
        /// gives the same one-element array directly. With several arguments, as in
        /// RoofBattensForm's (null, properties, -1, 0), the null is simply the first element. Each
        /// Parts.Concat(...).ToArray() builds a fresh array, so the shared Parts and WithTextures
        /// arrays are never changed by one page's additions.
        /// </summary>
        static readonly Tuple<Func<Control>, string[]>[] Building =
        {
            Page(() => Create("Torvolio.PlugIns.Terrain.PathConstruction.OuterWallPropertiesPage"), WithTextures),
            Page(() => Create("Torvolio.PlugIns.Terrain.PathConstruction.BaseFencePropertiesPage"), WithTextures),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Building.CopyBuildingSettingsPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Building.CopyStorySettingsPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConsEx.Pages.BeamAreaDividePage"), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConsEx.Pages.CorrugatedSheetCladdingPage"), WithTextures),
            Page(() => Create("Torvolio.PlugIns.RoofConsEx.Pages.StandingSeamCladdingPage"), WithTextures),
            Page(() => Create("Torvolio.PlugIns.RoofConsEx.Pages.TrapezProfileCladdingPage"), WithTextures),
            Page(() => Create("Torvolio.PlugIns.RoofConsEx.RoofProfile.RoofBattensForm", null, RoofProperties(), -1, 0), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConsEx.RoofProfile.HallPurlinsForm", RoofProperties(), -1, 0), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerMainPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerWallPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerTrianglePage"), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerTrapezPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.Dormers.DormerEyebrowPage"), Parts),
            // label2: the grey line under the second cut's options
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.RafterPage", false), Parts.Concat(new[] { "label2" }).ToArray()),
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.EavesDetails", false), Parts),
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.JampSillPropertiesPage", null, 0, false), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.Flat.Flex.SolarModulRowPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed.GenericFlatOpposedPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard.GenericFlatPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.Flat.SolarAreaPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.Plants.SolarPlantOptionsControl", (object)null), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.Plants.PlantCalculationDialog"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.Plants.SolarPlantPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolarPlants.SolarResultPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolidConstruction.Solids.SweepPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.StartWizard.NewProjectPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.DoorPropertiesPage"), WithTextures),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.OpeningPropertiesPage", false), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.WindowPropertiesPage", false), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepTopViewPage", false), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepSectionPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.WindowRepTopViewPage", false), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.SillPropertiesPage", false),
                Parts.Concat(new[] { "aecMaterialSelectorInside", "aecMaterialSelectorOutside" }).ToArray()),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.AdditionalOpeningElementsPage", false),
                Parts.Concat(new[] { "aecMaterialSelector", "aecMaterialSelectorFold", "fileSelShutters", "fileSelFittings" }).ToArray()),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.HolePropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.HoleRepTopViewPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.CutOutRepTopViewPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Wall.ToolNumericInputControl", new object[] { null }), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.TransferWallLayoutDialog"), Parts),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Chimney.ChimneyPropertiesPage", false),
                WithTextures.Concat(new[] { "aecInnerMaterialSelector", "aecOuterMaterialSelector" }).ToArray()),
            // the roof window's page, the solid construction's and the solid subtraction's pages
            Page(() => Create("Torvolio.PlugIns.RoofConstruction.Openings.RoofWindowPropertiesPage"), Parts),
            Page(() => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidConstructionPropertiesPage"), Parts.Concat(new[] { "aecMaterialSelector" }).ToArray()),
            Page(() => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidSubtractionPropertiesPage"), Parts),
        };

        /// <summary>A new roof's properties, with which the battens and hall purlins of all surfaces open their dialog.</summary>
        static object RoofProperties()
        {
            // Searches every loaded assembly for the type by its full name and keeps the first
            // assembly that has it. First throws if none does. The type is then created through
            // its parameterless constructor. This runs inside the two roof-profile lambdas, so
            // each page creation gets its own new instance.
            return Activator.CreateInstance(AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType("FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties")).First(t => t != null));
        }
    }
}
