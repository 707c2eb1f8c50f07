/*
 * Gives typed, static access to the plug-in's localized strings and bitmaps stored under the
 * resource base name Torvolio.PlugIns.PowerPlan.Properties.Resources in this assembly. Every
 * property looks up its key through one shared ResourceManager, created on first use, and passes
 * the Culture value, so setting Culture changes what all later lookups return. Strings come from
 * GetString, and images come from GetObject cast to Bitmap.
 */
namespace Torvolio.PlugIns.PowerPlan.Properties
{
    /// <summary>
    /// All members are static; the internal constructor does nothing, so an instance has no use of
    /// its own.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Resources
    {
        /// <summary>
        /// Cached manager; null until ResourceManager is first read.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        /// <summary>
        /// Culture passed to every lookup; while it is null, ResourceManager uses the current UI
        /// culture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // Created on the first read and reused afterwards, reading from the assembly that
                // holds this class.
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.PlugIns.PowerPlan.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture
        {
            // Returns whatever was last set, or null if nothing was.
            get
            {
                return resourceCulture;
            }
            // Affects every later property read, but not values already returned.
            set
            {
                resourceCulture = value;
            }
        }

        /// <summary>
        /// Each string property runs its lookup on every read and keeps no copy of its own; a key
        /// that is not found gives null.
        /// </summary>
        public static string guidElectricalEditor
        {
            get
            {
                return ResourceManager.GetString("guidElectricalEditor", resourceCulture);
            }
        }

        /// <summary>
        /// Keyed by the same name as the property, like every property here, so renaming one
        /// without the other breaks the lookup.
        /// </summary>
        public static string guidElectricalWizard
        {
            get
            {
                return ResourceManager.GetString("guidElectricalWizard", resourceCulture);
            }
        }

        public static string guidPlaceFuseBox
        {
            get
            {
                return ResourceManager.GetString("guidPlaceFuseBox", resourceCulture);
            }
        }

        public static string guidSettingsDialog
        {
            get
            {
                return ResourceManager.GetString("guidSettingsDialog", resourceCulture);
            }
        }

        /// <summary>
        /// Bitmap properties cast the object found under the key; a missing key gives null, and an
        /// entry of another type makes the cast throw InvalidCastException.
        /// </summary>
        public static System.Drawing.Bitmap imgFlash16
        {
            get
            {
                object obj = ResourceManager.GetObject("imgFlash16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        /// <summary>
        /// Same lookup and cast as imgFlash16, under its own key.
        /// </summary>
        public static System.Drawing.Bitmap imgFlash32
        {
            get
            {
                object obj = ResourceManager.GetObject("imgFlash32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        /// <summary>
        /// Same lookup and cast as the other bitmaps; a fresh lookup happens on every read.
        /// </summary>
        public static System.Drawing.Bitmap imgPowerOutlet16
        {
            get
            {
                object obj = ResourceManager.GetObject("imgPowerOutlet16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        public static System.Drawing.Bitmap imgSettings16
        {
            get
            {
                object obj = ResourceManager.GetObject("imgSettings16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        public static System.Drawing.Bitmap imgSocket32
        {
            get
            {
                object obj = ResourceManager.GetObject("imgSocket32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        /// <summary>
        /// Message text looked up under its own key with the current Culture; null if the key is
        /// absent.
        /// </summary>
        public static string msgNo2DView
        {
            get
            {
                return ResourceManager.GetString("msgNo2DView", resourceCulture);
            }
        }

        public static string msgNoRooms
        {
            get
            {
                return ResourceManager.GetString("msgNoRooms", resourceCulture);
            }
        }

        /// <summary>
        /// Label text looked up with the current Culture like the other strings.
        /// </summary>
        public static string strCategoryName
        {
            get
            {
                return ResourceManager.GetString("strCategoryName", resourceCulture);
            }
        }

        public static string strDontTranslateFuseBox
        {
            get
            {
                return ResourceManager.GetString("strDontTranslateFuseBox", resourceCulture);
            }
        }

        public static string strElectricalWizard
        {
            get
            {
                return ResourceManager.GetString("strElectricalWizard", resourceCulture);
            }
        }

        public static string strEquipRooms
        {
            get
            {
                return ResourceManager.GetString("strEquipRooms", resourceCulture);
            }
        }

        public static string strExportTemplateName
        {
            get
            {
                return ResourceManager.GetString("strExportTemplateName", resourceCulture);
            }
        }

        public static string strInsertPowerSymbols
        {
            get
            {
                return ResourceManager.GetString("strInsertPowerSymbols", resourceCulture);
            }
        }

        public static string strNoPowerItems
        {
            get
            {
                return ResourceManager.GetString("strNoPowerItems", resourceCulture);
            }
        }

        public static string strPlaceFuseBox
        {
            get
            {
                return ResourceManager.GetString("strPlaceFuseBox", resourceCulture);
            }
        }

        /// <summary>
        /// Read through the same manager and Culture as every other string.
        /// </summary>
        public static string strPlugInAuthor
        {
            get
            {
                return ResourceManager.GetString("strPlugInAuthor", resourceCulture);
            }
        }

        public static string strPlugInDescription
        {
            get
            {
                return ResourceManager.GetString("strPlugInDescription", resourceCulture);
            }
        }

        public static string strPlugInName
        {
            get
            {
                return ResourceManager.GetString("strPlugInName", resourceCulture);
            }
        }

        public static string strPowerSymbolGenitive
        {
            get
            {
                return ResourceManager.GetString("strPowerSymbolGenitive", resourceCulture);
            }
        }

        public static string strPowerSymbolPlural
        {
            get
            {
                return ResourceManager.GetString("strPowerSymbolPlural", resourceCulture);
            }
        }

        public static string strPowerSymbolSingular
        {
            get
            {
                return ResourceManager.GetString("strPowerSymbolSingular", resourceCulture);
            }
        }

        public static string strSettings
        {
            get
            {
                return ResourceManager.GetString("strSettings", resourceCulture);
            }
        }

        public static string strUser
        {
            get
            {
                return ResourceManager.GetString("strUser", resourceCulture);
            }
        }

        public static string strWizards
        {
            get
            {
                return ResourceManager.GetString("strWizards", resourceCulture);
            }
        }

        /// <summary>
        /// Looked up through the same manager and Culture; null if the key is absent.
        /// </summary>
        public static string strXmlNameFuseBox
        {
            get
            {
                return ResourceManager.GetString("strXmlNameFuseBox", resourceCulture);
            }
        }
    }
}
