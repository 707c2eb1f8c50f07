namespace Torvolio.PlugIns.ItemList2D.Resources {
    /// <summary>
    ///   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Diese Klasse wurde automatisch von der StronglyTypedResourceBuilder-
    // generiert. Um einen Member hinzuzufügen oder zu entfernen, bearbeiten Sie die .ResX-Datei
    // und führen Sie dann ResGen mit der Option /str erneut aus, oder erstellen Sie Ihr VS-Projekt
    // neu.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.PlugIns.ItemList2D.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        ///   Ressourcenzuordnungen mithilfe dieser stark typisierten Ressourcenklasse.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die 2D-Symbolaufstellung.. ähnelt.
        /// </summary>
        internal static string menu2DSymbolExport {
            get {
                return ResourceManager.GetString("menu2DSymbolExport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Sonstiges ähnelt.
        /// </summary>
        internal static string strCategoryName {
            get {
                return ResourceManager.GetString("strCategoryName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Beschreibung ähnelt.
        /// </summary>
        internal static string strColumnDescr {
            get {
                return ResourceManager.GetString("strColumnDescr", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Logischer Name ähnelt.
        /// </summary>
        internal static string strColumnName {
            get {
                return ResourceManager.GetString("strColumnName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Preis ähnelt.
        /// </summary>
        internal static string strColumnPrice {
            get {
                return ResourceManager.GetString("strColumnPrice", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Artikelnummer ähnelt.
        /// </summary>
        internal static string strColunmArticleNumber {
            get {
                return ResourceManager.GetString("strColunmArticleNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dateiname ähnelt.
        /// </summary>
        internal static string strColunmFileName {
            get {
                return ResourceManager.GetString("strColunmFileName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Exportdatei:  ähnelt.
        /// </summary>
        internal static string strDataFile {
            get {
                return ResourceManager.GetString("strDataFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Symbolauflistung ähnelt.
        /// </summary>
        internal static string strItemListDialog {
            get {
                return ResourceManager.GetString("strItemListDialog", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Keine 2D-Symbole vorhanden ähnelt.
        /// </summary>
        internal static string strNoObject {
            get {
                return ResourceManager.GetString("strNoObject", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anzahl ähnelt.
        /// </summary>
        internal static string strNumber {
            get {
                return ResourceManager.GetString("strNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge für den Autor des PlugIns.
        /// </summary>
        internal static string strPlugInAuthor {
            get {
                return ResourceManager.GetString("strPlugInAuthor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die 2D-Symbolaufstellung ähnelt.
        /// </summary>
        internal static string strPlugInDescription {
            get {
                return ResourceManager.GetString("strPlugInDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die 2D-Symbolaufstellung 14.0 ähnelt.
        /// </summary>
        internal static string strPlugInName {
            get {
                return ResourceManager.GetString("strPlugInName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Projekt ähnelt.
        /// </summary>
        internal static string strProjectName {
            get {
                return ResourceManager.GetString("strProjectName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anzahl ähnelt.
        /// </summary>
        internal static string strTableAnz {
            get {
                return ResourceManager.GetString("strTableAnz", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die TableArtNr ähnelt.
        /// </summary>
        internal static string strTableArtNr {
            get {
                return ResourceManager.GetString("strTableArtNr", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die TableBeschr ähnelt.
        /// </summary>
        internal static string strTableBeschr {
            get {
                return ResourceManager.GetString("strTableBeschr", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bezeichnung ähnelt.
        /// </summary>
        internal static string strTableBez {
            get {
                return ResourceManager.GetString("strTableBez", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die TableDimension ähnelt.
        /// </summary>
        internal static string strTableDimension {
            get {
                return ResourceManager.GetString("strTableDimension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Preis ähnelt.
        /// </summary>
        internal static string strTablePreis {
            get {
                return ResourceManager.GetString("strTablePreis", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die ItemList2D.rtf ähnelt.
        /// </summary>
        internal static string strTemplateFile {
            get {
                return ResourceManager.GetString("strTemplateFile", resourceCulture);
            }
        }
    }
}
