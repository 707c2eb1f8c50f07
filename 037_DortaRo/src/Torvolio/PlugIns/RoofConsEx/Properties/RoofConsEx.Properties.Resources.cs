/*
 * Gives the plug-in lazy access to the embedded resources named
 * "Torvolio.PlugIns.RoofConsEx.Properties.Resources" in its own assembly. ResourceManager builds
 * one manager on its first read and returns that same manager afterwards. Culture only stores a
 * value, and no lookup shown here passes it on.
 */
namespace Torvolio.PlugIns.RoofConsEx.Properties {
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        /// <summary>
        /// Null until ResourceManager is first read, and then shared by every caller of that
        /// getter.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Resources() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // Two threads that pass this check together may each build a manager. The
                // assignment that runs last is kept, and both managers read the same embedded
                // data.
                if (object.ReferenceEquals(resourceMan, null)) {
                    // Its base name must match the embedded
                    // "Torvolio.PlugIns.RoofConsEx.Properties.Resources" manifest name, or GetString
                    // calls through it throw MissingManifestResourceException.
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.PlugIns.RoofConsEx.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
    }
}
