/*
 * Holds a label, a content string and an optional unit type. Constructors that omit the unit leave
 * the field at its default enum value, and constructors that omit content leave it null.
 */
using System;
using Torvolio.PrilaZo;
namespace Torvolio.PlugIns.QuantitySurvey
{
  public class ElementInfo
  {
    private readonly String text;
    private readonly String content;
    private readonly UnitType unitType;

    public ElementInfo(String text, String content, UnitType unitType)
    {
      this.text = text;
      this.content = content;
      this.unitType = unitType;
    }
    public ElementInfo(String text, String content)
    {
      this.text = text;
      this.content = content;
    }
    public ElementInfo(String text)
    {
      this.text = text;
    }
    public String Text => text;
    public String Content => content;
    /// <summary>
    /// Indexes `GlobalConfig.Units` by the enum's integer value and returns that unit's
    /// presentation token, or an empty string when the unit is None.
    /// </summary>
    public String UnitType => unitType == Torvolio.PrilaZo.UnitType.None
      ? String.Empty
      : GlobalConfig.Units[(int)unitType].PresentationDescription.Token;
  }
}
