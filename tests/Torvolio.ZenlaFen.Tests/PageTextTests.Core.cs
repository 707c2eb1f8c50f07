using System;
using System.Windows.Forms;

namespace Torvolio.ZenlaFen.Tests
{
    public partial class PageTextTests
    {
        static readonly Tuple<Func<Control>, string[]>[] Core =
        {
            Page(() => new Torvolio.CyGUI.EditPointDialog()),
        };
    }
}
