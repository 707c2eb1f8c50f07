/*
 * Serves this library's localized strings from one resource set through a single shared instance;
 * the static GetString forwards to it. Only strings come from the resources: the guid and bitmap
 * lookups return fixed empty values for every name.
 */
using System;
using System.Drawing;
using System.Resources;

using Torvolio.PrilaZo.Globalization;
using IResourceReader = Torvolio.PrilaZo.Globalization.IResourceReader;

namespace Torvolio.CyNcStruct
{
    /// <summary>
    /// Single shared reader for this library's localized strings. Only strings are stored, so
    /// ReadGuid returns Guid.Empty and ReadBitmap returns null.
    /// </summary>
    public sealed class ResourceHelper : IResourceReader
    {
        public static readonly ResourceHelper Instance = new ResourceHelper();

        private ResourceHelper()
        {
            // The base name must match the full name of the embedded resource in this assembly;
            // GetString then returns null for a name the set lacks.
            this.resourceManager = new ResourceManager("Torvolio.CyNcStruct.Resources.Strings", typeof(ResourceHelper).Assembly);
        }

        public String ReadString(String name)
        {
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

        private readonly ResourceManager resourceManager;
    }
}
