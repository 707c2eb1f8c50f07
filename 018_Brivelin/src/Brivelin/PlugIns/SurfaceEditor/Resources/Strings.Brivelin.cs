/*
 * Gives the plug-in's localized texts as static properties, each one looking its key up in the
 * Strings resources of this assembly. One ResourceManager, built on first use, serves every
 * property. The Culture property, when set, picks the language of every lookup; while it is null,
 * GetString falls back to the current UI culture of the thread.
 */
namespace Brivelin.PlugIns.SurfaceEditor.Resources {
    /// <summary>
    ///   The plug-in's strings (Strings.resx), in the form of the strongly typed class of its images.
    /// </summary>
    internal class Strings {

        /// <summary>
        /// Null until the ResourceManager getter first runs; after that it is the one manager
        /// shared by all properties.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        /// <summary>
        /// Passed to every GetString call below; null until Culture is set.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;

        /// <summary>
        /// Every member is static, so no instance is needed to read a text.
        /// </summary>
        internal Strings() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // Built lazily with the resources' base name and the assembly holding Strings;
                // later calls return the same manager.
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("Brivelin.PlugIns.SurfaceEditor.Resources.Strings", typeof(Strings).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Setting this changes the language of every property read afterwards, because each one
        /// passes resourceCulture to GetString.
        /// </summary>
        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string strCategoryName {
            get {
                // Each getter looks its key up again on every read, and a key that is not in the
                // resources gives null rather than an exception.
                return ResourceManager.GetString("strCategoryName", resourceCulture);
            }
        }

        internal static string strRasterTool {
            get {
                return ResourceManager.GetString("strRasterTool", resourceCulture);
            }
        }

        internal static string strRectangle {
            get {
                return ResourceManager.GetString("strRectangle", resourceCulture);
            }
        }

        internal static string strPolygon {
            get {
                return ResourceManager.GetString("strPolygon", resourceCulture);
            }
        }

        internal static string strPlane {
            get {
                return ResourceManager.GetString("strPlane", resourceCulture);
            }
        }

        internal static string strGridPlane {
            get {
                return ResourceManager.GetString("strGridPlane", resourceCulture);
            }
        }

        internal static string strFrontPlane {
            get {
                return ResourceManager.GetString("strFrontPlane", resourceCulture);
            }
        }

        internal static string strEditElement {
            get {
                return ResourceManager.GetString("strEditElement", resourceCulture);
            }
        }

        internal static string strCreateRectangle {
            get {
                return ResourceManager.GetString("strCreateRectangle", resourceCulture);
            }
        }

        /// <summary>
        /// Used as the title of the raster element report dialog.
        /// </summary>
        internal static string strRasterElements {
            get {
                return ResourceManager.GetString("strRasterElements", resourceCulture);
            }
        }

        internal static string strRasterElementsCategory {
            get {
                return ResourceManager.GetString("strRasterElementsCategory", resourceCulture);
            }
        }

        internal static string strIndividual3DAreas {
            get {
                return ResourceManager.GetString("strIndividual3DAreas", resourceCulture);
            }
        }

        /// <summary>
        /// The key passed to GetString must match the resource entry character for character, so it
        /// keeps this spelling.
        /// </summary>
        internal static string strCategoryrProfilesHorizontal {
            get {
                return ResourceManager.GetString("strCategoryrProfilesHorizontal", resourceCulture);
            }
        }

        internal static string strCategoryProfilesVert {
            get {
                return ResourceManager.GetString("strCategoryProfilesVert", resourceCulture);
            }
        }

        internal static string strCategoryRowElements {
            get {
                return ResourceManager.GetString("strCategoryRowElements", resourceCulture);
            }
        }

        internal static string strColumnHelpElements {
            get {
                return ResourceManager.GetString("strColumnHelpElements", resourceCulture);
            }
        }

        internal static string strMarker {
            get {
                return ResourceManager.GetString("strMarker", resourceCulture);
            }
        }
    }
}
