/*
 * The ordinary crease kind; it differs from CyRoofCreaseBase only in giving the overhang a
 * starting value of 0.5 instead of the field default 0.0.
 */
using Torvolio.PrilaZo;

namespace Torvolio.CyRoof
{
  public class CyRoofCrease:CyRoofCreaseBase
  {
    public CyRoofCrease()
    {
      bool lHasError = false;
      try
      {
        mOverhang = 0.5;
        lHasError = true;
      }
      finally
      {
        if (!lHasError)
        {
          Dispose(true);
        }
      }
    }

    static void CopyValues(CyRoofCrease a, CyRoofCrease b)
    {
      CyRoofCreaseBase.CopyValues(a,b);
      a.mOverhang = b.mOverhang;
    }
  }
}
