/*
 * One side of a roof built on a base line, holding its creases and opening outlines plus links to
 * the owning roof and an opposite section. AddCrease sets each crease's ParentSection, and
 * CopyValue clones another section's creases and openings into this one, re-parenting each crease
 * clone here. The protected constructor leaves both lists null, so a section made that way must
 * set them before the crease or opening methods are used.
 */
using System.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using System;

namespace Torvolio.CyRoof
{
  public partial class CyRoofSection
  {
    public CyRoofSection(Line3 line)
    {
      if (line==null)
      {
        // A null line is rejected up front because baseLine is built from it.
        throw new BaseArgumentNullException("line","RoofSection-Constructor");
      }
      baseLine = new Line2(line);
      roofCreases = new ArrayList();
      roofOpenings = new ArrayList();
    }

    protected CyRoofSection()
    {
      baseLine = null;
      mWallThickness = 0.0;
      roofCreases = null;
      roofOpenings = null;
      mParentRoof = null;
      mOpposide = null;
    }

    /// <summary>
    /// Appends rather than replaces: this section's lists must already exist and keep their
    /// entries, and source must have a crease list while its opening list may be null.
    /// </summary>
    protected void CopyValue(CyRoofSection source)
    {
      IEnumerator lEnumerator = source.roofCreases.GetEnumerator();
      if (lEnumerator.MoveNext())
      {
        do
        {
          CyRoofCreaseBase lClone = (lEnumerator.Current as CyRoofCreaseBase).Clone();
          // Clone leaves the copy without a parent section, so it is set here to this section.
          lClone.ParentSection = this;
          roofCreases.Add(lClone);
        }
        while (lEnumerator.MoveNext());
      }
      if (source.roofOpenings!=null)
      {
        lEnumerator = source.roofOpenings.GetEnumerator();
        if (lEnumerator.MoveNext())
        {
          do
          {
            Poly2 lCurve = lEnumerator.Current as Poly2;
            roofOpenings.Add((lCurve.Clone() as Poly2));
          }
          while (lEnumerator.MoveNext());
        }
      }
      GC.KeepAlive(this);
    }

    public double WallThickness
    {
      get{return mWallThickness;}
      set{mWallThickness=value;}
    }

    public virtual bool IsDormer
    {
      get{return false;}
    }

    public bool IsVerge
    {
      get{bool lReturnExpression = false;
        // Only a section with exactly one crease can be a verge; zero or several creases give
        // false.
        if (GetCreaseCount()==1)
        {
          object lCrease = roofCreases[0];
          GC.KeepAlive(this);
          if (((CyRoofCreaseBase) lCrease).IsVerge)
          {
            lReturnExpression = true;
          }
        }
        GC.KeepAlive(this);
        return lReturnExpression;
      }
    }

    public virtual CyRoofSection ParentSection
    {
      get{return null;}
    }

    public CyRoofStyle ParentRoof
    {
      get{return mParentRoof;}
      set{mParentRoof=value;}
    }

    public CyRoofSection Opposide
    {
      get{return mOpposide;}
      set{mOpposide=value;}
    }

    public ArrayList RoofCreases
    {
      get{return roofCreases;}
    }

    public ArrayList Openings
    {
      get{return roofOpenings;}
    }

    public Line2 BaseLine
    {
      get{return baseLine;}
    }

    public int GetCreaseCount()
    {
      int lCount = roofCreases.Count;
      GC.KeepAlive(this);
      return lCount;
    }

    public void AddCrease(CyRoofCreaseBase crease)
    {
      // The crease must not be null; it is tied to this section before being listed.
      crease.ParentSection = this;
      roofCreases.Add(crease);
      GC.KeepAlive(this);
    }

    public void AddOpening(Poly2 poly2)
    {
      roofOpenings.Add(poly2);
      GC.KeepAlive(this);
    }

    public CyRoofCreaseBase GetCrease(int creaseIndex)
    {
      // There is no range check, so a bad index makes ArrayList throw ArgumentOutOfRangeException,
      // unlike CyRoofCreaseBase.GetSurface, which returns null.
      object lCrease = roofCreases[creaseIndex];
      GC.KeepAlive(this);
      return (CyRoofCreaseBase) lCrease;
    }
    protected Line2 baseLine;
    protected double mWallThickness;
    protected ArrayList roofCreases;
    protected ArrayList roofOpenings;
    protected CyRoofStyle mParentRoof;
    protected CyRoofSection mOpposide;
    protected object mRefObject;
  }
}
