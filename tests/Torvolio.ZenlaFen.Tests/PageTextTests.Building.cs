using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageTextTests
    {
        static readonly Tuple<Func<Control>, string[]>[] Building =
        {
            Page(() => Create("Torvolio.PlugIns.Terrain.PathConstruction.OuterWallPropertiesPage")),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.DoorPropertiesPage")),
            Page(() => Create("Torvolio.PlugIns.ConstructionalParts.Openings.OpeningPropertiesPage", false)),
        };
    }
}
