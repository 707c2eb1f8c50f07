/*
 * Loads a fixed set of icons from the system's shell32.dll at small and large size once, in the
 * constructor, and serves them by position through GetIcon. The static helpers count and extract
 * icons from any file. When the requested index does not exist, they fall back to the icon
 * registered for the file's extension.
 */
using System;
using System.Drawing;
using System.IO;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Drawing;
using Torvolio.PrilaZo.Win32;

namespace Torvolio.PlugIns.Converter
{
  public class ShellIcons {
    public enum DefaultShellIcons {
      Unknown = 0,
      Executable,
      ClosedFolder,
      OpenedFolder,
      Floppy,
      Harddisk,
      NASOn,
      NASOff,
      Cdrom,
      Ramdisk,
      Computer,
      Desktop,
      UnknownDevice,

      ObjectPath,
      ObjectUserPath
    }

    internal enum Shell32Icons {
      Unsigned = 0,
      Executable = 2,
      Folder = 3,
      OpenFolder = 4,
      Floppy_144 = 6,
      Disk = 8,
      Network = 9,
      NoNetwork = 10,
      CD = 11,
      RamDisk = 12,
      Workplace = 15,
      Desktop = 34,
      UnknownDevice = 53
    }
    /// <summary>
    /// Both arrays are indexed by position in Shell32Icons, not by icon number: Folder sits at
    /// position 2 although its shell32 index is 3. bmShellK holds the large images and bmShellG the
    /// small ones.
    /// </summary>
    private Image[] bmShellK = new Image[Enum.GetValues(typeof(Shell32Icons)).Length];
    private Image[] bmShellG = new Image[Enum.GetValues(typeof(Shell32Icons)).Length];

    public ShellIcons() {
      string sShellIconLoc = Path.Combine(Environment.SystemDirectory, "shell32.dll");

      if (ShellIcons.IconsCount(sShellIconLoc) > 0) {
        int i = 0;
        foreach (Shell32Icons si32 in Enum.GetValues(typeof(Shell32Icons))) {
          bmShellG[i] = ShellIcons.LoadShellImage(sShellIconLoc, IconUtils.IconSize.Small, (int)si32);
          bmShellK[i++] = ShellIcons.LoadShellImage(sShellIconLoc, IconUtils.IconSize.Large, (int)si32);
        }
      } else {
        // With no icons found, the constructor logs the problem and throws, so no instance exists
        // without its images.
        Logging.Log(this, "ShellIcons()", "IconsCount is 0", LoggingType.Fatal);
        throw new Exception("Could not access Shell32.dll!");
      }
    }

    private static Image LoadShellImage(string fileName, IconUtils.IconSize size, int index) {
      // Only icons extracted from the file by index are destroyed here. When the index is out of
      // range, IconFromFile returns the extension fallback, which is not destroyed.
      bool owned = index < ShellIcons.IconsCount(fileName);
      using (System.Drawing.Icon ico = ShellIcons.IconFromFile(fileName, size, index)) {
        try {
          using (var bm = IconUtils.IconToAlphaBitmap(ico)) {
            // The clone outlives the disposal of the converted bitmap.
            return (Image)bm.Clone();
          }
        } finally {
          // Icon.FromHandle does not take ownership of the handle, so the extracted handle is
          // released with DestroyIcon.
          if (owned && ico != null) User32Api.DestroyIcon(ico.Handle);
        }
      }
    }
    // ********************************************************************
    internal Image GetIcon(int index, IconUtils.IconSize size) {
      if (size == IconUtils.IconSize.Small)
        return this.bmShellG[index];
      else return this.bmShellK[index];
    }
    // ********************************************************************
    public static int IconsCount(String fileName) {
      // Index -1 with no output arrays asks ExtractIconEx for the number of icons in the file.
      return Shell32Api.ExtractIconEx(fileName, -1, null, null, 0);
    }

    // ********************************************************************
    public static System.Drawing.Icon IconFromFile(String fileName, IconUtils.IconSize size, int index) {
      int count = ShellIcons.IconsCount(fileName);
      // index is zero-based, so it must be below count.
      if (count <= index || count == 0) {
        return IconUtils.GetFileExtensionIcon(System.IO.Path.GetExtension(fileName), size);
      }
      IntPtr[] hIcons = new IntPtr[1];

      if (size == IconUtils.IconSize.Small) {
        // Only one handle is requested, into the small or the large slot as chosen.
        Shell32Api.ExtractIconEx(fileName, index, null, hIcons, 1);
      } else {
        Shell32Api.ExtractIconEx(fileName, index, hIcons, null, 1);
      }
      try {
        System.Drawing.Icon ico = System.Drawing.Icon.FromHandle(hIcons[0]);
        return ico;
      } catch {
        // A failed wrap returns null; LoadShellImage then skips DestroyIcon.
        return null;
      }
    }
  }
}
