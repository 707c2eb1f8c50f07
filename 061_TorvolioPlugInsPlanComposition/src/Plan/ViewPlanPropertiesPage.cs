/*
 * Shows and edits a ViewPlanProperties object's name and scale on a dialog page. UpdateDialogData
 * moves values in either direction between the controls and the Data object. The scale comes from
 * a fixed list through the combo box or, when the check box is set, from the numeric editor.
 * ScaleIndex maps a stored scale back onto that list, and a scale not on the list switches the
 * page to free entry.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.PlanComposition.Plan
{
    /// <summary>
    /// Dialog Page to modify the properties of a <see cref="BViewPlan"/> object.
    /// </summary>
    public class ViewPlanPropertiesPage : CyUserDialogPage
    {
        /// <summary>
        /// Scales offered by cboScale, in the same order as its six items, so a combo index doubles
        /// as an index into this array.
        /// </summary>
        private readonly double[] scaleValues = new double[] { 1000, 500, 200, 100, 50, 25 };
        #region Windows Form Designer generated code

        private Label lblName;
        private UltraTextEditor edtName;
        private UltraGroupBox grpScale;
        private Label lblScale;
        private UltraCheckEditor chkScaleEdit;
        private ComboBox cboScale;
        private NumericEditor numScale;

        private IContainer components;

        /// <summary>
        /// Creates the page with its controls.
        /// </summary>
        public ViewPlanPropertiesPage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">
        /// 	<see langword="true"/> if managed resources should be disposed; otherwise, <see langword="false"/>.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Updates the Dialog Page and Dialog Data depending on the parameter updateDialogData and the need for updating.
        /// </summary>
        /// <param name="updateDialogData">
        /// Specifies the way to update. If <see langword="true"/> then the <see cref="ViewPlanProperties"/>
        /// object will be filled with the values from the dialog controls.
        /// If <see langword="false"/> then the dialog controls will be filled with the values of
        /// the <see cref="ViewPlanProperties"/> object.
        /// </param>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call that arrives while an update is still running returns at once rather than
            // running a second time, since setting control values below can raise change events.
            if (updatingDialogData)
                return UpdateDialogDataResult.WaitingForCompletion;

            ViewPlanProperties vp = Data as ViewPlanProperties;
            if (vp == null)
                return UpdateDialogDataResult.Failed;

            updatingDialogData = true;

            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                vp.ObjectName = edtName.Text;
                int index = cboScale.SelectedIndex;
                // With nothing selected the first entry is used: index -1 becomes 0, so the scale
                // becomes 1000 when the check box is clear.
                if (index < 0) index = 0;
                if (chkScaleEdit.Checked)
                    vp.Scale = numScale.Value;
                else
                    vp.Scale = scaleValues[index];
                result = UpdateDialogDataResult.ValueChanged;
            }
            else
            {
                edtName.Text = vp.ObjectName;
                cboScale.SelectedIndex = ScaleIndex(vp.Scale);
                numScale.Value = vp.Scale;
                // A stored scale not in the list, e.g. 75, gives index -1, so the check box is set
                // and numScale, already holding 75, becomes the source of the scale.
                if (cboScale.SelectedIndex < 0)
                    chkScaleEdit.Checked = true;
                result = UpdateDialogDataResult.ValueEqualized;
            }
            // Runs after both branches so exactly one of the two scale inputs is editable,
            // matching the check box.
            cboScale.Enabled = !chkScaleEdit.Checked;
            numScale.Enabled = chkScaleEdit.Checked;
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Returns the position in scaleValues of the first entry that Util.NearEqual reports as
        /// matching scale, or -1 when none does, which leaves cboScale without a selection.
        /// </summary>
        private int ScaleIndex(double scale)
        {
            for (int i = 0; i < scaleValues.Length; i++)
            {
                if (Util.NearEqual(scaleValues[i], scale))
                    return i;
            }
            return -1;
        }

        #region Event Handling

        private void edtName_ValueChanged(object sender, EventArgs e)
        {
            this.OnDialogPageChanged(sender, e);
        }

        #endregion Event Handling

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ViewPlanPropertiesPage));
            lblName = new Label();
            edtName = new UltraTextEditor();
            grpScale = new UltraGroupBox();
            chkScaleEdit = new UltraCheckEditor();
            cboScale = new ComboBox();
            lblScale = new Label();
            numScale = new NumericEditor();
            ((ISupportInitialize)edtName).BeginInit();
            ((ISupportInitialize)grpScale).BeginInit();
            grpScale.SuspendLayout();
            ((ISupportInitialize)numScale).BeginInit();
            ((ISupportInitialize)this).BeginInit();
            SuspendLayout();
            resources.ApplyResources(lblName, "lblName");
            lblName.Name = "lblName";
            resources.ApplyResources(edtName, "edtName");
            edtName.Name = "edtName";
            edtName.ValueChanged += new EventHandler(edtName_ValueChanged);
            grpScale.Controls.Add(chkScaleEdit);
            grpScale.Controls.Add(cboScale);
            grpScale.Controls.Add(lblScale);
            grpScale.Controls.Add(numScale);
            resources.ApplyResources(grpScale, "grpScale");
            grpScale.Name = "grpScale";
            resources.ApplyResources(chkScaleEdit, "chkScaleEdit");
            chkScaleEdit.Name = "chkScaleEdit";
            cboScale.DropDownStyle = ComboBoxStyle.DropDownList;
            resources.ApplyResources(cboScale, "cboScale");
            cboScale.Items.AddRange(new object[] { resources.GetString("cboScale.Items"),
            resources.GetString("cboScale.Items1"),
            resources.GetString("cboScale.Items2"),
            resources.GetString("cboScale.Items3"),
            resources.GetString("cboScale.Items4"),
            resources.GetString("cboScale.Items5")});
            cboScale.Name = "cboScale";
            resources.ApplyResources(lblScale, "lblScale");
            lblScale.Name = "lblScale";
            numScale.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numScale, "numScale");
            numScale.MaxValue = 10000D;
            numScale.MinValue = 1D;
            numScale.Name = "numScale";
            Controls.Add(grpScale);
            Controls.Add(edtName);
            Controls.Add(lblName);
            Name = "ViewPlanPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((ISupportInitialize)edtName).EndInit();
            ((ISupportInitialize)grpScale).EndInit();
            grpScale.ResumeLayout(false);
            grpScale.PerformLayout();
            ((ISupportInitialize)numScale).EndInit();
            ((ISupportInitialize)this).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
