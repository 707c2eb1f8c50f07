using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PrilaZo.Drawing
{
    /// <summary>
    /// Helpers for filling image lists, e.g. with the shell icons of <see cref="IconUtils"/>.
    /// </summary>
    public static class ImageListUtils
    {
        /// <summary>
        /// Adds the icon to the image list and returns its index. Without an icon (the shell gave
        /// none) an empty image of the list's size takes the place, so the indices of the following
        /// icons stay in step with their items.
        /// </summary>
        public static int AddIcon(Icon icon, ImageList imageList)
        {
            if (icon != null)
            {
                imageList.Images.Add(icon);
            }
            else
            {
                imageList.Images.Add(new Bitmap(imageList.ImageSize.Width, imageList.ImageSize.Height));
            }
            return imageList.Images.Count - 1;
        }
    }
}
