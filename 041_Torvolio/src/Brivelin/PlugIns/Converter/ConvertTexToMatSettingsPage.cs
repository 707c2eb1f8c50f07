/*
 * Settings page for converting textures to materials. UpdateDialogData moves values between its
 * controls and the TexToMatSettings object held in Data, in the direction its flag selects.
 * Clicking the destination path opens a folder browser and reports the page as changed. The
 * material buttons either load the configured material or create a base one, then open it in a
 * list dialog for editing. The updatingDialogData flag is shared by all calls and blocks nested
 * updates.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using CyCore = Brivelin.CyCore;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Public;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

namespace Brivelin.PlugIns.Converter
{
	/// <summary>
	/// Zusammenfassung für ConvertTexToMatSettingsPage.
	/// </summary>
	public partial class ConvertTexToMatSettingsPage : CyUserDialogPage
	{
		private UltraGroupBox grpOptions;
		private UltraCheckEditor chkSaveDirStructure;
		private UltraCheckEditor chkConvertRecursively;
		private System.Windows.Forms.FolderBrowserDialog directoryBrowser;
		private System.Windows.Forms.ToolTip toolTip;
		private UltraGroupBox grpExistingFiles;
		private System.Windows.Forms.RadioButton optAsk;
		private System.Windows.Forms.RadioButton optKeep;
		private System.Windows.Forms.RadioButton optReplace;
		private Infragistics.Win.Misc.UltraButton btnEditMaterial;
		private Infragistics.Win.Misc.UltraGroupBox grpMaterial;
		private Brivelin.CyGUI.Controls.FilePicker materialFilePicker;
		private Infragistics.Win.Misc.UltraButton btnNewMaterial;
		private Label lblDesPath;
		private PathLabel edtNewConvertDir;
		private Label lblSourcePath;
		private PathLabel edtPathSource;
		private Label lblFile;
		private System.ComponentModel.IContainer components = null;

		public ConvertTexToMatSettingsPage(string currentDir)
			: this()
		{
		}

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

		#region Vom Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConvertTexToMatSettingsPage));
			this.grpOptions = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblSourcePath = new System.Windows.Forms.Label();
			this.edtPathSource = new Brivelin.CyGUI.Controls.PathLabel();
			this.lblDesPath = new System.Windows.Forms.Label();
			this.edtNewConvertDir = new Brivelin.CyGUI.Controls.PathLabel();
			this.chkSaveDirStructure = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.grpExistingFiles = new Infragistics.Win.Misc.UltraGroupBox();
			this.optAsk = new System.Windows.Forms.RadioButton();
			this.optKeep = new System.Windows.Forms.RadioButton();
			this.optReplace = new System.Windows.Forms.RadioButton();
			this.chkConvertRecursively = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.btnEditMaterial = new Infragistics.Win.Misc.UltraButton();
			this.directoryBrowser = new System.Windows.Forms.FolderBrowserDialog();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.grpMaterial = new Infragistics.Win.Misc.UltraGroupBox();
			this.btnNewMaterial = new Infragistics.Win.Misc.UltraButton();
			this.materialFilePicker = new Brivelin.CyGUI.Controls.FilePicker();
			this.lblFile = new System.Windows.Forms.Label();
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
			this.toolTip.SetToolTip(this.edtPathSource, resources.GetString("edtPathSource.ToolTip"));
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
			this.edtNewConvertDir.Click += new System.EventHandler(this.OnSelectConvDirClick);
			// 
			// chkSaveDirStructure
			// 
			resources.ApplyResources(this.chkSaveDirStructure, "chkSaveDirStructure");
			this.chkSaveDirStructure.Name = "chkSaveDirStructure";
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
			// chkConvertRecursively
			// 
			this.chkConvertRecursively.Checked = true;
			this.chkConvertRecursively.CheckState = System.Windows.Forms.CheckState.Checked;
			resources.ApplyResources(this.chkConvertRecursively, "chkConvertRecursively");
			this.chkConvertRecursively.Name = "chkConvertRecursively";
			this.toolTip.SetToolTip(this.chkConvertRecursively, resources.GetString("chkConvertRecursively.ToolTip"));
			// 
			// btnEditMaterial
			// 
			this.btnEditMaterial.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless;
			resources.ApplyResources(this.btnEditMaterial, "btnEditMaterial");
			this.btnEditMaterial.Name = "btnEditMaterial";
			this.btnEditMaterial.Click += new System.EventHandler(this.OnEditMaterial);
			// 
			// grpMaterial
			// 
			this.grpMaterial.Controls.Add(this.lblFile);
			this.grpMaterial.Controls.Add(this.btnNewMaterial);
			this.grpMaterial.Controls.Add(this.materialFilePicker);
			this.grpMaterial.Controls.Add(this.btnEditMaterial);
			resources.ApplyResources(this.grpMaterial, "grpMaterial");
			this.grpMaterial.Name = "grpMaterial";
			this.grpMaterial.Click += new System.EventHandler(this.OnMaterialGroupBox);
			// 
			// btnNewMaterial
			// 
			this.btnNewMaterial.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless;
			resources.ApplyResources(this.btnNewMaterial, "btnNewMaterial");
			this.btnNewMaterial.Name = "btnNewMaterial";
			this.btnNewMaterial.Click += new System.EventHandler(this.OnNewMaterial);
			// 
			// materialFilePicker
			// 
			this.materialFilePicker.BackColor = System.Drawing.SystemColors.Window;
			this.materialFilePicker.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.materialFilePicker.Cursor = System.Windows.Forms.Cursors.Hand;
			this.materialFilePicker.FileType = Brivelin.PrilaZo.IO.CyFileType.MaterialFile;
			resources.ApplyResources(this.materialFilePicker, "materialFilePicker");
			this.materialFilePicker.Name = "materialFilePicker";
			this.materialFilePicker.Path = "*\\*\\*";
			// 
			// lblFile
			// 
			resources.ApplyResources(this.lblFile, "lblFile");
			this.lblFile.Name = "lblFile";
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

	    #region events

		//change the settings
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Returns None while an update is already running, so control changes made further
			// down cannot start a nested pass.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.None;
			}

			updatingDialogData = true;

			TexToMatSettings settings = Data as TexToMatSettings;

			if (settings == null)
			{
				// The guard flag is reset before leaving here, otherwise every later call would
				// return None.
				updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}

			UpdateDialogDataResult result;

			// True copies controls into the settings and reports Changed; false copies settings
			// into controls and reports Unchanged.
			if (updateDialogData)
			{
				settings.shouldConvertRecursively = chkConvertRecursively.Checked;
				settings.convertSourceDirectory = edtPathSource.Text;
				settings.convertDestinationDirectory = edtNewConvertDir.Text;
				// If no radio button is checked, useConvertedFiles keeps its previous value.
				if (optAsk.Checked)
					settings.useConvertedFiles = FileHandling.Ask;
				if (optKeep.Checked)
					settings.useConvertedFiles = FileHandling.Keep;
				if (optReplace.Checked)
					settings.useConvertedFiles = FileHandling.Replace;

				result = UpdateDialogDataResult.Changed;
			}
			else
			{
				// A value that matches no case leaves all three radio buttons as they were.
				switch (settings.useConvertedFiles)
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

				edtNewConvertDir.Text = settings.convertDestinationDirectory;
				edtPathSource.Text = settings.convertSourceDirectory;
				chkConvertRecursively.Checked = settings.shouldConvertRecursively;

				materialFilePicker.Path = settings.materialPath;
				result = UpdateDialogDataResult.Unchanged;
			}

			edtNewConvertDir.Enabled = true;
			chkConvertRecursively.Checked = settings.shouldConvertRecursively;

			// Runs on both paths: when saving, the picker's current path is stored; when loading,
			// the path just assigned is written back. The edit button is enabled only for an
			// existing file, so with the picker's initial wildcard path File.Exists is false and
			// editing stays off.
			settings.materialPath = materialFilePicker.Path;
			btnEditMaterial.Enabled = File.Exists(settings.materialPath);

			// The tooltip repeats the full source path so the whole path can be read on hover.
			toolTip.SetToolTip(edtPathSource, edtPathSource.Text);

			updatingDialogData = false;
			return result;
		}

		private void OnNewMaterial(object sender, EventArgs e)
		{
			EditMaterial(SceneManager.CreateBaseMaterial());
		}

		private void OnSelectConvDirClick(object sender, EventArgs e)
		{
			// Only an OK result changes the destination, and only then is the page change
			// reported.
			if (directoryBrowser.ShowDialog() == DialogResult.OK)
			{
				edtNewConvertDir.Text = directoryBrowser.SelectedPath;
				OnDialogPageChanged(sender, e);
			}
		}

		private void OnEditMaterial(object sender, EventArgs e)
		{
			// Does nothing unless Data holds TexToMatSettings; the material is loaded from the
			// stored path, which UpdateDialogData keeps in step with the picker.
			TexToMatSettings settings = Data as TexToMatSettings;

			if (settings != null)
			{
				EditMaterial(SceneManager.LoadMaterial(settings.materialPath));
			}
		}

		private void EditMaterial(IMaterial material)
		{
			// Wraps the material in a MaterialHandler and shows it in a CyListDialog owned by this
			// page, with list, permissions and object parameter tabs.
			MaterialHandler matHdl = new MaterialHandler(material);
			CyListDialog dialog =
				new CyListDialog((DialogCreateFlags.TabListPage | DialogCreateFlags.TabPermissionsPage) |
				DialogCreateFlags.TabObjectParametersPage | DialogCreateFlags.AllowMultipleEdit);
			dialog.ShowDialog(this, matHdl);
		}

		private void OnMaterialGroupBox(object sender, EventArgs e)
		{
		}
		#endregion
	}
}
