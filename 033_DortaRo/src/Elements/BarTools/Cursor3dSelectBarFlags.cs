/*
 * Bit flags that choose what a bar-selection cursor draws. Each member is its own bit, so options
 * combine with OR and are tested with AND.
 */
namespace DortaRo.Elements.BarTools {
  [System.Flags]
  public enum Cursor3dSelectBarFlags : int {
    boxed             = /* 2^ 0 */ 0x00000001,
    boxArrow          = /* 2^ 1 */ 0x00000002,
    boxPlane          = /* 2^ 2 */ 0x00000004,
    line              = /* 2^ 3 */ 0x00000008,
    plane             = /* 2^ 4 */ 0x00000010,
    cross             = /* 2^ 5 */ 0x00000020,
    systemAxis        = /* 2^ 6 */ 0x00000040,
    systemNodes       = /* 2^ 7 */ 0x00000080,
    surfaceUnderCursor= /* 2^ 8 */ 0x00000100,
  }
}
