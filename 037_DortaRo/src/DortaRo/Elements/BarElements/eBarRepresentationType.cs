/*
 * Combinable bit flags choosing which bar representations are drawn.
 */
using System;

namespace DortaRo.Elements.BarElements {
  [Flags]
  public enum eBarRepresentationType {
    noDetailSolid = 1,
    systemAxis = 2,
    placeAxis = 4,
  }
}
