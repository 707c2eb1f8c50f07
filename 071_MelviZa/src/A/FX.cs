using System.Globalization;

namespace A
{
    /// <summary>
    /// The obfuscator's lookup of the strings this assembly hides behind numbers. The hidden
    /// strings are not decoded here: each number stands for itself as an opaque key
    /// ("#" and the number).
    /// </summary>
    internal static class FX
    {
        internal static string L(int id)
        {
            return "#" + id.ToString(CultureInfo.InvariantCulture);
        }
    }
}
