/*
 * A dialog that edits one line of text with a caption label. The text lives only in the text box:
 * the constructor puts the initial value there and CurrentValue reads it back. UpdateDialogData
 * moves no data in either direction and only reports the result the base class expects.
 */
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Label = System.Windows.Forms.Label;
using ComponentResourceManager = System.ComponentModel.ComponentResourceManager;

namespace Torvolio.CyGUI
{
    public class EditTextDialog : CyDialog
    {
        private Label lblValue;
        private TextBox txtValue;
        private System.ComponentModel.IContainer components;

        public EditTextDialog() : base(DialogCreateFlags.HelpButton)
        {
            InitializeComponent();

            initiallyFocusedControl = txtValue;
        }

        public EditTextDialog(string initialValue) : this()
        {
            // Runs after InitializeComponent, so this value replaces whatever text the resources
            // applied.
            txtValue.Text = initialValue;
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
        /// Read this after the dialog closes with OK; the value is not copied anywhere else.
        /// </summary>
        public string CurrentValue { get { return txtValue.Text; } }

        /// <summary>
        /// Both branches are empty, so the result depends only on the re-entry flag.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.NoOperation;

            updatingDialogData = true;

            UpdateDialogDataResult result;
            if (updateDialogData)
            {

                result = UpdateDialogDataResult.DataValidated;
            }
            else
            {

                result = UpdateDialogDataResult.DialogUpdated;
            }

            updatingDialogData = false;

            return result;
        }

        protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishingDialog(sender, e);

            if (e.Result != DialogResult.OK)
                return;

            // This cancels an OK only when a nested call returned NoOperation.
            if (UpdateDialogData(true) != UpdateDialogDataResult.DataValidated)
                e.Cancel = true;
        }

        /* Event handlers */

        private void EditTextDialog_Activated(object sender, System.EventArgs e)
        {
            // On activation the text is focused and fully selected, so typing replaces the old
            // value. The check avoids re-selecting while the user is already editing, for example
            // after switching back to the window.
            if (!txtValue.Focused)
            {
                txtValue.Focus();
                txtValue.SelectAll();
            }
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(EditTextDialog));
            lblValue = new Label();
            txtValue = new TextBox();
            SuspendLayout();
            // 
            // lblValue
            // 
            resources.ApplyResources(lblValue, "lblValue");
            lblValue.Name = "lblValue";
            // 
            // txtValue
            // 
            resources.ApplyResources(txtValue, "txtValue");
            txtValue.Name = "txtValue";
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            Controls.Add(txtValue);
            Controls.Add(lblValue);
            Name = "EditTextDialog";
            Activated += new System.EventHandler(EditTextDialog_Activated);
            Controls.SetChildIndex(lblValue, 0);
            Controls.SetChildIndex(txtValue, 0);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
