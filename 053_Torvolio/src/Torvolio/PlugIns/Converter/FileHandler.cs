/*
 * Fills a WinForms tree with drive and folder nodes, and a list view with the folders and files
 * under a chosen node, showing icons, sizes, dates and attribute letters; it also deletes, renames
 * and opens files. A tree node's FullPath starts with the root node's text, which LogPath strips
 * to get a file-system path, while nodes that carry a Tag keep their full path in Name instead.
 * FindDrives builds the top level, GetSubDirs fills in child folders on demand, AddFilesToView
 * lists one node's contents and puts new image lists in this instance, and FindDirectory walks and
 * expands the tree to reach a typed path. Drive filters arrive as a bool array: index 0 is fixed
 * drives, 1 is CD-ROM and removable drives, and 2 is remote drives.
 */
using System;
using System.IO;
using System.Security.Permissions;
using System.Security;
using System.Windows.Forms;
using System.Diagnostics;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Management;
using System.Linq;
using Infragistics.Win.UltraWinTree;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Drawing;
using Torvolio.PrilaZo.Win32;
using Torvolio.CyGUI;

namespace Torvolio.PlugIns.Converter
{
	public class FileHandler
	{
		#region Variables

		/// <summary>
		/// Created in the constructor and exposed read-only through ShellIcon.
		/// </summary>
		ShellIcons shellIcons;
		/// <summary>
		/// The ImagesSmall setter can replace this list, but every AddFilesToView call overwrites
		/// it with a new one.
		/// </summary>
		private ImageList smallImages;
		private ImageList largeImages;
		/// <summary>
		/// Holds every logical drive while FindDrives runs, then the filtered list that FindDrives
		/// returns.
		/// </summary>
		private string[] logicalDrives;

		#endregion

		public FileHandler()
		{
			shellIcons = new ShellIcons();
		}

		#region Properties

		public ImageList ImagesSmall
		{
			get
			{
				return smallImages;
			}
			set
			{
				smallImages = value;
			}
		}

		public ShellIcons ShellIcon
		{
			get
			{
				return shellIcons;
			}
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Reads the text as a byte count and divides it by 1048576 to get megabytes; anything
		/// above 1024 MB is divided again to give gigabytes, rounded to one decimal. For example,
		/// "5368709120" gives 5120 MB and then 5 GB. Exactly 1024 MB stays in MB because the test
		/// is strict, and text that cannot be parsed counts as 0.
		/// </summary>
		private string Format(string sizeString)
		{
			decimal size;

			try
			{
				size = Convert.ToDecimal(sizeString);
			}
			catch
			{
				size = 0;
			}

			size = size / 1048576;
			if (size > 1024)
			{
				size = size / 1024;
				return Decimal.Round(size, 1).ToString() + " " + ResourceHelper.GetString("strGB");
			}
			else
			{
				return Decimal.Round(size, 1).ToString() + " " + ResourceHelper.GetString("strMB");
			}
		}

		/// <summary>
		/// Writes the letters in the fixed order a, s, h, r, one for each attribute that is set, so
		/// a hidden read-only entry gives "hr" and an entry with none of them gives an empty
		/// string.
		/// </summary>
		private string Flags(FileSystemInfo info)
		{
			System.Text.StringBuilder flags;

			flags = new System.Text.StringBuilder(5);

			if ((info.Attributes & FileAttributes.Archive) == FileAttributes.Archive)
			{
				flags.Append("a");
			}
			if ((info.Attributes & FileAttributes.System) == FileAttributes.System)
			{
				flags.Append("s");
			}
			if ((info.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
			{
				flags.Append("h");
			}
			if ((info.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
			{
				flags.Append("r");
			}
			return flags.ToString();
		}

		/// <summary>
		/// Maps the drive type and the selected flag to an index. FindDrives uses the unselected
		/// value as the tree image index, and AddFilesToView uses the selected value as an icon
		/// index into shell32.dll. Unknown types get the same values as fixed drives.
		/// </summary>
		private int DriveImageIndex(string path, bool selected)
		{
			Kernel32Api.DriveType driveType;

			driveType = Kernel32Api.GetDriveType(path);

			switch (driveType)
			{
				case Kernel32Api.DriveType.CDRom:
					if (selected == false)
						return 8;
					else
						return 11;
				case Kernel32Api.DriveType.Fixed:
					if (selected == false)
						return 5;
					else
						return 8;
				case Kernel32Api.DriveType.Remote:
					if (selected == false)
						return 6;
					else
						return 9;
				case Kernel32Api.DriveType.Ramdisk:
					if (selected == false)
						return 9;
					else
						return 12;
				case Kernel32Api.DriveType.Removable:
					if (selected == false)
						return 4;
					else
						return 6;
				default:
					if (selected == false)
						return 5;
					else
						return 8;
			}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Opens the file through a Process that has only its file name set, so launching goes
		/// through the file's registered handler. Only a thrown exception shows the failure text; a
		/// false return means the file went to a handler that was already running.
		/// </summary>
		public void LaunchRegisteredFile(string fileName)
		{
			Process executable;

			executable = new Process();
			executable.StartInfo.FileName = fileName;
			try
			{
				executable.Start();
			}
			catch
			{
				MessageBox.Show(ResourceHelper.GetString("strExeFailed"), ResourceHelper.GetString("strConvertTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			finally
			{
				executable.Dispose();
			}
		}

		/// <summary>
		/// An empty array returns without a prompt. When withMessage is true, a single path is
		/// named in the confirmation and several paths get a general text. Any path that is not an
		/// existing file is deleted as a directory, with everything inside it. On a failure, Retry
		/// calls this method again for that one path without asking for confirmation, Abort skips
		/// the remaining paths, and Ignore moves on to the next path.
		/// </summary>
		public void DeleteFiles(string[] fileNames, bool withMessage)
		{
			string message = null;
			DialogResult dr;

			if (fileNames.Length == 0)
				return;

			// Pop the message
			if (withMessage == true)
			{
				if (fileNames.Length > 1)
				{
					message = ResourceHelper.GetString("strConfirmDeleteMore");
				}
				else
				{
					message = ResourceHelper.GetString("strConfirmDelete1") + Path.GetFileName(fileNames[0]) + ResourceHelper.GetString("strConfirmDelete2");
				}
			}
			dr = DialogResult.Yes;
			if (withMessage == true)
			{
				dr = MessageBox.Show(message, ResourceHelper.GetString("strConfDelTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			}

			// remove the files
			if (dr == DialogResult.Yes)
			{
				for (int i = 0; i < fileNames.Length; i++)
				{
					if (File.Exists(fileNames[i]) == true)
					{
						try
						{
							FileInfo delFile;

							delFile = new FileInfo(fileNames[i]);
							// The read-only flag is cleared first because FileInfo.Delete refuses
							// read-only files.
							if ((delFile.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
							{
								delFile.Attributes -= FileAttributes.ReadOnly;
							}
							delFile.Delete();
						}
						catch (Exception ex)
						{
							DialogResult answer;

							answer = MessageBox.Show(ResourceHelper.GetString("strDeletionFailed").Replace("%s", fileNames[i]) + ":\n" + ex.Message, ResourceHelper.GetString("strConverterName"), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning);
							if (answer == DialogResult.Retry)
							{
								// The inner call can fail and prompt again, so repeated retries
								// nest. An Abort inside the inner call ends only that call, and
								// this loop then goes on with the next path.
								DeleteFiles(new string[] { fileNames[i] }, false);
							}
							else if (answer == DialogResult.Abort)
							{
								break;
							}

						}
					}
					else
					{
						try
						{
							// This branch also handles paths that do not exist at all;
							// Directory.Delete then throws and the failure prompt is shown.
							Directory.Delete(fileNames[i], true);
						}
						catch (Exception ex)
						{
							DialogResult answer;

							answer = MessageBox.Show(ResourceHelper.GetString("strDeletionFailed").Replace("%s", fileNames[i]) + ":\n" + ex.Message, ResourceHelper.GetString("strConverterName"), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning);
							if (answer == DialogResult.Retry)
							{
								DeleteFiles(new string[] { fileNames[i] }, false);
							}
							else if (answer == DialogResult.Abort)
							{
								break;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// fileName is the new path and oldName is the current one. The method returns false after
		/// showing a message on any failure.
		/// </summary>
		public bool RenameFile(string fileName, string oldName)
		{
			try
			{
				if (File.Exists(oldName) == true)
				{
					File.Move(oldName, fileName);
				}
				else
				{
					Directory.Move(oldName, fileName);
				}
			}
			catch
			{
				MessageBox.Show(ResourceHelper.GetString("strRenameFailed"));
				return false;
			}
			return true;
		}


		/// <summary>
		/// Adds a node for each drive that passes the types filter and is not already a child of
		/// rootNode. Each new drive node gets its non-hidden first-level folders; when extensions
		/// is not "*.*", a folder is added only if it directly contains matching files. The
		/// returned array includes drives that were already in the tree.
		/// </summary>
		public string[] FindDrives(TreeNode rootNode, string extensions, bool[] types)
		{
			TreeNode newDrv;
			ArrayList drives;

			drives = new ArrayList();
			logicalDrives = System.IO.Directory.GetLogicalDrives();
			for (int i = 0; i < logicalDrives.Length; i++)
			{
				string logName;
				bool search;
				
				// For example, "C:\" becomes "C:", which is used as the node text and name and for
				// the duplicate check below.
				logName = logicalDrives[i].Replace("\\", "");
				switch (Kernel32Api.GetDriveType(logicalDrives[i]))
				{
					case Kernel32Api.DriveType.Fixed:
						if (types[0] == false)
						{
							continue;
						}
						break;
					case Kernel32Api.DriveType.CDRom:
						if (types[1] == false)
						{
							continue;
						}
						break;
					case Kernel32Api.DriveType.Remote:
						if (types[2] == false)
						{
							continue;
						}
						break;
					case Kernel32Api.DriveType.Removable:
						// Removable drives share types[1] with CD-ROM drives.
						if (types[1] == false)
						{
							continue;
						}
						break;
					// Other drive types, such as RAM disks, are never filtered out.
					default:
						break;
				}
				drives.Add(logicalDrives[i]);
				search = false;
				foreach (TreeNode tn in rootNode.Nodes)
				{
					if (tn.Text == logName)
					{
						search = true;
						break;
					}
				}
				// Drive node exists already?
				if (search == false)
				{
					newDrv = rootNode.Nodes.Add(logName);
					newDrv.Name = logName;
					newDrv.ImageIndex = DriveImageIndex(logicalDrives[i], false);
					newDrv.SelectedImageIndex = newDrv.ImageIndex;
					newDrv.Expand();
					// Add the subdir nodes
					try
					{
						DirectoryInfo driveInfo;

						driveInfo = new DirectoryInfo(logicalDrives[i]);
						if (Directory.Exists(logicalDrives[i]) == true)
						{
							DirectoryInfo[] subDirs;

							subDirs = null;
							try
							{
								subDirs = driveInfo.GetDirectories();
							}
							catch (Exception ex)
							{
								Logging.Log(this, ex);
								// subDirs is still null whenever GetDirectories threw, so the
								// drive node stays in the tree with no children and the loop moves
								// on to the next drive.
								if (subDirs == null)
								{
									continue;
								}
							}
							for (int j = 0; j < subDirs.Length; j++)
							{
								if (IsHiddenDir(subDirs[j]) == false)
								{
									ArrayList files;

									files = GetTheFiles(extensions, subDirs[j].FullName);
									// GetTheFiles returns null for a folder it cannot read, so
									// that folder is skipped unless the filter is "*.*".
									if (((files != null) && (files.Count > 0)) || (extensions == "*.*"))
									{
										TreeNode curNode;

										curNode = newDrv.Nodes.Add(subDirs[j].Name);
										curNode.Name = subDirs[j].Name;
										curNode.ImageIndex = 2;
										curNode.SelectedImageIndex = 2;
									}
								}
							}
						}
					}
					catch (Exception ex)
					{
						Logging.Log(this, ex);
					}
				}
			}
			rootNode.Expand();
			logicalDrives = (string[])drives.ToArray(typeof(string));
			return logicalDrives;
		}

		/// <summary>
		/// Only removes drive nodes whose type is now filtered out; it never adds nodes back, which
		/// needs FindDrives. Each node's text, such as "C:", is passed as the drive root.
		/// </summary>
		public void UpdateVisibleDrives(TreeNode rootNode, bool[] types)
		{
			for (int i = 0; i < rootNode.Nodes.Count; i++)
			{
				switch (Kernel32Api.GetDriveType(rootNode.Nodes[i].Text))
				{
					case Kernel32Api.DriveType.Fixed:
						if (types[0] == false)
						{
							rootNode.Nodes[i].Remove();
							// Removing a node shifts the next one into slot i, so i is stepped
							// back to avoid skipping it.
							i--;
						}
						break;
					case Kernel32Api.DriveType.CDRom:
						if (types[1] == false)
						{
							rootNode.Nodes[i].Remove();
							i--;
						}
						break;
					case Kernel32Api.DriveType.Remote:
						if (types[2] == false)
						{
							rootNode.Nodes[i].Remove();
							i--;
						}
						break;
					case Kernel32Api.DriveType.Removable:
						if (types[1] == false)
						{
							rootNode.Nodes[i].Remove();
							i--;
						}
						break;
					default:
						break;
				}
			}
		}

		/// <summary>
		/// The folder to read is the tree path without the root prefix, plus a separator, when the
		/// node has no Tag and dirFromNodeName is false; otherwise it is the node's Name. A child
		/// is added for each subfolder that has no matching node yet, and recursive descends into
		/// every child. An exception inside the listing loop ends it quietly, so the children added
		/// before the failure remain.
		/// </summary>
		public void GetSubDirs(TreeNode upperNode, bool recursive, string extensions, bool dirFromNodeName)
		{
			// Add subdirs to the tv
			try
			{
				TreeNode subNode = null;
				DirectoryInfo myDir;
				string directory;
				
				if (upperNode.Tag == null)
				{
					if (dirFromNodeName == false)
					{
						directory = LogPath(upperNode.FullPath) + Path.DirectorySeparatorChar;
					}
					else
					{
						directory = upperNode.Name;
					}
				}
				else
				{
					directory = upperNode.Name;
				}
				myDir = new DirectoryInfo(directory);
				if (myDir.Exists == true)
				{
					DirectoryInfo[] subDirs;

					try
					{
						subDirs = myDir.GetDirectories();
						for (int i = 0; i < subDirs.Length; i++)
						{
							bool dirFound;
							TreeNode[] existing;

							// In name mode only direct children are compared by text. Otherwise
							// Find searches all descendants by name, which is why the FullPath
							// check below accepts only a node that sits directly under upperNode.
							existing = (dirFromNodeName == true) ? upperNode.Nodes.Cast<object>().Select(x => x as TreeNode).Where(a => a.Text == subDirs[i].Name).ToArray() : upperNode.Nodes.Find(subDirs[i].Name, true);
							dirFound = false;
							for (int j = 0; j < existing.Length; j++)
							{
								TreeNode tn;

								tn = existing[j];
								if (dirFromNodeName == true && subDirs[i].Name != tn.Text)
									continue;
								else if (dirFromNodeName == false && (upperNode.FullPath + Path.DirectorySeparatorChar + subDirs[i].Name) != tn.FullPath)
									continue;

								subNode = tn;
								dirFound = true;
								break;
							}
							if (existing.Length == 0 || dirFound == false)
							{

								subNode = upperNode.Nodes.Add(subDirs[i].Name);
								if (dirFromNodeName == true)
								{
									// Storing the full path in Name and copying the parent's Tag
									// lets later calls read this child's folder from Name.
									subNode.Name = subDirs[i].FullName + Torvolio.PrilaZo.Configuration.CyConfig.DefaultPathSeparator;
									subNode.Tag = upperNode.Tag;
								}
								else
								{
									subNode.Name = subNode.Text;
								}
								subNode.ImageIndex = 2;
								subNode.SelectedImageIndex = 2;
							}
							if (recursive == true)
							{
								GetSubDirs(subNode, true, extensions, dirFromNodeName);
							}

						}
					}
					catch
					{
						//The Exceptions are thrown from the files in the subdir when GetSubDirs is recursively invoked
						//do nothing
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}
		/// <summary>
		/// Rebuilds the view in this order: a ".." entry when the node has a parent, one entry for
		/// each child tree node (drive or folder), then the files that match wildcard. Drives show
		/// total and free space, folders show a blank size, last write time and flags, and files
		/// show their byte length, time and flags. The column header is updated before the null
		/// check on selNode. The method returns null when selNode is null or on any exception.
		/// </summary>
		public FileView AddFilesToView(TreeNode selNode, ListView view, ref int subDirIndex, string wildcard, string selectedItem)
		{
			string searchPath;
			try
			{
				ArrayList files;
				ListViewItem item;
				Image fullImage;
				Image smallImage;
				int n;
				int imageIndex;
				int selIndex;
				string selectItem;

				view.Items.Clear();
				if (wildcard != "*.*")
				{
					view.Columns[0].Text = ResourceHelper.GetString("strFile") + " (" + wildcard + ")";
				}
				else
				{
					view.Columns[0].Text = ResourceHelper.GetString("strFile");
				}
				if (selNode == null)
				{
					return null;
				}
				Cursor.Current = Cursors.WaitCursor;
				// root have no tag field so it must be created
				searchPath = (selNode.Tag == null) ? LogPath(selNode.FullPath) + Path.DirectorySeparatorChar : selNode.Name;
				// and change the image if necessary
				if (selNode.SelectedImageIndex == 2)
				{
					// Image 2 is switched to 3 only for a folder node being opened.
					selNode.SelectedImageIndex = 3;
				}
				#region set icons
				imageIndex = -1;
				// New lists on every call keep image positions in step with item order.
				largeImages = new ImageList();
				smallImages = new ImageList();
				largeImages.ColorDepth = ColorDepth.Depth32Bit;
				smallImages.ColorDepth = ColorDepth.Depth32Bit;
				largeImages.ImageSize = new Size(32, 32);
				smallImages.ImageSize = new Size(16, 16);
				n = 0;
				view.LargeImageList = largeImages;
				view.SmallImageList = smallImages;
				#region add uplink icon when it is needed

				if (selNode.Parent != null)
				{
					smallImage = ResourceHelper.LoadBitmap("imgDirUp24x24");
					fullImage = ResourceHelper.LoadBitmap("imgDirUp48x48");

					largeImages.Images.Add(fullImage);
					smallImages.Images.Add(smallImage);
					// imageIndex always points at the image just appended, so each item gets its
					// own image.
					imageIndex++;
					// add directory browsing icons. And up
					item = view.Items.Add("..");
					item.ImageIndex = imageIndex;
					n = 1;
				}
				#endregion
				for (int i = 0; i < selNode.Nodes.Count; i++)
				{
					DirectoryInfo d;
					int index;

					// For example, with a root node named "Root", the child path "Root\C:" plus a
					// separator becomes "C:\", which IsDrive accepts.
					d = new DirectoryInfo(LogPath(selNode.Nodes[i].FullPath + Path.DirectorySeparatorChar));
					if (FileHandler.IsDrive(d) == true)
					{
						index = DriveImageIndex(selNode.Nodes[i].Text, true);
						smallImage = Torvolio.PrilaZo.Drawing.IconUtils.IconToAlphaBitmap(ShellIcons.IconFromFile(Path.Combine(System.Environment.SystemDirectory, "shell32.dll"), Torvolio.PrilaZo.Drawing.IconUtils.IconSize.Small, index));
						fullImage = Torvolio.PrilaZo.Drawing.IconUtils.IconToAlphaBitmap(ShellIcons.IconFromFile(Path.Combine(System.Environment.SystemDirectory, "shell32.dll"), Torvolio.PrilaZo.Drawing.IconUtils.IconSize.Large, index));
					}
					else
					{
						smallImage = ResourceHelper.LoadBitmap("imgFolder16x16");
						fullImage = ResourceHelper.LoadBitmap("imgFolder48x48");
					}
					largeImages.Images.Add(fullImage);
					smallImages.Images.Add((Image)smallImage.Clone());
					imageIndex++;
					// The image index passed here is immediately replaced by imageIndex on the
					// next line.
					item = view.Items.Add(selNode.Nodes[i].Text, i + n);
					item.ImageIndex = imageIndex;
					// add sub-dir info: size, date/time modif. etc.
					if (FileHandler.IsDrive(d) == true)
					{
						string drv;

						try
						{
							// find drive
							drv = selNode.Nodes[i].Text;
							// get drive info
							ManagementObject disk = new ManagementObject("win32_logicaldisk.deviceid=\"" + drv + "\"");
							disk.Get();
							object total;
							object free;

							total = disk["Size"];
							if (total != null)
							{
								item.SubItems.Add(Format(total.ToString()));
							}
							else
							{
								item.SubItems.Add(ResourceHelper.GetString("strDiskNotReady"));
							}
							free = disk["FreeSpace"];
							if (free != null)
							{
								item.SubItems.Add(Format(free.ToString()));
							}
							else
							{
								item.SubItems.Add(ResourceHelper.GetString("strDiskNotReady"));
							}
							view.Columns[2].Text = ResourceHelper.GetString("strSpaceFree");
						}
						catch
						{
							// Only one cell is added here, so the free-space column stays empty
							// for that drive.
							item.SubItems.Add(ResourceHelper.GetString("strDiskNotReady"));
						}
					}
					else
					{
						DirectoryInfo dirInfo;
						DateTime created;

						dirInfo = d;
						item.SubItems.Add("");
						created = dirInfo.LastWriteTime;
						item.SubItems.Add(created.ToShortDateString() + " " + created.ToShortTimeString());
						item.SubItems.Add(Flags(dirInfo));
						view.Columns[2].Text = ResourceHelper.GetString("strChanged");
					}
				}
				#endregion
				if (selNode.Nodes.Count > 0)
				{
					// Counts the child nodes, matching the number of folder rows after the ".."
					// entry; -1 means there are none.
					subDirIndex = selNode.Nodes.Count;
				}
				else
				{
					subDirIndex = -1;
				}
				files = GetTheFiles(wildcard, searchPath);
				selIndex = -1;
				// The previous listing's path is read before the next line overwrites it, so
				// selectedItem is highlighted only when the same node is listed again.
				selectItem = (view.Tag == null) ? string.Empty : view.Tag.ToString();
				view.Tag = selNode.FullPath;
				if (files != null)
				{
					int length;
					int oldOffset;
					int ix;

					length = largeImages.Images.Count;
					oldOffset = 0;
					ix = -1;
					foreach (string file in files)
					{
						FileInfo f;

						ix++;
						f = new FileInfo(file);
						// imageIndex stays aligned only if each AddIcon call appends exactly one
						// image to its list.
						ImageListUtils.AddIcon(IconUtils.GetFileIcon(Path.GetExtension(file), IconUtils.IconSize.Small), smallImages);
						ImageListUtils.AddIcon(IconUtils.GetFileIcon(Path.GetExtension(file), IconUtils.IconSize.Large), largeImages);
						imageIndex++;
						item = view.Items.Add(Path.GetFileName(file), length + ix - oldOffset);
						item.ImageIndex = imageIndex;
						if ((selNode.FullPath == selectItem) && (Path.GetFileName(file) == selectedItem))
						{
							view.SelectedIndices.Add(view.Items.Count - 1);
							selIndex = view.Items.Count - 1;
						}
						// The raw byte count is shown here; Format is used only for drives.
						item.SubItems.Add(f.Length.ToString());
						item.SubItems.Add(f.LastWriteTime.ToShortDateString() + " " + f.LastWriteTime.ToShortTimeString());
						item.SubItems.Add(Flags(f));
					}
				}
				return new FileView(searchPath, subDirIndex, selIndex);
			}
			catch (Exception ex)
			{
				// The error is logged as fatal and null is returned; the finally block still
				// restores the cursor.
				Logging.Log(this, "AddFilesToView", ex.Message, Torvolio.PrilaZo.LoggingType.Fatal);
				return null;
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// For example, "C:\Data\Reports\" loses its trailing separator and splits into C:, Data
		/// and Reports. The first part is matched case-insensitively against rootNode's children,
		/// then each later level is loaded with GetSubDirs and matched by text. The final node is
		/// selected and returned only if its text equals the last part.
		/// </summary>
		public TreeNode FindDirectory(TreeNode rootNode, string searchPath)
		{
			// Returns null early when the root has no Tag and the path exists neither as given nor
			// under the root's own path.
			if ((rootNode.Tag == null) && (Directory.Exists(searchPath) == false) && (Directory.Exists(Path.Combine(LogPath(rootNode.FullPath), searchPath)) == false))
			{
				return null;
			}
			if (searchPath[searchPath.Length - 1] == Path.DirectorySeparatorChar)
			{
				searchPath = searchPath.Remove(searchPath.Length - 1, 1);
			}
			string[] subDirs;
			subDirs = searchPath.Split(Path.DirectorySeparatorChar);
			TreeNode jumpNode = null;
			foreach (TreeNode tn in rootNode.Nodes)
			{
				if (tn.Text.ToLower() == ((string)subDirs.GetValue(0)).ToLower())
				{
					// rootNode found
					jumpNode = tn;
					for (int i = 1; i < subDirs.Length; i++)
					{
						TreeNode[] tempNodes;

						tempNodes = jumpNode.Nodes.Find(((string)subDirs.GetValue(i)).ToLower(), false);
						if (jumpNode.Nodes.Count == 0)
						{
							GetSubDirs(jumpNode, false, "*.*", false);
						}
						if (jumpNode.Nodes.Count == 0)
						{
							return null;
						}
						// Calling GetSubDirs again adds no duplicates, because it skips folders
						// that already have nodes.
						GetSubDirs(jumpNode, false, "*.*", false);
						for (int j = 0; j < jumpNode.Nodes.Count; j++)
						{
							if (jumpNode.Nodes[j].Text.ToLower() == ((string)subDirs.GetValue(i)).ToLower())
							{
								// If no child matches, jumpNode stays at the parent, and the final
								// name check then usually rejects the result.
								jumpNode = jumpNode.Nodes[j];
								break;
							}
						}
					}
				}
			}
			if (jumpNode != null)
			{
				if (((string)subDirs.GetValue(subDirs.Length - 1)).ToLower() == jumpNode.Text.ToLower())
				{
					rootNode.TreeView.SelectedNode = jumpNode;
					return jumpNode;
				}
			}
			return null;
		}

		#endregion

		#region Static Functions

		/// <summary>
		/// Tests if a directory is hidden.
		/// </summary>
		/// <param name="directory">Directory to test</param>
		/// <returns>
		/// TRUE  - Hidden<br/>
		/// FALSE - Not hidden
		/// </returns>
		static private bool IsHiddenDir(FileSystemInfo directory)
		{
			if (((int)directory.Attributes & (int)FileAttributes.Hidden) != 0)
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// For example, "C:\" has length 3 and a colon and is treated as a drive, while "C:\A" is
		/// not.
		/// </summary>
		static public bool IsDrive(FileSystemInfo fileSystemInfo)
		{
			//NT drive letters are 2 long, and may only appear for drives so this is an easier test then Kernel32Api.PathIsRoot()
			return ((fileSystemInfo.FullName.Length == 2 || (fileSystemInfo.FullName.Length == 3))
						  && (fileSystemInfo.FullName.IndexOf(@":") != -1));
		}

		/// <summary>
		/// Collects matching files depth-first into files, including hidden folders. Any exception
		/// at one level returns the list as collected so far, and the calling level goes on with
		/// its next folder.
		/// </summary>
		static public ArrayList SubDirsAllFiles(ArrayList files, string extensions, string path)
		{
			try
			{
				if (Directory.Exists(path) == true)
				{
					ArrayList tempFiles;

					tempFiles = FileHandler.GetTheFiles(extensions, path);
					files.AddRange(tempFiles);
					foreach (string directory in Directory.GetDirectories(path))
					{
						FileHandler.SubDirsAllFiles(files, extensions, directory);
					}
				}
			}
			catch
			{
				return files;
			}
			return files;
		}

		/// <summary>
		/// Removes the root node's text plus one separator. With a root named "Root",
		/// "Root\C:\Data" becomes "C:\Data". A path no longer than that prefix, such as the root
		/// node itself, is returned unchanged.
		/// </summary>
		static public string LogPath(string sFullPath)
		{
			int s;

			s = ResourceHelper.GetString("strRootNode").Length + 1;
			if (s >= sFullPath.Length)
			{
				return sFullPath;
			}
			else
			{
				return sFullPath.Remove(0, s);
			}
		}

		static public string AddPathSeperator(string path)
		{
			// An empty path throws here, because its last character is read.
			if (path[path.Length - 1] != Path.DirectorySeparatorChar)
			{
				path += Path.DirectorySeparatorChar;
			}
			return path;
		}

		/// <summary>
		/// Returns null when dir is missing, the read permission demand fails, or the listing
		/// throws. Otherwise the filter is split on ';'. "*.*" matches every file, and "*.ext"
		/// matches against the file's lower-cased extension, so entries must be lower case. Any
		/// other entry matches when it contains the file name. A file that matches several entries
		/// is added once for each of them.
		/// </summary>
		static public ArrayList GetTheFiles(string wildcard, string dir)
		{
			ArrayList files;
			FileIOPermission perms;

			if (Directory.Exists(dir) == false)
				return null;
			
			perms = new FileIOPermission(FileIOPermissionAccess.Read, dir);
			try
			{
				perms.Demand();
			}
			catch
			{
				return null;
			}
			files = new ArrayList();
			List<string> wildcards;
			wildcards = new List<string>(wildcard.Split(';'));
			string[] tempFiles;

			try
			{
				tempFiles = Directory.GetFiles(dir, "*.*");
			}
			catch
			{
				//hidden dir!
				return null;
			}
			foreach (string file in tempFiles)
			{
				foreach (string wc in wildcards)
				{
					if ((wc == "*.*") || (wc == "*" + Path.GetExtension(file).ToLower()) || (wc.ToLower().Contains(Path.GetFileName(file).ToLower())))
						files.Add(file);
				}
			}
			return files;
		}
		#endregion
	}
}
