/*
 * Gives typed, static access to the localized strings of the Torvolio.DalbeNia.Resources.Strings
 * resource set, the same base name ResourceHelper loads for its own string lookups. Each string
 * property asks the shared ResourceManager for the entry with its own name in the current Culture,
 * so a property and its resource key must be spelled the same. Culture starts out null, which lets
 * ResourceManager fall back to the thread's current UI culture. Setting it redirects every later
 * lookup here.
 */
namespace Torvolio.DalbeNia.Resources {
    /// <summary>
    ///   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Diese Klasse wurde von der StronglyTypedResourceBuilder automatisch generiert
    // -Klasse über ein Tool wie ResGen oder Visual Studio automatisch generiert.
    // Um Änderungen vorzunehmen, bearbeiten Sie die .ResX-Datei und führen Sie dann ResGen
    // mit der /str-Option erneut aus, oder erstellen Sie Ihr VS-Projekt neu.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Gibt die zwischengespeicherte ResourceManager-Instanz zurck, die von dieser Klasse verwendet wird.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                // The manager is created on first use and cached in resourceMan, so all properties
                // share one instance and its loaded resource sets.
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.DalbeNia.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   berschreibt die CurrentUICulture-Eigenschaft des aktuellen
        ///   Threads fr alle Ressourcennachschlagevorgnge, die diese stark typisierte
        ///   Ressourcenklasse verwenden.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                // Null here means no override; a value set through the setter applies to every
                // property until it is changed again.
                return resourceCulture;
            }
            set {
                // Changing Culture does not reset resourceMan; only the culture passed to
                // GetString changes.
                resourceCulture = value;
            }
        }
        
        /// <summary>
        /// Used as the text of the OK/Cancel prompt that ChangeFoilDialog shows before moving
        /// objects that forbid the destination foil type.
        /// </summary>
        public static string msgNotCopyableObjects {
            get {
                return ResourceManager.GetString("msgNotCopyableObjects", resourceCulture);
            }
        }
        
        /// <summary>
        /// Looked up like every other entry; ResourceManager returns null if the key is absent from
        /// the neutral and localized resources.
        /// </summary>
        public static string msgSameFoilNotAllowed {
            get {
                return ResourceManager.GetString("msgSameFoilNotAllowed", resourceCulture);
            }
        }

        public static string strApartments {
            get {
                return ResourceManager.GetString("strApartments", resourceCulture);
            }
        }
        
        public static string strBuilding {
            get {
                return ResourceManager.GetString("strBuilding", resourceCulture);
            }
        }
        
        public static string strCopyFoil {
            get {
                return ResourceManager.GetString("strCopyFoil", resourceCulture);
            }
        }
        
        public static string strDifferentStories {
            get {
                return ResourceManager.GetString("strDifferentStories", resourceCulture);
            }
        }
        
        public static string strFoils {
            get {
                return ResourceManager.GetString("strFoils", resourceCulture);
            }
        }
        
        /// <summary>
        /// Used as the caption of ChangeFoilDialog's confirmation prompt.
        /// </summary>
        public static string strMoveObjects {
            get {
                return ResourceManager.GetString("strMoveObjects", resourceCulture);
            }
        }
        
        /// <summary>
        /// DocumentViewer.Initialize uses this as both the toolbar button's name and its tooltip.
        /// </summary>
        public static string strMoveObjectToFoil {
            get {
                return ResourceManager.GetString("strMoveObjectToFoil", resourceCulture);
            }
        }
        
        /// <summary>
        /// Caption of the message that ChangeFoilDialog shows when OK is pressed without a chosen
        /// foil; strNoFoilChosen supplies its text.
        /// </summary>
        public static string strMoveTo {
            get {
                return ResourceManager.GetString("strMoveTo", resourceCulture);
            }
        }
        
        public static string strNewApartmentView {
            get {
                return ResourceManager.GetString("strNewApartmentView", resourceCulture);
            }
        }
        
        public static string strNewStoryAbove {
            get {
                return ResourceManager.GetString("strNewStoryAbove", resourceCulture);
            }
        }
        
        public static string strNewStoryBelow {
            get {
                return ResourceManager.GetString("strNewStoryBelow", resourceCulture);
            }
        }
        
        public static string strNewViewCategory {
            get {
                return ResourceManager.GetString("strNewViewCategory", resourceCulture);
            }
        }
        
        public static string strNoFoilChosen {
            get {
                return ResourceManager.GetString("strNoFoilChosen", resourceCulture);
            }
        }
        
        public static string strRemoveViewFromCategory {
            get {
                return ResourceManager.GetString("strRemoveViewFromCategory", resourceCulture);
            }
        }
        
        public static string strStory {
            get {
                return ResourceManager.GetString("strStory", resourceCulture);
            }
        }

        /// <summary>
        /// Message text that CategoryCreation shows when the entered name matches an existing view
        /// category; strViewCategories supplies its caption.
        /// </summary>
        public static string strViewCategorieNameExists {
            get {
                return ResourceManager.GetString("strViewCategorieNameExists", resourceCulture);
            }
        }
        
        public static string strViewCategories {
            get {
                return ResourceManager.GetString("strViewCategories", resourceCulture);
            }
        }
        
        public static string strViews {
            get {
                return ResourceManager.GetString("strViews", resourceCulture);
            }
        }
    }
}
