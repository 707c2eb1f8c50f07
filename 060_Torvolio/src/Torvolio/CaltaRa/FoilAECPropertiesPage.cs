/*
 * Edits a FoilAECProperties object through one group box of controls. UpdateDialogData copies the
 * name, level and three flags into the controls when reading and writes them back when applying. A
 * pre-initialized page reads only its size and text from resources in the constructor and builds
 * its controls later in PostInitialize. When the dialog finishes with the visibility box checked,
 * the handler replaces the stored view GUID list with the active view's GUID.
 * BFoilAEC.OnAppliedData then uses that list to exclude the foil from every other view.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Resources;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win;
using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Helpers;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa
{
	/// <summary>This class defines the properties pane for the Floor.</summary>
	public partial class FoilAECPropertiesPage : CyUserDialogPage
	{
		#region Fields

		/// <summary>The setting group box.</summary>
		private Infragistics.Win.Misc.UltraGroupBox grpName;

		/// <summary>The foils name edit box.</summary>
		private Infragistics.Win.UltraWinEditors.UltraTextEditor edtName;

		/// <summary>The foils level edit box.</summary>
		private NumericEditor numLevel;

		/// <summary>The foils level label.</summary>
		private System.Windows.Forms.Label lblLevel;

		private Label label1;
		private CheckBox cbIgnoreOtherFoils;
		private CheckBox chkNoQuantitites;

        /// <summary>Required designer variable.</summary>
		private System.ComponentModel.IContainer components = null;
        private CheckBox chkFoilVisibility;

		#endregion

		#region Constructor & Destructor

		/// <summary>Public constructor.</summary>
		public FoilAECPropertiesPage() : this ( false )
		{}

		/// <summary>Public constructor with parameter.</summary>
		/// <param name="preInitialize">true = preInitialize object; false = don't preInialize.</param>
		public FoilAECPropertiesPage( bool preInitialize )
		{
			// With preInitialize true, InitializeComponent is skipped, so PostInitialize must run
			// before any control field is used; until then they stay null.
			if ( preInitialize )
			{
				this.preInitialized = true;
				// Size and text come straight from the page's resources so the dialog tree can lay
				// out the page without creating its controls yet.
				ResourceManager rm = new ResourceManager(typeof(FoilAECPropertiesPage));
				// Getting the size of the dialog for faster tree layout
				this.preInitSize = ( (System.Drawing.Size)(rm.GetObject("$this.Size")) );
				this.preInitText = rm.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}
		}

		/// <summary>Clean up any resources being used.</summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing && components != null ) 
			{
				components.Dispose();
			}
			base.Dispose( disposing);
		}

		#endregion
			
		#region	 Methods

		#region Designer generated code

		/// <summary>Required method for Designer support - do not modify the contents of this method with the code editor.</summary>
		private void InitializeComponent()
		{
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FoilAECPropertiesPage));
            this.grpName = new Infragistics.Win.Misc.UltraGroupBox();
            this.chkFoilVisibility = new System.Windows.Forms.CheckBox();
            this.chkNoQuantitites = new System.Windows.Forms.CheckBox();
            this.cbIgnoreOtherFoils = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.numLevel = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblLevel = new System.Windows.Forms.Label();
            this.edtName = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).BeginInit();
            this.grpName.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLevel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // grpName
            // 
            this.grpName.Controls.Add(this.chkFoilVisibility);
            this.grpName.Controls.Add(this.chkNoQuantitites);
            this.grpName.Controls.Add(this.cbIgnoreOtherFoils);
            this.grpName.Controls.Add(this.label1);
            this.grpName.Controls.Add(this.numLevel);
            this.grpName.Controls.Add(this.lblLevel);
            this.grpName.Controls.Add(this.edtName);
            resources.ApplyResources(this.grpName, "grpName");
            this.grpName.Name = "grpName";
            // 
            // chkFoilVisibility
            // 
            resources.ApplyResources(this.chkFoilVisibility, "chkFoilVisibility");
            this.chkFoilVisibility.Name = "chkFoilVisibility";
            this.chkFoilVisibility.UseVisualStyleBackColor = true;
            // 
            // chkNoQuantitites
            // 
            resources.ApplyResources(this.chkNoQuantitites, "chkNoQuantitites");
            this.chkNoQuantitites.Name = "chkNoQuantitites";
            this.chkNoQuantitites.UseVisualStyleBackColor = true;
            // 
            // cbIgnoreOtherFoils
            // 
            resources.ApplyResources(this.cbIgnoreOtherFoils, "cbIgnoreOtherFoils");
            this.cbIgnoreOtherFoils.Name = "cbIgnoreOtherFoils";
            this.cbIgnoreOtherFoils.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numLevel
            // 
            this.numLevel.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numLevel, "numLevel");
            this.numLevel.MaxValue = 10000;
            this.numLevel.MinValue = -10000;
            this.numLevel.Name = "numLevel";
            this.numLevel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            // 
            // lblLevel
            // 
            resources.ApplyResources(this.lblLevel, "lblLevel");
            this.lblLevel.Name = "lblLevel";
            // 
            // edtName
            // 
            resources.ApplyResources(this.edtName, "edtName");
            this.edtName.Name = "edtName";
            // 
            // FoilAECPropertiesPage
            // 
            this.Controls.Add(this.grpName);
            this.Name = "FoilAECPropertiesPage";
            resources.ApplyResources(this, "$this");
            this.FinishingDialogPage += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.FoilPropertiesPage_FinishingDialogPage);
            ((System.ComponentModel.ISupportInitialize)(this.grpName)).EndInit();
            this.grpName.ResumeLayout(false);
            this.grpName.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numLevel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.edtName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

		}

		#endregion
			
		#region CyDialogPage Methods

		/// <summary>This member overrides CyDialogPage.UpdateDialogData.</summary>
		protected override UpdateDialogDataResult UpdateDialogData( bool updateDialogData )
		{
			// This reentrancy guard makes a nested call during a transfer return NothingApplied
			// instead of mixing half-copied values; the flag is cleared on both exits below.
			if ( updatingDialogData == true ) return UpdateDialogDataResult.NothingApplied;
			updatingDialogData = true;

			FoilAECProperties foilProperties = this.Data as  FoilAECProperties;
			// Data that is null or of another type yields Error, and the guard is released first
			// so later calls are not blocked.
			if ( foilProperties == null )
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}
            UpdateDialogDataResult result;
            if (updateDialogData)
			{
				foilProperties.ObjectName = this.edtName.Text;
				// Level is an offset from the story; BFoilAEC.OnAppliedData adds it to the story
				// level to place the working plane.
				foilProperties.Level = this.numLevel.Value;
				foilProperties.IgnoreOtherFoils = this.cbIgnoreOtherFoils.Checked;
				foilProperties.IgnoreQuantities = this.chkNoQuantitites.Checked;
				// VisibleViewsGuids is not touched here; only the finishing handler below changes
				// it.
				foilProperties.OnlyInOneFoilVisible = chkFoilVisibility.Checked;

				result = UpdateDialogDataResult.DataApplied;
			}
			else
			{
				result = UpdateDialogDataResult.DataRead;

				this.edtName.Text				= foilProperties.ObjectName;
				this.numLevel.Value				= foilProperties.Level;
				this.chkNoQuantitites.Checked	= foilProperties.IgnoreQuantities;
				this.cbIgnoreOtherFoils.Checked	= foilProperties.IgnoreOtherFoils;
				this.chkFoilVisibility.Checked	= foilProperties.OnlyInOneFoilVisible;
			}
			updatingDialogData = false;	
			return result;
		}

		/// <summary>This member overrides CyDialogPage.PostInitialize.</summary>
		public override void PostInitialize()
		{
			base.PostInitialize ();

			// Controls of a pre-initialized page are created here, after the base
			// post-initialization step.
			InitializeComponent();
		}

        private void FoilPropertiesPage_FinishingDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            // The handler does nothing unless the page's data is a FoilAECProperties.
            if (!(Data is FoilAECProperties foilProperties))
                return;

            // A checked box narrows visibility to one view: a list holding three GUIDs, for
            // example, ends with only the active view's GUID. An unchecked box leaves the list as
            // it was.
            if (this.chkFoilVisibility.Checked)
            {
                foilProperties.VisibleViewsGuids.Clear();
                foilProperties.VisibleViewsGuids.Add(Torvolio.CyCore.Application.ActiveViewMan.ViewManGuid);
            }
        }

			
		#endregion

		#endregion
	}
}
