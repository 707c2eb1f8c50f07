/*
 * Caches small and large bitmaps of a fixed set of icons from the system's shell32.dll when
 * constructed, and hands them out by position. The arrays are filled in the order in which
 * Enum.GetValues returns Shell32Icons, which is ascending value, so slot i holds the i-th declared
 * icon. For example, DefaultShellIcons.Desktop, value 11, maps to slot 11, which holds shell32
 * icon 34. IconFromFile and IconsCount also serve any file through ExtractIconEx.
 */
using System;
using System.Drawing;
using System.IO;
using Win32Api=Brivelin.PrilaZo.Win32.Shell32Api;
using User32Api=Brivelin.PrilaZo.Win32.User32Api;
using IconUtils=Brivelin.PrilaZo.Drawing.IconUtils;

namespace Brivelin.PlugIns.Converter
{
	public class ShellIcons
	{
		public enum DefaultShellIcons
		{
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
			UnknownDevice
		}
		// Icons in der shell32.dll
		internal enum Shell32Icons
		{
			Unsigned = 0,		// unknown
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
		private Image[] imagesGrossIcon = new Image[Enum.GetValues(typeof(Shell32Icons)).Length];
		private Image[] imagesKleinIcon = new Image[Enum.GetValues(typeof(Shell32Icons)).Length];

		public ShellIcons()
		{
			string shell32Dll = System.IO.Path.Combine(Environment.SystemDirectory,"shell32.dll");
			// When no icons can be read, the constructor logs a warning and throws, so no instance
			// is left with empty arrays.
			if (IconsCount(shell32Dll) > 0)
			{
				int i = 0;
				foreach(Shell32Icons val in Enum.GetValues(typeof(Shell32Icons)))
				{
					this.imagesKleinIcon[i] = ToCachedImage(IconFromFile(shell32Dll,IconUtils.IconSize.Small, (int)val));
					this.imagesGrossIcon[i++] = ToCachedImage(IconFromFile(shell32Dll,IconUtils.IconSize.Large,(int)val));
				}
			}
			else
			{
				CyUtil.Logging.Log(this,"ShellIcons()","IconsCount is 0",CyUtil.LoggingType.Warn);
				throw new Exception("Could not access Shell32.dll!");
			}
		}
		private static Image ToCachedImage(Icon icon)
		{
			// The clone keeps the picture after the source bitmap is disposed and the native icon
			// handle, which Icon.FromHandle does not own, is destroyed.
			Image bmp = IconUtils.IconToAlphaBitmap(icon);
			try
			{
				return (Image) bmp.Clone();
			}
			finally
			{
				bmp.Dispose();
				if (icon != null)
				{
					User32Api.DestroyIcon(icon.Handle);
					icon.Dispose();
				}
			}
		}

		/// <summary>
		/// index is an array slot from 0 to 12, not a shell32 icon number; any size other than
		/// Small returns the large image.
		/// </summary>
		internal Image GetIconFromShell32(int index, IconUtils.IconSize size)
		{
			if(size == IconUtils.IconSize.Small)
			{
				return this.imagesKleinIcon[index];
			}
			else
			{
				return this.imagesGrossIcon[index];
			}
		}

		// Enumerates icons from a file
		public static int IconsCount(string fileName)
		{
			// An index of -1 with no output arrays makes ExtractIconEx return the number of icons
			// in the file.
			return Win32Api.ExtractIconEx(fileName,-1,null,null,0);
		}

		// Icons from any file
		public static Icon IconFromFile(string fileName, IconUtils.IconSize size, int index)
		{
			// Number of icons the file contains
			int count = IconsCount(fileName);

			// File doesn't contain enough icons or simply doesn't
			// contain icons
			if(count <= index || count == 0)
			{
				// Out-of-range indices fall back to the generic icon for the file's extension.
				return CyUtil.Drawing.IconUtils.GetFileExtensionIcon(Path.GetExtension(fileName), size);
			}

			IntPtr[] pIcon = new IntPtr[1];
			
			// Small icons arrive through the fourth argument and large ones through the third; one
			// icon is extracted.
			if(size == IconUtils.IconSize.Small)
			{
				Win32Api.ExtractIconEx
					(
					fileName,
					index,
					null,
					pIcon,
					1
					);
			}
			else
			{
				Win32Api.ExtractIconEx
					(
					fileName,
					index,
					pIcon,
					null,
					1
					);
			}
			
			try
			{
				// If the handle cannot be wrapped, the method returns null.
				return Icon.FromHandle(pIcon[0]);
			}
			catch
			{
				return null;
			}
		}
	}
}
