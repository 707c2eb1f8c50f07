/*
 * Dialog that lists a project's textures for replacement and helps find folders that may hold
 * them. It follows the same flow as the object dialog, but closes registry keys as it goes. Each
 * lookup chain is opened, read and then closed with CloseKeys, and OpenUserSoftwareKey returns
 * only the vendor key below the current user's Software key. Found folders are checked for
 * existence and duplicates and confirmed in a ConfirmPathsDialog. The project's texture
 * information is then refreshed before the list is repainted.
 */
using System;
using System.Collections.Specialized;
using Brivelin.CyCore;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.AcpLoader
{
	public partial class ReplaceTexturesDialog : CyDialog
	{
		#region Construction

		/// <summary>
		/// Items are added before base.OnInitDialog runs; without a Project in Data the list stays
		/// empty.
		/// </summary>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			Project project = Data as Project;

			if (project != null)
			{
				foreach (Texture texture in project.Textures)
				{
					lbTextures.Items.Add(texture);
				}
			}

			base.OnInitDialog(sender, e);
		}

		#endregion

		#region Update Dialog Data 

		/// <summary>
		/// Only reports the requested direction: a reentrant call returns Ok and a Data that is not
		/// a Project returns Error.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.Ok;
			}
			if (!(Data is Project))
			{
				return UpdateDialogDataResult.Error;
			}

			updatingDialogData = true;
			UpdateDialogDataResult result = updateDialogData
				? UpdateDialogDataResult.DialogUpdated
				: UpdateDialogDataResult.DataUpdated;
			updatingDialogData = false;
			return result;
		}

		#endregion

		#region Settings

		private void btnSettings_Click(object sender, EventArgs e)
		{
			Application.Settings.ShowDialog(this, DialogCreateFlags.CreateChildForm | DialogCreateFlags.ControlBox,
				CyGUI.ShowDataFlags.StandardValues);
		}

		#endregion

		#region Search Paths

		private void btnSearchPaths_Click(object sender, EventArgs e)
		{
			StringCollection paths = new StringCollection();

			try
			{
				var arconRoot = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("mb_Software", false);
				// The conditional chain yields null for every level below the first missing key,
				// so one null check on destDirKey covers all levels.
				var arconKey = arconRoot != null ? arconRoot.OpenSubKey("ArCon", false) : null;
				var destDirKey = arconKey != null ? arconKey.OpenSubKey("DestDir", false) : null;
				if (destDirKey != null)
				{
					// Reads the key's default value and appends the textures subfolder to it.
					var destDir = destDirKey.GetValue("");
					if (destDir != null)
					{
						AddPath(paths, System.IO.Path.Combine(destDir.ToString(), _strTextures));
					}
				}
				// Closed innermost first; CloseKeys skips null entries, so this is correct
				// whichever level was missing.
				CloseKeys(destDirKey, arconKey, arconRoot);

				var vendorKey = OpenUserSoftwareKey("mb Software AG");
				if (vendorKey != null)
				{
					var dbEditKey = vendorKey.OpenSubKey("DBEdit", false);
					if (dbEditKey != null)
					{
						var dbEditPath = dbEditKey.GetValue("Path");
						if (dbEditPath != null)
						{
							// Every occurrence of _strApplication in the stored path is replaced,
							// e.g. C:\X\Programm\ becomes C:\X\Texturen\.
							AddPath(paths, dbEditPath.ToString().Replace(_strApplication, _strTextures));
						}
					}
					CloseKeys(dbEditKey, vendorKey);
				}

				// The vendor key is reopened here because the previous handle was closed just
				// above.
				vendorKey = OpenUserSoftwareKey("mb Software AG");
				if (vendorKey != null)
				{
					var playerKey = vendorKey.OpenSubKey("O2C Player", false);
					if (playerKey != null)
					{
						var texturePath = playerKey.GetValue("TexturePath");
						if (texturePath != null)
						{
							// Used as the folder itself, with no subfolder appended.
							AddPath(paths, texturePath.ToString());
						}
					}
					CloseKeys(playerKey, vendorKey);
				}

				vendorKey = OpenUserSoftwareKey("planTEK");
				if (vendorKey != null)
				{
					var dbEditKey = vendorKey.OpenSubKey("DBEdit", false);
					if (dbEditKey != null)
					{
						var dbEditPath = dbEditKey.GetValue("Path");
						if (dbEditPath != null)
						{
							AddPath(paths, dbEditPath.ToString().Replace(_strApplication, _strTextures));
						}
					}
					CloseKeys(dbEditKey, vendorKey);
				}

				var machineSoftwareKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software", false);
				vendorKey = machineSoftwareKey != null ? machineSoftwareKey.OpenSubKey("planTEK", false) : null;
				var installationKey = vendorKey != null ? vendorKey.OpenSubKey("INSTALLATION", false) : null;
				var installedArconKey = installationKey != null ? installationKey.OpenSubKey("planTEKArcon", false) : null;
				if (installedArconKey != null)
				{
					var arcDir = installedArconKey.GetValue("ArcDir");
					if (arcDir != null)
					{
						AddPath(paths, System.IO.Path.Combine(arcDir.ToString(), _strTextures));
					}
				}
				// All four keys are passed even when some are null.
				CloseKeys(installedArconKey, installationKey, vendorKey, machineSoftwareKey);
			}
			catch (Exception ex)
			{
				// A failure is only logged, and folders gathered before it are still offered
				// below.
				CyUtil.Logging.Log(null, "btnSearchPaths_Click", ex, LoggingType.Error);
			}

			// The confirmation is shown only when at least one existing folder was found, and the
			// dialog is disposed right after.
			if (paths.Count > 0)
			{
				ConfirmPathsDialog dialog = new ConfirmPathsDialog
				{ PathListType = ConfirmPathsDialog.PathListTypeValue.TexturePath, PathList = paths };
				dialog.ShowDialog(Application.MDIWindow);
				dialog.Dispose();
			}

			// in any case: update user interface

			Project project = Data as Project;
			// Runs whether or not a folder was found, so the missing-state colours are always
			// recomputed.
			if (project != null)
			{
				project.UpdateTextureInformation();
				lbTextures.Refresh();
			}
		}

		/// <summary>
		/// Opens the named vendor key below the current user's Software key and closes the Software
		/// key at once. The returned key is null if either level is missing; otherwise the caller
		/// must close it.
		/// </summary>
		private static Microsoft.Win32.RegistryKey OpenUserSoftwareKey(string vendor)
		{
			var softwareKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", false);
			var vendorKey = softwareKey != null ? softwareKey.OpenSubKey(vendor, false) : null;
			CloseKeys(softwareKey);
			return vendorKey;
		}

		/// <summary>
		/// Closes every key that is not null.
		/// </summary>
		private static void CloseKeys(params Microsoft.Win32.RegistryKey[] keys)
		{
			foreach (var key in keys)
			{
				if (key != null)
				{
					key.Close();
				}
			}
		}

		/// <summary>
		/// Keeps path only if it names an existing directory not already listed, using a
		/// case-sensitive match; a null collection is ignored.
		/// </summary>
		private static void AddPath(StringCollection paths, string path)
		{
			if (paths == null || !System.IO.Directory.Exists(path) || paths.Contains(path))
			{
				return;
			}

			paths.Add(path);
		}

		#endregion

		#region Constants

		/// <summary>
		/// Path text that is replaced by _strTextures in stored program paths.
		/// </summary>
		private static readonly string _strApplication = "Programm";
		/// <summary>
		/// Subfolder name appended to install folders and substituted into stored program paths.
		/// </summary>
		private static readonly string _strTextures = "Texturen";

		#endregion
	}
}
