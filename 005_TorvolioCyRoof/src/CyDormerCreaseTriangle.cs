/*
 * A dormer crease kind that only ties itself to the given section and keeps the base IsDormerWing,
 * which returns false.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using System.Runtime.ExceptionServices;

namespace Torvolio.CyRoof
{
  public class CyDormerCreaseTriangle:CyRoofCreaseBase
  {
    public CyDormerCreaseTriangle(CyRoofSection parentSection)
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

    /// <summary>
    /// Both branches hand the disposing flag to CyRoofCreaseBase.Dispose, which calls its own
    /// ReleaseManaged only for true.
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose(bool disposing)
    {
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
