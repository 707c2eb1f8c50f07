using System;
using System.Drawing;

using Torvolio.PrilaZo.Globalization;

namespace Torvolio.CyVisu
{
    /// <summary>
    /// Single shared reader for this library's localized strings (names of the built-in materials,
    /// lights and cameras, file type descriptions, menu texts, enum names). Only strings are stored,
    /// so ReadGuid returns Guid.Empty and ReadBitmap returns null.
    /// </summary>
    public sealed class ResourceHelper : IResourceReader
    {
        public static readonly ResourceHelper Instance = new ResourceHelper();

        private ResourceHelper()
        {
            this.resourceManager = new System.Resources.ResourceManager("Torvolio.CyVisu.Resources.Strings", typeof(ResourceHelper).Assembly);
        }

        public String ReadString(String name)
        {
            // Returns null when no resource has this name.
            return this.resourceManager.GetString(name);
        }

        public Guid ReadGuid(String name)
        {
            return Guid.Empty;
        }

        public Bitmap ReadBitmap(String name)
        {
            return null;
        }

        public static String GetString(String name)
        {
            return ResourceHelper.Instance.ReadString(name);
        }

        private readonly System.Resources.ResourceManager resourceManager;
    }
}
