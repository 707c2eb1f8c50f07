/*
 * Serves the plug-in's name, category and licence texts and its images from one resource set. The
 * manager is created on first read and shared by every property, and each lookup is made under
 * Culture.
 */
using System.Drawing;
using System.Globalization;
using System.Resources;

namespace Brivelin.PlugIns.PsiThermIFC
{
    /// <summary>
    /// The plug-in's typed resources (name, category, licence message and its images).
    /// </summary>
    internal class ZXL
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                // Created once, on the first read.
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("Brivelin.PlugIns.PsiThermIFC.Resources.ZXL", typeof(ZXL).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Left null, lookups fall back to the current UI culture.
        /// </summary>
        internal static CultureInfo Culture { get; set; }

        internal static string strPlugInName => ResourceManager.GetString("strPlugInName", Culture);

        internal static string strMainCategoryName => ResourceManager.GetString("strMainCategoryName", Culture);

        internal static string strLicNo => ResourceManager.GetString("strLicNo", Culture);

        /// <summary>
        /// The cast expects a Bitmap under the key; a missing key gives null, which the cast passes
        /// through.
        /// </summary>
        internal static Bitmap ifc_clipping16 => (Bitmap)ResourceManager.GetObject("ifc_clipping16", Culture);

        internal static Bitmap ifc_clipping_start_16 => (Bitmap)ResourceManager.GetObject("ifc_clipping_start_16", Culture);

        internal static Bitmap Image_P_031 => (Bitmap)ResourceManager.GetObject("Image_P_031", Culture);

        internal static Bitmap Import_IFC => (Bitmap)ResourceManager.GetObject("Import_IFC", Culture);
    }
}
