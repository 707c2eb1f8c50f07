/*
 * Forwards control events to the base page: line-style changes go to OnNonVisualParamChanged, and
 * check box or name edits go to OnDialogPageChanged.
 */
using System;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.PlugIns.PlanComposition.PlanChild
{
    public partial class PlanChildPropertiesPage
    {
        private void linePropertiesPreview1_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
        {
            OnNonVisualParamChanged(sender, e);
        }

        private void chkShowFrame_CheckedChanged(object sender, EventArgs e)
        {
            OnDialogPageChanged(sender, e);
        }

        private void edtName_ValueChanged(object sender, EventArgs e)
        {
            OnDialogPageChanged(sender, e);
        }
    }
}
