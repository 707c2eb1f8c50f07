/*
 * Dialog page that edits a BuildingProperties object's name and its clip-against-terrain flag.
 * UpdateDialogData moves values in one direction or the other between the controls and the data
 * object set as the page's data reference, and is guarded against re-entry.
 */
using System.Xml.Xsl; 

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Model
{
	public class BuildingPropertiesPage : CyUserDialogPage
	{
		public BuildingPropertiesPage()
		{
			InitializeComponent();
		}

        private Infragistics.Win.Misc.UltraGroupBox grpBuilding;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.CheckBox chkClipAgainstTerrain;
		private Infragistics.Win.UltraWinEditors.UltraTextEditor txtName;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		#region Overrides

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

		#endregion

		#region Member Functions

		#region UpdateDialogData

		/// <summary>
		/// UpdateDialogData.
		/// </summary>
		/// <param name="updateDialogData"></param>
		/// <returns>UpdateDialogDataResult.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(
			bool updateDialogData)
		{
			// Re-entrant calls, for example from control events fired while fields are being
			// filled, return success without touching anything.
			if (updatingDialogData)
				return UpdateDialogDataResult.Successful;
			updatingDialogData = true;

			BuildingProperties data = base.Data as BuildingProperties;
			// The guard flag is cleared on this exit as well, so later updates are not blocked.
			if(data == null)
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.Unsuccessful;
			}

            UpdateDialogDataResult result;
		    // When false, the controls are filled from the data and the result is DataUpdated.
		    // When true, the data is taken from the controls and the result is DialogUpdated.
		    if (updateDialogData == false)
			{
				txtName.Text = data.ObjectName;
				chkClipAgainstTerrain.Checked = data.ClipAgainstTerrain;

				result = UpdateDialogDataResult.DataUpdated;
			}
			else
			{
                data.ObjectName = txtName.Text;
                data.ClipAgainstTerrain = chkClipAgainstTerrain.Checked;

				result = UpdateDialogDataResult.DialogUpdated;
			}

			updatingDialogData = false;
			return result;
		}

		#endregion

		#endregion

		#region Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BuildingPropertiesPage));
            this.grpBuilding = new Infragistics.Win.Misc.UltraGroupBox();
            this.txtName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            this.lblName = new System.Windows.Forms.Label();
            this.chkClipAgainstTerrain = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.grpBuilding)).BeginInit();
            this.grpBuilding.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpBuilding
            // 
            this.grpBuilding.Controls.Add(this.chkClipAgainstTerrain);
            this.grpBuilding.Controls.Add(this.txtName);
            this.grpBuilding.Controls.Add(this.lblName);
            resources.ApplyResources(this.grpBuilding, "grpBuilding");
            this.grpBuilding.Name = "grpBuilding";
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            // 
            // chkClipAgainstTerrain
            // 
            resources.ApplyResources(this.chkClipAgainstTerrain, "chkClipAgainstTerrain");
            this.chkClipAgainstTerrain.Checked = true;
            this.chkClipAgainstTerrain.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkClipAgainstTerrain.Name = "chkClipAgainstTerrain";
            // 
            // BuildingPropertiesPage
            // 
            this.Controls.Add(this.grpBuilding);
            this.Name = "BuildingPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpBuilding)).EndInit();
            this.grpBuilding.ResumeLayout(false);
            this.grpBuilding.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
	}
}
