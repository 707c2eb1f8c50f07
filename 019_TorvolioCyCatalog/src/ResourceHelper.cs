/*
 * Looks up strings, images and GUIDs by name in three embedded resource tables of this assembly.
 * The static constructor builds one ResourceManager per table before any lookup runs, and each
 * static method reads only its own table.
 */
using System;
using System.Drawing;
using System.Resources;


namespace Torvolio.CyCatalog
{
    public sealed class ResourceHelper
    {
        private static System.Resources.ResourceManager stringResources;

        private static System.Resources.ResourceManager imageResources;

        private static System.Resources.ResourceManager guidResources;

        static ResourceHelper()
        {
            ResourceHelper.stringResources = new System.Resources.ResourceManager("Torvolio.CyCatalog.Resources.Strings", typeof(ResourceHelper).Assembly);
            ResourceHelper.imageResources = new System.Resources.ResourceManager("Torvolio.CyCatalog.Resources.Images", typeof(ResourceHelper).Assembly);
            ResourceHelper.guidResources = new System.Resources.ResourceManager("Torvolio.CyCatalog.Resources.Guids", typeof(ResourceHelper).Assembly);
        }

        public static System.Drawing.Bitmap LoadBitmap(string name)
        {
            using (System.Drawing.Image source = (System.Drawing.Image)ResourceHelper.imageResources.GetObject(name))
            {
                // The new bitmap outlives the source image, which the using block disposes on
                // return, so the caller owns a bitmap separate from the resource object.
                return new System.Drawing.Bitmap(source);
            }
        }

        public static string GetString(string name)
        {
            return ResourceHelper.stringResources.GetString(name);
        }

        public static System.Guid GetGuid(string guidName)
        {
            // The GUID is stored as text, so a missing name or a malformed value makes the Guid
            // constructor throw.
            return new System.Guid(ResourceHelper.guidResources.GetString(guidName));
        }
    }
}
