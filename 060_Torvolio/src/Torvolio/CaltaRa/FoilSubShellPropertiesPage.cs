using System.Data;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinEditors;

using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.Configuration;

using CyBaseArgumentNullException = Torvolio.PrilaZo.BaseArgumentNullException;

namespace Torvolio.CaltaRa
{
	public partial class FoilSubShellPropertiesPage : CyUserDialogPage
	{
		#region Construction and Destruction

		/// <summary>
		/// Default constructor.
		/// </summary>
		public FoilSubShellPropertiesPage() : this(false)
		{
		}

		/// <summary>
		/// With preInitialize set, no controls are built here. Only the size and caption are read
		/// from the resources, and InitializeComponent runs later from PostInitialize.
		/// </summary>
		public FoilSubShellPropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				// This is a workaround because the Visual Studio (VS) designer uses the product language, which is
				// in our case English. Thus, we have to set this specific property settings in code.
				preInitialized = true;
				System.Resources.ResourceManager preInitResources = new System.Resources.ResourceManager(typeof(FoilSubShellPropertiesPage));
				preInitSize = (System.Drawing.Size)(preInitResources.GetObject("$this.Size"));
				preInitText = preInitResources.GetString("$this.Text");
				return;
			}
			InitializeComponent();
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#region Component Designer generated code

		private Infragistics.Win.Misc.UltraGroupBox grpName;
		private Infragistics.Win.UltraWinEditors.UltraTextEditor edtName;
		private System.Windows.Forms.Label label1;
		private System.ComponentModel.IContainer components;

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FoilSubShellPropertiesPage));
            this.grpName = new Infragistics.Win.Misc.UltraGroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.edtName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).BeginInit();
            this.grpName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpName
            // 
            this.grpName.Controls.Add(this.label1);
            this.grpName.Controls.Add(this.edtName);
            resources.ApplyResources(this.grpName, "grpName");
            this.grpName.Name = "grpName";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // edtName
            // 
            resources.ApplyResources(this.edtName, "edtName");
            this.edtName.Name = "edtName";
            // 
            // FoilSubShellPropertiesPage
            // 
            this.Controls.Add(this.grpName);
            this.Name = "FoilSubShellPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).EndInit();
            this.grpName.ResumeLayout(false);
            this.grpName.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
		#endregion

		#region Methods

		/// <summary>
		/// Transfers data from the control properties to this object (updateDialogData == true)
		/// or from this object to the control properties (updateDialogData == false).
		/// </summary>
		/// <param name="updateDialogData">
		/// Flag that indicates the direction of the data transfer.
		/// </param>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Security checks
			if (updatingDialogData)
			{
				// A call made while a transfer is already running returns at once, so the two
				// directions never interleave.
				return UpdateDialogDataResult.UpdateSuppressed;
			}
			
			updatingDialogData = true;

			FoilSubShellProperties properties = Data as FoilSubShellProperties;
			if (properties == null)
			{
				// The flag is cleared on every exit. If it stayed set, every later call would
				// return UpdateSuppressed.
				updatingDialogData = false;
				return UpdateDialogDataResult.NoUpdatePerformed;
			}


			UpdateDialogDataResult returnValue;
			if (updateDialogData)
			{
				// Values from dialog edits [UI->Parameters]
				properties.ObjectName = this.edtName.Text;
				returnValue = UpdateDialogDataResult.UpdateSuccessful;
			}
			else
			{
                returnValue = UpdateDialogDataResult.ControlsUpdated;

				// Parameters [Parameters->UI]
                this.edtName.Text = properties.ObjectName;
			}

            updatingDialogData = false;
            return returnValue;
		}

		#endregion

		#region Event Handling Methods

		#region CyDialogPage related

		/// <summary>
		/// Builds the page controls after the base setup. This is the path taken for pages created
		/// with preInitialize set.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
            this.InitializeComponent();
		}

		#endregion
		#endregion
	}
}
