/*
 * Defines combinable flags for 3D cursor bar selection and two plain enums for exclusive
 * horizontal and vertical placement choices.
 */
using System;

namespace DortaRo.Elements.BarTools {
  [Flags]
  public enum Cursor3dSelectBarFlags {
    boxed = 1, boxArrow = 2, boxPlane = 4,
    line = 8, plane = 16, cross = 32,
    systemAxis=64,systemNodes=128,surfaceUnderCursor=256
  }

  public enum ePlacePosTyp { left=0, center=1, right=2 }
  public enum ePlacePosHeightTyp { top=0, center=1,bottom=2}
  
}
