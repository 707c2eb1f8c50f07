/*
 * A Poly3 with an untyped Tag attached.
 */
using System;
using System.Reflection;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;

namespace Torvolio.CyRoof
{
  [DefaultMember("Item")]
  public partial class Poly3W:Poly3
  {
    public Poly3W(Poly3 src)
    {
      mTag = null;
      IVector3Enumerator lEnumerator = src.Points.GetEnumerator();
      if (lEnumerator.MoveNext())
      {
        do
        {
          // Each point of src is added in order without calling Clone on it; the Tag starts null
          // rather than taking a tag from src.
          Points.Add(lEnumerator.Current);
        }
        while (lEnumerator.MoveNext());
      }
      GC.KeepAlive(this);
    }

    public Poly3W()
    {
      mTag = null;
    }

    public Poly3W DeleteAligningPoints()
    {
      // Passes 1E-05 and 1E-06 to the two-argument overload.
      return DeleteAligningPoints(1E-05,1E-06);
    }

    public object Tag
    {
      get{return mTag;}
      set{mTag = value;}
    }
    
    object mTag;
  }
}
