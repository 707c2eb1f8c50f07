using System;
using System.Management;
using System.Windows.Forms;





using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

namespace Torvolio.PlugIns.Converter
{
    internal enum FileHandling
    {
        Keep = 0,
        Replace = 1,
        Ask = 2,
        // the batch conversion keeps an existing target file under UseExisting (ProgressDialog.cs)
        UseExisting = 3,
    }
}
