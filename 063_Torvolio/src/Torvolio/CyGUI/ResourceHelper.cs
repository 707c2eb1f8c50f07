using System;
using System.Drawing;
using System.Resources;

namespace Torvolio.CyGUI
{
    /// <summary>
    /// Offers utility methods for loading resources.
    /// </summary>
    public sealed class ResourceHelper
    {
        private static readonly ResourceManager resManStrings;
        private static readonly ResourceManager resManImages;
        private static readonly ResourceManager resManGuids;

        /// <summary>
        /// All three managers read from this assembly, and the lookups go to the current UI culture
        /// on each call.
        /// </summary>
        static ResourceHelper()
        {
            resManStrings = new ResourceManager("Torvolio.CyGUI.Resources.Strings", typeof(ResourceHelper).Assembly);
            resManImages = new ResourceManager("Torvolio.CyGUI.Resources.Images", typeof(ResourceHelper).Assembly);
            resManGuids = new ResourceManager("Torvolio.CyGUI.Resources.Guids", typeof(ResourceHelper).Assembly);
        }

        /// <summary>
        /// Gets a system bitmap.
        /// </summary>
        /// <param name="name">The name of the image resource.</param>
        /// <returns>System bitmap.</returns>
        public static Bitmap LoadBitmap(string name)
        {
            // Wraps the resource image in a new bitmap; a missing name gives a null image and the
            // constructor throws.
            using (Image image = (Image)resManImages.GetObject(name))
            {
                return new Bitmap(image);
            }
        }

        /// <summary>
        /// Get localized string.
        /// </summary>
        /// <param name="name">The string name.</param>
        /// <returns>Localized string.</returns>
        public static string GetString(string name)
        {
            // Returns null when no string of that name exists for the culture or its fallbacks.
            return resManStrings.GetString(name);
        }

        /// <summary>
        /// Get GUID.
        /// </summary>
        /// <param name="guidName">The GUID name.</param>
        public static Guid GetGuid(string guidName)
        {
            // The resource string must be in a format Guid accepts; a missing or malformed entry
            // throws.
            return new Guid(resManGuids.GetString(guidName));
        }
    }
}
