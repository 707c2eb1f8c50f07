/*
 * Enumerates three shell item kinds: File, Folder and SpecialFolder.
 */
using System.IO;
using System.Security;

using Brivelin.CyMath;

namespace Brivelin.CyGUI.Controls
{
    // Internal enumeration ShellItemType
    internal enum ShellItemType
    {
        File,
        Folder,
        SpecialFolder,
    }
} 
