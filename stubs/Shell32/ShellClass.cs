// Stand-in for the shell automation object Shell32.ShellClass: NameSpace opens a folder of the
// file system (by path) or a special folder (by its ShellSpecialFolderConstants number).
using System;
using System.IO;

namespace Shell32
{
    public class ShellClass
    {
        /// <summary>The number of the "My Computer" folder, whose items are the drives.</summary>
        public const int Drives = 0x11;

        /// <summary>
        /// Returns the folder with the path passed, or the special folder with the number passed
        /// (an int or an enum); null when there is no such folder.
        /// </summary>
        public Folder NameSpace(object vDir)
        {
            if (vDir == null)
            {
                return null;
            }

            string path = vDir as string;
            if (path != null)
            {
                return Directory.Exists(path) ? new Folder(Path.GetFileName(path.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)) ?? path, path) : null;
            }

            int id = Convert.ToInt32(vDir);
            if (id == Drives)
            {
                return Folder.CreateDrives();
            }

            Environment.SpecialFolder specialFolder;
            switch (id)
            {
                case 0x00: specialFolder = Environment.SpecialFolder.Desktop; break;
                case 0x05: specialFolder = Environment.SpecialFolder.MyDocuments; break;
                case 0x06: specialFolder = Environment.SpecialFolder.Favorites; break;
                case 0x08: specialFolder = Environment.SpecialFolder.Recent; break;
                case 0x14: specialFolder = Environment.SpecialFolder.Fonts; break;
                case 0x15: specialFolder = Environment.SpecialFolder.Templates; break;
                case 0x22: specialFolder = Environment.SpecialFolder.History; break;
                case 0x27: specialFolder = Environment.SpecialFolder.MyPictures; break;
                case 0x28: specialFolder = Environment.SpecialFolder.UserProfile; break;
                default: return null;
            }

            string folderPath = Environment.GetFolderPath(specialFolder);
            return string.IsNullOrEmpty(folderPath) ? null : new Folder(specialFolder.ToString(), folderPath);
        }
    }
}
