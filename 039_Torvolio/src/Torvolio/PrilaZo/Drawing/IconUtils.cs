using System;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Win32;

namespace Torvolio.PrilaZo.Drawing
{
    /// <summary>
    /// Helper class that enables to retrieve icons from file. Icons can be
    /// retrieved for specific files which are registered with the operating
    /// system, folders, or simply by file extensions. If not registered
    /// with operating system, a default icon will be used instead.
    /// </summary>
    public sealed class IconUtils
	{
        private IconUtils()

		{
		}

        [DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        public enum IconSize
        {
            Small = 0,
            Large = 1
        }

        /// <summary>
        /// Retrieves a file's icon. If the file does not exist, the icon
        /// for the file's extension will be retrieved.
        /// </summary>
        /// <param name="path">An absolute path name (path or file name)</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Icon GetFileIcon(string path, IconSize iconSize)
        {
            return GetFileIcon(path, iconSize, false, false, false);
        }

        /// <summary>
        /// Retrieves a file's icon. If the file does not exist, the icon
        /// for the file's extension will be retrieved.
        /// </summary>
        /// <param name="path">An absolute path name (path or file name)</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <param name="selectedState">An item's icon can be retrieved
        /// in its selected state.</param>
        /// <param name="openState">An item's icon can be retrieved
        /// in its open state</param>
        /// <param name="linkOverlay">If requested, the icon returned will
        /// be overlaid with a lilnk symbol.</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Icon GetFileIcon(string path, IconSize iconSize, bool selectedState,
            bool openState, bool linkOverlay)
        {
            return (GetSystemIcon(true, path, iconSize, selectedState, openState, linkOverlay));
        }

        /// <summary>
        /// Retrieves a file's icon as bitmap. If the file does not exist, the icon
        /// for the file's extension will be retrieved.
        /// </summary>
        /// <param name="path">An absolute path name (path or file name)</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Image GetFileIconImage(string path, IconSize iconSize)
        {
            return GetFileIconImage(path, iconSize, false, false, false);
        }

        /// <summary>
        /// Retrieves a file's icon as bitmap. If the file does not exist, the icon
        /// for the file's extension will be retrieved.
        /// </summary>
        /// <param name="path">An absolute path name (path or file name)</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <param name="selectedState">An item's icon can be retrieved
        /// in its selected state.</param>
        /// <param name="openState">An item's icon can be retrieved
        /// in its open state</param>
        /// <param name="linkOverlay">If requested, the icon returned will
        /// be overlaid with a lilnk symbol.</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Image GetFileIconImage(string path, IconSize iconSize, bool selectedState,
            bool openState, bool linkOverlay)
        {
            System.Drawing.Icon fileIcon = GetFileIcon(path, iconSize, selectedState,
            openState, linkOverlay);
            System.Drawing.Image bitmapImage = IconToBitmap(fileIcon, iconSize);
            fileIcon.Dispose();
            return (bitmapImage);
        }

        /// <summary>
        /// Retrieves the file extension's icon.
        /// </summary>
        /// <param name="extension">File extensions either as plain file 
        /// extension, which means without the leading dot, or a dot
        /// and then the file extension.</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Icon GetFileExtensionIcon(string extension, IconSize iconSize)
        {
            return GetFileExtensionIcon(extension, iconSize, false, false, false);
        } //end of the function

        /// <summary>
        /// Retrieves the file extension's icon.
        /// </summary>
        /// <param name="extension">File extensions either as plain file 
        /// extension, which means without the leading dot, or a dot
        /// and then the file extension.</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <param name="selectedState">An item's icon can be retrieved
        /// in its selected state.</param>
        /// <param name="openState">An item's icon can be retrieved
        /// in its open state</param>
        /// <param name="linkOverlay">If requested, the icon returned will
        /// be overlaid with a lilnk symbol.</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Icon GetFileExtensionIcon(string extension, IconSize iconSize, bool selectedState,
            bool openState, bool linkOverlay)
        {
            // Both "txt" and ".txt" become ".txt"; a null extension throws here.
            if (extension.StartsWith("."))
            {
                return (GetSystemIcon(true, extension, iconSize, 
                    selectedState, openState, linkOverlay));
            }

            return (GetSystemIcon(true, extension.Insert(0, "."), iconSize,
                selectedState, openState, linkOverlay));
        } //end of the function

        /// <summary>
        /// Retrieves a generic closed folder icon.
        /// </summary>
        /// <param name="iconSize">Small or large icon</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Icon GetFolderIcon(IconSize iconSize)
        {
            return GetFolderIcon(null, iconSize);
        }

        /// <summary>
        /// Retrieves a folder icon
        /// </summary>
        /// <param name="path">Absolute path name. If the path does not exist, a 
        /// generic folder icon will be retrieved.</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Icon GetFolderIcon(string path, IconSize iconSize)
        {
            return GetFolderIcon(path, iconSize, false, false, false);
        }

        /// <summary>
        /// Retrieves a folder icon
        /// </summary>
        /// <param name="path">Absolute path name. If the path does not exist, a 
        /// generic folder icon will be retrieved.</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <param name="selectedState">An item's icon can be retrieved
        /// in its selected state.</param>
        /// <param name="openState">An item's icon can be retrieved
        /// in its open state</param>
        /// <param name="linkOverlay">If requested, the icon returned will
        /// be overlaid with a lilnk symbol.</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Icon GetFolderIcon(string path, IconSize iconSize, bool selectedState,
            bool openState, bool linkOverlay)
        {
            return (GetSystemIcon(false, path, iconSize, selectedState, openState, linkOverlay));
        } //end of the function


        /// <summary>
        /// Retrieves a generic closed folder icon in bitmap format.
        /// </summary>
        /// <param name="iconSize">Small or large icon</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Image GetFolderIconImage(IconSize iconSize)
        {
            return GetFolderIconImage(null, iconSize);
        }

        /// <summary>
        /// Retrieves a folder icon in bitmap format.
        /// </summary>
        /// <param name="path">Absolute path name. If the path does not exist, a 
        /// generic folder icon will be retrieved.</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Image GetFolderIconImage(string path, IconSize iconSize)
        {
            return GetFolderIconImage(path, iconSize, false, false, false);
        }

        /// <summary>
        /// Retrieves a folder icon in bitmap format.
        /// </summary>
        /// <param name="path">Absolute path name. If the path does not exist, a 
        /// generic folder icon will be retrieved.</param>
        /// <param name="iconSize">Small or large icon</param>
        /// <param name="selectedState">An item's icon can be retrieved
        /// in its selected state.</param>
        /// <param name="openState">An item's icon can be retrieved
        /// in its open state</param>
        /// <param name="linkOverlay">If requested, the icon returned will
        /// be overlaid with a lilnk symbol.</param>
        /// <returns>The requested icon</returns>
        public static System.Drawing.Image GetFolderIconImage(string path, IconSize iconSize, bool selectedState,
            bool openState, bool linkOverlay)
        {
            System.Drawing.Icon folderIcon = GetFolderIcon(path, iconSize, selectedState, openState, linkOverlay);
            System.Drawing.Image bitmapImage = IconToBitmap(folderIcon, iconSize);
            // The bitmap is a new image, so the icon can be disposed.
            folderIcon.Dispose();
            return (bitmapImage);
        }

        public static System.Drawing.Image IconToAlphaBitmap(System.Drawing.Icon icon)
        {
            User32Api.ICONINFO info = new User32Api.ICONINFO();

            User32Api.GetIconInfo(icon.Handle, out info);
            // FromHbitmap copies the bitmap, so the GDI handles returned by GetIconInfo can be
            // freed right afterwards.
            System.Drawing.Bitmap result = System.Drawing.Image.FromHbitmap(info.hbmColor);
            DeleteObject(info.hbmColor);
            DeleteObject(info.hbmMask);
            System.Drawing.Bitmap localResult = null;

            // Only 32-bit colour bitmaps can carry alpha; other depths go straight to
            // Icon.ToBitmap.
            if (System.Drawing.Image.GetPixelFormatSize(result.PixelFormat) == 32)
            {
                System.Drawing.Imaging.BitmapData bits;
                System.Drawing.Rectangle	rect = new System.Drawing.Rectangle(0, 0, result.Width, result.Height);
                bits = result.LockBits(rect, ImageLockMode.ReadOnly, result.PixelFormat);
            
                // The pixels of result are copied into a new bitmap before result is unlocked.
                localResult = new System.Drawing.Bitmap(bits.Width, bits.Height,
                    System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                System.Drawing.Imaging.BitmapData localBits = localResult.LockBits(rect, ImageLockMode.WriteOnly,
                    System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                byte[] pixelData = new byte[bits.Stride * bits.Height];
                Marshal.Copy(bits.Scan0, pixelData, 0, pixelData.Length);
                Marshal.Copy(pixelData, 0, localBits.Scan0, pixelData.Length);
                localResult.UnlockBits(localBits);
                	result.UnlockBits(bits);

                bool autoGenerateAlphaBitmap = false;
                for (int x=0; x<localResult.Width; x++)
                {
                    for (int y=0; y<localResult.Height; y++)
                    {
                        System.Drawing.Color pixColor = localResult.GetPixel(x,y);
                        // Any partly transparent pixel shows that the alpha channel is real;
                        // pixels that are only fully clear or fully opaque fall back to ToBitmap.
                        if ((pixColor.A > 0) && (pixColor.A < 255))
                        {
                            autoGenerateAlphaBitmap = true;
                            break;
                        }
                    }
                    if (autoGenerateAlphaBitmap)
                    {
                        break;
                    }
                }

                // Some auto-generated images became all alpha. For some reason these images
                // seem to have their alpha channel incorrectly set. We'll compensate
                // for this by simply not converting such images to an alpha bitmap.
                if (!autoGenerateAlphaBitmap)
                {
                    localResult.Dispose();
                    localResult = icon.ToBitmap();
                }
            }
            else
            {
                localResult = icon.ToBitmap();
            }
            result.Dispose();
            return (localResult);
        }

		/// <summary>
		/// Returns the number of icons stored within a file.
		/// </summary>
		/// <param name="path">Absolute path name of file</param>
		/// <returns>Number of icons within the file</returns>
        public static int ExtraxtIconCount(string path)
		{
            // An index of -1 with no buffers asks only for the number of icons.
            return (Shell32Api.ExtractIconEx(path, -1, null, null, 0));
		}

		/// <summary>
		/// Extracts an icon from a file.
		/// </summary>
		/// <param name="path">Absolute path name of file</param>
		/// <param name="iconSize">Icon size to retrieve</param>
		/// <param name="index">Icon index to retrieve</param>
		/// <returns>The retrieved icon, the file's icon if the icon index is invalid, or null if the extraction failed</returns>
		public static System.Drawing.Icon ExtractIcon(string path, IconSize iconSize, int index)
		{
			int	iconCount = ExtraxtIconCount(path);
			// An index out of range falls back to the shell icon for the file instead of failing.
			if ((index < 0) || (index >= iconCount))
			{
				return (IconUtils.GetFileIcon(path, iconSize));
			}

            IntPtr[] iconBuf = { IntPtr.Zero };
			if (iconSize == IconSize.Small)
			{
                // Only one of the large and small buffers is passed, so only that size is
                // extracted.
                Shell32Api.ExtractIconEx(path, index, null, iconBuf, 1);
			}
			else
			{
                Shell32Api.ExtractIconEx(path, index, iconBuf, null, 1);
			}
			if (iconBuf[0] != IntPtr.Zero)
			{
                System.Drawing.Icon icon = (System.Drawing.Icon)System.Drawing.Icon.FromHandle(iconBuf[0]).Clone();
                User32Api.DestroyIcon(iconBuf[0]);
                return (icon);
            }
			return (null);
		}

        /// <summary>
        /// Can load an image on demand. It's a pity that .Net doesn't
        /// support something like this.
        /// DO NOT USE Image.FromFile because this will keep the
        /// specified file name locked with a handle.
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static System.Drawing.Image ReadImageFromFile(string path)
        {
            try
            {
                // Reading all bytes into memory leaves the file unlocked once it has been read.
                return (System.Drawing.Image.FromStream(new MemoryStream(File.ReadAllBytes(path))));
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return (null);
            }
        }

        /// <summary>
        /// Helper function that receives the Windows shell icon for a matching
        /// parameter set.
        /// </summary>
        /// <param name="isFile">If true, the path parameter references a single
        /// file (and that file may not exist), or it references a generic file
        /// extension (such as ".txt").
        /// If false, the path parameter references a folder (whether a folder
        /// actually exists or not, a standard folder icon will be used if the folder
        /// does not exist).</param>
        /// <param name="path">Path name (absolute or relative), or file
        /// extension
        /// </param>
        /// <param name="iconSize">Small or large icon size</param>
        /// <param name="selectedState">Retrieves the icon in its "selected"
        /// state</param>
        /// <param name="openState">Retrieves the open or closed state of the icon</param>
        /// <param name="linkOverlay">If true, overlays the icon with a symbol
        /// that represents the "Windows File Link" symbol</param>
        /// <returns>The icon in question</returns>
        private static System.Drawing.Icon GetSystemIcon(bool isFile, string path, IconSize iconSize, bool selectedState, 
            bool openState, bool linkOverlay)
        {
            Shell32Api.SHFILEINFO info = new Shell32Api.SHFILEINFO();

            // Prepare flags for this icon request
            const int flagStandardFlags = 0x110;    // SHGFI_USEFILEATTRIBUTES | SHGFI_ICON
            const int flagSelectedState = 0x10000;  // SHGFI_SELECTED
            const int flagOpenState = 0x2;          // SHGFI_OPENICON
            const int flagLinkOverlay = 0x8000;     // SHGFI_LINKOVERLAY
            const int flagLargeSmallIcon = 0x0;     // SHGFI_LARGEICON
            const int flagSmallIcon = 0x1;          // SHGFI_SMALLICON

            int flags = flagStandardFlags;
            if (selectedState)
            {
                flags |= flagSelectedState;
            }
            if (openState)
            {
                flags |= flagOpenState;
            }
            if (linkOverlay)
            {
                flags |= flagLinkOverlay;
            }

            if (iconSize == IconSize.Small)
            {
                flags |= flagSmallIcon;
            }
            else
            {
                flags |= flagLargeSmallIcon;
            }

            const int flagsFile = 0x80;     // FILE_ATTRIBUTE_NORMAL
            const int flagsFolder = 0x10;   // FILE_ATTRIBUTE_DIRECTORY
            
            // The return value is not checked; if the call fails, hIcon stays zero.
            Shell32Api.SHGetFileInfo(path, (isFile ? flagsFile : flagsFolder), ref info, 
                Marshal.SizeOf(info), flags);

            // Clone icon and destroy shell-allocated one

            System.Drawing.Icon  icon = (System.Drawing.Icon)System.Drawing.Icon.FromHandle(info.hIcon).Clone();
            User32Api.DestroyIcon(info.hIcon);

            return (icon);
        } //end of the function


        /// <summary>
        /// Helper function used to convert an icon into a bitmap. The reason we
        /// need this is to make a bitmap with alpha-channel.
        /// </summary>
        /// <param name="icon">Input icon</param>
        /// <param name="iconSize">Small or large icon size</param>
        /// <returns>
        /// The resulting bitmap
        /// </returns>
        private static System.Drawing.Image IconToBitmap(System.Drawing.Icon icon, IconSize iconSize)
        {
            System.Drawing.Image image = IconUtils.IconToAlphaBitmap(icon);

            System.Drawing.Image bmp = null;
            if (iconSize == IconSize.Small)
            {
                // The icon is centred with a 4-pixel border: a 16-pixel small icon placed at 4,4
                // on a 24-pixel canvas.
                bmp = new System.Drawing.Bitmap(24, 24, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            }
            else
            {
                bmp = new System.Drawing.Bitmap(48, 48, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            }

            System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bmp);
            if (iconSize == IconSize.Small)
            {
                graphics.DrawImage(image, 4, 4);
            }
            else
            {
                // A 32-pixel large icon at 8,8 leaves an 8-pixel border on the 48-pixel canvas.
                graphics.DrawImage(image, 8, 8);
            }
            graphics.Dispose();
            image.Dispose();
            return bmp;
        } //end of the function
	}//end of the class
}//End of Namespace Torvolio.CyUtil.Drawing
