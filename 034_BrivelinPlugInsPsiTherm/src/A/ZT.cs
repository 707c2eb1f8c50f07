using System.Globalization;

namespace A
{
    /// <summary>
    /// The obfuscator's lookup of the strings this assembly hides behind numbers. The hidden
    /// strings are not decoded here: each number stands for itself as an opaque key
    /// ("#" and the number), so a key written under a number is read back under the same number
    /// and a text looked up by it is simply not found.
    /// </summary>
    internal static class ZT
    {
        internal static string L(int id)
        {
            return "#" + id.ToString(CultureInfo.InvariantCulture);
        }
    }
}
