using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Core =
        {
            () => Create("Torvolio.CaltaRa.ViewAECPropertiesPage"),
            () => Create("Torvolio.CaltaRa.Elements.Openings.OpeningElementChunkPage", new object[] { null }),
            () => Create("Torvolio.CaltaRa.FoilFillPropertiesDialog"),
        };
    }
}
