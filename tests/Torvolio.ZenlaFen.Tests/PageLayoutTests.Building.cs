using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Building =
        {
            () => Create("Torvolio.PlugIns.StairConstruction.BaseStairPropertiesPage"),
            () => Create("Torvolio.PlugIns.StairConstruction.StairAperturePage"),
            () => Create("Torvolio.PlugIns.StairConstruction.StairLandingPage"),
            () => Create("Torvolio.PlugIns.StairConstruction.StairStructurePage", false),
            () => Create("Torvolio.PlugIns.StairConstruction.StairHandrailPage", true),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallPropertiesPage"),
        };
    }
}
