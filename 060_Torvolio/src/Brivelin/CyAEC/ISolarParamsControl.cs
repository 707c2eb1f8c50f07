/*
 * Contract for a WinForms control that edits solar reimbursement parameters. TheControl exposes
 * the Control to host. OnInitDialog receives the SolarReimbursementData. UpdateDialogData takes a
 * bool flag and the same data and returns an UpdateDialogDataResult. SolarReimbursementChanged
 * signals edits that affect the reimbursement.
 */
using Brivelin.CyGUI.Base;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Brivelin.CyAEC
{
    public interface ISolarParamsControl
    {
        #region properties

        Control TheControl { get; }

        #endregion properties

        #region events

        [Description("Occurs on any changes inside the params control that have an impact on the solar reimbursement.")]
        event EventHandler SolarReimbursementChanged;

        #endregion events

        #region methods

        void OnInitDialog(SolarReimbursementData solarReimbursementData);

        UpdateDialogDataResult UpdateDialogData(bool updateDialogData, SolarReimbursementData solarReimbursementData);

        #endregion methods
    }
}
