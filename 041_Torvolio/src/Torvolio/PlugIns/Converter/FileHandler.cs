/*
 * Fills a Windows Forms tree with drives and folders and a list view with one folder's subfolders
 * and matching files. It also deletes, renames and launches files, showing message boxes when
 * these fail. FindDrives builds the top level of the tree, GetSubDirs fills in child folders on
 * demand, and AddFilesToView turns a selected node into list items, rebuilding the icon lists that
 * ImagesSmall exposes. Nodes map back to disk paths in two ways: a node with a null Tag derives
 * its path from FullPath through LogPath, while a tagged node keeps the full path in Name.
 * GetTheFiles does the pattern matching for file lists and for choosing which drive subfolders to
 * show.
 */
using System;
using System.IO;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Win32;
using Torvolio.PrilaZo.Drawing;
using Torvolio.CyGUI;

namespace Torvolio.PlugIns.Converter
{
	public class FileHandler
	{
		private readonly ShellIcons shellIcon;
		/// <summary>
		/// Replaced with a new list, together with readIconsLarge, on each AddFilesToView call, so
		/// a reference taken earlier stops matching the view.
		/// </summary>
		private ImageList readIconsSmall = null;
		private ImageList readIconsLarge = null;
		/// <summary>
		/// Holds every logical drive while FindDrives runs, then only the drives it kept.
		/// </summary>
		private string[] drives;

		public FileHandler()
		{
			shellIcon = new ShellIcons();
		}

		public ImageList ImagesSmall
		{
			get { return readIconsSmall;}
			set{readIconsSmall = value;}
		}

		public ShellIcons ShellIcon
		{
			get{return shellIcon;}
		}

		/// <summary>
		/// Takes a byte count as text and returns it in MB, or in GB once above 1024 MB, rounded to
		/// one decimal. Example: "2147483648" / 1048576 = 2048 MB, which is over 1024, so the
		/// result is 2 plus the GB label. Text that does not convert gives 0 plus the MB label.
		/// </summary>
		private string getDisplaySize(string sSize)
		{
			decimal number;
			try{number = Convert.ToDecimal(sSize);}
			catch{number = 0;}
			number = number/(1024*1024);
			if (number > 1024)
			{
				number = number/1024;
				return Decimal.Round(number,1).ToString() + " " + ResourceHelper.GetString("strGB");

			}
			return Decimal.Round(number,1).ToString() + " " + ResourceHelper.GetString("strMB");

		}

		/// <summary>
		/// Builds a flag string in the fixed order a, s, h, r. For example, a read-only archived
		/// file gives "ar", and an entry with none of the four gives "".
		/// </summary>
		private string getFileAttributes(FileSystemInfo fi)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder(5);
			if ((fi.Attributes & FileAttributes.Archive) == FileAttributes.Archive)
			{
				sb.Append("a");
			}
			if ((fi.Attributes & FileAttributes.System) == FileAttributes.System)
			{
				sb.Append("s");
			}
			if ((fi.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
			{
				sb.Append("h");
			}
			if ((fi.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
			{
				sb.Append("r");
			}
			return sb.ToString();
			
		}

		/// <summary>
		/// Returns an icon index into shell32.dll, which AddFilesToView uses for drive entries. The
		/// selected flag picks the second value of each pair, and drive types not listed fall back
		/// to the same pair as fixed drives.
		/// </summary>
		private int GetDriveImageIndex(string drive, bool selected)
		{
			Kernel32Api.DriveType type = Kernel32Api.GetDriveType(drive);
			
			switch(type)
			{
				case Kernel32Api.DriveType.Removable:
					if (selected)
						return 6;
					else
						return 4;

				case Kernel32Api.DriveType.Fixed:
					if (selected)
						return 8;
					else
						return 5;

				case Kernel32Api.DriveType.Network:
					if (selected)
						return 9;
					else
						return 6;

				case Kernel32Api.DriveType.CDRom:
					if (selected)
						return 11;
					else
						return 8;

				case Kernel32Api.DriveType.Ram:
					if (selected)
						return 12;
					else
						return 9;

				default:
					if (selected)
						return 8;
					else
						return 5;

			}

		}

		/// <summary>
		/// Opens the file through the shell's default association. Any start failure is reduced to
		/// a warning box, and the Process object is disposed in every case.
		/// </summary>
		public void LaunchRegisteredFile(string fileName)
		{
			System.Diagnostics.Process p = new System.Diagnostics.Process();
			p.StartInfo.FileName = fileName;
			try
			{
				p.Start();
			}
			catch
			{
				MessageBox.Show(ResourceHelper.GetString("strExeFailed"), ResourceHelper.GetString("strConvertTitle"),
					MessageBoxButtons.OK, MessageBoxIcon.Warning );
			
			}
			finally
			{
				p.Dispose();
			}
		}

		/// <summary>
		/// Deletes files and directories, asking once for the whole batch when withMessage is set.
		/// A path that is not an existing file is treated as a directory and removed recursively.
		/// </summary>
		public void DeleteFiles(string[] fileNames, bool withMessage)
		{
			if (fileNames.Length == 0)
				return;

			string msg = null;

			if (withMessage)
			{
				// Several names share one generic question, while a single name is placed between
				// two resource fragments.
				if (fileNames.Length > 1)
				{
					msg = ResourceHelper.GetString("strConfirmDeleteMore");
				}
				else
				{
					msg = ResourceHelper.GetString("strConfirmDelete1") + Path.GetFileName(fileNames[0]) + ResourceHelper.GetString("strConfirmDelete2"); 
				}
			}
			DialogResult res = DialogResult.Yes;
			if (withMessage)
			{
				res = MessageBox.Show(msg, ResourceHelper.GetString("strConfDelTitle"),
					MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			}
			if (res == DialogResult.Yes)
			{
				for(int i=0;i<fileNames.Length;i++)
				{
                    if (File.Exists(fileNames[i]))
					{
						try
						{
							FileInfo fi = new FileInfo(fileNames[i]);
							// ReadOnly is the value 1 and is set here, so subtracting 1 clears
							// only that flag, letting Delete proceed.
							if ((fi.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
							{
								fi.Attributes = fi.Attributes - 1;
							}
							fi.Delete();
                            
						}
						catch(Exception ex)
						{
                            DialogResult rslt = MessageBox.Show(ResourceHelper.GetString("strDeletionFailed").Replace("%s", fileNames[i]) + ":\n" + ex.Message, ResourceHelper.GetString("strConverterName"),
                               MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning);
                            if (rslt == DialogResult.Retry)
							{
								// Retry calls this method again for the one path without a
								// confirmation box; Ignore moves on and Abort ends the loop.
								DeleteFiles(new string[] {fileNames[i]}, false);
                            }
                            else if (rslt == DialogResult.Abort)
							{
								break;
							}
						}
					}
					else
					{
						try
						{
							Directory.Delete(fileNames[i], true);
						}
						catch(Exception ex)
						{
                            DialogResult rslt = MessageBox.Show(ResourceHelper.GetString("strDeletionFailed").Replace("%s", fileNames[i]) + ":\n" + ex.Message, ResourceHelper.GetString("strConverterName"),
                               MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning);

                            if (rslt == DialogResult.Retry)
							{
								DeleteFiles(new string[] {fileNames[i]}, false);
							}
                            else if (rslt == DialogResult.Abort)
							{
								break;
							}
						}

					}
				}
			}
		}

		/// <summary>
		/// Despite the parameter order, this moves oldName to fileName. A path that is not an
		/// existing file is moved as a directory, and any failure gives a box and false.
		/// </summary>
		public bool RenameFile(string fileName, string oldName)
		{
			try
			{
				if (File.Exists(oldName))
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
        /// The types flags select drive kinds: [0] fixed, [1] removable and CD-ROM, [2] network.
        /// RAM and other kinds are never skipped. Each kept drive is returned and gets a node,
        /// unless a node with the same text already exists.
        /// </summary>
        public string[] FindDrives(TreeNode rootNode, string extensions, bool[] types)
        {
            ArrayList names = new ArrayList();

            drives = Directory.GetLogicalDrives();
            for (int i = 0; i < drives.Length; ++i)
            {
                // Turns a drive string such as "C:\" into "C:", the text used for nodes and for
                // the duplicate check.
                string drive = drives[i].Replace("\\", "");
                var driveType = Kernel32Api.GetDriveType(drives[i]);

                switch (driveType)
                    {
                        case Kernel32Api.DriveType.Removable:
                            if (!types[1])
                                continue;
                            break;

                        case Kernel32Api.DriveType.CDRom:
                            if (!types[1])
                                continue;
                            break;

                        case Kernel32Api.DriveType.Network:
                            if (!types[2])
                                continue;
                            break;

                        case Kernel32Api.DriveType.Fixed:
                            if (!types[0])
                                continue;
                            break;
                    }


                names.Add(drives[i]);

				// Set when rootNode already has a node for this drive, in which case the drive is
				// listed but its subfolders are not reloaded.
				bool addNew = false;
				for(int n=0;n<rootNode.Nodes.Count;n++)
				{
					if (rootNode.Nodes[n].Text == drive)
					{
						addNew = true;
						break;
					}
				}
				if (!addNew)
				{

					TreeNode node = rootNode.Nodes.Add(drive);
					node.Name = drive;
					node.ImageIndex = GetDriveImageIndex(drives[i], false);
					node.SelectedImageIndex = node.ImageIndex;
					node.Expand();
					try
					{
                        DirectoryInfo mydir = new DirectoryInfo(drives[i]);

						if (Directory.Exists(drives[i]))
                        {
							DirectoryInfo[] subDirs = null;
							try
							{
								subDirs = mydir.GetDirectories();
							}
							catch (Exception ex)
							{
								Logging.Log(this, ex);
								// Leaves the drive node without children and moves on to the next
								// drive.
								continue;
							}

							for (int k = 0; k < subDirs.Length; k++)
							{
                                // Hidden folders are skipped, and a folder is added only if it
                                // holds a matching file or the pattern is "*.*".
                                if (!IsSpecialFolder(subDirs[k]))
								{
									ArrayList files = GetTheFiles(extensions, subDirs[k].FullName);
									if ((files != null && files.Count > 0) || extensions == "*.*")
									{
										TreeNode node1 = node.Nodes.Add(subDirs[k].Name);
										node1.Name = subDirs[k].Name;
										node1.ImageIndex = 2;
										node1.SelectedImageIndex = 2;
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

			// The drives field is replaced with only the listed drives, in the same order as the
			// tree nodes this call adds.
			drives = (string[])names.ToArray(typeof(string));
			return drives;
		}

		/// <summary>
		/// Removes root children whose drive kind is now switched off, using the same types indexes
		/// as FindDrives. It never adds drives back, so turning a kind on again needs FindDrives.
		/// </summary>
		public void UpdateVisibleDrives(TreeNode rootNode, bool[] types)
		{
			for(int i=0;i<rootNode.Nodes.Count;i++)
			{
				var type = Kernel32Api.GetDriveType(rootNode.Nodes[i].Text);

                switch (type)
                {
                    case Kernel32Api.DriveType.Removable:
						if (!types[1])
						{
							rootNode.Nodes[i].Remove();
							// Remove shifts the next node into index i, so i is stepped back to
							// avoid skipping it.
							i--;
						}
						break;

					case Kernel32Api.DriveType.CDRom:
						if (!types[1])
						{
							rootNode.Nodes[i].Remove();
							i--;
						}
						break;

					case Kernel32Api.DriveType.Network:
						if (!types[2])
						{
							rootNode.Nodes[i].Remove();
							i--;
						}
						break;

					case Kernel32Api.DriveType.Fixed:
						if (!types[0])
						{
							rootNode.Nodes[i].Remove();
							i--;
						}
						break;
				}

			}
		}

		/// <summary>
		/// Adds a child node for each subfolder of upperNode's folder that lacks one, and
		/// optionally recurses into every subfolder.
		/// </summary>
		public void GetSubDirs(TreeNode upperNode, bool recursive, string extensions, bool dirFromNodeName)
		{
			try
			{
				TreeNode newNode = null;

				string path;
				// An untagged node gets its path from the tree text unless dirFromNodeName is set;
				// a tagged node or dirFromNodeName uses Name, which then has to hold the full
				// folder path.
				if (upperNode.Tag == null)
				{
					if (!dirFromNodeName)
					{
						path = LogPath(upperNode.FullPath) + System.IO.Path.DirectorySeparatorChar;
					}
					else
					{
						path = upperNode.Name;
					}
				}
				else
				{
					path = upperNode.Name;
				}
				
				DirectoryInfo mydir = new DirectoryInfo(path);

                if (mydir.Exists)
                {
					try
					{
						DirectoryInfo[] subDirs = mydir.GetDirectories();

						for (int i = 0; i < subDirs.Length; i++)
						{
							//check if there is already the wanted node
							TreeNode[] nodes;
							if (dirFromNodeName)
							{
								// With dirFromNodeName only direct children are compared by Text;
								// otherwise Find searches all descendants by Name, and the loop
								// below keeps only the one whose FullPath is directly under
								// upperNode.
								nodes = upperNode.Nodes.Cast<object>().Select(n => n as TreeNode).Where(b => b.Text == subDirs[i].Name).ToArray();
							}
							else
							{
								nodes = upperNode.Nodes.Find(subDirs[i].Name,true);
							}
							bool addNode = false;
							for(int n=0;n<nodes.Length;n++)
							{
								TreeNode node = nodes[n];
								if (dirFromNodeName)
								{
									if (subDirs[i].Name != node.Text)
										continue;
								}
								else
								{
									if (upperNode.FullPath + System.IO.Path.DirectorySeparatorChar + subDirs[i].Name != node.FullPath)
										continue;
								}
								newNode = node;
								addNode = true;
								break;
							}
							if (nodes.Length == 0 || !addNode)
							{
								newNode = upperNode.Nodes.Add(subDirs[i].Name);
								if (dirFromNodeName)
								{
									// The full path plus separator is stored in Name and the
									// parent's Tag is copied, so later calls on this node take the
									// Name branch for its path.
									newNode.Name = subDirs[i].FullName + Torvolio.PrilaZo.Configuration.CyConfig.DefaultPathSeparator;
									newNode.Tag = upperNode.Tag;
								}
								else
								{
									newNode.Name = newNode.Text;
								}
								newNode.ImageIndex = 2;
								newNode.SelectedImageIndex = 2;
							}
							if (recursive)
							{
								GetSubDirs(newNode, true, extensions, dirFromNodeName);
							}
						}
					}
					catch
					{
					}
                }
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}

		}

		/// <summary>
		/// Rebuilds the list view for selNode: an ".." entry when the node has a parent, one entry
		/// per child node, then the folder's matching files. It returns null when selNode is null
		/// or an error is logged. subDirIndex receives the number of folder entries, or -1 when
		/// there are none.
		/// </summary>
		public FileView AddFilesToView(TreeNode selNode, ListView view, ref int subDirIndex, string wildcard, string selectedItem)
		{
			try
			{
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
				return null;

            
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;


				string currentPath ;
				if (selNode.Tag == null)
				{
					currentPath = LogPath(selNode.FullPath) + System.IO.Path.DirectorySeparatorChar;
					
				}
				else
				{
					currentPath = selNode.Name;
				}
				// The node's selected icon changes from 2 to 3 once its contents have been shown.
				if (selNode.SelectedImageIndex == 2)
					selNode.SelectedImageIndex = 3;

            
				readIconsLarge = new ImageList();
				readIconsSmall = new ImageList();

				readIconsLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
				readIconsSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
				readIconsLarge.ImageSize = new Size(32,32);
				readIconsSmall.ImageSize = new Size(16,16);

				int x = 0;
				// Holds the index of the last image added to both lists, so each item points at
				// the image added just for it; the ".." entry, if any, takes 0.
				int imageConstant = -1;
				view.LargeImageList = readIconsLarge;
				view.SmallImageList = readIconsSmall;

				if (selNode.Parent != null)
				{
					Image smallImage = Torvolio.CyGUI.ResourceHelper.LoadBitmap("imgDirUp24x24");
					Image largeImage   = Torvolio.CyGUI.ResourceHelper.LoadBitmap("imgDirUp48x48");
					readIconsLarge.Images.Add(largeImage);
					readIconsSmall.Images.Add(smallImage);

					imageConstant += 1;

					ListViewItem ii1 = view.Items.Add("..");
					ii1.ImageIndex = imageConstant;

					x = 1;
				}
            
				for (int i = 0; i < selNode.Nodes.Count; i++)
				{
                    // IsDrive below checks the length of this path, so only a child whose text is
                    // a drive such as "C:" counts as a drive.
                    var fullPath = LogPath(selNode.Nodes[i].FullPath + System.IO.Path.DirectorySeparatorChar);
					DirectoryInfo di = new DirectoryInfo(fullPath);

					
					
					Image littleIcon;
					Image largeIcon;

					if (IsDrive(di))
					{
						int imgIndex = GetDriveImageIndex(selNode.Nodes[i].Text, true);
						largeIcon = IconUtils.IconToAlphaBitmap(ShellIcons.IconFromFile(System.IO.Path.Combine(System.Environment.SystemDirectory, "shell32.dll"), IconUtils.IconSize.ExtraLarge, imgIndex));
						littleIcon = IconUtils.IconToAlphaBitmap(ShellIcons.IconFromFile(System.IO.Path.Combine(System.Environment.SystemDirectory, "shell32.dll"), IconUtils.IconSize.Small, imgIndex));
					}
					else
					{
						littleIcon = Torvolio.CyGUI.ResourceHelper.LoadBitmap("imgFolder16x16");
						largeIcon = Torvolio.CyGUI.ResourceHelper.LoadBitmap("imgFolder48x48");
					}

					readIconsLarge.Images.Add(largeIcon);
					readIconsSmall.Images.Add((Image)littleIcon.Clone());

					imageConstant += 1;

					// The image index passed to Add is replaced by ImageIndex on the next line.
					ListViewItem li = view.Items.Add(selNode.Nodes[i].Text, i+x);
					li.ImageIndex = imageConstant;

					if (!IsDrive(di))
					{				
						li.SubItems.Add("");

						DateTime dt =  di.LastWriteTime;
					
						li.SubItems.Add(dt.ToShortDateString() + " " + dt.ToShortTimeString());

						li.SubItems.Add(getFileAttributes(di));
						view.Columns[2].Text = ResourceHelper.GetString("strChanged");
					}
					else
					{
						try
						{   
							// The text of child i, for example "C:", serves as the WMI device id.
							string name = selNode.Nodes[i].Text;
							//Get drive objects
							System.Management.ManagementObject objDrv = new System.Management.ManagementObject(@"win32_logicaldisk.deviceid=""" + name + @"""");
							// Size and FreeSpace come back null for a drive that is not ready, for
							// example an empty optical drive, and then show the not-ready text.
							objDrv.Get();
							//Get total size
							var physMemory = objDrv["Size"];
							//Convert size to a string
							if (physMemory != null)
							{
								li.SubItems.Add(getDisplaySize(physMemory.ToString()));
							}
							else
							{
								li.SubItems.Add(ResourceHelper.GetString("strDiskNotReady"));
							}
							//Get available space
							var freeSpace = objDrv["FreeSpace"];
							//Convert space to string
							if (freeSpace != null)
							{
								li.SubItems.Add(getDisplaySize(freeSpace.ToString()));
							}
							else
							{
								li.SubItems.Add(ResourceHelper.GetString("strDiskNotReady"));
							}
							view.Columns[2].Text =  ResourceHelper.GetString("strSpaceFree");
						}
						catch
						{
							li.SubItems.Add(ResourceHelper.GetString("strDiskNotReady"));
						}
					}
                
				}
				if (selNode.Nodes.Count > 0)
				{
					subDirIndex = selNode.Nodes.Count;
				}
				else
				{
					subDirIndex = -1;
				}
				ArrayList files = GetTheFiles(wildcard, currentPath);
				int selectedIndex = -1;

				// view.Tag keeps the FullPath of the previously shown node, so selectedItem is
				// selected again only when the same folder is shown again.
				string lastSelectedFolder = view.Tag == null ? string.Empty : view.Tag.ToString();

				view.Tag = selNode.FullPath;
				if (files != null)
				{
					int listIconIndex = readIconsLarge.Images.Count;
					int noImageIndex = 0;
					int icnCount = -1;
					foreach (string sFile in files)
					{
						icnCount += 1;

                        FileInfo fi = new FileInfo(sFile);

						ImageListUtils.AddIcon(IconUtils.GetFileIcon(System.IO.Path.GetExtension(sFile), IconUtils.IconSize.Small), readIconsSmall);
						ImageListUtils.AddIcon(IconUtils.GetFileIcon(System.IO.Path.GetExtension(sFile), IconUtils.IconSize.ExtraLarge), readIconsLarge);

						imageConstant += 1;

						// The image index passed to Add is again replaced by ImageIndex;
						// imageConstant moves on by one per file, matching the one small and one
						// large icon added for it.
						ListViewItem li = view.Items.Add(Path.GetFileName(sFile), (listIconIndex+icnCount-noImageIndex));
						li.ImageIndex = imageConstant;

						if (lastSelectedFolder == selNode.FullPath && System.IO.Path.GetFileName(sFile) == selectedItem)
						{
							view.SelectedIndices.Add(view.Items.Count-1);
							selectedIndex = view.Items.Count-1;
						}


						li.SubItems.Add(fi.Length.ToString());

						DateTime dt =  fi.LastWriteTime;

						li.SubItems.Add(dt.ToShortDateString() + " " + dt.ToShortTimeString());

						li.SubItems.Add(getFileAttributes(fi));
					}

				}
				return new FileView(currentPath, subDirIndex, selectedIndex);
            
			}
			catch(Exception ex)
			{
				Logging.Log(this, "AddFilesToView", ex.Message, LoggingType.Error);
			}
			finally
			{
				// Runs on every exit, including the early return for a null node.
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
			}
			
			return null;

		}

		/// <summary>
		/// Walks the tree along searchPath and loads each level with GetSubDirs, selecting and
		/// returning the node reached. It returns null when the path cannot be matched down to its
		/// last part.
		/// </summary>
		public TreeNode FindDirectory(TreeNode rootNode, string searchPath)
		{
			if (rootNode.Tag == null)
			{
                if (!Directory.Exists(searchPath) && !Directory.Exists(System.IO.Path.Combine(LogPath(rootNode.FullPath), searchPath)))
                    return null;
			}

			// Removing the trailing separator keeps Split from adding an empty last element.
			// Example: "C:\Data\" becomes "C:\Data" and then {"C:", "Data"}.
			if (searchPath[searchPath.Length-1] == System.IO.Path.DirectorySeparatorChar)
			{
				searchPath = searchPath.Remove(searchPath.Length-1,1);			
			}

			string[] directories = searchPath.Split(System.IO.Path.DirectorySeparatorChar);

			TreeNode current = null;

			foreach(TreeNode node in rootNode.Nodes)
			{
				// Comparison ignores case at each level. When a part has no matching child,
				// current stays on its parent, so the last-part check below fails unless the names
				// happen to match.
				if (node.Text.ToLower() == directories[0].ToLower())
				{
					current = node;
					for(int i=1;i<directories.Length;i++)
					{
						current.Nodes.Find(directories[i].ToLower(),false);
						if (current.Nodes.Count == 0)
						{
							GetSubDirs(current, false, "*.*", false);
						}
						if (current.Nodes.Count == 0)
						{
							return null;
						}
						GetSubDirs(current, false, "*.*", false);
						for(int j=0;j<current.Nodes.Count;j++)
						{
							if (current.Nodes[j].Text.ToLower() == directories[i].ToLower())
							{
								current = current.Nodes[j];
								break;
							}
						}
					}
				}
			}
            if (current != null && directories[directories.Length - 1].ToLower() == current.Text.ToLower())
            {
                rootNode.TreeView.SelectedNode = current;
                return current;
            }
            else
                return null;
        }

        /// <summary>
        /// Only the Hidden attribute counts here, so system folders without it are still shown.
        /// </summary>
        private static bool IsSpecialFolder(FileSystemInfo fsi)
        {
            return (fsi.Attributes & FileAttributes.Hidden) != 0;
        }

		/// <summary>
		/// A full name of two or three characters that contains a colon, such as "C:" or "C:\",
		/// counts as a drive root.
		/// </summary>
		public static bool IsDrive(FileSystemInfo fileSystemInfo)
		{
			return (fileSystemInfo.FullName.Length == 2 || fileSystemInfo.FullName.Length == 3) && fileSystemInfo.FullName.IndexOf(":") != -1;
		}

		/// <summary>
		/// Adds matching files from path and, depth first, from all its subfolders to files and
		/// returns the same list. Any exception stops the walk and returns what was gathered so
		/// far.
		/// </summary>
		public static ArrayList SubDirsAllFiles(ArrayList files, string extensions, string path)
		{
			try
			{
				if (Directory.Exists(path))
				{
					ArrayList dirFiles = GetTheFiles(extensions, path);
					files.AddRange(dirFiles);
					string [] dirList = Directory.GetDirectories(path);
					foreach (string dir in dirList)
					{			
						SubDirsAllFiles(files, extensions, dir);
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
		/// Removes the root node's label and the separator after it from a TreeNode.FullPath. For
		/// example, with a four-character label, "XXXX\C:\Data" loses its first 5 characters and
		/// becomes "C:\Data". A path no longer than that prefix is returned unchanged.
		/// </summary>
		public static string LogPath(string sFullPath)
		{
			int startpos = ResourceHelper.GetString("strRootNode").Length+1;
			if (startpos >= sFullPath.Length)
			{
				return sFullPath;
			}
			return sFullPath.Remove(0,startpos);
		}

		/// <summary>
		/// "C:\Data" becomes "C:\Data\", and a path that already ends in the separator is returned
		/// as is. An empty string throws.
		/// </summary>
		public static string AddPathSeperator(string path)
		{
            if (path[path.Length - 1] != System.IO.Path.DirectorySeparatorChar)
            {
                path += System.IO.Path.DirectorySeparatorChar;
            }
			return path;
		}

		/// <summary>
		/// Returns null when dir is missing, the read permission demand fails, or listing fails;
		/// otherwise it returns the files directly in dir, with no recursion.
		/// </summary>
		public static ArrayList GetTheFiles(string wildcard, string dir)
		{
		    if (!Directory.Exists(dir))
		        return null;
		    
		    System.Security.CodeAccessPermission requestPermissions = new System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Read, dir);
		    try
		    {
		        requestPermissions.Demand();
		    }
		    catch
		    {
		        return null;
		    }

		    ArrayList files = new ArrayList();
		    // Patterns are separated by ';', for example "*.jpg;*.png".
		    var list = new System.Collections.Generic.List<string>(wildcard.Split(';'));
			string[] fileList;
		    try
		    {
		        fileList = Directory.GetFiles(dir, "*.*");
		    }
		    catch
		    {
		        return null;
            }
		    
		    foreach (string file in fileList)

				{
				foreach(string ext in list)
				{
					// A file matches "*.*", a pattern equal to "*" plus its lowercased extension
					// (so patterns must be lowercase), or a pattern containing its lowercased
					// name. A file that matches several patterns is added once for each.
					if (ext == "*.*" ||
						ext == "*" + System.IO.Path.GetExtension(file).ToLower() ||
						ext.ToLower().Contains(System.IO.Path.GetFileName(file).ToLower())) 
					{
						files.Add(file);
					}
				}
				}

			return files;
		}

	}
}
