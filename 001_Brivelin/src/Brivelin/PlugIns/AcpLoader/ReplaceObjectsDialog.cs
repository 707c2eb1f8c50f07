/*
 * Dialog that lists a project's mesh objects for replacement and helps find folders where they may
 * be stored. OnInitDialog fills the owner-drawn list from the Project held in Data, and clicks on
 * entries are handled by the list box itself. The search button reads several registry values and
 * turns each into a candidate folder, which is kept only if it exists. It hands the distinct
 * folders to a ConfirmPathsDialog, then has the project refresh its mesh object information and
 * repaints the list. Every registry key opened during the search is collected so that all of them
 * are closed in one place, even when a read throws.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using Brivelin.CyCore;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.AcpLoader
{
	public partial class ReplaceObjectsDialog : CyDialog
	{
		#region Construction

		/// <summary>
		/// Items are added before base.OnInitDialog runs; if Data is not a Project the list stays
		/// empty.
		/// </summary>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			Project project = Data as Project;

			if (project != null)
			{
				foreach (MeshObject obj in project.MeshObjects)
				{
					lbObjects.Items.Add(obj);
				}
			}

			base.OnInitDialog(sender, e);
		}

		#endregion

		#region Update Dialog Data 

		/// <summary>
		/// Transfers no data of its own and only reports the requested direction: updateDialogData
		/// true gives DialogUpdated, false gives DataUpdated. The updatingDialogData flag makes a
		/// reentrant call return Ok at once, and a Data that is not a Project gives Error.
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
			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				result = UpdateDialogDataResult.DialogUpdated;
			}
			else
			{
				result = UpdateDialogDataResult.DataUpdated;
			}
			updatingDialogData = false;
			return result;
		}

		#endregion

		#region Settings

		private void btnSettings_Click(object sender, EventArgs e)
		{
			// Opens the application settings as a child dialog with a control box, showing
			// standard values.
			Application.Settings.ShowDialog(this, DialogCreateFlags.CreateChildForm | DialogCreateFlags.ControlBox,
				CyGUI.ShowDataFlags.StandardValues);
		}

		#endregion

		#region Search Paths

		private void btnSearchPaths_Click(object sender, EventArgs e)
		{
			StringCollection paths = new StringCollection();
			// Holds every key opened below so the finally block closes all of them, whichever
			// branch found null or threw.
			List<Microsoft.Win32.RegistryKey> openedKeys = new List<Microsoft.Win32.RegistryKey>();

			try
			{
				// Each lookup chain stops at the first missing key; Track passes null through
				// unchanged, so the next if skips the rest of the chain.
				var subKey = Track(openedKeys, Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("mb_Software", false));
				if (subKey != null)
				{
					subKey = Track(openedKeys, subKey.OpenSubKey("ArCon", false));
					if (subKey != null)
					{
						subKey = Track(openedKeys, subKey.OpenSubKey("DestDir", false));
						if (subKey != null)
						{
							// The empty name reads the key's default value, which is treated as a
							// folder to which the objects subfolder is appended.
							var val = subKey.GetValue("");
							if (val != null)
							{
								AddPath(paths, System.IO.Path.Combine(val.ToString(), _strObjects));
							}
						}
					}
				}

				var softwareKey = Track(openedKeys, Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", false));
				if (softwareKey != null)
				{
					subKey = Track(openedKeys, softwareKey.OpenSubKey("mb Software AG", false));
					if (subKey != null)
					{
						var dbEditKey = Track(openedKeys, subKey.OpenSubKey("DBEdit", false));
						if (dbEditKey != null)
						{
							var dbEditPath = dbEditKey.GetValue("Path");
							if (dbEditPath != null)
							{
								// Every occurrence of _strApplication in the stored path is
								// replaced, e.g. C:\X\Programm\ becomes C:\X\Objekte\.
								AddPath(paths, dbEditPath.ToString().Replace(_strApplication, _strObjects));
							}
						}
					}
				}

				// The Software key is opened again for each chain; each handle is tracked
				// separately and closed in finally.
				softwareKey = Track(openedKeys, Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", false));
				if (softwareKey != null)
				{
					subKey = Track(openedKeys, softwareKey.OpenSubKey("mb Software AG", false));
					if (subKey != null)
					{
						var arconPlayerKey = Track(openedKeys, subKey.OpenSubKey("O2C Player", false));
						if (arconPlayerKey != null)
						{
							var objectPath = arconPlayerKey.GetValue("ObjectPath");
							if (objectPath != null)
							{
								// This value is used as the folder itself, with no subfolder
								// appended.
								AddPath(paths, objectPath.ToString());
							}
						}
					}
				}

				softwareKey = Track(openedKeys, Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", false));
				if (softwareKey != null)
				{
					subKey = Track(openedKeys, softwareKey.OpenSubKey("planTEK", false));
					if (subKey != null)
					{
						var dbEditKey = Track(openedKeys, subKey.OpenSubKey("DBEdit", false));
						if (dbEditKey != null)
						{
							var dbEditPath = dbEditKey.GetValue("Path");
							if (dbEditPath != null)
							{
								AddPath(paths, dbEditPath.ToString().Replace(_strApplication, _strObjects));
							}
						}
					}
				}

				softwareKey = Track(openedKeys, Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software", false));
				if (softwareKey != null)
				{
					subKey = Track(openedKeys, softwareKey.OpenSubKey("planTEK", false));
					if (subKey != null)
					{
						var installationKey = Track(openedKeys, subKey.OpenSubKey("INSTALLATION", false));
						if (installationKey != null)
						{
							var arconKey = Track(openedKeys, installationKey.OpenSubKey("planTEKArcon", false));
							if (arconKey != null)
							{
								var arconPath = arconKey.GetValue("ArcDir");
								if (arconPath != null)
								{
									AddPath(paths, System.IO.Path.Combine(arconPath.ToString(), _strObjects));
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				// A failure is only logged, and folders found before it are still offered below.
				CyUtil.Logging.Log(null, "btnSearchPaths_Click", ex, LoggingType.Error);
			}
			finally
			{
				foreach (Microsoft.Win32.RegistryKey key in openedKeys)
				{
					key.Close();
				}
			}

			// The confirmation dialog appears only when at least one existing folder was found,
			// and it is disposed as soon as it closes.
			if (paths.Count > 0)
			{
				ConfirmPathsDialog dialog = new ConfirmPathsDialog
				{ PathListType = ConfirmPathsDialog.PathListTypeValue.ObjectPath, PathList = paths };
				dialog.ShowDialog(Application.MDIWindow);
				dialog.Dispose();
			}

			// in any case: update user interface

			Project project = Data as Project;
			// Runs whether or not a folder was found, so the missing-state colours in the list are
			// recomputed every time.
			if (project != null)
			{
				project.UpdateMeshObjectInformation();
				lbObjects.Refresh();
			}
		}

		/// <summary>
		/// Adds path only if it names an existing directory and is not already listed; a null
		/// collection is ignored. StringCollection.Contains compares case-sensitively, so two paths
		/// that differ only in case are both added.
		/// </summary>
		private static void AddPath(StringCollection paths, string path)
		{
			if (paths == null || !System.IO.Directory.Exists(path))
			{
				return;
			}

			if (paths.Contains(path))
			{
				return;
			}

			paths.Add(path);
		}

		/// <summary>
		/// Records a non-null key for later closing and returns the same key so the call can be
		/// used inline.
		/// </summary>
		private static Microsoft.Win32.RegistryKey Track(List<Microsoft.Win32.RegistryKey> keys, Microsoft.Win32.RegistryKey key)
		{
			if (key != null)
			{
				keys.Add(key);
			}
			return key;
		}

		#endregion

		#region Constants

		/// <summary>
		/// Subfolder name appended to install folders and substituted into stored program paths.
		/// </summary>
		private static readonly string _strObjects = "Objekte";
		/// <summary>
		/// Path text that is replaced by _strObjects in stored program paths.
		/// </summary>
		private static readonly string _strApplication = "Programm";

		#endregion
	}
}
