/*
 * Shows the import's object files in an owner-drawn list where each entry can be clicked to pick a
 * replacement file, and offers buttons to open the program settings and to collect candidate
 * object directories from several registry locations. The search walks each registry chain
 * read-only, closing each parent key once its child is opened, and keeps only directories that
 * exist and are not yet listed. Found directories go to a confirmation dialog, after which the
 * import context rechecks for missing objects and the list is repainted.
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
	/// The dialog to replace objects not found during import.
	/// </summary>
	public class ReplaceObjectsDialog : CyDialog
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of the ReplaceObjectsDialog class.
		/// </summary>
		public ReplaceObjectsDialog() : base(DialogCreateFlags.All)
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
			// Items are added before the base handler runs; without an ImportContext in Data the
			// list stays empty.
			ImportContext impData = Data as ImportContext;
			if (impData != null)
			{
				foreach (ObjectItem info in impData.MeshObjects)
				{
					lbObjects.Items.Add(info);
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
			Torvolio.CyCore.Application.Settings.ShowDialog(this, DialogCreateFlags.All, 4);
		}

		private void btnSearchPaths_Click(object a, EventArgs b)
		{
			StringCollection paths = new StringCollection();

			try
			{
				// Search paths in registry saved by old or new ArConteXt (with or without planTEK).
				RegistryKey clsKey, key;
				// First source is a key under the classes root whose stored install directory gets
				// the objects folder name appended.
				clsKey = Registry.ClassesRoot.OpenSubKey("mb_Software", false);
				if (clsKey != null)
				{
					key = clsKey.OpenSubKey("ArCon", false);
					// Each parent handle is closed as soon as its child is opened, and the same
					// two variables are reused down the chain.
					clsKey.Close();
					if (key != null)
					{
						clsKey = key;
						key = clsKey.OpenSubKey("DestDir", false);
						clsKey.Close();
						if (key != null)
						{
							object value = key.GetValue("");
							key.Close();
							if (value != null)
							{
								AddPath(paths, Path.Combine(value.ToString(), objectsStr));
							}
						}
					}
				}

				// For this key and the similar one below, every occurrence of the program folder
				// name in the stored path is replaced by the objects folder name, so a path ending
				// in ...\Programm becomes ...\Objekte.
				key = Registry.CurrentUser.OpenSubKey("Software", false);
				if (key != null)
				{
					clsKey = key.OpenSubKey("mb Software AG", false);
					key.Close();
					if (clsKey != null)
					{
						key = clsKey.OpenSubKey("DBEdit", false);
						clsKey.Close();
						if (key != null)
						{
							object value = key.GetValue("Path");
							key.Close();
							if (value != null)
							{
								AddPath(paths, value.ToString().Replace(programmStr, objectsStr));
							}
						}
					}
				}

				key = Registry.CurrentUser.OpenSubKey("Software", false);
				if (key != null)
				{
					clsKey = key.OpenSubKey("mb Software AG", false);
					key.Close();
					if (clsKey != null)
					{
						// This value is used as the directory itself, with no rewriting.
						key = clsKey.OpenSubKey("O2C Player", false);
						clsKey.Close();
						if (key != null)
						{
							object value = key.GetValue("ObjectPath");
							key.Close();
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
					clsKey = key.OpenSubKey("planTEK", false);
					key.Close();
					if (clsKey != null)
					{
						key = clsKey.OpenSubKey("DBEdit", false);
						clsKey.Close();
						if (key != null)
						{
							object value = key.GetValue("Path");
							key.Close();
							if (value != null)
							{
								AddPath(paths, value.ToString().Replace(programmStr, objectsStr));
							}
						}
					}
				}

				// Last source sits under the local machine hive, three keys deep, and the objects
				// folder is appended to the stored directory.
				key = Registry.LocalMachine.OpenSubKey("Software", false);
				if (key != null)
				{
					clsKey = key.OpenSubKey("planTEK", false);
					key.Close();
					if (clsKey != null)
					{
						key = clsKey.OpenSubKey("INSTALLATION", false);
						clsKey.Close();
						if (key != null)
						{
							clsKey = key;
							key = clsKey.OpenSubKey("planTEKArcon", false);
							clsKey.Close();
							if (key != null)
							{
								object value = key.GetValue("ArcDir");
								key.Close();
								if (value != null)
								{
									AddPath(paths, Path.Combine(value.ToString(), objectsStr));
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
				ppd.PathListType = ConfirmPathsDialog.PathListTypeValue.ObjectPath;
				ppd.PathList = paths;
				ppd.ShowDialog(Torvolio.CyCore.Application.MDIWindow);
				ppd.Dispose();
			}

			ImportContext id = this.Data as ImportContext;
			if (id != null)
			{
				// Asks the import context to check again now that the search paths may have
				// changed; its return value is discarded and the list is repainted.
				id.HasMissingObjects();
				lbObjects.Refresh();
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

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReplaceObjectsDialog));
			this.grpItems = new System.Windows.Forms.GroupBox();
			this.lbObjects = new ReplaceableItemsListBox();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.btnSearchPaths = new System.Windows.Forms.Button();
			this.btnSettings = new System.Windows.Forms.Button();
			this.grpItems.SuspendLayout();
			this.grpCommon.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpItems
			// 
			this.grpItems.Controls.Add(this.lbObjects);
			resources.ApplyResources(this.grpItems, "grpItems");
			this.grpItems.Name = "grpItems";
			this.grpItems.TabStop = false;
			// 
			// lbObjects
			// 
			resources.ApplyResources(this.lbObjects, "lbObjects");
			this.lbObjects.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.lbObjects.FormattingEnabled = true;
			this.lbObjects.Name = "lbObjects";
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
			// ReplaceObjectsDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.grpCommon);
			this.Controls.Add(this.grpItems);
			this.Name = "ReplaceObjectsDialog";
			this.Controls.SetChildIndex(this.grpItems, 0);
			this.Controls.SetChildIndex(this.grpCommon, 0);
			this.grpItems.ResumeLayout(false);
			this.grpCommon.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Folder names used to derive object directories from the registry values.
		/// </summary>
		private static readonly string objectsStr = "Objekte";
		private static readonly string programmStr = "Programm";

		private System.Windows.Forms.GroupBox grpCommon;
		private System.Windows.Forms.Button btnSearchPaths;
		private System.Windows.Forms.Button btnSettings;
		private System.Windows.Forms.GroupBox grpItems;
		private ReplaceableItemsListBox lbObjects;
		private readonly System.ComponentModel.IContainer components;

		#endregion
	}
}
