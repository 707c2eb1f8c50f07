/*
 * A dialog that edits a single number with a caption and a numeric editor limited to -1000..1000.
 * The field initialValue is the working value throughout. The constructor seeds it, loading copies
 * it into the editor, each ValueChanged saves the editor back into it, and CurrentValue returns
 * it. For example, constructing with 2.5, loading, then typing 3 makes CurrentValue 3.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Label = System.Windows.Forms.Label;
using ComponentResourceManager = System.ComponentModel.ComponentResourceManager;

namespace Torvolio.CyGUI
{
    public class EditValueDialog : CyDialog
    {
        /// <summary>
        /// Despite its name, this holds the value being edited and is overwritten on every save.
        /// </summary>
        private double initialValue;
        private NumericEditor numValue;
        private Label lblValue;
        private System.ComponentModel.IContainer components;

        public EditValueDialog() : base(DialogCreateFlags.HelpButton)
        {
            InitializeComponent();
            
            initiallyFocusedControl = numValue;
        }

        public EditValueDialog(double initialValue) : this()
        {
            // The editor keeps the designer value of 1 until UpdateDialogData(false) loads this
            // value into it.
            this.initialValue = initialValue;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }

        public string Title { set { Text = value; } }
        public string Description { set { lblValue.Text = value; } }
        
        /// <summary>
        /// Passes straight through to the editor, so it can be changed after construction.
        /// </summary>
        public NumericValueType ValueType
        {
            get { return numValue.ValueType; }
            set { numValue.ValueType = value; }
        }
        public double CurrentValue { get { return initialValue; } }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Prevents re-entry, for example when loading sets numValue.Value and its ValueChanged
            // handler asks for a save.
            if (updatingDialogData)
                return UpdateDialogDataResult.NoOperation;

            updatingDialogData = true;

            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                initialValue = numValue.Value;
                // The save never fails, because no validation is made beyond the editor's own
                // range.
                result = UpdateDialogDataResult.DataValidated;
            }
            else
            {
                numValue.Value = initialValue;
                result = UpdateDialogDataResult.DialogUpdated;
            }

            updatingDialogData = false;

            return result;
        }

        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishingDialog(sender, e);

            if (e.Result != System.Windows.Forms.DialogResult.OK)
                return;

            // This cancels an OK only when a nested call returned NoOperation.
            if (UpdateDialogData(true) != UpdateDialogDataResult.DataValidated)
                e.Cancel = true;
        }

        /* Event handlers */

        private void NumericEditor_ValueChanged(object sender, System.EventArgs e)
        {
            UpdateDialogData(true);
        }

        private void EditValueDialog_Activated(object sender, System.EventArgs e)
        {
            // This focuses the editor without selecting its contents, unlike the text dialog.
            if (!numValue.Focused)
                numValue.Focus();
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(EditValueDialog));
            numValue = new NumericEditor();
            lblValue = new Label();
            ((System.ComponentModel.ISupportInitialize)(numValue)).BeginInit();
            SuspendLayout();
            // 
            // numValue
            // 
            numValue.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numValue, "numValue");
            numValue.MaxValue = 1000D;
            numValue.MinValue = -1000D;
            numValue.Name = "numValue";
            numValue.Value = 1D;
            numValue.ValueType = NumericValueType.Length;
            numValue.ValueChanged += new System.EventHandler(NumericEditor_ValueChanged);
            // 
            // lblValue
            // 
            resources.ApplyResources(lblValue, "lblValue");
            lblValue.Name = "lblValue";
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            Controls.Add(numValue);
            Controls.Add(lblValue);
            Name = "EditValueDialog";
            Activated += new System.EventHandler(EditValueDialog_Activated);
            Controls.SetChildIndex(lblValue, 0);
            Controls.SetChildIndex(numValue, 0);
            ((System.ComponentModel.ISupportInitialize)(numValue)).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
