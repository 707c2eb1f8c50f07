/*
 * A roof surface outline that knows its crease, an optional parent surface, a rung index, hole and
 * rung lists and an external index. Its role is read from that state: a surface with a rung list
 * is curved, one with a rung index of 0 or more is a rung, and one with a parent surface but a
 * negative rung index is a hole.
 */
using System.Reflection;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;


namespace Torvolio.CyRoof
{
  [DefaultMember("Item")]
  public partial class CyRoofSurface:Poly3W
  {
    public CyRoofSurface()
    {
      mParentCrease = null;
      mParentSurface = null;
      // -1 means not a rung; with mParentSurface also null, a new surface is neither rung nor
      // hole, and both lists start null.
      mRungIndex = -1;
      holes = null;
      rungs = null;
      externalIndex = -1;
    }

    public int ExternalIndex
    {
      get{return externalIndex;}
      set{externalIndex=value;}
    }

    public CyRoofCreaseBase Crease
    {
      get{return mParentCrease;}
      set{mParentCrease = value;}
    }

    public Poly3List Holes
    {
      get{return holes;}
    }

    public Poly3List Rungs
    {
      get{return rungs;}
    }

    public bool IsCurved
    {
      get{return (rungs!=null? (byte) 1:(byte) 0) != 0;}
    }

    public bool IsRung
    {
      get{return (mRungIndex>=0? (byte) 1:(byte) 0) != 0;}
    }

    public bool IsHole
    {
      get{return (mParentSurface!=null && mRungIndex<0 ? (byte) 1:(byte) 0) != 0;}
    }

    public int RungIndex
    {
      get{return mRungIndex;}
      set{mRungIndex=value;}
    }

    /// <summary>
    /// A copy of the outline (the edge points with their infos), the holes, rungs and indices; the
    /// copy belongs to the same crease.
    /// </summary>
    public override object Clone()
    {
      CyRoofSurface lClone = new CyRoofSurface();
      foreach (Vector3 lPoint in Points)
      {
        lClone.Points.Add((Vector3) lPoint.Clone());
      }
      lClone.Closed = Closed;
      // Tag and the parent links are assigned by reference, not cloned.
      lClone.Tag = Tag;
      lClone.externalIndex = externalIndex;
      lClone.mParentCrease = mParentCrease;
      lClone.mParentSurface = mParentSurface;
      lClone.mRungIndex = mRungIndex;
      lClone.holes = holes == null ? null : (Poly3List) holes.Clone();
      lClone.rungs = rungs == null ? null : (Poly3List) rungs.Clone();
      return lClone;
    }

    void SetParentSurface(CyRoofSurface parentSurface)
    {
      mParentSurface = parentSurface;
    }

    Poly3List holes;
    Poly3List rungs;
    int externalIndex;
    CyRoofCreaseBase mParentCrease; 
    CyRoofSurface mParentSurface; 
    int mRungIndex;
  }
}
