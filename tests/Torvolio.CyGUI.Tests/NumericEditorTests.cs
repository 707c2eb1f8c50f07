/*
 * Checks that NumericEditor holds Value inside MinValue and MaxValue, both when the value is set
 * and when a limit later moves past it.
 */
using Torvolio.CyGUI.Controls;
using Xunit;

namespace Torvolio.CyGUI.Tests
{
    public class NumericEditorTests
    {
        [Theory]
        [InlineData(-5.0, 0.0)]
        [InlineData(7.5, 7.5)]
        [InlineData(250.0, 100.0)]
        public void ValueIsKeptWithinTheLimits(double value, double expected)
        {
            using (NumericEditor editor = new NumericEditor())
            {
                editor.MinValue = 0.0;
                editor.MaxValue = 100.0;
                // With limits 0 to 100, -5 becomes 0, 7.5 stays and 250 becomes 100.
                editor.Value = value;
                Assert.Equal(expected, editor.Value);
            }
        }

        [Fact]
        public void NarrowerLimitsMoveTheValue()
        {
            using (NumericEditor editor = new NumericEditor())
            {
                editor.MaxValue = 100.0;
                editor.Value = 80.0;
                // Lowering the maximum below 80 pulls the value down to 50.
                editor.MaxValue = 50.0;
                Assert.Equal(50.0, editor.Value);
            }
        }
    }
}
