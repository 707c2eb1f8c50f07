/*
 * Hosts one FillPropertiesCtrl in a CyDialog that shows a help button, and moves a FillProperties
 * object between the dialog's Data and that control. On load the object is pushed into the
 * control. On validation the override only reports success and copies nothing back.
 */
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo.Attributes;


namespace Brivelin.CyGUI.Drawing
{
	public class FillPropertiesDialog : CyDialog
	{
		private FillPropertiesCtrl fillPropertiesCtrl;
		private System.ComponentModel.IContainer components;

		public FillPropertiesDialog()
			:base(DialogCreateFlags.HelpButton)
		{
			InitializeComponent();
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
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FillPropertiesDialog));
            this.fillPropertiesCtrl = new Brivelin.CyGUI.Base.FillPropertiesCtrl();
			this.SuspendLayout();
			// 
			// fillPropertiesCtrl
			// 
			resources.ApplyResources(this.fillPropertiesCtrl, "fillPropertiesCtrl");
			this.fillPropertiesCtrl.Name = "fillPropertiesCtrl";

			// 
			// FillPropertiesDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.fillPropertiesCtrl);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Name = "CyFillPropertiesDialog";
			this.Controls.SetChildIndex(this.fillPropertiesCtrl, 0);
			this.ResumeLayout(false);
		}

		#endregion

		#region Overrides
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard: a call made while an update is already running returns NoOperation
			// and leaves the control alone.
			if(updatingDialogData) return UpdateDialogDataResult.NoOperation;

			FillProperties fillProps = Data as FillProperties;
			// Data that is not a FillProperties, including null, is rejected before the flag is
			// set, so this early return leaves the flag clear.
			if(fillProps == null) return UpdateDialogDataResult.DataTypeInvalid;
			
			updatingDialogData = true;
			UpdateDialogDataResult retResult;
			if(updateDialogData)
			{
			    retResult = UpdateDialogDataResult.DataValidated;
			}
			else
			{
				fillPropertiesCtrl.SetFillProperties(fillProps);
			    retResult = UpdateDialogDataResult.DialogUpdated;
			}
			updatingDialogData = false;
			return retResult;
		}
		
		#endregion

	}
}
