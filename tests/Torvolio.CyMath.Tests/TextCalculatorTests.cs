/*
 * Checks that TextCalculator evaluates arithmetic text and reports SyntaxError for empty,
 * unfinished or unknown input.
 */
using Torvolio.CyMath;
using Xunit;

namespace Torvolio.CyMath.Tests
{
  public class TextCalculatorTests
  {
    [Theory]
    [InlineData("1/2 * 4", 2.0)]
    [InlineData("2 + 3 * 4", 14.0)]
    [InlineData("-(2 + 1) * 3", -9.0)]
    public void ExpressionIsEvaluatedWithPrecedence(string text, double expected)
    {
      TextCalculatorResult result;
      // Worked values: 1/2 * 4 goes left to right to 2, 3 * 4 binds before + for 14, and the
      // negated bracket gives -3 * 3 = -9.
      Assert.Equal(expected, TextCalculator.Calculate(text, out result), 10);
      Assert.Equal(TextCalculatorResult.Success, result);
    }

    [Theory]
    [InlineData("")]
    [InlineData("2 +")]
    [InlineData("(2")]
    [InlineData("4 x")]
    public void InvalidTextIsASyntaxError(string text)
    {
      TextCalculatorResult result;
      TextCalculator.Calculate(text, out result);
      Assert.Equal(TextCalculatorResult.SyntaxError, result);
    }
  }
}
