using System;
using System.Globalization;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Evaluates an arithmetic expression typed into a value field, e.g. "1/2 * 4" or
  /// "-(2,5 + 1) * 3": numbers in the current culture's decimal notation, + - * /, signs and
  /// parentheses, blanks ignored, * and / bind before + and -, which bind before the comparisons
  /// == and != (1 when true, else 0, as the NC parameters use them, e.g. "(&RL==0)").
  /// </summary>
  public static class TextCalculator
  {
    #region METHODS

    /// <summary>
    /// Returns the value of the expression; result tells whether the text was valid (on a syntax
    /// error the value is 0).
    /// </summary>
    public static double Calculate(string text, out TextCalculatorResult result)
    {
      Parser parser = new Parser(text ?? string.Empty);
      double value;
      if (parser.TryExpression(out value) && parser.AtEnd)
      {
        result = TextCalculatorResult.Success;
        return value;
      }
      result = TextCalculatorResult.SyntaxError;
      return 0.0;
    }

    #endregion // METHODS

    #region Parser

    /// <summary>
    /// Recursive descent over the text: expression = term {(+|-) term} [(==|!=) expression],
    /// term = factor {(*|/) factor},
    /// factor = (+|-) factor | number | "(" expression ")".
    /// </summary>
    class Parser
    {
      readonly string text;
      readonly string decimalSeparator;
      int pos;

      public Parser(string text)
      {
        this.text = text;
        this.decimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
      }

      public bool AtEnd
      {
        get { SkipBlanks(); return pos >= text.Length; }
      }

      public bool TryExpression(out double value)
      {
        if (!TryTerm(out value))
          return false;
        char op;
        while (TryOperator('+', '-', out op))
        {
          double right;
          if (!TryTerm(out right))
            return false;
          value = op == '+' ? value + right : value - right;
        }
        if (TryComparison(out op))
        {
          double right;
          if (!TryExpression(out right))
            return false;
          value = (Math.Abs(value - right) < Util.Epsilon8) == (op == '=') ? 1.0 : 0.0;
        }
        return true;
      }

      bool TryTerm(out double value)
      {
        if (!TryFactor(out value))
          return false;
        char op;
        while (TryOperator('*', '/', out op))
        {
          double right;
          if (!TryFactor(out right))
            return false;
          value = op == '*' ? value * right : value / right;
        }
        return true;
      }

      bool TryFactor(out double value)
      {
        char op;
        if (TryOperator('+', '-', out op))
        {
          if (!TryFactor(out value))
            return false;
          if (op == '-')
            value = -value;
          return true;
        }
        if (TryOperator('(', '(', out op))
        {
          if (!TryExpression(out value))
            return false;
          return TryOperator(')', ')', out op);
        }
        return TryNumber(out value);
      }

      bool TryNumber(out double value)
      {
        SkipBlanks();
        int start = pos;
        while (pos < text.Length)
        {
          if (char.IsDigit(text[pos]))
            pos++;
          else if (string.CompareOrdinal(text, pos, decimalSeparator, 0, decimalSeparator.Length) == 0)
            pos += decimalSeparator.Length;
          else
            break;
        }
        value = 0.0;
        return pos > start
          && double.TryParse(text.Substring(start, pos - start), NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture, out value);
      }

      bool TryOperator(char first, char second, out char op)
      {
        SkipBlanks();
        op = pos < text.Length ? text[pos] : '\0';
        if (op != '\0' && (op == first || op == second))
        {
          pos++;
          return true;
        }
        return false;
      }

      bool TryComparison(out char op)
      {
        SkipBlanks();
        op = pos + 1 < text.Length && text[pos + 1] == '=' ? text[pos] : '\0';
        if (op != '=' && op != '!')
          return false;
        pos += 2;
        return true;
      }

      void SkipBlanks()
      {
        while (pos < text.Length && char.IsWhiteSpace(text[pos]))
          pos++;
      }
    }

    #endregion // Parser
  }
}
