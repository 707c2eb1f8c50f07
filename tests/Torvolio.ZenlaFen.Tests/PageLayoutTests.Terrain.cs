/*
 * Lists factories for the solar plant, terrain, solid construction, fence and outer wall pages,
 * each built through Create by its full type name. This is the last of the three lists that
 * TheBuildingPlugInsPagesShowEachControlInItsPlace concatenates and passes to Check. Each page
 * here is therefore shown after the building and roof pages, in the order listed, and checked for
 * misplaced and lone controls on itself and on its tabs.
 */
using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        /// <summary>
        /// Assembly.GetType compares names case-sensitively here, so the Plugins and PlugIns
        /// spellings in these names must match each type's namespace exactly. The (object)null cast
        /// makes params pass a one-element array holding null, the same as new object[] { null },
        /// so a one-argument constructor is chosen rather than the parameterless one.
        /// </summary>
        static readonly Func<Control>[] Terrain =
        {
            // 028: the solar plants' pages and the area tools' distance options
            () => Create("Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard.GenericFlatPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolarPlants.Plants.SolarPanelPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolarPlants.Flat.Tools.DistanceOptionsControl", (object)null),
            // 050: the terrain's pages (Terrain: the page of a terrain element's properties)
            () => Create("Torvolio.PlugIns.Terrain.NorthArrow.NorthArrowPropertiesPage"),
            () => Create("Torvolio.Plugins.Terrain.EstatePropertiesPage"),
            () => Create("Torvolio.PlugIns.Terrain.TerrainBorderPropertiesPage"),
            () => Create("Torvolio.Plugins.Terrain.TerrainElementWaterPropertiesPage"),
            // 068: the solids' pages (SolidConstruction: the page of a node of the solid's tree)
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidConstructionPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidSubtractionPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.BooleanOperationPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidBoxPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidConePropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidCylinderPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidSpherePropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidTorusPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidWedgePropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidPyramidPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.ExtrusionPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.RotationPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SweepPropertiesPage"),
            () => Create("Torvolio.PlugIns.SolidConstruction.Solids.SolidPlanePropertiesPage"),
            // 050: the fence's and the outer wall's pages
            () => Create("Torvolio.PlugIns.Terrain.PathConstruction.BaseFencePropertiesPage"),
            () => Create("Torvolio.PlugIns.Terrain.PathConstruction.OuterWallPropertiesPage"),
            () => Create("Torvolio.Plugins.Terrain.BaseTerrainPropertiesPage"),
        };
    }
}
