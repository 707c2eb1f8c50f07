#define TRACE

using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Management;
using System.Security.Permissions;

using System.Windows.Forms;

using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Drawing;
using Brivelin.PrilaZo.Win32;

namespace Brivelin.PlugIns.Converter
{
    /// <summary>
    /// This provides actions which handle the files/folder in the view of the UltraFileView controll
    /// and the NodeCollection of the UltraFolderBrowserTree based on the UltraFileView control.
    /// </summary>
    public class FileHandler
    {
        private string[] drives;
        private ShellIcons gl;
        private ImageList images;
        private ImageList imagesSmall;
        
        /// <summary>
        /// Constructor
        /// </summary>
        public FileHandler()
        {
            gl = new ShellIcons();
        }

        /// <summary>
        /// Image list with 16x16 icons
        /// </summary>
        public ImageList ImagesSmall
        {
            get
            {
                return imagesSmall;
            }
            set
            {
                imagesSmall = value;
            }
        }

        /// <summary>
        /// Used to convert small system icons to display images
        /// </summary>
        public ShellIcons ShellIcon 
        {
            get {return this.gl;}
        }

        // formats the size of a memory device string( in bytes)
        private string FormatNumber(string s)
        {
            decimal dSize;
            //change bytes to MB
            try
            {
                // Text that cannot be parsed counts as 0 bytes and shows as "0 MB" rather than
                // throwing.
                dSize = Convert.ToDecimal(s);
            }
            catch
            {
                dSize = 0;
            }
            // 1048576 is 1024 * 1024, so this gives megabytes. For example, 5368709120 bytes is
            // 5120 MB, which is more than 1024, so it shows as 5.0 GB.
            dSize = dSize / 1048576; 

            //change above 1024 MB to GB
            if( dSize > 1024 )
            {
                dSize = dSize / 1024;
                return Decimal.Round( dSize, 1 ) + " " + ResourceHelper.GetString("strGB");
            }
            else
            {
                return Decimal.Round( dSize, 1 ) +" " + ResourceHelper.GetString("strMB"); 
            }
        }

        /// <summary>
        /// Builds a short flag string in the fixed order a, s, h, r. For example, a hidden
        /// read-only archive gives "ahr", and a file with none of these flags gives an empty
        /// string.
        /// </summary>
        private string GetAttributeString(FileSystemInfo File)
        {
            System.Text.StringBuilder builder1 = new System.Text.StringBuilder(5);
            if ((File.Attributes & FileAttributes.Archive) == FileAttributes.Archive)
            {
                builder1.Append("a");
            }
            if ((File.Attributes & FileAttributes.System) == FileAttributes.System)
            {
                builder1.Append("s");
            }
            if ((File.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
            {
                builder1.Append("h");
            }
            if ((File.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
            {
                builder1.Append("r");
            }
            return builder1.ToString();
        }

        private static bool IsHidden(FileSystemInfo File)
        {
            if ((File.Attributes & FileAttributes.Hidden) == 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns an index into the caller's icon source. The large and small sets are numbered
        /// differently, so the same drive type maps to different numbers for each. Any type not
        /// listed here uses the fixed-disk values.
        /// </summary>
        private int GetIconIndex( String drive, bool small)
        {
            Kernel32Api.DriveType dType = Kernel32Api.GetDriveType(drive);
            switch(dType)
            {
                case Kernel32Api.DriveType.CDRom:
                    if(!small)
                        return 8;
                    else
                        return 11;
                case Kernel32Api.DriveType.Fixed:
                    if(!small)
                        return 5;
                    else
                        return 8;
                case Kernel32Api.DriveType.RamDisk:
                    if(!small)
                        return 9;
                    else
                        return 12;
                case Kernel32Api.DriveType.Network:
                    if(!small)
                        return 6;
                    else
                        return 9;
                case Kernel32Api.DriveType.Removable:
                    if(!small)
                        return 4;
                    else
                        return 6;
                default:
                    if(!small)
                        return 5;
                    else
                        return 8;
            }
        }

        /// <summary>
        /// Open/Execute a file.
        /// </summary>
        /// <param name="fileName"></param>
        public void LaunchRegisteredFile(string fileName)
        {
            Process p = new Process();
            p.StartInfo.FileName = fileName;
            try
            {
                p.Start();
            }
            catch
            {
                MessageBox.Show( ResourceHelper.GetString("strExeFailed"), ResourceHelper.GetString("strConvertTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning );
            }
            finally
            {
                p.Dispose();
            }
        }

        /// <summary>
        /// Deletes files or a folder
        /// </summary>
        /// <param name="fileNames">Files which shall be deleted. It's a sequence of file paths</param>
        /// <param name="withMessage">Should the confirm message box being shown?</param>
        public void DeleteFiles(string[] fileNames, bool withMessage)
        {
			// An empty list returns at once, so no confirmation box is shown.
			if (fileNames.Length == 0)
			{
				return;
			}

            string sMessage = null;

            if (withMessage)
            {
                if (fileNames.Length > 1)
                {
                    sMessage = ResourceHelper.GetString("strConfirmDeleteMore");				
				}
				else
				{
					sMessage = ResourceHelper.GetString("strConfirmDelete1") + Path.GetFileName(fileNames[0]) + ResourceHelper.GetString("strConfirmDelete2");
				}
			}
				
			// Without a prompt the answer defaults to Yes, so a call with withMessage set to false
			// deletes straight away.
			DialogResult dialogResult = DialogResult.Yes;
			if (withMessage)
			{
				dialogResult = MessageBox.Show(sMessage, ResourceHelper.GetString("strConfDelTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			}

			if (dialogResult == DialogResult.Yes)
			{
				for (int i = 0; i < fileNames.Length; i++)
				{
					//	Deletes a file
					if (File.Exists (fileNames[i]) == true)
					{
						try
						{
							FileInfo fileInfo = new FileInfo(fileNames[i]);
							// FileInfo.Delete fails on read-only files, so the flag is cleared
							// first.
							if ((fileInfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
							{
								fileInfo.Attributes = fileInfo.Attributes & ~FileAttributes.ReadOnly;
							}
                            fileInfo.Delete ();
						}
						catch(Exception e)
						{
							DialogResult x = MessageBox.Show( ResourceHelper.GetString("strDeletionFailed").Replace("%s", fileNames[i]) + ":\n" + e.Message, ResourceHelper.GetString("strConverterName"), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning );
							if(x == DialogResult.Retry)
							{
								// A retry calls this method again for the single path without a
								// prompt. If the retry fails, a new Abort/Retry/Ignore box
								// appears, and choosing Abort there stops only that retry, not
								// this outer loop.
								DeleteFiles(new String[]{fileNames[i]}, false);
								continue;
							}
							else if(x == DialogResult.Abort)
							{
								// Abort stops the whole batch. Paths already deleted stay deleted.
								break;
							}
							continue;
						}	
					}
					else
					{
						try
						{
							Directory.Delete ( fileNames[i], true );
						}
						catch(Exception e)
						{
							DialogResult x = MessageBox.Show( ResourceHelper.GetString("strDeletionFailed").Replace("%s", fileNames[i]) + ":\n" + e.Message, ResourceHelper.GetString("strConverterName"), MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Warning );
							if(x == DialogResult.Retry)
							{
								DeleteFiles(new string[]{fileNames[i]}, false);
								continue;
							}
							else if(x == DialogResult.Abort)
							{
								break;
							}
							continue;
						}	
					}
				} 
			}
        }

        /// <summary>
        /// Rename a file.
        /// </summary>
        /// <param name="fileName">The new name</param>
        /// <param name="oldName">The old name</param>
        /// <returns>A value indicates whether this action succeed.</returns>
        public bool RenameFile(string fileName, string oldName)
        {
            try
            {   
                // A source that is not an existing file is moved as a folder. If it is neither,
                // Directory.Move throws and the method returns false.
                if (File.Exists(oldName))
                {
                    File.Move(oldName, fileName);
                }
                else
                {
                    Directory.Move(oldName,fileName);
                }
            }
            catch
            {
                MessageBox.Show( ResourceHelper.GetString("strRenameFailed") );
                return false;
            }

            return true;
        }

        /// <summary>
        /// Finds the available drives and adds them to the tree node collection.
        /// </summary>
        /// <param name="rootNode">In this instance, this is 'Computer' node.</param>
        /// <param name="extensions">Defines the wild cards of the files to show</param>
        public string[] FindDrives(TreeNode rootNode, string extensions, bool[] types)
        {
            ArrayList usedDrives = new ArrayList();
            drives = Directory.GetLogicalDrives();
            for (int i = 0; i < drives.Length; i++)
            {
                // The tree text is the drive without its backslash, for example "C:\" becomes
                // "C:". It also serves as the node Name used for lookups.
                string sName = drives[i].Replace("\\", "");
                switch(Kernel32Api.GetDriveType(drives[i]))
                {
                    case Kernel32Api.DriveType.CDRom: 
						if (types[1] == false)
						{
							continue;
						}
						break;
                    case Kernel32Api.DriveType.Network: 
						if (types[2] == false)
						{
							continue;
						}
						break;
                    case Kernel32Api.DriveType.Fixed: 
						if (types[0] == false)
						{
							continue;
						}
						break;
                    case Kernel32Api.DriveType.Removable: 
						if (types[1] == false)
						{
							continue;
						}
						break;
                }
                
                // Only drives that pass the type filter are returned and kept in drives, which
                // AddFilesToView later indexes.
                usedDrives.Add(drives[i]);
                
                //  Checks if the drive has been added to the folder browser tree yet.
				bool foundDriveNode = false;
                foreach (TreeNode node in rootNode.Nodes )
                {
                    //  Ok, we have the drive node.
                    if (node.Text == sName)
                    {
                        foundDriveNode = true;
                        break;
                    }
                }                    

                //  We need to add the drive and its sub folders to the folder browser tree.
				if (foundDriveNode == false)
				{
					TreeNode driveNode = rootNode.Nodes.Add ( sName );
					driveNode.Name = sName;
					driveNode.ImageIndex = this.GetIconIndex(drives[i], false);
					driveNode.SelectedImageIndex = driveNode.ImageIndex;
					driveNode.Expand();

					DirectoryInfo RootDir = new DirectoryInfo ( drives[i] );
					if (System.IO.Directory.Exists(drives[i]))
					{
						DirectoryInfo[] subDirs = RootDir.GetDirectories();
						for (int j = 0; j < subDirs.Length; j ++)
						{
							if (!IsHidden(subDirs[j]))
							{
								ArrayList files = FileHandler.GetTheFiles(extensions, subDirs[j].FullName);
								// When a filter is set, only a top-level folder whose own files
								// match gets a node. Files in deeper subfolders are not counted.
								if ((files != null && files.Count > 0) || (extensions == "*.*"))
								{
									TreeNode directoryNode = driveNode.Nodes.Add ( subDirs[j].Name );
									directoryNode.Name = subDirs[j].Name;
									directoryNode.ImageIndex = 2;
									directoryNode.SelectedImageIndex = 2;
								}
							}
						}
					}
				}
			}        
			rootNode.Expand();
			this.drives = (string[])usedDrives.ToArray(typeof(string));
			return this.drives;
        }

		/// <summary>
		/// Updates the visible drives
		/// </summary>
		/// <param name="rootNode">In this instance, this is 'Computer' node.</param>
		/// <param name="types">If a drive type should be visible, indexes are the following: 0 fixed-disk, 1 removable, 2 network</param>
		public void UpdateVisibleDrives(TreeNode rootNode, bool[] types)
		{
			for (int i = 0; i < rootNode.Nodes.Count; i++)
			{
				// Node text is the drive without its backslash, for example "C:", and that is what
				// is passed to the drive-type query.
				switch(Kernel32Api.GetDriveType(rootNode.Nodes[i].Text))
				{
					case Kernel32Api.DriveType.Removable: 
					case Kernel32Api.DriveType.CDRom: 
						if (types[1] == true)
						{
							continue;
						}
						rootNode.Nodes[i].Remove ();
						// Removing a node shifts the later nodes down by one, so the index steps
						// back to avoid skipping the next node.
						i--;
						continue;
					case Kernel32Api.DriveType.Network: 
						if (types[2] == true)
						{
							continue;
						}
						rootNode.Nodes[i].Remove ();
						i--;
						continue;
					case Kernel32Api.DriveType.Fixed: 
						break;
					// Drives of other types are never removed here.
					default:
						continue;
				}
				if (types[0] == false)
				{
					rootNode.Nodes[i].Remove ();
					i--;
				}
			}
		}

        /// <summary>
        /// Puts the sub folders of the given node to the CmnFolderBrowserTreeNodeCollection
        /// </summary>
        /// <param name="upperNode">The node which contains(or should contain) the sub folders</param>
        /// <param name="recursive">Determines whether the method should get also the sub folders of the sub folders etc.</param>
        /// <param name="extensions">Defines the wild cards of the files to show</param>
        public void GetSubDirs(TreeNode upperNode, bool recursive, string extensions)
		{
            TreeNode newnode = null;
            // The directory separator at the end is needed, some systems
            // do not accept the path without it.
            DirectoryInfo ParentFolder = new DirectoryInfo(LogPath(upperNode.FullPath) + Path.DirectorySeparatorChar);
            if (ParentFolder.Exists)
            {
                try
                {
                    DirectoryInfo[] subFolders = ParentFolder.GetDirectories();
                    for (int i = 0; i < subFolders.Length; i++)
                    {
                        // Ok, we need to identify the subfolder node, if it exists.
                        TreeNode[] subFoldersNodes = upperNode.Nodes.Find(subFolders[i].Name, true);
                        bool bFound = false;
                        for (int j = 0; j < subFoldersNodes.Length; j++)
                        {
                            TreeNode currentSubFolderNode = subFoldersNodes[j];
                            if (upperNode.FullPath + Path.DirectorySeparatorChar + subFolders[i].Name == currentSubFolderNode.FullPath)
                            {
                                newnode = currentSubFolderNode;
                                bFound = true;
                                break;
                            }
                        }
						if (subFoldersNodes.Length == 0 || !bFound)
						{
							newnode = upperNode.Nodes.Add(subFolders[i].Name);
							newnode.Name = newnode.Text;
							newnode.ImageIndex = 2;
							newnode.SelectedImageIndex = 2;
						}
                        if (recursive)
                        {
                            this.GetSubDirs(newnode, true, extensions);
                        }
                    }
                }
                catch
                {                
                }
            }            
        }


		/// <summary>
		/// Adds the files of the selected directory node to the UltraFileView.
		/// </summary>
		/// <param name="selNode">The selected directory node</param>
		/// <param name="view">The file view which contains the files.</param>
		/// <param name="subDirIndex">Is set to the number of sub directories regarding the 'files' of this list, otherwise -1.</param>
		/// <param name="wildcard">Sets which files can be shown</param>
		/// <param name="selectedItem">The name of the file which shall be selected again.</param>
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
					view.Columns[0].Text =  ResourceHelper.GetString("strFile");
				}

                if(selNode == null)
                {
                    return null;
                }


                Cursor.Current = Cursors.WaitCursor;

                String currentPath = LogPath(selNode.FullPath) + Path.DirectorySeparatorChar;

                // Show folder as webfolder.
                if (selNode.SelectedImageIndex == 2)
                {
                    selNode.SelectedImageIndex = 3;
                }

                this.images = new ImageList();
                //  We need two image lists which contains all the image indices of the UltraFileView.
				images.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
				imagesSmall = new ImageList();
				imagesSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
				images.ImageSize = new Size(32, 32);
                imagesSmall.ImageSize = new Size(16, 16);
                // used to ommit references to the accumulating number of images
                // in a list to calculate image indices.
                int imageOffset = 0;
                // we work with one more zero-based index for the icon images, modify the item.imageIndex
                int LargeImageIndex = -1;				
                
				view.LargeImageList = this.images;
				view.SmallImageList = this.imagesSmall;

                //We need a ".." when we are not in the root folder.
                if(selNode.Parent != null)
                {
                    Image iSm =(Image)IconUtils.IconToAlphaBitmap(IconUtils.GetFolderIcon(IconUtils.IconSize.Small));
                    Image iLarge =(Image)IconUtils.IconToAlphaBitmap(IconUtils.GetFolderIcon(IconUtils.IconSize.Large));
                    images.Images.Add(iLarge);
                    imagesSmall.Images.Add(iSm);
                    LargeImageIndex++;
					ListViewItem parentItem = view.Items.Add("..");
					parentItem.ImageIndex = LargeImageIndex;
                    imageOffset = 1;
                }
                //  Does a directory node has subdirs?
                for (int i = 0; i < selNode.Nodes.Count;  i++ )
                {
                    DirectoryInfo aDir = new DirectoryInfo(LogPath(selNode.Nodes[i].FullPath+Path.DirectorySeparatorChar));
					if (IsDrive(aDir))
					{
						Icon iSm;
						Icon iLarge;
						int index;
						index = this.GetIconIndex(selNode.Nodes[i].Text, true);
						iSm = ShellIcons.IconFromFile(Path.Combine(Environment.SystemDirectory, "shell32.dll"), IconUtils.IconSize.Small, index); 
						iLarge = ShellIcons.IconFromFile(Path.Combine(Environment.SystemDirectory, "shell32.dll"), IconUtils.IconSize.Large, index);
						images.Images.Add((Image)IconUtils.IconToAlphaBitmap(iLarge));
						imagesSmall.Images.Add((Image)IconUtils.IconToAlphaBitmap(iSm));
					}
					else
					{
						Image iSm =(Image)IconUtils.IconToAlphaBitmap(IconUtils.GetFolderIcon(IconUtils.IconSize.Small));
						Image iLarge =(Image)IconUtils.IconToAlphaBitmap(IconUtils.GetFolderIcon(IconUtils.IconSize.Large));
						images.Images.Add(iLarge);
						imagesSmall.Images.Add((Image)iSm.Clone());
					}

                    // One image pair is added per subfolder before this increment, so
                    // LargeImageIndex equals the index of the image just added. For example, with
                    // ".." present the first subfolder gets index 1.
                    LargeImageIndex++;
					ListViewItem listItem = view.Items.Add(selNode.Nodes[i].Text, i + imageOffset);                    
					listItem.ImageIndex = LargeImageIndex;
					if (IsDrive(aDir))
					{
						try
						{
							// The node text is the drive without its backslash, for example "C:",
							// the form the WMI deviceid key expects.
							string sNum =  selNode.Nodes[i].Text;
							ManagementObject disk = new ManagementObject("win32_logicaldisk.deviceid=" + '\"' + sNum + '\"');
							// Get() loads the disk's properties; Size and FreeSpace come back null
							// when the drive holds no media, and the "not ready" text is shown
							// instead.
							disk.Get();
							object oTemp = disk["Size"];
							if(oTemp != null)
							{
								listItem.SubItems.Add( this.FormatNumber( oTemp.ToString() ) );
							}
							else
							{
								listItem.SubItems.Add( ResourceHelper.GetString("strDiskNotReady") );
							}
							oTemp = disk["FreeSpace"];
							if(oTemp != null)
							{
								listItem.SubItems.Add( this.FormatNumber( oTemp.ToString() ) );
							}
							else
							{
								listItem.SubItems.Add( ResourceHelper.GetString("strDiskNotReady") );
							}
							view.Columns[2].Text = ResourceHelper.GetString("strSpaceFree");
						}
						catch
						{
							listItem.SubItems.Add( ResourceHelper.GetString("strDiskNotReady") );
						}
					}
					else
					{
						listItem.SubItems.Add( "" );
						DateTime createTime = aDir.LastWriteTime;
						listItem.SubItems.Add( createTime.ToShortDateString() + " " + createTime.ToShortTimeString() );
						listItem.SubItems.Add( GetAttributeString( aDir ) );
						view.Columns[2].Text = ResourceHelper.GetString("strChanged");
					}
                }

                if(selNode.Nodes.Count > 0)
                    subDirIndex = selNode.Nodes.Count;
                else
                {
                    // no subdirs
                     subDirIndex = -1;
                }

                ArrayList found = FileHandler.GetTheFiles(wildcard, currentPath);
                int itemToSelectInNewView = -1;

                // If we are currently changing to a folder (the current tag is the selected Node's Fullpath)
                // then we must try to select the item we had previously selected in our new folder.
                string LastCurrentLoadedFolder = view.Tag == null ? String.Empty : view.Tag.ToString();
                view.Tag = selNode.FullPath;

                if(found != null)
                {
                    // File images start after the images already added for ".." and the
                    // subfolders. For example, with ".." and three subfolders, the first file's
                    // image is index 4.
                    int startIndex = this.images.Images.Count;
                    int tempIndex1 = 0;
                    // added index to an ListViewItem, ile there is no sub dir
                    int imageIndex = -1;
                    // we work with one more zero-based index for the icon images, modify the item.imageIndex
                    foreach (string filePath in found)
                    {
                        // added index to an ListViewItem, ile there is no sub dir
                        imageIndex++;
                        FileInfo fInfo = new FileInfo(filePath);

                        // we need to add them seperately because the small images list has its own image index
                        // counter which has to start from zero
						ImageListUtils.AddIcon(IconUtils.GetFileIcon
							(Path.GetExtension (filePath), IconUtils.IconSize.Small), imagesSmall);
                        ImageListUtils.AddIcon(IconUtils.GetFileIcon
                            (Path.GetExtension (filePath), IconUtils.IconSize.Large), images);

                        LargeImageIndex++;
                        ListViewItem fileItem = view.Items.Add(Path.GetFileName(filePath),
                            startIndex + imageIndex - tempIndex1);
                        fileItem.ImageIndex = LargeImageIndex;
                        // Matching compares the bare file name exactly, so it is case sensitive.
                        if(LastCurrentLoadedFolder == selNode.FullPath && Path.GetFileName(filePath) == selectedItem)
                        {
                            view.SelectedIndices.Add(view.Items.Count - 1);
                            itemToSelectInNewView = view.Items.Count - 1;
                        }

                        fileItem.SubItems.Add( fInfo.Length.ToString() );
                        fileItem.SubItems.Add( fInfo.LastWriteTime.ToShortDateString() + " " + fInfo.LastWriteTime.ToShortTimeString() );
						fileItem.SubItems.Add( GetAttributeString( fInfo ) );
                    }
                }

                // The selection index is -1 when the folder changed or the name was not found.
                return new FileView(currentPath, subDirIndex, itemToSelectInNewView);
            }
            catch(Exception ex)
            {
                Logging.Log(this, "AddFilesToView", ex.Message, LoggingType.Error);
                return null;
            }
            finally
            {                
                Cursor.Current = Cursors.Default;
            }
        }


        /// <summary>
        /// Gets a treenode of a directory path
        /// base from 'Computer', in which the NodeCollection of a UltraFolderBrowserTree are based on.
        /// </summary>
        /// <param name="rootNode">In this instance, this is 'Computer' node.</param>
        /// <param name="searchPath">The path to the wanted node, you can use short forms like '..\'</param>
        /// <returns></returns>
        public TreeNode FindDirectory(TreeNode rootNode, string searchPath)
        {
            // Check if the path exists
            
            if(!Directory.Exists(searchPath) &&
                !Directory.Exists(Path.Combine(LogPath(rootNode.FullPath), searchPath)))
            {
                return null;
            }
            // A path of length zero throws here, so callers must pass a non-empty path.
            if (searchPath[searchPath.Length - 1] == Path.DirectorySeparatorChar)
                searchPath = searchPath.Remove(searchPath.Length - 1, 1);

            //Use the full path to find the tree node

            string[] parse_Dirs = searchPath.Split(Path.DirectorySeparatorChar);

            TreeNode findDirectory = null;
            foreach(TreeNode rootNodeSubNode in rootNode.Nodes)
            {
                if (rootNodeSubNode.Text.ToLower() == parse_Dirs[0].ToLower())
                {
                    findDirectory = rootNodeSubNode;

                    // A segment with no matching child leaves the search on the deepest node
                    // found. The check on the last segment below catches that case.
                    for(int i = 1; i < parse_Dirs.Length; i++)
                    {
                        for(int j = 0; j < findDirectory.Nodes.Count; j++)
                        {
                            if(findDirectory.Nodes[j].Text.ToLower() == parse_Dirs[i].ToLower())
                            {
                                findDirectory = findDirectory.Nodes[j];
                                break;
                            }
                        }
                    }
                    break;
                }
            }

            if (findDirectory != null && parse_Dirs[parse_Dirs.Length-1].ToLower() == findDirectory.Text.ToLower())
            {
                rootNode.TreeView.SelectedNode = findDirectory;
                return findDirectory;
            }
            else
            {
                // We need to load all parents of the nonexisting node
                string[] seperatedPaths = searchPath.Split(Path.DirectorySeparatorChar);
                if (seperatedPaths.Length < 3)
                {
                    return null;
                }
				// This needs at least two segments. It loads from the first-level folder under the
				// drive, for example "C:\Data" for "C:\Data\A\B".
				string searchDir = AddPathSeperator (seperatedPaths[0]) + seperatedPaths[1];
                TreeNode lastWhoWeNeedHelp = FindDirectory(rootNode.TreeView.Nodes[0], searchDir);
                if (lastWhoWeNeedHelp != null)
                {
                    GetSubDirs (lastWhoWeNeedHelp, true, "*.*");
                    findDirectory = FindDirectory(rootNode.TreeView.Nodes[0], searchPath);
                    rootNode.TreeView.SelectedNode = findDirectory;
                    // This keeps loading subfolders until the node exists in a tree. It ends once
                    // a node is found or no node is selected to load from.
                    while((findDirectory == null || findDirectory.TreeView == null) && rootNode.TreeView.SelectedNode != null)
                    {
                        GetSubDirs(rootNode.TreeView.SelectedNode, true, "*.*");
                        findDirectory = FindDirectory(rootNode.TreeView.Nodes[0], searchPath);
                        rootNode.TreeView.SelectedNode = findDirectory;
                    }
                }
                return findDirectory;
            }

            

        }

        /// <summary>
        /// Gets a value indicating whether the given FileSystemInfo is a drive.
        /// </summary>
        /// <param name="fileSystemInfo">The file to check</param>
        public static bool IsDrive(FileSystemInfo fileSystemInfo)
        {
            // Drive roots are "C:" or "C:\", so a length of 2 or 3 that contains a colon counts as
            // a drive.
            if (fileSystemInfo.FullName.Length == 2 ||
                fileSystemInfo.FullName.Length == 3)
            {
                if(fileSystemInfo.FullName.IndexOf(":") != -1)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Gets all sub folders containing at least one file of given extension.
        /// Use to following wildexp 'dbf' if you're looking for 'note.dbf' or choose
        /// '*.*' to entirely get the subfolders.
        /// </summary>
        /// <param name="files">An initialized arraylist to collect the files found.</param>
        /// <param name="extensions">The wildexp for files.</param>
        /// <param name="path">The current directory to search for files.</param>
        /// <returns></returns>
        public static ArrayList SubDirsAllFiles(ArrayList files, string extensions, string path)
        {
            try
            {
                if (Directory.Exists(path))
                {
                    // any files exist?
                    ArrayList tempFiles = FileHandler.GetTheFiles(extensions, path);
                    // GetTheFiles returns null when the folder is unreadable. In that case the
                    // foreach throws, and the catch returns what has been collected so far, which
                    // also skips the subfolders.
                    foreach (String file in tempFiles)
                    {
                        files.Add(file);
                    }
                    // if we are in here, we can access the current folder contents...
                    string[] allSubDirs = Directory.GetDirectories(path);
                    foreach (String subDir in allSubDirs)
                    {
                        SubDirsAllFiles(files, extensions, subDir);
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
        /// Gets a path which can be used to find a node, starting from the root node of a TreeNode or TreeView.
        /// </summary>
        /// <param name="sFullPath">The original node path which is retreived using the TreeNode.FullPath property.</param>
        public static string LogPath(string sFullPath)
        {
            // this will be inaccurate for a localized 'computer' entry, such as the default russian one.
            int index = ResourceHelper.GetString("strRootNode").Length + 1;
            if (index < sFullPath.Length)
                return sFullPath.Remove(0, index);
            else
                return sFullPath;
        }


		public static string AddPathSeperator (string path)
		{
			// An empty path throws here.
			if (path[path.Length - 1] != Path.DirectorySeparatorChar)
			{
				path += Path.DirectorySeparatorChar;
			}
			return path;
		}


		/// <summary>
        /// Gets the files which have the given extensions in a given directory
        /// </summary>
        /// <param name="wildcard">Defines the searched extensions. You can seperate many extensions with an ';'.</param>
        /// <param name="dir">The directory which should be checked.</param>
        /// <returns>An ArrayList with the path of the found files, Null if you do not have permission for that.</returns>
        public static ArrayList GetTheFiles(string wildcard, string dir)
        {
            if(!Directory.Exists(dir))
                return null;
            // A failed permission demand returns null, the same result as a missing folder.
            FileIOPermission per = new FileIOPermission(FileIOPermissionAccess.Read, dir);
            try
            {
                per.Demand();
            }
            catch
            {
                return null;
            }
            ArrayList files = new ArrayList();
            // Each entry must be "*.*" or "*" followed by an extension, for example "*.txt;*.csv".
            // The comparison is case sensitive, and files without an extension match only "*.*".
            List<String> all_Wildcards = new List<string>(wildcard.Split(';'));
			try
			{
				foreach (String path in Directory.GetFiles(dir, "*.*"))
				{
					if (all_Wildcards.Contains("*.*") || all_Wildcards.Contains("*" + System.IO.Path.GetExtension(path)))
					{
						files.Add(path);
					}
				}
			}
			catch
			{
				// Maybe we have not enough rights here... and catching exceptions like this can kill your performance
				// anyway, we handle this as NOT found, to not harm the app
				return null;
			}
			return files;
        }
    }

    /// <summary>
    /// Provides some informations of the current view.
    /// </summary>
    public class FileView
    {
        private TreeNode path;
        private string currentPath;
        private int subIndex;
        private int selectedIndex;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="currentPath">Current path</param>
        /// <param name="subIndex">Index of a Sub folder</param>
        public FileView(string currentPath, int subIndex, int selectedIndex)
        {
            
            this.currentPath = currentPath;
            this.subIndex = subIndex;
            this.selectedIndex = selectedIndex;
        }
   
        /// <summary>
        /// The current folder node
        /// </summary>
        public TreeNode CurrentNode
        {
            // This is never set by the constructor, so it stays null until a caller assigns it.
            get { return path; }
            set { path = value; }
        }

        /// <summary>
        /// The path of the current directory
        /// </summary>
        public string Path
        {
            get { return currentPath; }
        }

        /// <summary>
        /// Sub Directories. -1 if there isn't sub folders, otherwise the index.
        /// </summary>
        public int SubDirIndex
        {
            get { return subIndex; }
        }

        /// <summary>
        /// Selection helper. Saves the index of the file name(!) which you previously selected.
        /// You don't need that to get only the name
        /// </summary>
        public int SelectedIndex
        {
            get { return selectedIndex; }
        }

    }
}
