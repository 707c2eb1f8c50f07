using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Terrain =
        {
            () => Create("Torvolio.Plugins.Terrain.BaseTerrainPropertiesPage"),
        };
    }
}
