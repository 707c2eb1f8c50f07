// Stand-in for the shell's FolderItem object: a file or folder of the file system.
using System;

namespace Shell32
{
    public class FolderItem
    {
        internal FolderItem(string name, string path, bool isFolder, DateTime modifyDate)
        {
            this.name = name;
            this.path = path;
            this.isFolder = isFolder;
            this.modifyDate = modifyDate;
        }

        /// <summary>Gets the name of the item.</summary>
        public string Name
        {
            get { return this.name; }
        }

        /// <summary>Gets the full path of the item.</summary>
        public string Path
        {
            get { return this.path; }
        }

        /// <summary>Gets whether the item is a folder.</summary>
        public bool IsFolder
        {
            get { return this.isFolder; }
        }

        /// <summary>Gets whether the item can be hosted in the shell's browser frame (as the shell tells for
        /// items such as zip files; plain folders and files are not): this stand-in lists only plain folders
        /// and files, so never.</summary>
        public bool IsBrowsable
        {
            get { return false; }
        }

        /// <summary>Gets whether the item is part of the file system (always: this stand-in lists only it).</summary>
        public bool IsFileSystem
        {
            get { return true; }
        }

        /// <summary>Gets the time the item was last changed.</summary>
        public DateTime ModifyDate
        {
            get { return this.modifyDate; }
        }

        private readonly string name;
        private readonly string path;
        private readonly bool isFolder;
        private readonly DateTime modifyDate;
    }
}
