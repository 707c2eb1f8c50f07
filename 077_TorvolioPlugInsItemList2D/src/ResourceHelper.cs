/*
 * Gives static access to three resource sets embedded in this assembly, for strings, images and
 * GUID texts. The static constructor builds a ResourceManager for each set, named from the Strings
 * class's namespace plus the set name. The methods then look entries up by name.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Resources;

// Die Standard-Resource-Strings-Klasse, um Internationalisierung zu ermöglichen
using RS = Torvolio.PlugIns.ItemList2D.Resources.Strings;

namespace Torvolio.PlugIns.ItemList2D
{
    /// <summary>
    /// Helper-Klasse zu Verarbeitung der eigenen Ressourcen.
    /// </summary>
    public sealed class ResourceHelper
    {
        private static readonly ResourceManager s_ResManStrings;
        private static readonly ResourceManager s_ResManImages;
        private static readonly ResourceManager s_ResManGuids;

        static ResourceHelper()
        {
            s_ResManStrings = new ResourceManager(typeof(RS).Namespace + ".Strings", typeof(ResourceHelper).Assembly);
            s_ResManImages = new ResourceManager(typeof(RS).Namespace + ".Images", typeof(ResourceHelper).Assembly);
            s_ResManGuids = new ResourceManager(typeof(RS).Namespace + ".Guids", typeof(ResourceHelper).Assembly);
        }

        /// <summary>
        /// Nur aus der eigenen DLL holen
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public static Bitmap LoadBitmap(string name)
        {
            // The loaded image is disposed when the block ends. The returned Bitmap is a separate
            // copy, so the caller owns it.
            using (Image image = (Image)s_ResManImages.GetObject(name))
            {
                return new Bitmap(image);
            }
        }

        public static string GetString(string name)
        {
            // ResourceManager returns null for an unknown name.
            return s_ResManStrings.GetString(name);
        }

        public static Guid GetGuid(string guidName)
        {
            // The stored text must be in GUID format. A missing name gives null, which the Guid
            // constructor rejects with an exception.
            return new Guid(s_ResManGuids.GetString(guidName));
        }
    }
}
