/*
 * A dormer crease kind with no fields of its own that ties itself to the given section and reports
 * itself as a dormer wing; values, surfaces and holes come from CyRoofCreaseBase.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using System.Runtime.ExceptionServices;

namespace Torvolio.CyRoof
{
  public class CyDormerCreaseTrapezoidal:CyRoofCreaseBase
  {
    public CyDormerCreaseTrapezoidal(CyRoofSection parentSection)
    {
      // Set true only when the assignment completes; otherwise the finally block disposes the
      // object before the exception leaves.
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
  }
}
