/*
 * Copies values between the page's controls and a PlanChildProperties object, in the direction
 * chosen by the flag passed to UpdateDialogData. A guard flag stops nested calls from copying
 * again while a copy is under way.
 */
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.PlanComposition.PlanChild
{
    public partial class PlanChildPropertiesPage : CyUserDialogPage
    {
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Setting the controls in the read branch raises their change events; if a handler
            // leads back here, this guard returns Ok at once.
            if (updatingDialogData)
                return UpdateDialogDataResult.Ok;

            // Any Data that is not a PlanChildProperties, including null, yields Failed before the
            // guard flag is set.
            PlanChildProperties planchildDialogData = Data as PlanChildProperties;

            if (planchildDialogData == null)
                return UpdateDialogDataResult.Failed;

            updatingDialogData = true;

            UpdateDialogDataResult result;

            if (updateDialogData)
            {
                // Writing takes only the check box and the name; the preview's line properties are
                // shown but not written back by this method.
                planchildDialogData.ShowFrame = chkShowFrame.Checked;
                planchildDialogData.PlanChildName = edtName.Text;

                result = UpdateDialogDataResult.WrittenToData;
            }
            else
            {
                 edtName.Text = planchildDialogData.PlanChildName;
                 linePropertiesPreview1.LineProperties = planchildDialogData.LineProps;
                 chkShowFrame.Checked = planchildDialogData.ShowFrame;

                 result = UpdateDialogDataResult.ReadFromData;
            }

            updatingDialogData = false;
            return result;
        }
    }
}
