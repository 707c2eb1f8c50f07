/*
 * Builds the dialog's label and its numeric editor, which is set to length values, takes the
 * localized layout from resources, and disposes the component container along with the form.
 */
using Torvolio.CyGUI.Controls;
using Infragistics.Win.Misc;
using System.ComponentModel;

namespace Torvolio.CaltaRa.Controls
{

    public partial class ChangeElementDialog
    {

        IContainer components;
        NumericEditor numLength;
        System.Windows.Forms.Label lblChangeType;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ChangeElementDialog));
            numLength = new NumericEditor();
            lblChangeType = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(numLength)).BeginInit();
            SuspendLayout();
            // 
            // numLength
            // 
            numLength.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(numLength, "numLength");
            numLength.Name = "numLength";
            numLength.ValueType = CyGUI.Controls.NumericValueType.Length;
            // 
            // lblChangeType
            // 
            resources.ApplyResources(lblChangeType, "lblChangeType");
            lblChangeType.Name = "lblChangeType";
            // 
            // ChangeElementDialog
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(lblChangeType);
            Controls.Add(numLength);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            Name = "ChangeElementDialog";
            ShowIcon = false;
            Controls.SetChildIndex(numLength, 0);
            Controls.SetChildIndex(lblChangeType, 0);
            ((System.ComponentModel.ISupportInitialize)(numLength)).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

    }

}
