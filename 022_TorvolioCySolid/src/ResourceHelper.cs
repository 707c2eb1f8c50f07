/*
 * Reads localized strings from the resource set named "Torvolio.CySolid.Resources.Strings",
 * embedded in this assembly, through one shared ResourceManager. It is exposed as the
 * IResourceReader singleton Instance and also through a static GetString shortcut. Only strings
 * are read: ReadGuid always returns Guid.Empty and ReadBitmap always returns null, whatever the
 * name.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Resources;

using Torvolio.PrilaZo.Globalization;
using IResourceReader = Torvolio.PrilaZo.Globalization.IResourceReader;

namespace Torvolio.CySolid
{
    public sealed class ResourceHelper : IResourceReader
    {
        #region Public Fields

        /// <summary>
        /// This is created once when the type initializes. The private constructor prevents any
        /// other instance.
        /// </summary>
        public static readonly ResourceHelper Instance = new ResourceHelper();

        #endregion

        #region Constructors

        private ResourceHelper()
        {
            this.resourceManager = new ResourceManager("Torvolio.CySolid.Resources.Strings", typeof(ResourceHelper).Assembly);
        }

        #endregion

        #region Public Functions (IResourceReader)

        public String ReadString(String name)
        {
            // ResourceManager.GetString uses the current UI culture and returns null for an
            // unknown name.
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

        #endregion

        #region Public Functions

        /// <summary>
        /// This is the same as Instance.ReadString, for callers that do not hold the reader.
        /// </summary>
        public static String GetString(String name)
        {
            return ResourceHelper.Instance.ReadString(name);
        }

        #endregion

        #region Nonpublic Fields

        private readonly ResourceManager resourceManager;

        #endregion
    }
}
