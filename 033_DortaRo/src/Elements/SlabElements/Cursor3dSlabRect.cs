/*
 * Slab cursor with no behaviour of its own beyond Cursor3dSlab.
 */
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;

namespace DortaRo.Elements.SlabElements
{
  public class Cursor3dSlabRect : Cursor3dSlab
  {
    public Cursor3dSlabRect(Tool tool)
      : base(tool)
    {
    }
  }
}
