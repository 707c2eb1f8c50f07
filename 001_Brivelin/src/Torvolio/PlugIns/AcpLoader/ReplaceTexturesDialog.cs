/*
 * Lists the import's texture references in an owner-drawn list whose entries can be clicked to
 * choose a replacement, and offers buttons to open the program settings and to gather candidate
 * texture directories from several registry locations. The registry walk goes through two helpers
 * that close the key they were given even when the read throws, so each chain of keys is released
 * step by step. Directories that exist and are new are offered in a confirmation dialog, after
 * which the import context rechecks missing textures and the list is repainted.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.IO;
using Microsoft.Win32;
using System.Collections.Specialized;
using System.IO;
using Torvolio.PrilaZo;
using AcpImport.Elements;
using DoorDialogs;

namespace Torvolio.PlugIns.AcpLoader
{
	/// <summary>
	/// The dialog to replace textures not found during import.
	/// </summary>
	public class ReplaceTexturesDialog : CyDialog
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of the ReplaceTexturesDialog class.
		/// </summary>
		public ReplaceTexturesDialog() : base(DialogCreateFlags.All)
		{
			InitializeComponent();
		}

		#endregion

		#region Protected methods

		/// <summary>
		/// Releases the resources used by the CyDialog.
		/// </summary>
		/// <param name="disposing">true to release both managed and unmanaged resources; false to releases only unmanaged resources.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Raises the InitDialog event.
		/// </summary>
		/// <param name="sender">Event source.</param>
		/// <param name="e">Event data.</param>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			// Entries are added before the base handler runs; with no ImportContext in Data the
			// list stays empty.
			ImportContext impData = Data as ImportContext;
			if (impData != null)
			{
				foreach (TextureReference tex in impData.Textures)
				{
					lbTextures.Items.Add(tex);
				}
			}

			base.OnInitDialog(sender, e);
		}

		/// <summary>
		/// Updates the dialog data, optionally with the data of the current dialog.
		/// </summary>
		/// <param name="updateDialogData">Specifies whether dialog data should be updated with the data of the current dialog.</param>
		/// <returns>A value indicating whether the operation succeeded.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Guards against reentry while an update is in progress.
			if (this.updatingDialogData)
			{
				return UpdateDialogDataResult.Busy;
			}

			if (!(this.Data is ImportContext))
			{
				return UpdateDialogDataResult.DataNull;
			}

			this.updatingDialogData = true;

			// No values move between the dialog and the data here; the result depends only on the
			// flag.
			UpdateDialogDataResult result = (updateDialogData ? UpdateDialogDataResult.Failed : UpdateDialogDataResult.NoError_DialogUpdated);

			this.updatingDialogData = false;
			return result;
		}

		#endregion

		#region Private methods

		private void grpSettings_Click(object a, EventArgs b)
		{
			// Opens the application settings dialog with this dialog as its owner.
			Torvolio.CyCore.Application.Settings.ShowDialog(this, DialogCreateFlags.All, 4);
		}

		private void btnSearchPaths_Click(object a, EventArgs b)
		{
			StringCollection paths = new StringCollection();

			try
			{
				// Search paths in registry saved by old or new ArConteXt (with or without planTEK).
				RegistryKey clsKey, key;
				// Reads the install directory stored under this class-root chain and appends the
				// textures folder name.
				clsKey = Registry.ClassesRoot.OpenSubKey("mb_Software", false);
				if (clsKey != null)
				{
					key = OpenSubKeyAndClose(clsKey, "ArCon");
					if (key != null)
					{
						key = OpenSubKeyAndClose(key, "DestDir");
						if (key != null)
						{
							object value = GetValueAndClose(key, "");
							if (value != null)
							{
								AddPath(paths, Path.Combine(value.ToString(), texturesStr));
							}
						}
					}
				}

				key = Registry.CurrentUser.OpenSubKey("Software", false);
				if (key != null)
				{
					// Here and in the matching key below, every occurrence of the program folder
					// name in the stored path is replaced by the textures folder name, so
					// ...\Programm\ becomes ...\Texturen\.
					clsKey = OpenSubKeyAndClose(key, "mb Software AG");
					if (clsKey != null)
					{
						key = OpenSubKeyAndClose(clsKey, "DBEdit");
						if (key != null)
						{
							object value = GetValueAndClose(key, "Path");
							if (value != null)
							{
								AddPath(paths, value.ToString().Replace(programmStr, texturesStr));
							}
						}
					}
				}

				key = Registry.CurrentUser.OpenSubKey("Software", false);
				if (key != null)
				{
					clsKey = OpenSubKeyAndClose(key, "mb Software AG");
					if (clsKey != null)
					{
						key = OpenSubKeyAndClose(clsKey, "O2C Player");
						if (key != null)
						{
							// Unlike the object search, this reads the texture path value and uses
							// it unchanged.
							object value = GetValueAndClose(key, "TexturePath");
							if (value != null)
							{
								AddPath(paths, value.ToString());
							}
						}
					}
				}

				key = Registry.CurrentUser.OpenSubKey("Software", false);
				if (key != null)
				{
					clsKey = OpenSubKeyAndClose(key, "planTEK");
					if (clsKey != null)
					{
						key = OpenSubKeyAndClose(clsKey, "DBEdit");
						if (key != null)
						{
							object value = GetValueAndClose(key, "Path");
							if (value != null)
							{
								AddPath(paths, value.ToString().Replace(programmStr, texturesStr));
							}
						}
					}
				}

				// Local machine hive, three keys deep; the stored directory gets the textures
				// folder appended.
				key = Registry.LocalMachine.OpenSubKey("Software", false);
				if (key != null)
				{
					clsKey = OpenSubKeyAndClose(key, "planTEK");
					if (clsKey != null)
					{
						key = OpenSubKeyAndClose(clsKey, "INSTALLATION");
						if (key != null)
						{
							key = OpenSubKeyAndClose(key, "planTEKArcon");
							if (key != null)
							{
								object value = GetValueAndClose(key, "ArcDir");
								if (value != null)
								{
									AddPath(paths, Path.Combine(value.ToString(), texturesStr));
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Any failure stops the remaining lookups, but directories found before it are
				// still offered below.
				Logging.Log(null, "btnSearchPaths_Click", ex, LoggingType.Error);
			}

			// The confirmation dialog is shown only when at least one existing directory was
			// found, and is disposed once it closes.
			if (paths.Count > 0)
			{
				ConfirmPathsDialog ppd = new ConfirmPathsDialog();
				ppd.PathListType = ConfirmPathsDialog.PathListTypeValue.TexturePath;
				ppd.PathList = paths;
				ppd.ShowDialog(Torvolio.CyCore.Application.MDIWindow);
				ppd.Dispose();
			}

			ImportContext id = this.Data as ImportContext;
			if (id != null)
			{
				// Asks the import context to check again after the search paths may have changed;
				// its return value is discarded and the list is repainted.
				id.HasMissingTextures();
				lbTextures.Refresh();
			}
		}

		private static void AddPath(StringCollection list, string path)
		{
			// A directory that does not exist, including a null or empty path, is skipped, as is
			// one already in the list.
			if ((list == null) || !Directory.Exists(path))
			{
				return;
			}

			if (list.Contains(path))
			{
				return;
			}

			list.Add(path);
		}

		/// <summary>
		/// Opens the named subkey read-only and closes the parent key.
		/// </summary>
		private static RegistryKey OpenSubKeyAndClose(RegistryKey parent, string name)
		{
			// The finally block closes the parent whether OpenSubKey succeeds, returns null or
			// throws, so the caller is left holding at most the child key.
			try
			{
				return parent.OpenSubKey(name, false);
			}
			finally
			{
				parent.Close();
			}
		}

		/// <summary>
		/// Reads the named value and closes the key.
		/// </summary>
		private static object GetValueAndClose(RegistryKey key, string name)
		{
			// The key is closed after the read in every case, so the returned value is all the
			// caller keeps.
			try
			{
				return key.GetValue(name);
			}
			finally
			{
				key.Close();
			}
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReplaceTexturesDialog));
			this.grpItems = new System.Windows.Forms.GroupBox();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.btnSearchPaths = new System.Windows.Forms.Button();
			this.btnSettings = new System.Windows.Forms.Button();
			this.lbTextures = new ReplaceableItemsListBox();
			this.grpItems.SuspendLayout();
			this.grpCommon.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpItems
			// 
			this.grpItems.Controls.Add(this.lbTextures);
			resources.ApplyResources(this.grpItems, "grpItems");
			this.grpItems.Name = "grpItems";
			this.grpItems.TabStop = false;
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.btnSearchPaths);
			this.grpCommon.Controls.Add(this.btnSettings);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// btnSearchPaths
			// 
			resources.ApplyResources(this.btnSearchPaths, "btnSearchPaths");
			this.btnSearchPaths.Name = "btnSearchPaths";
			this.btnSearchPaths.UseVisualStyleBackColor = true;
			this.btnSearchPaths.Click += new System.EventHandler(this.btnSearchPaths_Click);
			// 
			// btnSettings
			// 
			resources.ApplyResources(this.btnSettings, "btnSettings");
			this.btnSettings.Name = "btnSettings";
			this.btnSettings.UseVisualStyleBackColor = true;
			this.btnSettings.Click += new System.EventHandler(this.grpSettings_Click);
			// 
			// lbTextures
			// 
			resources.ApplyResources(this.lbTextures, "lbTextures");
			this.lbTextures.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.lbTextures.FormattingEnabled = true;
			this.lbTextures.Name = "lbTextures";
			// 
			// ReplaceTexturesDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.grpCommon);
			this.Controls.Add(this.grpItems);
			this.Name = "ReplaceTexturesDialog";
			this.Controls.SetChildIndex(this.grpItems, 0);
			this.Controls.SetChildIndex(this.grpCommon, 0);
			this.grpItems.ResumeLayout(false);
			this.grpCommon.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Folder names used to derive texture directories from the registry values.
		/// </summary>
		private static readonly string programmStr = "Programm";
		private static readonly string texturesStr = "Texturen";

		private System.Windows.Forms.GroupBox grpCommon;
		private System.Windows.Forms.Button btnSearchPaths;
		private System.Windows.Forms.Button btnSettings;
		private System.Windows.Forms.GroupBox grpItems;
		private ReplaceableItemsListBox lbTextures;
		private readonly System.ComponentModel.IContainer components;

		#endregion
	}
}
