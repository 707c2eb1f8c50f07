/*
 * Builds a length unit from meter and feet descriptions and presents it in feet. With feet and
 * inches combined, a negative length must keep its sign and its whole feet.
 */
using Xunit;

namespace Torvolio.PrilaZo.Tests
{
    public class UnitTests
    {
        [Fact]
        public void NegativeLengthInFeetAndInchesKeepsItsFeet()
        {
            Unit length = new Unit(UnitType.Length);
            length.Descriptions.Add(new UnitDescription(0, "Meter", "m", "Meter", 1d, 3, 0, 3));
            length.Descriptions.Add(new UnitDescription(4, "Feet", "ft", "Feet", 1d / 0.3048, 2, 0, 2));
            length.SetPresentationDescription((byte)4);
            UnitFlags flags = Unit.Flags;
            Unit.Flags = UnitFlags.CombineFeetInch;
            try
            {
                // 1.6002 m × (1/0.3048) = 5.25 ft, which is 5 feet and 0.25 × 12 = 3 inches.
                Assert.Equal("5'-3''", length.FormatValue(1.6002, false));
                Assert.Equal("-5'-3''", length.FormatValue(-1.6002, false));
            }
            finally
            {
                // Unit.Flags is static, so the earlier flags are put back for the tests that
                // follow.
                Unit.Flags = flags;
            }
        }
    }
}
