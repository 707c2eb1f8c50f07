/*
 * Loads localized strings, images and GUIDs from three resource sets embedded in the plug-in
 * assembly through static helpers. The static constructor builds one ResourceManager per set
 * before any helper runs, and callers then fetch by resource name.
 */
using System.Text;
using System.Windows.Forms;
using System.Resources;
using System.Drawing;
using Torvolio.PlugIns.RoofConsEx;

namespace Torvolio.PlugIns.RoofConsEx
{
    public sealed class ResourceHelper
    {
        private static ResourceManager stringsResources;
        private static ResourceManager imagesResources;
        private static ResourceManager guidsResources;

        static ResourceHelper()
        {
            stringsResources = new ResourceManager("Torvolio.PlugIns.RoofConsEx.Resources.Strings",    typeof(ResourceHelper).Assembly);
            imagesResources  = new ResourceManager("Torvolio.PlugIns.RoofConsEx.Resources.Images",     typeof(ResourceHelper).Assembly);
            guidsResources   = new ResourceManager("Torvolio.PlugIns.RoofConsEx.Resources.Guids",      typeof(ResourceHelper).Assembly);
        }

        public static Bitmap LoadBitmap(string name)
        {
            // The resource image is disposed once copied, so the caller owns an independent
            // Bitmap.
            using (Image image = (Image)imagesResources.GetObject(name))
            {
                return new Bitmap(image);
            }
        }


        public static string GetString(string name)
        {
            // Resolves against the current UI culture, falling back to neutral resources, and
            // returns null for an unknown name.
            return stringsResources.GetString(name);
        }

        public static System.Guid GetGuid(string guidName)
        {
            // The stored text must parse as a Guid, or the constructor throws.
            return new System.Guid(ResourceHelper.guidsResources.GetString(guidName));
        }

        public static Bitmap LoadBitmap(string name, int size)
        {
            // Reads the image by manifest name "Images." + name in the namespace of ResourceHelper,
            // not through imagesResources, and stretches it to a size by size square whatever its
            // aspect ratio.
            using (Bitmap image = new Bitmap(typeof(RoofConsEx), "Images." + name))
            {
                // For example, a 32 by 16 image with size 24 becomes 24 by 24.
                return new Bitmap(image, size, size);
            }
        }
    }
}
