using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Constraint;
using Brivelin.CyMath;
using Brivelin.CyVisu.Public;

namespace DortaRo.Elements.SlabElements
{
  /// <summary>
  /// Rectangle variant of the slab cursor. It adds no behaviour of its own.
  /// </summary>
  public class Cursor3dSlabRect : Cursor3dSlab
  {
    public Cursor3dSlabRect(Tool tool)
      : base(tool)
    {
    }
  }
}
