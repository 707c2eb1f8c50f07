/*
 * Edits the wall tool's parallel distance in a small dialog with one numeric field.
 * UpdateDialogData copies ParallelDistance between the field and WallToolData in either direction,
 * and the field's change events feed the dialog's change handling.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class WallDistanceDialog : CyDialog
    {
        private NumericEditor edtDistance;
        private Label lblDistance;
        private System.ComponentModel.Container components;

        public WallDistanceDialog()
          : base(DialogCreateFlags.dcfSimple)
        {
            this.InitializeComponent();
            this.initiallyFocusedControl = (Control)this.edtDistance;
            // Value changes go to the dialog's changing and changed handlers.
            this.edtDistance.ValueChanging += new EventHandler(base.OnDialogChanging);
            this.edtDistance.ValueChanged += new EventHandler(this.OnDialogChanged);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
                this.components.Dispose();
            base.Dispose(disposing);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Re-entry guard: while an update runs, a nested call returns Ok at once.
            if (this.updatingDialogData)
                return UpdateDialogDataResult.Ok;
            WallToolData data = this.Data as WallToolData;
            if (data == null)
                return UpdateDialogDataResult.Error;
            this.updatingDialogData = true;
            UpdateDialogDataResult dialogDataResult;
            // true copies the field into the data and returns Updated; false shows the data in the
            // field and returns Reflected.
            if (updateDialogData)
            {
                data.ParallelDistance = this.edtDistance.Value;
                dialogDataResult = UpdateDialogDataResult.Updated;
            }
            else
            {
                this.edtDistance.Value = data.ParallelDistance;
                dialogDataResult = UpdateDialogDataResult.Reflected;
            }
            this.updatingDialogData = false;
            return dialogDataResult;
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(WallDistanceDialog));
            this.edtDistance = new NumericEditor();
            this.lblDistance = new Label();
            ((System.ComponentModel.ISupportInitialize)this.edtDistance).BeginInit();
            this.SuspendLayout();
            this.edtDistance.BackColor = System.Drawing.Color.Transparent;
            componentResourceManager.ApplyResources((object)this.edtDistance, "edtDistance");
            this.edtDistance.Name = "edtDistance";
            this.edtDistance.Value = 1.0;
            this.edtDistance.ValueType = NumericValueType.Decimal;
            componentResourceManager.ApplyResources((object)this.lblDistance, "lblDistance");
            this.lblDistance.Name = "lblDistance";
            componentResourceManager.ApplyResources((object)this, "$this");
            this.Controls.Add((Control)this.lblDistance);
            this.Controls.Add((Control)this.edtDistance);
            this.Name = "WallDistanceDialog";
            this.Controls.SetChildIndex((Control)this.edtDistance, 0);
            this.Controls.SetChildIndex((Control)this.lblDistance, 0);
            ((System.ComponentModel.ISupportInitialize)this.edtDistance).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
