/*
 * A roof section that reports itself as a dormer and, unlike a plain section whose ParentSection
 * is always null, returns the section it was built under, along with a settable dormer index.
 */
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyRoof
{
  public class CyDormerSection:CyRoofSection
  {
    public CyDormerSection(Line3 line,CyRoofSection parentSection,int dormerIndex):base(line)
    {
      mDormerIndex = dormerIndex;
      mParentSection = parentSection;
    }

    public override bool IsDormer
    {
      get{return true;}
    }

    public override CyRoofSection ParentSection
    {
      get{return mParentSection;}
    }

    public int DormerIndex
    {
      get{return mDormerIndex;}
      set{mDormerIndex=value;}
    }

    CyRoofSection mParentSection;
    int mDormerIndex;
  }
}
