/*
 * Bit flags that choose which parts the universal 3D cursor draws, such as crosswires, bar
 * previews, edges or surfaces under the cursor.
 */
namespace DortaRo.Common.Tools {
  /// <summary>
  /// Each member is one distinct bit, so several options can be combined with bitwise OR and tested
  /// with AND.
  /// </summary>
  [System.Flags]
  public enum Cursor3dUniversalFlags : int {
    surfaceUnderCursor      = /* 2^ 0 */ 0x00000001,
    barEle                  = /* 2^ 1 */ 0x00000002,
    crosswire               = /* 2^ 2 */ 0x00000004,
    polygon                 = /* 2^ 3 */ 0x00000008,
    rect                    = /* 2^ 4 */ 0x00000010,
    barEleWireframe         = /* 2^ 5 */ 0x00000020,
    barEleArrowOnEnd        = /* 2^ 6 */ 0x00000040,
    edgeUnderCursor         = /* 2^ 7 */ 0x00000080,
    edgeAndParaEdge         = /* 2^ 8 */ 0x00000100,
    edgeAndPlumbEdge        = /* 2^ 9 */0x00000200,
    barEleTwoPoints         = /* 2^10 */ 0x00000400,
    noRubberBand            = /* 2^11 */ 0x00000800,     // no rubber band in 2D draw method
    roofUnderCursor         = /* 2^12 */ 0x00001000,
    crossWireBox            = /* 2^13 */ 0x00002000,
    crossWireBoxWithoutCoordinateSymbol = /* 2^14 */ 0x00004000,
  }
}
