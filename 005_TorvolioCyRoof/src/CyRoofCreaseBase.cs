/*
 * Holds one roof crease: pitch, width, a position whose y is the height, overhang and flags, plus
 * the surfaces, extern surfaces and hole outlines that belong to it. AddSurface and
 * AddExternSurface set this crease as each surface's Crease, and the owning section is kept in
 * ParentSection. Clone starts from a memberwise copy, swaps in fresh lists and lets CopyValues
 * fill them, so a clone never shares its hole or extern surface list with its source.
 */
using System.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using System;

namespace Torvolio.CyRoof
{
  public partial class CyRoofCreaseBase : IDisposable
  {
    public CyRoofCreaseBase()
    {
      mWith = 0.0;
      mManuel = false;
      mWingSupported = false;
      mPos = new Vector2();
      // The default pitch is a quarter of pi; mOverhang is not set here and stays 0.0 unless a
      // derived constructor sets it.
      mPitch = Math.PI*0.25;
      mRoofSurfaces = new ArrayList();
      mParentSection = null;
      mCreaseDataObject = null;
      mCurvePoints = null;
      mSweepVector = null;
      mRoofHoles = new ArrayList();
    }

    /// <summary>
    /// Copies b into a: scalars and the data reference are assigned, the position is rebuilt,
    /// extern surfaces are cloned and re-added so their Crease points at a, and hole outlines are
    /// cloned onto the end of a's hole list, which must not be null. Surfaces, parent section,
    /// curve points, sweep vector, eaves drag points and overhang are left as they were in a.
    /// </summary>
    protected static void CopyValues(CyRoofCreaseBase a, CyRoofCreaseBase b)
    {
      a.mWith = b.mWith;
      a.mManuel = b.mManuel;
      a.mWingSupported = b.mWingSupported;
      a.mCreaseDataObject = b.mCreaseDataObject;
      a.mPitch = b.mPitch;
      a.mPos = new Vector2(b.mPos);
      a.mExternalIndex = b.mExternalIndex;
      IEnumerator lEnumerator;
      if (b.mExternSurfaces != null)
      {
        a.mExternSurfaces = new ArrayList();
        lEnumerator = b.mExternSurfaces.GetEnumerator();
        if (lEnumerator.MoveNext())
        {
          do
          {
            CyRoofSurface lSurface = (lEnumerator.Current as CyRoofSurface).Clone() as CyRoofSurface;
            a.AddExternSurface(lSurface);
          }
          while (lEnumerator.MoveNext());
        }
      }
      ArrayList lArrayList = b.mRoofHoles;
      if (lArrayList != null)
      {
        lEnumerator = lArrayList.GetEnumerator();
        if (lEnumerator.MoveNext())
        {
          do
          {
            Poly2 lCurve = lEnumerator.Current as Poly2;
            a.mRoofHoles.Add((lCurve.Clone() as Poly2));
          }
          while (lEnumerator.MoveNext());
        }
      }
    }

    public double Pitch
    {
      get{return mPitch;}
      set{mPitch=value;}
    }

    public double Width
    {
      get{return mWith;}
      set{mWith=value;}
    }

    public bool IsManuel
    {
      get{return mManuel;}
      set{mManuel=value;}
    }

    public Vector2 Pos
    {
      // Both directions build a new Vector2, so changing a returned or passed vector does not move
      // the crease; Height changes y on the stored position.
      get{return new Vector2(mPos);}
      set{mPos = new Vector2(value);}
    }

    public double Height
    {
      set{mPos.y=value;}
      get{return mPos.y;}
    }

    public object CreaseDataReference
    {
      get{return mCreaseDataObject;}
      set{mCreaseDataObject=value;}
    }

    public int ExternalIndex
    {
      get{return mExternalIndex;}
      set{mExternalIndex=value;}
    }

    public CyRoofSection ParentSection
    {
      get{return mParentSection;}
      set{mParentSection = value;}
    }

    public virtual bool IsVerge
    {
      get{bool lReturnExpression;
        // A crease counts as a verge when the magnitude of Util.Cos of its pitch is below 0.001.
        lReturnExpression = Util.Abs(Util.Cos(mPitch))<0.001;
        GC.KeepAlive(this);
        return lReturnExpression;
      }
    }

    public virtual bool IsDormerWing
    {
      get{return false;}
    }

    public virtual double Overhang
    {
      get{return mOverhang;}
      set{mOverhang=value;}
    }

    public virtual double EavesHeight
    {
      get{double lReturnExpression;
        // Worked case: with mPos.y 3.0, mOverhang 0.5 and Util.Tan(mPitch) returning 1.0, the
        // result is 3.0 - 1.0*0.5 = 2.5; a verge skips the tangent and returns mPos.y unchanged.
        if (IsVerge)
        {
          lReturnExpression = mPos.y;
        }
        else
        {
          Vector2 lPos = mPos;
          double lTan = Util.Tan(mPitch);
          double lValue = mOverhang;
          lReturnExpression = lPos.y-lTan*lValue;
        }
        GC.KeepAlive(this);
        return lReturnExpression;
      }
    }

    public bool WingSupported
    {
      get{return mWingSupported;}
      set{mWingSupported=value;}
    }

    public Vector3List CurvePoints
    {
      get{return mCurvePoints;}
      set{mCurvePoints=value;}
    }

    public Vector3List EavesDragPoints
    {
      get{return mEavesDragPoints;}
      set{mEavesDragPoints=value;}
    }

    public Vector3 SweepVector
    {
      get{return mSweepVector;}
      set{mSweepVector=value;}
    }

    public ArrayList Surfaces
    {
      get{return mRoofSurfaces;}
    }

    public ArrayList ExternSurfaces
    {
      get{return mExternSurfaces;}
    }

    public ArrayList RoofHoles
    {
      get{return mRoofHoles;}
    }

    public virtual double GetHeightAboutWall()
    {
      return mPos.y;
    }

    public int GetSurfaceCount()
    {
      int lReturnExpression;
      ArrayList lParentSurface = mRoofSurfaces;
      // A null list counts as zero surfaces rather than throwing.
      if (lParentSurface==null)
      {
        lReturnExpression = 0;
      }
      else
      {
        int lCount = lParentSurface.Count;
        GC.KeepAlive(this);
        lReturnExpression = lCount;
      }
      return lReturnExpression;
    }

    public void AddSurface(CyRoofSurface surface)
    {
      if (surface != null)
      {
        // Null surfaces are skipped; a new one is tied back to this crease before it is listed,
        // and adding the same surface twice lists it twice.
        surface.Crease = this;
        mRoofSurfaces.Add(surface);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Takes the surface out of the crease's surface list; a surface not in it is ignored.
    /// </summary>
    public void RemoveSurface(CyRoofSurface surface)
    {
      if (surface != null)
      {
        mRoofSurfaces.Remove(surface);
      }
    }

    public void AddExternSurface(CyRoofSurface surface)
    {
      if (surface != null)
      {
        surface.Crease = this;
        // The extern list is created on first use, so ExternSurfaces stays null until the first
        // extern surface is added.
        if (mExternSurfaces==null)
        {
          mExternSurfaces = new ArrayList();
        }
        mExternSurfaces.Add(surface);
      }
      GC.KeepAlive(this);
    }

    public CyRoofSurface GetSurface(int surfaceIndex)
    {
      CyRoofSurface lReturnExpression;
      // Indices outside 0..count-1, for example -1 or count, give null instead of an exception.
      if (surfaceIndex>=0 && surfaceIndex<GetSurfaceCount())
      {
        object lSurface = mRoofSurfaces[surfaceIndex];
        GC.KeepAlive(this);
        lReturnExpression = (CyRoofSurface) lSurface;
      }
      else
      {
        lReturnExpression = null;
      }
      return lReturnExpression;
    }

    /// <summary>
    /// A copy of the crease (of the same kind) with its values, holes and extern surfaces; its
    /// computed surfaces are not copied, and it belongs to no section until added to one.
    /// </summary>
    public virtual CyRoofCreaseBase Clone()
    {
      // MemberwiseClone copies every field, so the clone shares the curve points, sweep vector,
      // eaves drag points and crease data object with this one; the lists are replaced before
      // CopyValues so the copied holes and extern surfaces do not land in this crease's lists.
      CyRoofCreaseBase lClone = (CyRoofCreaseBase) MemberwiseClone();
      lClone.mRoofSurfaces = new ArrayList();
      lClone.mRoofHoles = new ArrayList();
      lClone.mExternSurfaces = null;
      lClone.mParentSection = null;
      CopyValues(lClone,this);
      return lClone;
    }

    public void AddRoofHole(Poly2 poly2)
    {
      mRoofHoles.Add(poly2);
      GC.KeepAlive(this);
    }

    protected virtual void Dispose(bool disposing)
    {
      if (disposing)
      {
        ReleaseManaged();
      }
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
      GC.KeepAlive(this);
    }

    void ReleaseManaged()
    {
    }

    protected double mPitch;
    protected double mWith;
    protected bool mManuel;
    protected bool mWingSupported;
    protected int mExternalIndex;
    protected ArrayList mRoofSurfaces;
    protected Vector3List mCurvePoints;
    protected Vector3 mSweepVector;
    protected Vector3List mEavesDragPoints;
    protected CyRoofSection mParentSection;
    protected ArrayList mExternSurfaces;
    protected object mCreaseDataObject;
    protected ArrayList mRoofHoles;
    protected Vector2 mPos;
    protected double mOverhang;
  }
}
