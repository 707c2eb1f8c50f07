/*
 * A crease kind for dormers that reports itself as a dormer wing and carries its own mEavesLevel,
 * mPrick and mMaxRungPrick, set to 0.0, 1.0 and 0.005 when built; surfaces, holes and pitch come
 * from CyRoofCreaseBase.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using System.Runtime.ExceptionServices;

namespace Torvolio.CyRoof
{
  public class CyDormerCreaseArc:CyRoofCreaseBase
  {
    public CyDormerCreaseArc(CyRoofSection parentSection)
    {
      // The flag turns true only after every assignment, so the finally block disposes the partly
      // built crease just when one of them threw.
      bool lHasError = false;
      try
      {
        mParentSection = parentSection;
        mEavesLevel = 0.0;
        mPrick = 1.0;
        mMaxRungPrick = 0.005;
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

    public override bool IsDormerWing
    {
      get{return true;}
    }

    void ReleaseManaged()
    {
    }

    public double mEavesLevel;
    public double mPrick;
    public double mMaxRungPrick;
  }
}
