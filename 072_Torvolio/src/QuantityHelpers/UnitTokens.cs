/*
 * Reads the default unit tokens for length, area and volume once, when the class is first used,
 * from the global unit table.
 */
using Torvolio.PrilaZo;

namespace QuantityHelpers
{
    internal static class UnitTokens
    {
       internal static string LengthUnitToken = GlobalConfig.Units[(int)UnitType.Length].DefaultDescription.Token;
       internal static string AreaUnitToken = GlobalConfig.Units[(int)UnitType.Area].DefaultDescription.Token;
       internal static string VolumeUnitToken = GlobalConfig.Units[(int)UnitType.Volume].DefaultDescription.Token;
    }
}
