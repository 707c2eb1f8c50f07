using System;
using System.Drawing;
using System.Resources;

using Torvolio.PrilaZo.Globalization;
using IResourceReader = Torvolio.PrilaZo.Globalization.IResourceReader;

namespace Torvolio.CyCore
{
    /// <summary>
    /// Single shared reader for this library's localized strings, tool GUIDs (kept as strings) and
    /// images.
    /// </summary>
    public sealed class ResourceHelper : IResourceReader
    {
        public static readonly ResourceHelper Instance = new ResourceHelper();

        private readonly ResourceManager strings;
        private readonly ResourceManager images;

        private ResourceHelper()
        {
            this.strings = new ResourceManager("Torvolio.CyCore.Resources.Strings", typeof(ResourceHelper).Assembly);
            this.images = new ResourceManager("Torvolio.CyCore.Resources.Images", typeof(ResourceHelper).Assembly);
        }

        public String ReadString(String name)
        {
            // Returns null when no resource has this name.
            return this.strings.GetString(name);
        }

        public Guid ReadGuid(String name)
        {
            // A missing or malformed entry gives Guid.Empty.
            string text = this.strings.GetString(name);
            Guid guid;
            return Guid.TryParse(text, out guid) ? guid : Guid.Empty;
        }

        public Bitmap ReadBitmap(String name)
        {
            // Each call gives a new bitmap, which the caller owns; null when there is none.
            Bitmap bitmap = this.images.GetObject(name) as Bitmap;
            using (bitmap)
            {
                return bitmap != null ? new Bitmap(bitmap) : null;
            }
        }

        public static String GetString(String name)
        {
            return ResourceHelper.Instance.ReadString(name);
        }

        public static Guid GetGuid(String name)
        {
            return ResourceHelper.Instance.ReadGuid(name);
        }

        public static Bitmap LoadBitmap(String name)
        {
            return ResourceHelper.Instance.ReadBitmap(name);
        }
    }
}
