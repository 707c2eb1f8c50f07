using System;

namespace DortaRo.Elements.BarElements
{
  /// <summary>
  /// How a bar element is drawn (BarNcBaseElement.viewTypeFlags; 0 draws the solids with the
  /// standard material): Custom leaves the regular solids out, Axial adds the axis cylinder.
  /// </summary>
  [Flags]
  public enum eViewType
  {
    Custom = 1,
    Axial = 2
  }
}
