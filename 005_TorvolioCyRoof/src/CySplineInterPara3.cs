/*
 * Two shortcuts to a five-argument Create: given left and right vectors they pass 1 and those
 * vectors, otherwise 0 and two nulls, with the point count and points passed through unchanged.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using System;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;

namespace Torvolio.CyRoof
{
  public partial class CySplineInterPara3:IDisposable
  {
    void ReleaseManaged()
    {
    }

    public static Vector2List Create(Vector2 left,Vector2 right,int cntPoints,Vector2List Points)
    {
      return Create(1,left,right,cntPoints,Points);
    }

    public static Vector2List Create(int cntPoints,Vector2List Points)
    {
      return Create(0,null,null,cntPoints,Points);
    }

    protected virtual void Dispose(bool disposing)
    {
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    public CySplineInterPara3()
    {
    }
  }
}
