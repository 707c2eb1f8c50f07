/*
 * Loads strings, bitmaps and GUIDs from three resource sets embedded in this assembly, each named
 * by this class's namespace plus a suffix. A missing entry is logged as an error through Logging.
 * The bitmap loader then returns null, the string loader returns whatever it got, and the GUID
 * loader substitutes a new random GUID.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Resources;
using Torvolio.PrilaZo;


namespace Torvolio.PlugIns.ConstructionalParts
{
    /// <summary>
    /// Class to load resources.
    /// </summary>
    public sealed class ResourceHelper
    {
        private static readonly ResourceManager sm_StringManager;
        private static readonly ResourceManager sm_BitmapManager;
        private static readonly ResourceManager sm_GuidManager;

        static ResourceHelper()
        {
            sm_StringManager = new ResourceManager(typeof(ResourceHelper).Namespace + ".Resources.Strings", typeof(ResourceHelper).Assembly);
            sm_BitmapManager = new ResourceManager(typeof(ResourceHelper).Namespace + ".Resources.Images", typeof(ResourceHelper).Assembly);
            sm_GuidManager = new ResourceManager(typeof(ResourceHelper).Namespace + ".Resources.Guids", typeof(ResourceHelper).Assembly);
        }

        public static Bitmap LoadBitmap(string name)
        {
            Image img = (Image)sm_BitmapManager.GetObject(name);
            if (img == null)
            {
                Logging.Log(null, "ResourceHelper.LoadBitmap", $"Image '{name}' not found.", LoggingType.Error);
                return null;
            }
            // The resource image is disposed after being copied, so the caller owns an independent
            // Bitmap and must dispose it.
            using (img)
            {
                return new Bitmap(img);
            }
        }

        public static string GetString(string name)
        {
            string s = sm_StringManager.GetString(name);
            // An empty string counts as missing and is logged, but it is still returned as is.
            if (string.IsNullOrEmpty(s))
            {
                Logging.Log(null, "ResourceHelper.GetString", $"String '{name}' not found.", LoggingType.Error);
            }
            return s;
        }
        public static Guid GetGuid(string guidName)
        {
            string s = sm_GuidManager.GetString(guidName);
            if (string.IsNullOrEmpty(s))
            {
                Logging.Log(null, "ResourceHelper.GetGuid", $"Guid '{guidName}' not found.", LoggingType.Error);
                // The fallback differs on every call, so a missing name never yields a stable id.
                return Guid.NewGuid();
            }
            // A stored value that is not in a GUID format makes the constructor throw.
            return new Guid(s);
        }
    }
}
