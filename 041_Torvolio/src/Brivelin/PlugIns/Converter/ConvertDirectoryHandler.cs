/*
 * Wraps a mixed settings list as a dialog page object that keeps only its CyDialogData entries.
 * When the page is prepared, it sets the page title from a resource string and switches data and
 * defaults event handling to Auto before deferring to the base class.
 */
using System;
using System.Resources;
using System.Windows.Forms;
using System.Collections;

using Brivelin.CyCore.Standard;
using Brivelin.CyCore.Base;
using Brivelin.CyCore.Base.Module;
using Brivelin.CyCore.Base.PlugIn;

using Brivelin.CyGUI.Base;

using Brivelin.PrilaZo.Base;

using Brivelin.CyVisu.Base;
using Brivelin.CyVisu.Base.Control;

using Brivelin.CyMath;

namespace Brivelin.PlugIns.Converter
{
	/// <summary>
	/// Dialog object which shows a dialog page to specify the directory handling.
	/// </summary>
    public class ConvertDirectoryHandler : CyDialogObject
    {
        public ConvertDirectoryHandler(ArrayList settings)
        {
            foreach (object setting in settings)
            {
                // Entries of any other type are skipped, so a list with no CyDialogData adds
                // nothing to dataObjects.
                if (setting is CyDialogData)
                {
                    dataObjects.Add(setting as CyDialogData);
                }
            }
        }

        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            ((Control)args.PageDialog).Text = ResourceHelper.GetString("strConvertDirectoryHandlerDialogTitle");
            // Both modes are set before the base call, so the base preparation sees Auto.
            args.PageDialog.DataEventHandling = PageEventHandlingType.Auto;
            args.PageDialog.DefaultsEventHandling = PageEventHandlingType.Auto;
            return base.PreparePageDialog(args);
        }
    }
}
