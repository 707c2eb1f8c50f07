using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageLayoutTests
    {
        static readonly Func<Control>[] Roof =
        {
            () => Create("DortaRo.Elements.Pages.BarEleBasePage"),
            () => Create("Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard.EditLayoutRepDialog"),
        };
    }
}
