namespace Torvolio.ZenlaFen.Resources {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Strings() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.ZenlaFen.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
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
        
        internal static string filManuals {
            get {
                return ResourceManager.GetString("filManuals", resourceCulture);
            }
        }
        
        internal static string msgNo3DPrinting {
            get {
                return ResourceManager.GetString("msgNo3DPrinting", resourceCulture);
            }
        }
        
        internal static string strApplicationExceptionMsg {
            get {
                return ResourceManager.GetString("strApplicationExceptionMsg", resourceCulture);
            }
        }
        
        internal static string strApplicationExceptionTitle {
            get {
                return ResourceManager.GetString("strApplicationExceptionTitle", resourceCulture);
            }
        }
        
        internal static string strCurrentUICulture {
            get {
                return ResourceManager.GetString("strCurrentUICulture", resourceCulture);
            }
        }
        
        internal static string strFatalErrorApplicationExit {
            get {
                return ResourceManager.GetString("strFatalErrorApplicationExit", resourceCulture);
            }
        }
        
        internal static string strFatalErrorTitle {
            get {
                return ResourceManager.GetString("strFatalErrorTitle", resourceCulture);
            }
        }
        
        internal static string strMenuItemAntialiasLight {
            get {
                return ResourceManager.GetString("strMenuItemAntialiasLight", resourceCulture);
            }
        }
        
        internal static string strMenuItemAntialiasMiddle {
            get {
                return ResourceManager.GetString("strMenuItemAntialiasMiddle", resourceCulture);
            }
        }
        
        internal static string strMenuItemAntialiasNone {
            get {
                return ResourceManager.GetString("strMenuItemAntialiasNone", resourceCulture);
            }
        }
        
        internal static string strMenuItemAntialiasStrong {
            get {
                return ResourceManager.GetString("strMenuItemAntialiasStrong", resourceCulture);
            }
        }
        
        internal static string strPlugInExceptionMsg {
            get {
                return ResourceManager.GetString("strPlugInExceptionMsg", resourceCulture);
            }
        }
        
        internal static string strPlugInExceptionTitle {
            get {
                return ResourceManager.GetString("strPlugInExceptionTitle", resourceCulture);
            }
        }
        
        internal static string strPostMortemExceptionMessage {
            get {
                return ResourceManager.GetString("strPostMortemExceptionMessage", resourceCulture);
            }
        }
        
        internal static string strPostMortemMessage {
            get {
                return ResourceManager.GetString("strPostMortemMessage", resourceCulture);
            }
        }
        
        internal static string strPostMortemSaveMessage {
            get {
                return ResourceManager.GetString("strPostMortemSaveMessage", resourceCulture);
            }
        }
        
        internal static string strRedoNActions {
            get {
                return ResourceManager.GetString("strRedoNActions", resourceCulture);
            }
        }
        
        internal static string strRedoOneAction {
            get {
                return ResourceManager.GetString("strRedoOneAction", resourceCulture);
            }
        }
        
        internal static string strRestartNeeded {
            get {
                return ResourceManager.GetString("strRestartNeeded", resourceCulture);
            }
        }
        
        internal static string strUndoNActions {
            get {
                return ResourceManager.GetString("strUndoNActions", resourceCulture);
            }
        }
        
        internal static string strUndoOneAction {
            get {
                return ResourceManager.GetString("strUndoOneAction", resourceCulture);
            }
        }
        
        internal static string strUnknown {
            get {
                return ResourceManager.GetString("strUnknown", resourceCulture);
            }
        }
        
        internal static string strView2DTitle {
            get {
                return ResourceManager.GetString("strView2DTitle", resourceCulture);
            }
        }
        
        internal static string strView3DTitle {
            get {
                return ResourceManager.GetString("strView3DTitle", resourceCulture);
            }
        }
        
        internal static string strWizards {
            get {
                return ResourceManager.GetString("strWizards", resourceCulture);
            }
        }
    }
}
