/*
 * Shows and edits a GeneralSettings object through two check boxes, a text editor and a numeric
 * editor, copying values one way or the other in UpdateDialogData depending on its flag. The
 * constructor builds the controls first and only then hooks their change events to OnChanged,
 * which forwards each change to the base page's OnDialogPageChanged. The inherited
 * updatingDialogData flag is raised while a transfer runs so that a nested call returns at once.
 * The licence path, the interval and their labels are enabled only while network use is on.
 */
using System;
using System.ComponentModel;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using System.Resources;
using WinForms = System.Windows.Forms;
using Drawing = System.Drawing;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// Summary description for GeneralSettingsPage.
	/// </summary>
	public class GeneralSettingsPage : Torvolio.CyGUI.Base.CyUserDialogPage
	{
		private System.Windows.Forms.CheckBox checkBoxUseWindowsDialog;
		private System.Windows.Forms.CheckBox checkBoxUseNetwork;
		private Infragistics.Win.UltraWinEditors.UltraTextEditor textBoxNetworkLicenceLocation;
		private System.Windows.Forms.ToolTip toolTip;
		private System.Windows.Forms.Label labelNetworkLicenceLocation;
		private System.Windows.Forms.Label labelMinutes;
		private System.Windows.Forms.CheckBox checkBoxSaveBackup;
		private Torvolio.CyGUI.Controls.NumericEditor numericUpDownSecondsInterval;
		private System.ComponentModel.IContainer components;

		public GeneralSettingsPage()
		{
			// The controls must exist before the handlers below can be attached, and attaching
			// them afterwards keeps the designer's initial values from reporting a page change.
			InitializeComponent();

			// register events
			checkBoxUseWindowsDialog.CheckedChanged += new EventHandler(OnChanged);
			checkBoxUseNetwork.CheckedChanged += new EventHandler(OnChanged);
			textBoxNetworkLicenceLocation.TextChanged += new EventHandler(OnChanged);
			numericUpDownSecondsInterval.ValueChanged += new EventHandler(OnChanged);
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A call made while a transfer is still running returns nothing and leaves both the
			// settings and the controls as they are.
			if ( updatingDialogData )
				return UpdateDialogDataResult.nothing;

			// This is checked before the flag is raised, so the unknownData exit leaves the flag
			// false.
			GeneralSettings settings = Data as GeneralSettings;
			if ( settings == null )
				return UpdateDialogDataResult.unknownData;

			updatingDialogData = true;
			
			UpdateDialogDataResult result;

			// False loads the settings into the controls and reports getDone; true stores the
			// controls into the settings and reports setDone.
			if ( ! updateDialogData )
			{
				// transfer data from project to dialog
				checkBoxUseWindowsDialog.Checked = settings.UseWindowsFileDialog;
				checkBoxUseNetwork.Checked = settings.UseNetwork;
				textBoxNetworkLicenceLocation.Text = settings.LicenceNetFilePath;
				numericUpDownSecondsInterval.Value = settings.NetWorkCheckInterval;

				result = UpdateDialogDataResult.getDone;
			}
			else
			{
				// transfer data from dialog to project
				settings.UseWindowsFileDialog		= checkBoxUseWindowsDialog.Checked;
				settings.UseNetwork					= checkBoxUseNetwork.Checked;
				settings.LicenceNetFilePath			= textBoxNetworkLicenceLocation.Text;
				settings.NetWorkCheckInterval		= numericUpDownSecondsInterval.Value;

				result = UpdateDialogDataResult.setDone;
			}

			// This runs after either direction, so after a store the enabled state follows the
			// check box value just written into the settings.
			textBoxNetworkLicenceLocation.Enabled = settings.UseNetwork;
			numericUpDownSecondsInterval.Enabled = settings.UseNetwork;
			labelNetworkLicenceLocation.Enabled = settings.UseNetwork;
			labelMinutes.Enabled = settings.UseNetwork;

			updatingDialogData = false;

			return result;
		}

		private void OnChanged(object sender, EventArgs e)
		{
			this.OnDialogPageChanged(sender, e);
		}

		#region Code auto generate
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Besides layout, this gives the interval editor a range of 0.02 to 30 with one decimal
		/// place and a starting value of 5, which holds until the first load.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(GeneralSettingsPage));
			checkBoxSaveBackup = new System.Windows.Forms.CheckBox();
			checkBoxUseWindowsDialog = new System.Windows.Forms.CheckBox();
			checkBoxUseNetwork = new System.Windows.Forms.CheckBox();
			textBoxNetworkLicenceLocation = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			toolTip = new System.Windows.Forms.ToolTip(components);
			numericUpDownSecondsInterval = new Torvolio.CyGUI.Controls.NumericEditor();
			labelNetworkLicenceLocation = new System.Windows.Forms.Label();
			labelMinutes = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.textBoxNetworkLicenceLocation)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownSecondsInterval)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// checkBoxSaveBackup
			// 
			this.checkBoxSaveBackup.AutoSize = true;
			this.checkBoxSaveBackup.Location = new System.Drawing.Point(-15, -15);
			this.checkBoxSaveBackup.Name = A.PP.L(43048);
			this.checkBoxSaveBackup.Size = new System.Drawing.Size(80, 17);
			this.checkBoxSaveBackup.TabIndex = 0;
			this.checkBoxSaveBackup.Text = A.PP.L(43048);
			this.checkBoxSaveBackup.UseVisualStyleBackColor = true;
			// 
			// checkBoxUseWindowsDialog
			// 
			this.checkBoxUseWindowsDialog.AutoSize = true;
			this.checkBoxUseWindowsDialog.Location = new System.Drawing.Point(16, 15);
			this.checkBoxUseWindowsDialog.Name = A.PP.L(43067);
			this.checkBoxUseWindowsDialog.Size = new System.Drawing.Size(173, 17);
			this.checkBoxUseWindowsDialog.TabIndex = 1;
			this.checkBoxUseWindowsDialog.Text = A.PP.L(43106);
			this.checkBoxUseWindowsDialog.UseVisualStyleBackColor = true;
			// 
			// checkBoxUseNetwork
			// 
			this.checkBoxUseNetwork.AutoSize = true;
			this.checkBoxUseNetwork.Location = new System.Drawing.Point(16, 38);
			this.checkBoxUseNetwork.Name = A.PP.L(43163);
			this.checkBoxUseNetwork.Size = new System.Drawing.Size(153, 17);
			this.checkBoxUseNetwork.TabIndex = 2;
			this.checkBoxUseNetwork.Text = A.PP.L(43204);
			this.toolTip.SetToolTip(this.checkBoxUseNetwork, resources.GetString(A.PP.L(43253)));
			this.checkBoxUseNetwork.UseVisualStyleBackColor = true;
			// 
			// textBoxNetworkLicenceLocation
			// 
			this.textBoxNetworkLicenceLocation.Anchor = ((WinForms.AnchorStyles)((WinForms.AnchorStyles.Top | WinForms.AnchorStyles.Left) 
            | WinForms.AnchorStyles.Right));
			this.textBoxNetworkLicenceLocation.Location = new System.Drawing.Point(31, 61);
			this.textBoxNetworkLicenceLocation.Name = A.PP.L(43310);
			this.textBoxNetworkLicenceLocation.Size = new System.Drawing.Size(179, 21);
			this.textBoxNetworkLicenceLocation.TabIndex = 5;
			this.toolTip.SetToolTip(this.textBoxNetworkLicenceLocation, A.PP.L(43339));
			// 
			// numericUpDownSecondsInterval
			// 
			this.numericUpDownSecondsInterval.BackColor = Drawing.Color.Transparent;
			this.numericUpDownSecondsInterval.DecimalPlaces = 1;
			this.numericUpDownSecondsInterval.LabelWidth = 20;
			this.numericUpDownSecondsInterval.Location = new System.Drawing.Point(106, 88);
			this.numericUpDownSecondsInterval.MaxValue = 30d;
			this.numericUpDownSecondsInterval.MinValue = 0.02;
			this.numericUpDownSecondsInterval.Name = A.PP.L(43497);
			this.numericUpDownSecondsInterval.Size = new System.Drawing.Size(43, 21);
			this.numericUpDownSecondsInterval.TabIndex = 15;
			this.numericUpDownSecondsInterval.Value = 5d;
			// 
			// labelNetworkLicenceLocation
			// 
			this.labelNetworkLicenceLocation.AutoSize = true;
			this.labelNetworkLicenceLocation.ImeMode = WinForms.ImeMode.NoControl;
			this.labelNetworkLicenceLocation.Location = new System.Drawing.Point(34, 92);
			this.labelNetworkLicenceLocation.Name = A.PP.L(43530);
			this.labelNetworkLicenceLocation.Size = new System.Drawing.Size(66, 13);
			this.labelNetworkLicenceLocation.TabIndex = 16;
			this.labelNetworkLicenceLocation.Text = A.PP.L(43561);
			// 
			// labelMinutes
			// 
			this.labelMinutes.AutoSize = true;
			this.labelMinutes.ImeMode = WinForms.ImeMode.NoControl;
			this.labelMinutes.Location = new System.Drawing.Point(162, 91);
			this.labelMinutes.Name = A.PP.L(43590);
			this.labelMinutes.Size = new System.Drawing.Size(45, 13);
			this.labelMinutes.TabIndex = 17;
			this.labelMinutes.Text = A.PP.L(43613);
			// 
			// GeneralSettingsPage
			// 
			this.AutoScaleDimensions = new Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.labelMinutes);
			this.Controls.Add(this.labelNetworkLicenceLocation);
			this.Controls.Add(this.numericUpDownSecondsInterval);
			this.Controls.Add(this.textBoxNetworkLicenceLocation);
			this.Controls.Add(this.checkBoxUseNetwork);
			this.Controls.Add(this.checkBoxUseWindowsDialog);
			this.Controls.Add(this.checkBoxSaveBackup);
			this.Name = A.PP.L(43628);
			this.Size = new System.Drawing.Size(296, 322);
			this.Text = A.PP.L(43667);
			((System.ComponentModel.ISupportInitialize)(this.textBoxNetworkLicenceLocation)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownSecondsInterval)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

	}
}
