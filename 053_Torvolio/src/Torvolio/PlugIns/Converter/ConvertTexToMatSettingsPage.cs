/*
 * Dialog page that edits a MatSettings object held in the page's Data. UpdateDialogData copies the
 * settings into the controls when called with false, and copies the controls back into the
 * settings when called with true. In both directions it then refreshes the dependent controls and
 * writes the picker's material path into the settings. Clicking either path label opens a folder
 * browser; on OK it stores the chosen path and raises the page-changed notification. The material
 * buttons open a list dialog over a MaterialHandler, built around either a new base material or
 * the material loaded from the stored file.
 */
using System;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore.Graphics3D;
using TorvolioObjectScaling;

namespace Torvolio.PlugIns.Converter
{
	/// <summary>
	/// Convert Textures to material dialog page.
	/// </summary>
	public class ConvertTexToMatSettingsPage : CyUserDialogPage
	{
		#region Designer Members
		private Infragistics.Win.Misc.UltraGroupBox grpOptions;
		private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkSaveDirStructure;
		private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkConvertRecursively;
		private System.Windows.Forms.FolderBrowserDialog folderBrowserDlg;
		private System.Windows.Forms.ToolTip ttpInfo;
		private Infragistics.Win.Misc.UltraGroupBox grpExistingFiles;
		private System.Windows.Forms.RadioButton optAsk;
		private System.Windows.Forms.RadioButton optKeep;
		private System.Windows.Forms.RadioButton optReplace;
		private Infragistics.Win.Misc.UltraButton btnEditMaterial;
		private Infragistics.Win.Misc.UltraGroupBox grpMaterial;
		private Torvolio.WelneRel.Controls.FilePicker materialFilePicker;
		private Infragistics.Win.Misc.UltraButton btnNewMaterial;
		private System.Windows.Forms.Label lblDesPath;
		private PathLabel edtNewConvertDir;
		private System.Windows.Forms.Label lblSourcePath;
		private PathLabel edtPathSource;
		private System.Windows.Forms.Label lblFile;
		private Infragistics.Win.UltraWinEditors.UltraCheckEditor chkNormalMap;
		private System.ComponentModel.IContainer components;
		#endregion


		public ConvertTexToMatSettingsPage()
		{
			InitializeComponent();
		}

		#region Dispose
		protected override void Dispose (bool bDisposing)
		{
			if (bDisposing && components != null)
				components.Dispose();

			base.Dispose(bDisposing);
		}
		#endregion


		#region Update dialog data
		protected override UpdateDialogDataResult UpdateDialogData (bool bUpdateDialogData)
		{
			// Nested calls made while a pass is in progress return Processing at once, so the flag
			// has to be cleared on every exit path below.
			if (updatingDialogData)
				return UpdateDialogDataResult.Processing;

			updatingDialogData = true;

			MatSettings convertTexToMatSettings = this.Data as MatSettings;
			// If Data is missing or is not a MatSettings, the page reports Ignored. The flag is
			// reset before returning so later calls are not blocked.
			if (convertTexToMatSettings == null)
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.Ignored;
			}

			UpdateDialogDataResult retVal;

			if (bUpdateDialogData == false)
			{
				// Fill dialog page with data from convertTexToMatSettings

				switch (convertTexToMatSettings.FileHandle)
				{
						case FileHandling.Ask:
							optAsk.Checked = true;
							break;
						case FileHandling.Keep:
							optKeep.Checked = true;
							break;
						case FileHandling.Replace:
							optReplace.Checked = true;
							break;
				}

				edtPathSource.Text        = convertTexToMatSettings.BaseDirectory;
				edtNewConvertDir.Text     = convertTexToMatSettings.CurrentDirectory;
				chkConvertRecursively.Checked = convertTexToMatSettings.IncludeSubDirs;
				materialFilePicker.Path       = convertTexToMatSettings.MaterialFile;
				chkNormalMap.Checked = convertTexToMatSettings.UseNormalMap;

				retVal = UpdateDialogDataResult.DialogUpdated;
			}
			else
			{
				// Update data from dialog page to ConvertSettings object

				convertTexToMatSettings.IncludeSubDirs = chkConvertRecursively.Checked;
				convertTexToMatSettings.CurrentDirectory = edtNewConvertDir.Text;
				convertTexToMatSettings.BaseDirectory = edtPathSource.Text;
				convertTexToMatSettings.UseNormalMap = chkNormalMap.Checked;

				// Each checked option overwrites the previous one, so if several were checked,
				// Replace would win over Keep and Keep over Ask. If none is checked, the stored
				// value stays.
				if (optAsk.Checked)
				{
					convertTexToMatSettings.FileHandle = FileHandling.Ask;
				}
				if (optKeep.Checked)
				{
					convertTexToMatSettings.FileHandle = FileHandling.Keep;
				}
				if (optReplace.Checked)
				{
					convertTexToMatSettings.FileHandle = FileHandling.Replace;
				}

				retVal       = UpdateDialogDataResult.Updated;
			}

			// Now update the controls on this dialog page
			edtNewConvertDir.Enabled = true;
			// This runs in both directions: after a load it repeats the value just set, and after
			// a save it reflects the value just stored.
			chkConvertRecursively.Checked = convertTexToMatSettings.IncludeSubDirs;

			// This is the only place the material file is written to the settings, and it runs for
			// both directions. On a load it reads back the path just put into the picker.
			convertTexToMatSettings.MaterialFile = materialFilePicker.Path;
			// Edit is enabled only while that path names an existing file; File.Exists returns
			// false for null, empty or invalid paths.
			btnEditMaterial.Enabled = System.IO.File.Exists(convertTexToMatSettings.MaterialFile);

			// Replaces the tooltip loaded from resources at start-up with the current source path.
			ttpInfo.SetToolTip(edtPathSource, edtPathSource.Text);

			updatingDialogData = false;

			return retVal;
		}
		#endregion


		#region Component Designer generated code
		/// <summary>
		/// Both check boxes start checked here, and that state holds until UpdateDialogData loads
		/// the real settings.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConvertTexToMatSettingsPage));
			this.grpOptions = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblSourcePath = new System.Windows.Forms.Label();
			this.edtPathSource = new Torvolio.CyGUI.Controls.PathLabel();
			this.chkConvertRecursively = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.lblDesPath = new System.Windows.Forms.Label();
			this.edtNewConvertDir = new Torvolio.CyGUI.Controls.PathLabel();
			this.grpExistingFiles = new Infragistics.Win.Misc.UltraGroupBox();
			this.optAsk = new System.Windows.Forms.RadioButton();
			this.optKeep = new System.Windows.Forms.RadioButton();
			this.optReplace = new System.Windows.Forms.RadioButton();
			this.chkSaveDirStructure = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.btnEditMaterial = new Infragistics.Win.Misc.UltraButton();
			this.folderBrowserDlg = new System.Windows.Forms.FolderBrowserDialog();
			this.ttpInfo = new System.Windows.Forms.ToolTip(this.components);
			this.grpMaterial = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblFile = new System.Windows.Forms.Label();
			this.btnNewMaterial = new Infragistics.Win.Misc.UltraButton();
			this.materialFilePicker = new Torvolio.WelneRel.Controls.FilePicker();
			this.chkNormalMap = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			((System.ComponentModel.ISupportInitialize)(this.grpOptions)).BeginInit();
			this.grpOptions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.grpExistingFiles)).BeginInit();
			this.grpExistingFiles.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.grpMaterial)).BeginInit();
			this.grpMaterial.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpOptions
			// 
			this.grpOptions.Controls.Add(this.chkNormalMap);
			this.grpOptions.Controls.Add(this.lblSourcePath);
			this.grpOptions.Controls.Add(this.edtPathSource);
			this.grpOptions.Controls.Add(this.chkConvertRecursively);
			this.grpOptions.Controls.Add(this.lblDesPath);
			this.grpOptions.Controls.Add(this.edtNewConvertDir);
			this.grpOptions.Controls.Add(this.grpExistingFiles);
			resources.ApplyResources(this.grpOptions, "grpOptions");
			this.grpOptions.Name = "grpOptions";
			// 
			// lblSourcePath
			// 
			resources.ApplyResources(this.lblSourcePath, "lblSourcePath");
			this.lblSourcePath.Name = "lblSourcePath";
			// 
			// edtPathSource
			// 
			this.edtPathSource.BackColor = System.Drawing.SystemColors.Window;
			this.edtPathSource.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.edtPathSource.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.edtPathSource, "edtPathSource");
			this.edtPathSource.Name = "edtPathSource";
			this.ttpInfo.SetToolTip(this.edtPathSource, resources.GetString("edtPathSource.ToolTip"));
			this.edtPathSource.Click += new System.EventHandler(this.Handle_edtPathSource_Click);
			// 
			// chkConvertRecursively
			// 
			this.chkConvertRecursively.Checked = true;
			this.chkConvertRecursively.CheckState = System.Windows.Forms.CheckState.Checked;
			resources.ApplyResources(this.chkConvertRecursively, "chkConvertRecursively");
			this.chkConvertRecursively.Name = "chkConvertRecursively";
			this.ttpInfo.SetToolTip(this.chkConvertRecursively, resources.GetString("chkConvertRecursively.ToolTip"));
			// 
			// lblDesPath
			// 
			resources.ApplyResources(this.lblDesPath, "lblDesPath");
			this.lblDesPath.Name = "lblDesPath";
			// 
			// edtNewConvertDir
			// 
			this.edtNewConvertDir.BackColor = System.Drawing.SystemColors.Window;
			this.edtNewConvertDir.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.edtNewConvertDir.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.edtNewConvertDir, "edtNewConvertDir");
			this.edtNewConvertDir.Name = "edtNewConvertDir";
			this.edtNewConvertDir.Click += new System.EventHandler(this.Handle_EdtNewConvertDir);
			// 
			// grpExistingFiles
			// 
			this.grpExistingFiles.Controls.Add(this.optAsk);
			this.grpExistingFiles.Controls.Add(this.optKeep);
			this.grpExistingFiles.Controls.Add(this.optReplace);
			resources.ApplyResources(this.grpExistingFiles, "grpExistingFiles");
			this.grpExistingFiles.Name = "grpExistingFiles";
			// 
			// optAsk
			// 
			resources.ApplyResources(this.optAsk, "optAsk");
			this.optAsk.Name = "optAsk";
			// 
			// optKeep
			// 
			resources.ApplyResources(this.optKeep, "optKeep");
			this.optKeep.Name = "optKeep";
			// 
			// optReplace
			// 
			resources.ApplyResources(this.optReplace, "optReplace");
			this.optReplace.Name = "optReplace";
			// 
			// chkSaveDirStructure
			// 
			resources.ApplyResources(this.chkSaveDirStructure, "chkSaveDirStructure");
			this.chkSaveDirStructure.Name = "chkSaveDirStructure";
			// 
			// btnEditMaterial
			// 
			this.btnEditMaterial.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007RibbonButton;
			resources.ApplyResources(this.btnEditMaterial, "btnEditMaterial");
			this.btnEditMaterial.Name = "btnEditMaterial";
			this.btnEditMaterial.Click += new System.EventHandler(this.Handle_BtnEditMaterial_Click);
			// 
			// grpMaterial
			// 
			this.grpMaterial.Controls.Add(this.lblFile);
			this.grpMaterial.Controls.Add(this.btnNewMaterial);
			this.grpMaterial.Controls.Add(this.materialFilePicker);
			this.grpMaterial.Controls.Add(this.btnEditMaterial);
			resources.ApplyResources(this.grpMaterial, "grpMaterial");
			this.grpMaterial.Name = "grpMaterial";
			this.grpMaterial.Click += new System.EventHandler(this.Handle_GrpMaterial_Click);
			// 
			// lblFile
			// 
			resources.ApplyResources(this.lblFile, "lblFile");
			this.lblFile.Name = "lblFile";
			// 
			// btnNewMaterial
			// 
			this.btnNewMaterial.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007RibbonButton;
			resources.ApplyResources(this.btnNewMaterial, "btnNewMaterial");
			this.btnNewMaterial.Name = "btnNewMaterial";
			this.btnNewMaterial.Click += new System.EventHandler(this.Handle_BtnNewMaterial_Click);
			// 
			// materialFilePicker
			// 
			this.materialFilePicker.BackColor = System.Drawing.SystemColors.Window;
			this.materialFilePicker.FileType = Torvolio.PrilaZo.IO.CyFileType.Material;
			resources.ApplyResources(this.materialFilePicker, "materialFilePicker");
			this.materialFilePicker.Name = "materialFilePicker";
			this.materialFilePicker.Path = "*\\*\\*";
			// 
			// chkNormalMap
			// 
			this.chkNormalMap.Checked = true;
			this.chkNormalMap.CheckState = System.Windows.Forms.CheckState.Checked;
			resources.ApplyResources(this.chkNormalMap, "chkNormalMap");
			this.chkNormalMap.Name = "chkNormalMap";
			this.ttpInfo.SetToolTip(this.chkNormalMap, resources.GetString("chkNormalMap.ToolTip"));
			// 
			// ConvertTexToMatSettingsPage
			// 
			this.Controls.Add(this.grpMaterial);
			this.Controls.Add(this.grpOptions);
			this.Controls.Add(this.chkSaveDirStructure);
			this.Name = "ConvertTexToMatSettingsPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpOptions)).EndInit();
			this.grpOptions.ResumeLayout(false);
			this.grpOptions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.grpExistingFiles)).EndInit();
			this.grpExistingFiles.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.grpMaterial)).EndInit();
			this.grpMaterial.ResumeLayout(false);
			this.grpMaterial.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion


		/// <summary>
		/// Show material.
		/// </summary>
		/// <param name="material"> A reference to material. </param> 
		void ShowMaterialDialog(Torvolio.CyVisu.Public.IMaterial material)
		{
			// The handler wraps the given material, and the list dialog is shown modally with this
			// page as owner. Its result is not examined here.
			MaterialHandler MaterialHandler = new MaterialHandler(material);
			(new CyListDialog(DialogCreateFlags.OKButton|
							  DialogCreateFlags.CancelButton|
							  DialogCreateFlags.ApplyButton|
							  DialogCreateFlags.HelpButton)).ShowDialog(this, MaterialHandler);	
		}


		#region Event handler
		void Handle_EdtNewConvertDir (object sender, System.EventArgs e)
		{
			// On cancel nothing changes and no change notification is raised.
			if (this.folderBrowserDlg.ShowDialog() == DialogResult.OK)
			{
				this.edtNewConvertDir.Text = this.folderBrowserDlg.SelectedPath;
				OnDialogPageChanged (sender, e);
			}
		}

		void Handle_GrpMaterial_Click (object sender, System.EventArgs e)
		{
		}

		void Handle_BtnNewMaterial_Click (object sender, System.EventArgs e)
		{
			// Starts from a fresh base material, not from the file chosen in the picker.
			ShowMaterialDialog(Torvolio.CyVisu.Public.SceneManager.CreateBaseMaterial());
		}

		void Handle_BtnEditMaterial_Click (object sender, System.EventArgs e)
		{
			// Uses the file stored in the settings, which UpdateDialogData last copied from the
			// picker. Nothing happens if Data is not a MatSettings.
			MatSettings convertTexToMatSettings = this.Data as MatSettings;
			if (convertTexToMatSettings != null)
			{
				ShowMaterialDialog(Torvolio.CyVisu.Public.SceneManager.LoadMaterial(convertTexToMatSettings.MaterialFile));
			}
		}

		void Handle_edtPathSource_Click (object sender, System.EventArgs e)
		{
			if (this.folderBrowserDlg.ShowDialog() == DialogResult.OK)
			{
				// Same flow as the target path: the text is replaced first, then the page-changed
				// notification is raised.
				this.edtPathSource.Text = this.folderBrowserDlg.SelectedPath;
				OnDialogPageChanged (sender, e);
			}
		}
		#endregion
	}
}
