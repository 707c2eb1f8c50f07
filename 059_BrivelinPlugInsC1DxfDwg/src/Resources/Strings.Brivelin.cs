namespace Brivelin.PlugIns.C1DxfDwg.Resources {
    /// <summary>
    ///    Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Die Klasse wurde von der StronglyTypedResourceBuilder automatisch generiert
    // -Klasse über ein Tool wie ResGen oder Visual Studio automatisch generiert.
    // Um einen Member hinzuzufügen oder zu entfernen, bearbeiten Sie die .ResX-Datei und führen dann ResGen
    // mit der /str-Option erneut aus, oder Sie erstellen Ihr VS-Projekt neu.
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///    Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Brivelin.PlugIns.C1DxfDwg.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///    Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        ///    Ressourcennachschlagevorgänge, die diese stark typisierte Ressourcenklasse verwenden.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Adjust Scaling ähnelt.
        /// </summary>
        public static string mnuAdjustScaling {
            get {
                return ResourceManager.GetString("mnuAdjustScaling", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Attention ähnelt.
        /// </summary>
        public static string strAttention {
            get {
                return ResourceManager.GetString("strAttention", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Color ähnelt.
        /// </summary>
        public static string strColor {
            get {
                return ResourceManager.GetString("strColor", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Description ähnelt.
        /// </summary>
        public static string strDescription {
            get {
                return ResourceManager.GetString("strDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Drawings ähnelt.
        /// </summary>
        public static string strDrawingPlural {
            get {
                return ResourceManager.GetString("strDrawingPlural", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Properties for Drawing ähnelt.
        /// </summary>
        public static string strDrawingProps {
            get {
                return ResourceManager.GetString("strDrawingProps", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Drawing ähnelt.
        /// </summary>
        public static string strDXFSymbol {
            get {
                return ResourceManager.GetString("strDXFSymbol", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Drawings ähnelt.
        /// </summary>
        public static string strDXFSymbols {
            get {
                return ResourceManager.GetString("strDXFSymbols", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die PlugIn assembly is not installed! ähnelt.
        /// </summary>
        public static string strFileLoad {
            get {
                return ResourceManager.GetString("strFileLoad", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Freeze ähnelt.
        /// </summary>
        public static string strFreeze {
            get {
                return ResourceManager.GetString("strFreeze", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die &amp;DXF,&amp;DWG ähnelt.
        /// </summary>
        public static string strHelpDXDDWG {
            get {
                return ResourceManager.GetString("strHelpDXDDWG", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die /help.html ähnelt.
        /// </summary>
        public static string strHelpFile {
            get {
                return ResourceManager.GetString("strHelpFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die This product is not a part of the C1® Bim Suite and the DXF/DWG import for C1® Bim Suite software is still active. You may import a DWG or DXF file without this C1® product. Please contact the corresponding software vendor. ähnelt.
        /// </summary>
        public static string strIsNotInStandard {
            get {
                return ResourceManager.GetString("strIsNotInStandard", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Layer ähnelt.
        /// </summary>
        public static string strLayer {
            get {
                return ResourceManager.GetString("strLayer", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die  MB ähnelt.
        /// </summary>
        public static string strMB {
            get {
                return ResourceManager.GetString("strMB", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Import DXF/DWG... ähnelt.
        /// </summary>
        public static string strMenuDxfImport {
            get {
                return ResourceManager.GetString("strMenuDxfImport", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die The Drawing contains  ähnelt.
        /// </summary>
        public static string strMessageEntyties1 {
            get {
                return ResourceManager.GetString("strMessageEntyties1", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die  entities! Import may results in hanging, crashing of the program and much slower import! ähnelt.
        /// </summary>
        public static string strMessageEntyties2 {
            get {
                return ResourceManager.GetString("strMessageEntyties2", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die The Drawing size is  ähnelt.
        /// </summary>
        public static string strMessageFileSize1 {
            get {
                return ResourceManager.GetString("strMessageFileSize1", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die  MB! Import may results in hanging, crashing of the program and much slower import! ähnelt.
        /// </summary>
        public static string strMessageFileSize2 {
            get {
                return ResourceManager.GetString("strMessageFileSize2", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Name ähnelt.
        /// </summary>
        public static string strName {
            get {
                return ResourceManager.GetString("strName", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die View ähnelt.
        /// </summary>
        public static string strView {
            get {
                return ResourceManager.GetString("strView", resourceCulture);
            }
        }
        
        /// <summary>
        ///    Sucht eine lokalisierte Zeichenfolge , die Visible ähnelt.
        /// </summary>
        public static string strVisible {
            get {
                return ResourceManager.GetString("strVisible", resourceCulture);
            }
        }
    }
}
