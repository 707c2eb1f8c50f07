/*
 * Dialog that wraps one LinePropertiesCrtl for editing the LineProperties passed in as its Data.
 * On load it hides the insulation-line entry in the pen-style combo and hands the control the data
 * object itself. Change notifications from the control go to the dialog's OnDialogChanged.
 */
using System;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo.Attributes;


namespace Brivelin.CyGUI.Drawing
{
	public class LinePropertiesDialog : CyDialog
	{
		private LinePropertiesCrtl linePropertiesCrtl;
        private System.ComponentModel.IContainer components;
		
		public LinePropertiesDialog() : base(DialogCreateFlags.HelpButton)
		{
			InitializeComponent();
			// Subscribed after InitializeComponent, once the control exists.
			this.linePropertiesCrtl.ValueAtControlChange += new EventHandler(OnDialogChanged);
		}

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		#region Windows Form Designer generated code
        private void InitializeComponent()
        {
			this.linePropertiesCrtl = new LinePropertiesCrtl();
            this.SuspendLayout();
			// 
			// linePropertiesCrtl
			// 
			this.linePropertiesCrtl.Location = new System.Drawing.Point(0, 2);
			this.linePropertiesCrtl.Name = "linePropertiesCrtl";
			this.linePropertiesCrtl.Size = new System.Drawing.Size(284, 254);
			this.linePropertiesCrtl.TabIndex = 2;
			// 
			// LinePropertiesDialog
			// 
			this.ClientSize = new System.Drawing.Size(325, 243);
			this.Controls.Add(this.linePropertiesCrtl);
			this.Name = "CyLinePropertiesDialog";
			this.Text = "Line Properties";
			this.Controls.SetChildIndex(this.linePropertiesCrtl, 0);
			this.ResumeLayout(false);
		}
		#endregion

		#region Overrides
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard: a call made during an update returns NoOperation.
			if(updatingDialogData) return UpdateDialogDataResult.NoOperation;

			LineProperties lineProps = Data as LineProperties;
			// Data of any other type, or null, is rejected before the guard flag is set.
			if(lineProps == null) return UpdateDialogDataResult.DataTypeInvalid;

			
			updatingDialogData = true;
			UpdateDialogDataResult retResult;
			if(updateDialogData)
			{
			    lineProps = this.linePropertiesCrtl.LineProps as LineProperties;
			    retResult = UpdateDialogDataResult.DataValidated;
			}
			else
			{
			    this.linePropertiesCrtl.CboPenStyle.BShowInsulationLine = false;
				this.linePropertiesCrtl.SetLinePropertiesReference(lineProps);
			    retResult = UpdateDialogDataResult.DialogUpdated;
			}
			updatingDialogData = false;
			return retResult;
		}
		#endregion 

		/// <summary>
		/// Forwards to the control; LinePropertiesPreview calls this before ShowDialog when its
		/// EnableFreeSamples is set.
		/// </summary>
		public void EnableFreeSamples()
		{
			linePropertiesCrtl.EnableFreeSamples();
		}
        
	}
}
