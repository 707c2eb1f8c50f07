/*
 * A dormer crease that reports itself as a dormer wing and adds a form type, a local direction, an
 * eaves level and mMaxRungPrick, which start at 0, 0.0, 0.0 and 0.005.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using System.Runtime.ExceptionServices;

namespace Torvolio.CyRoof
{
  public class CyDormerCreaseEyebrow:CyRoofCreaseBase
  {
    public CyDormerCreaseEyebrow(CyRoofSection parentSection)
    {
      bool lHasError = false;
      try
      {
        // The implicit base constructor has already run and left mParentSection null, so this
        // assignment is what ties the crease to its section.
        mParentSection = parentSection;
        mFormTyp = 0;
        mLocalDirection = 0.0;
        mEavesLevel = 0.0;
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

    public int mFormTyp;
    public double mLocalDirection;
    public double mEavesLevel;
    public double mMaxRungPrick;
  }
}
