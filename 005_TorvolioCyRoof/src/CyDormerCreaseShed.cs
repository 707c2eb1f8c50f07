/*
 * A dormer crease kind with no fields of its own that only ties itself to a section; IsDormerWing
 * is not overridden, so it reports false, unlike the arc, eyebrow and trapezoidal kinds.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using System.Runtime.ExceptionServices;

namespace Torvolio.CyRoof
{
  public class CyDormerCreaseShed:CyRoofCreaseBase
  {
    public CyDormerCreaseShed(CyRoofSection parentSection)
    {
      bool lHasError = false;
      try
      {
        mParentSection = parentSection;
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

    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose(bool disposing)
    {
      // Either branch hands the disposing flag on to the base unchanged.
      if (disposing)
      {
        try
        {
        }
        finally
        {
          base.Dispose(true);
        }
      }
      else
      {
        base.Dispose(false);
      }
    }

    void ReleaseManaged()
    {
    }
  }
}
