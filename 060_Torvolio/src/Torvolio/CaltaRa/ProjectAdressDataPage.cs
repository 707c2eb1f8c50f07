/*
 * Provides the page for viewing and editing the address fields of a ProjectAdressData object.
 * UpdateDialogData moves values one way or the other: with false it fills the controls from the
 * data, and with true it writes the control texts back into the data. The updatingDialogData flag
 * blocks re-entry while a transfer runs. This matters because setting a control's Text raises
 * TextChanged, and every field's TextChanged is wired to OnDialogPageChanging.
 */
using System;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// A UserControl derived class encapsulating a dialog page for displaying and editing
	/// a project address data object.
	/// </summary>
	public class ProjectAdressDataPage : CyUserDialogPage
	{
		#region Private fields

        private Label labelName;
        private Label labelTitle;
        private Label labelLocation;
		private Label labelStreet2;
		private Label labelStreet1;
		private TextBox editName;
		private TitleComboBox comboBoxTitle;
		private TextBox editStreet1;
		private TextBox editStreet2;
		/// <summary>
		/// Holds only the town; the postal code has its own box in editPostalCode.
		/// </summary>
		private TextBox editTown;
		private TextBox editRemarks;
		private Label labelRemarks;
		private TextBox editPostalCode;
		private System.ComponentModel.Container components = null;

		#endregion

		#region Construction

		/// <summary>
		/// Initializes a new instance of the ProjectAdressDataPage class.
		/// </summary>
		public ProjectAdressDataPage()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Adding eventhandler
			comboBoxTitle.TextChanged	+= new EventHandler(OnDialogPageChanging);
			// Each address box, like the title combo, sends every text change to the same
			// OnDialogPageChanging handler.
			editName.TextChanged		+= new EventHandler(OnDialogPageChanging);
			editStreet1.TextChanged		+= new EventHandler(OnDialogPageChanging);
			editStreet2.TextChanged		+= new EventHandler(OnDialogPageChanging);
            editPostalCode.TextChanged	+= new EventHandler(OnDialogPageChanging);
            editTown.TextChanged		+= new EventHandler(OnDialogPageChanging);
            editRemarks.TextChanged		+= new EventHandler(OnDialogPageChanging);

            // Leaving a control raises OnDialogPageMayChanged, which is separate from the
            // per-keystroke TextChanged notification above.
            comboBoxTitle.LostFocus     += new EventHandler(OnDialogPageMayChanged);
            editName.LostFocus          += new EventHandler(OnDialogPageMayChanged);
            editStreet1.LostFocus       += new EventHandler(OnDialogPageMayChanged);
            editStreet2.LostFocus       += new EventHandler(OnDialogPageMayChanged);
            editPostalCode.LostFocus    += new EventHandler(OnDialogPageMayChanged);
            editTown.LostFocus          += new EventHandler(OnDialogPageMayChanged);
            editRemarks.LostFocus       += new EventHandler(OnDialogPageChanging);
        }

        /// <summary>
        /// Clean up all used resources.
        /// </summary>
        /// <param name="disposing"><i>true</i> if managed resources should be disposed; otherwise, <i>false</i>.</param>
        protected override void Dispose(bool disposing)
		{
			// components is only created by the designer when container-owned components exist, so
			// it can still be null here.
			if( disposing && components != null ) 
				components.Dispose();
			
			base.Dispose (disposing);
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Updates the dialog data.
		/// </summary>
		/// <param name="updateDialogData">If <i>true</i> the dialog data will be updated,
        /// otherwise the dialog.</param>
        /// <returns>The result of the update operation.</returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A call that arrives while a transfer is already running returns Loop instead of
			// recursing, because the Text assignments below raise TextChanged during this method.
			if( updatingDialogData )
                return UpdateDialogDataResult.Loop;

            // Data that is null or not a ProjectAdressData yields Error before the flag is set or
            // any control is touched.
            ProjectAdressData dd = Data as ProjectAdressData;
            if (dd == null)
                return UpdateDialogDataResult.Error;

			updatingDialogData = true;

            UpdateDialogDataResult result;
            // false loads the controls from the data object; true saves the control texts into it.
            if (!updateDialogData)
            {
                // The country code and country name have no control on this page, so they are
                // neither shown nor overwritten.
                comboBoxTitle.Text = dd.Title;
                editName.Text      = dd.Name;
                editStreet1.Text   = dd.Street1;
                editStreet2.Text   = dd.Street2;
                editPostalCode.Text = dd.PostalCode;
                editTown.Text      = dd.Town;
                editRemarks.Text   = dd.Remarks;
                result = UpdateDialogDataResult.Success;
            }
            else
            {
                // Every field takes the control text as it is, so an empty box stores an empty
                // string.
                dd.Title    = comboBoxTitle.Text;
                dd.Name     = editName.Text;
                dd.Street1  = editStreet1.Text;
                dd.Street2  = editStreet2.Text;
                dd.PostalCode  = editPostalCode.Text;
                dd.Town     = editTown.Text;
                dd.Remarks  = editRemarks.Text;
                // Saving reports DataUpdated while loading reports Success, so callers can tell
                // the two directions apart.
                result = UpdateDialogDataResult.DataUpdated;
            }
            // If a setter above throws, this reset is skipped, the flag stays set and later calls
            // return Loop.
            updatingDialogData = false;
			return result;
		}
        #endregion

        #region Windows Forms Designer generated code

		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ProjectAdressDataPage));
            this.labelName = new System.Windows.Forms.Label();
            this.labelTitle = new System.Windows.Forms.Label();
            this.labelLocation = new System.Windows.Forms.Label();
			this.labelStreet2 = new System.Windows.Forms.Label();
			this.labelStreet1 = new System.Windows.Forms.Label();
			this.editName = new System.Windows.Forms.TextBox();
			this.comboBoxTitle = new Torvolio.CyGUI.Controls.TitleComboBox();
			this.editStreet1 = new System.Windows.Forms.TextBox();
			this.editStreet2 = new System.Windows.Forms.TextBox();
			this.editTown = new System.Windows.Forms.TextBox();
			this.editRemarks = new System.Windows.Forms.TextBox();
			this.labelRemarks = new System.Windows.Forms.Label();
			this.editPostalCode = new System.Windows.Forms.TextBox();
			((System.ComponentModel.ISupportInitialize)(this.comboBoxTitle)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// labelName
			// 
			resources.ApplyResources(this.labelName, "lblName");
			this.labelName.Name = "lblName";
            // 
            // labelTitle
            // 
            resources.ApplyResources(this.labelTitle, "lblTitle");
            this.labelTitle.Name = "lblTitle";
			// 
			// labelLocation
			// 
            resources.ApplyResources(this.labelLocation, "lblTown");
            this.labelLocation.Name = "lblTown";
			// 
			// labelStreet2
			// 
			resources.ApplyResources(this.labelStreet2, "lblStreet2");
			this.labelStreet2.Name = "lblStreet2";
			// 
			// labelStreet1
			// 
			resources.ApplyResources(this.labelStreet1, "lblStreet1");
			this.labelStreet1.Name = "lblStreet1";
			// 
			// editName
			// 
			resources.ApplyResources(this.editName, "edtName");
			this.editName.Name = "edtName";
			// 
			// comboBoxTitle
			// 
			this.comboBoxTitle.FormattingEnabled = true;
			this.comboBoxTitle.Items.AddRange(new object[] {
            resources.GetString("cboTitle.Items"),
            resources.GetString("cboTitle.Items1"),
            resources.GetString("cboTitle.Items2"),
            resources.GetString("cboTitle.Items3")});
			resources.ApplyResources(this.comboBoxTitle, "cboTitle");
			this.comboBoxTitle.Name = "cboTitle";
			// 
			// editStreet1
			// 
			resources.ApplyResources(this.editStreet1, "edtStreet1");
			this.editStreet1.Name = "edtStreet1";
			// 
			// editStreet2
			// 
			resources.ApplyResources(this.editStreet2, "edtStreet2");
			this.editStreet2.Name = "edtStreet2";
			// 
			// editTown
			// 
			resources.ApplyResources(this.editTown, "edtTown");
			this.editTown.Name = "edtTown";
			// 
			// editRemarks
			// 
			resources.ApplyResources(this.editRemarks, "edtRemarks");
			this.editRemarks.Name = "edtRemarks";
			// 
			// labelRemarks
			// 
			resources.ApplyResources(this.labelRemarks, "lblRemarks");
			this.labelRemarks.Name = "lblRemarks";
			// 
			// editPostalCode
			// 
			resources.ApplyResources(this.editPostalCode, "edtPostalCode");
			this.editPostalCode.Name = "edtPostalCode";
			// 
			// ProjectAdressDataPage
			// 
			this.Controls.Add(this.editPostalCode);
			this.Controls.Add(this.labelRemarks);
			this.Controls.Add(this.editRemarks);
			this.Controls.Add(this.editTown);
			this.Controls.Add(this.editStreet2);
			this.Controls.Add(this.editStreet1);
			this.Controls.Add(this.comboBoxTitle);
			this.Controls.Add(this.editName);
			this.Controls.Add(this.labelLocation);
			this.Controls.Add(this.labelStreet2);
            this.Controls.Add(this.labelStreet1);
            this.Controls.Add(this.labelTitle);
            this.Controls.Add(this.labelName);
			this.Name = "ProjectAdressDataPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.comboBoxTitle)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
