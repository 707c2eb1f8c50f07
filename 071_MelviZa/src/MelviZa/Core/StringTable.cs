namespace MelviZa.Core
{
    /// <summary>
    /// The obfuscator's table of hidden strings, read by number. The strings are not decoded: each number reads
    /// as the '#'-id placeholder of A.FX.
    /// </summary>
    internal static class StringTable
    {
        internal static string Get(int id)
        {
            return A.FX.L(id);
        }
    }
}
