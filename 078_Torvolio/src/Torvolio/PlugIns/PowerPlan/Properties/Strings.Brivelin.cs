/*
 * Gives internal access to three summary strings stored under the resource base name
 * Torvolio.PlugIns.PowerPlan.Properties.Strings. It uses its own lazily created ResourceManager
 * and its own Culture, separate from the Resources class.
 */
namespace Torvolio.PlugIns.PowerPlan.Properties
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings
    {
        /// <summary>
        /// Cached manager; null until ResourceManager is first read, then reused.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        /// <summary>
        /// Separate from Resources.Culture; setting one does not change the other. While null,
        /// lookups use the current UI culture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // Created once on the first read, from the assembly that holds this class.
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.PlugIns.PowerPlan.Properties.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        /// <summary>
        /// Each string is looked up on every read with the current Culture; a key that is not found
        /// gives null.
        /// </summary>
        internal static string strSummaryPredefinedPSymbols
        {
            get
            {
                return ResourceManager.GetString("strSummaryPredefinedPSymbols", resourceCulture);
            }
        }

        internal static string strSummaryPSymbolsOutside
        {
            get
            {
                return ResourceManager.GetString("strSummaryPSymbolsOutside", resourceCulture);
            }
        }

        internal static string strWithoutIndividuallyAddedPSymbols
        {
            get
            {
                return ResourceManager.GetString("strWithoutIndividuallyAddedPSymbols", resourceCulture);
            }
        }
    }
}
