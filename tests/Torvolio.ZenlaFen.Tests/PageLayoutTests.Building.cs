/*
 * Lists factories for the building plug-ins' stair, wall, opening, chimney and surface pages, each
 * built through Create, which finds the type by full name in any loaded assembly, asserts that it
 * was found and calls a public or non-public constructor matching the arguments.
 * TheBuildingPlugInsPagesShowEachControlInItsPlace concatenates this array with the roof and
 * terrain lists and hands it to Check, which calls each factory inside ProgramWindow.Run, shows
 * the control in a form and collects misplaced or lone controls.
 */
using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        /// <summary>
        /// Each entry is a lambda, so no page is built until Check calls it, and each is shown,
        /// checked and disposed before the next is made. A type that is not loaded fails the
        /// assertion in Create at that entry. A trailing true or false is passed as the
        /// constructor's bool argument. new object[] { null } passes one null argument, whereas a
        /// bare null would make args itself null and select the parameterless constructor.
        /// </summary>
        static readonly Func<Control>[] Building =
        {
            () => Create("Torvolio.PlugIns.StairConstruction.BaseStairPropertiesPage"),
            () => Create("Torvolio.PlugIns.StairConstruction.StairAperturePage"),
            () => Create("Torvolio.PlugIns.StairConstruction.StairLandingPage"),
            () => Create("Torvolio.PlugIns.StairConstruction.StairStructurePage", false),
            () => Create("Torvolio.PlugIns.StairConstruction.StairHandrailPage", true),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallPropertiesPage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.OpeningConstruction.ConstructionControl"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.OpeningConstruction.WindowConstructionPropertiesPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepTopViewPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.DoorRepSectionPage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.WindowRepTopViewPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.OpeningMeasurePropertiesControl"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.AdditionalOpeningElementsPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.OpeningObjectPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.DoorPropertiesPage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.OpeningPropertiesPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.WindowPropertiesPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.SillPropertiesPage", false),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.HolePropertiesPage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.HoleRepTopViewPage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Openings.CutOutRepTopViewPage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Wall.ToolNumericInputControl", new object[] { null }),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Railings.RailingDistanceOptionsControl", new object[] { null }),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.TransferWallLayoutDialog"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Chimney.ChimneyPropertiesPage", false),
            () => Create("Brivelin.PlugIns.SurfaceEditor.SurfacePropertiesPage", false),
        };
    }
}
