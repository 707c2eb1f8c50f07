using A;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// The version tags of stored module data (PsiModuleProperties.Version).
    /// </summary>
    internal static class Version
    {
        /// <summary>
        /// The tag of module data written now; the calculation writes the same tag.
        /// </summary>
        internal static readonly string current = ZT.L(10468);

        /// <summary>
        /// The tag of module data stored before 9.0.3, which carried none.
        /// </summary>
        internal const string before9_0_3 = "";
    }
}
