/*
 * Serves the IFC plug-in's texts as static properties, each a fresh lookup by its key in one
 * resource set. The ResourceManager is built on first read and reused, and every lookup passes
 * Culture, so setting Culture once changes all texts together.
 */
using System.Globalization;
using System.Resources;

namespace Brivelin.PlugIns.PsiThermIFC
{
    /// <summary>
    /// The plug-in's texts: menu and tool names, questions and messages of the IFC import.
    /// </summary>
    internal class LocalizedTexts
    {
        /// <summary>
        /// Null until ResourceManager is first read; from then on it holds the one manager that all
        /// properties share.
        /// </summary>
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                // Only the first read creates the manager; later reads return the cached one.
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("Brivelin.PlugIns.PsiThermIFC.Resources.LocalizedTexts", typeof(LocalizedTexts).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Left null, lookups use the current thread's UI culture.
        /// </summary>
        internal static CultureInfo Culture { get; set; }

        /// <summary>
        /// A key that the resources lack yields null rather than an exception.
        /// </summary>
        internal static string IfcSetup => ResourceManager.GetString("IfcSetup", Culture);

        internal static string IfcMenuEntry => ResourceManager.GetString("IfcMenuEntry", Culture);

        internal static string IfcCategory => ResourceManager.GetString("IfcCategory", Culture);

        internal static string IfcMessGuide => ResourceManager.GetString("IfcMessGuide", Culture);

        internal static string IfcMessGuideCont => ResourceManager.GetString("IfcMessGuideCont", Culture);

        internal static string IfcChoice2 => ResourceManager.GetString("IfcChoice2", Culture);

        internal static string IfcChoice3 => ResourceManager.GetString("IfcChoice3", Culture);

        internal static string BtnSaveModelMess => ResourceManager.GetString("BtnSaveModelMess", Culture);

        internal static string BtnSaveModel => ResourceManager.GetString("BtnSaveModel", Culture);

        internal static string IfcQuestDoYouWantToExportAgain => ResourceManager.GetString("IfcQuestDoYouWantToExportAgain", Culture);

        internal static string IfcQuest => ResourceManager.GetString("IfcQuest", Culture);

        internal static string IfcMessNoValidIfc => ResourceManager.GetString("IfcMessNoValidIfc", Culture);
    }
}
