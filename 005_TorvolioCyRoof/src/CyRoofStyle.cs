/*
 * Manages a roof made of sections and drives a native CRoofNet through the pointer mpRoof.
 * ComputeRoof calls SetPitchesTogether and FillTheRoofNet, then calc_roof on the native net, and
 * calls FillFromRoofNet only when calc_roof succeeds; GetRoofPolygons then gathers every crease
 * surface of every section. AddSection makes this roof the section's ParentRoof, Clear empties the
 * sections and deletes the native net, and Dispose hands cleanup to ReleaseRoof.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using System;
using System.Collections;
using RoofCalc;

namespace Torvolio.CyRoof
{
  public partial class CyRoofStyle:IDisposable
  {
    public void Clear()
    {
      ArrayList lRoofSections = mRoofSections;
      if (lRoofSections!=null)
      {
        lRoofSections.Clear();
      }
      unsafe
      {
        CRoofNet * lProofRef = mpRoof;
        if (lProofRef!=null)
        {
          CRoofNet.delete_CRoofNet(lProofRef);
        }
      }
      GC.KeepAlive(this);
    }

    public void AddSection(CyRoofSection section)
    {
      // A null section, or a roof whose section list is null, is ignored without error.
      if (mRoofSections!=null && section!=null)
      {
        section.ParentRoof = this;
        mRoofSections.Add(section);
      }
      GC.KeepAlive(this);
    }

    public int GetSectionCount()
    {
      ArrayList lRoofSections = mRoofSections;
      if (lRoofSections!=null)
      {
        int lCount = lRoofSections.Count;
        GC.KeepAlive(this);
        return lCount;
      }
      GC.KeepAlive(this);
      return 0;
    }

    public CyRoofSection GetSection(int sectionIndex)
    {
      CyRoofSection lReturnExpression;
      if (sectionIndex>=0 && sectionIndex<GetSectionCount())
      {
        object lSection = mRoofSections[sectionIndex];
        GC.KeepAlive(this);
        lReturnExpression = (CyRoofSection) lSection;
      }
      else
      {
        lReturnExpression = null;
      }
      return lReturnExpression;
    }

    unsafe public bool ComputeRoof()
    {
      SetPitchesTogether(0.00001);
      FillTheRoofNet(this,mpRoof);
      // On a false result FillFromRoofNet is skipped and false is returned.
      if (!mpRoof->calc_roof())
      {
        GC.KeepAlive(this);
        return false;
      }
      FillFromRoofNet(this,mpRoof,false);
      return true;
    }

    unsafe public bool AnalyseTheEdges()
    {
      // The analysis net is allocated apart from mpRoof; if CreateFrom throws, the finally block
      // frees the raw block with the same size before the exception leaves, and a null allocation
      // leaves lAnalyse null.
      CRoofNet * lMemory = (CRoofNet*) CRoofNet.@new(8UL);
      CRoofNet * lAnalyse;
      bool lConstructed = false;
      try
      {
        lAnalyse = lMemory!=null ? CRoofNet.CreateFrom(lMemory) : null;
        lConstructed = true;
      }
      finally
      {
        if (!lConstructed)
        {
          CRoofNet.delete((void*) lMemory,8UL);
        }
      }
      FillTheRoofNet(this,lAnalyse);
      int lCntSec = GetSectionCount();
      for (int j=0; j<lCntSec; j++)
      {
        CyRoofSection lSection = GetSection(j);
        int lCntCrease = GetSection(j).GetCreaseCount();
        for (int i=0; i<lCntCrease; i++)
        {
          lSection.GetCrease(i);
        }
      }
      // The analysis net is released before returning, and the method returns true whenever it
      // gets this far.
      if (lAnalyse!=null)
      {
        CRoofNet.Release(lAnalyse);
      }
      GC.KeepAlive(this);
      return true;
    }

    public Poly3List GetRoofPolygons()
    {
      Poly3List lReturnExpression = new Poly3List();
      // This reads mRoofSections.Count directly, so the list must not be null; surfaces are added
      // section by section and crease by crease in list order, and extern surfaces are not
      // included.
      for (int i=0; i<mRoofSections.Count; i++)
      {
        for (int j=0; j<GetSection(i).GetCreaseCount(); j++)
        {
          for (int k=0; k<GetSection(i).GetCrease(j).GetSurfaceCount(); k++)
          {
            lReturnExpression.Add((Poly3) GetSection(i).GetCrease(j).GetSurface(k));
          }
        }
      }
      GC.KeepAlive(this);
      return lReturnExpression;
    }

    public Vector3 Min
    {
      // When no value was set a new default Vector3 is returned, so the getter never yields null.
      get{return mMin==null ? new Vector3():mMin;}
      set{mMin=value;}
    }

    public Vector3 Max
    {
      get{return mMax==null ? new Vector3():mMax;}
      set{mMax=value;}
    }

    public ArrayList Sections
    {
      get{return mRoofSections;}
    }

    public Object BaseObjectReference
    {
      get{return mBaseObjectReference;}
      set{mBaseObjectReference=value;}
    }

    static CyRoofStyle CloneLayerAndInit(CyRoofStyle pBaseRoof,CyRoofLayerProperties props)
    {
      // Works on a clone of the base roof; of the three properties only withoutEavesbreaks is
      // read, and when it is set every section of the clone has its openings cleared.
      CyRoofStyle lBaseRoof = pBaseRoof.Clone();
      if (props.withoutEavesbreaks)
      {
        int lCount = lBaseRoof.GetSectionCount();
        for (int i=0; i<lCount; i++)
        {
          CyRoofSection lSection = lBaseRoof.GetSection(i);
          if (lSection.Openings!=null)
          {
            lSection.Openings.Clear();
          }
        }
      }
      return lBaseRoof;
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
      GC.KeepAlive(this);
    }

    protected virtual void Dispose(bool disposing)
    {
      if (disposing)
      {
        ReleaseRoof();
      }
    }

    private ArrayList mRoofSections;
    /// <summary>
    /// Pointer to the native roof net used by ComputeRoof and deleted by Clear.
    /// </summary>
    unsafe CRoofNet* mpRoof;
    private Vector3 mMin;
    private Vector3 mMax;
    private object mBaseObjectReference;
  }
}
