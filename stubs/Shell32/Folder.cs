// Stand-in for the shell's Folder object: a folder's title and its items (subfolders first,
// then files, each by name), or for "My Computer" the drives.
using System;
using System.Collections.Generic;
using System.IO;

namespace Shell32
{
    public class Folder
    {
        internal Folder(string title, string path)
        {
            this.title = title;
            this.path = path;
        }

        /// <summary>Gets the name of the folder shown to the user.</summary>
        public string Title
        {
            get { return this.title; }
        }

        /// <summary>Returns the items of the folder.</summary>
        public FolderItems Items()
        {
            List<FolderItem> items = new List<FolderItem>();

            if (this.path == null)
            {
                foreach (DriveInfo drive in DriveInfo.GetDrives())
                {
                    items.Add(new FolderItem(drive.Name, drive.RootDirectory.FullName, true, drive.RootDirectory.LastWriteTime));
                }
            }
            else
            {
                DirectoryInfo directory = new DirectoryInfo(this.path);
                if (directory.Exists)
                {
                    DirectoryInfo[] folders = directory.GetDirectories();
                    Array.Sort(folders, (a, b) => string.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase));
                    foreach (DirectoryInfo folder in folders)
                    {
                        items.Add(new FolderItem(folder.Name, folder.FullName, true, folder.LastWriteTime));
                    }

                    FileInfo[] files = directory.GetFiles();
                    Array.Sort(files, (a, b) => string.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase));
                    foreach (FileInfo file in files)
                    {
                        items.Add(new FolderItem(file.Name, file.FullName, false, file.LastWriteTime));
                    }
                }
            }

            return new FolderItems(items);
        }

        internal static Folder CreateDrives()
        {
            return new Folder("My Computer", null);
        }

        private readonly string title;
        private readonly string path;
    }
}
