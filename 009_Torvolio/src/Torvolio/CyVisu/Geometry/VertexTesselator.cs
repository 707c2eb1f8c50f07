using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Tao.OpenGl;

using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyVisu.Geometry
{
  /// <summary>
  /// Tesselates a given polygon into triangles using a unity vertex array
  /// </summary>
  [Serializable]
  public sealed class VertexTesselator
  {
    /// <summary>
    /// Triangulates the given polygon using a unity vertex array.
    /// </summary>
    /// <param name="ThePoly">The polygon to triangulate.</param>
    /// <param name="TheVertices">The vertex array from which the CONTOUR vertex data has been taken.</param>
    /// <returns>A triangle vertex array.</returns>
    public static VertexArray Tesselate(Poly3Ex ThePoly, VertexArray TheVertices)
    {
      // Both arguments are checked before the empty-polygon test, so a null polygon or vertex
      // array throws instead of returning null.
      if (ThePoly == null)
        throw new BaseArgumentNullException("ThePoly");
      if (TheVertices == null)
        throw new BaseArgumentNullException("TheVertices");
      // No contours, or fewer than three points in the first contour, gives null rather than an
      // empty array, so callers must handle null as "nothing to draw".
      if (ThePoly.ContourCount == 0)
        return null;
      else if (ThePoly.Contours[0].PointCount < 3)
        return null;

      // A fresh instance per call keeps the begin type, temporary vertices and result apart
      // between calls, but the callback delegates stored in static fields are shared by all
      // instances.
      VertexTesselator lTess = new VertexTesselator();

      lTess.privTesselate(ThePoly, TheVertices);
      return lTess.mResult;
    }

    /// <summary>
    /// Implemenation.
    /// </summary>
    /// <param name="ThePoly">Given polygon.</param>
    /// <param name="TheVertices">Unity vertex array from which the vertices which make up the contour comes from.</param>
    private void privTesselate(Poly3Ex ThePoly, VertexArray TheVertices)
    {
      // Clears anything left in the temporary list before a new tessellation starts.
      this.mTempVertices.Reset();

      Glu.GLUtesselator lTess = Glu.gluNewTess();

      myTessCombineCallback lCombCallback = new myTessCombineCallback(this.privOnCombine);
      myTessVertexCallback lVertCallback  = new myTessVertexCallback(this.privOnVertex);

      Glu.TessBeginCallback lBeginCallback = new Glu.TessBeginCallback(this.privOnBegin);
      Glu.TessEndCallback   lEndCallback   = new Glu.TessEndCallback(this.privOnEnd);
      Glu.TessErrorCallback lErrorCallback = new Glu.TessErrorCallback(this.privOnError);

      // These delegates go to native code through the private imports, so they are stored in
      // static fields to keep the garbage collector from collecting them while glu32 still holds
      // the pointers.
      mCombCallback = lCombCallback;
      mVertCallback = lVertCallback;

      // Combine and vertex use the local imports because their signatures carry raw pointers,
      // which the Glu wrapper overloads used below do not declare.
      privSetCallback(lTess, Glu.GLU_TESS_COMBINE,   mCombCallback);
      privSetCallback(lTess, Glu.GLU_TESS_VERTEX,    mVertCallback);

      Glu.gluTessCallback(lTess, Glu.GLU_TESS_BEGIN, lBeginCallback);
      Glu.gluTessCallback(lTess, Glu.GLU_TESS_END,   lEndCallback);
      Glu.gluTessCallback(lTess, Glu.GLU_TESS_ERROR, lErrorCallback);

      // With boundary-only off, GLU sends filled triangles, strips and fans, which privOnEnd turns
      // into a plain triangle list.
      Glu.gluTessProperty(lTess, Glu.GLU_TESS_BOUNDARY_ONLY, 0.0);

      Glu.gluTessBeginPolygon(lTess, IntPtr.Zero);
      try
        {
      for (int lC = 0; lC < ThePoly.ContourCount; lC++)
        {
          Glu.gluTessBeginContour(lTess);
          for (int lP = 0; lP < ThePoly.Contours[lC].PointCount; lP++)
            {
              // Each contour point is matched to a vertex within 1E-5 to pick up its normal and
              // texture coordinates; when no vertex is that close, the nearest vertex is used.
              int lVIdx = TheVertices.IndexOf(ThePoly.Contours[lC].Points[lP], 1E-5);
              if (lVIdx < 0)
                lVIdx = TheVertices.NearestVertex(ThePoly.Contours[lC].Points[lP]); // ensure all points are checked
              // A point with no matching vertex is left out of the contour, so the contour can end
              // up with fewer points than the polygon.
              if (lVIdx >= 0)
                {
                  Vertex lV = TheVertices.GetItem(lVIdx);

                  // Each point becomes an 8-double record: position x,y,z, normal nx,ny,nz and
                  // texture u,v. privOnVertex and privOnCombine read this same layout by index.
                  double[] lVert = new double[8];

                  lVert[0] = ThePoly.Contours[lC].Points[lP].x;
                  lVert[1] = ThePoly.Contours[lC].Points[lP].y;
                  lVert[2] = ThePoly.Contours[lC].Points[lP].z;
                  lVert[3] = lV.nx;
                  lVert[4] = lV.ny;
                  lVert[5] = lV.nz;
                  lVert[6] = lV.u;
                  lVert[7] = lV.v;
                  // The same array goes in as the coordinates and as the user data handed back to
                  // privOnVertex, so one record carries both.
                  this.mPinned.Add(GCHandle.Alloc(lVert, GCHandleType.Pinned));
                  Glu.gluTessVertex(lTess, lVert, lVert);
                }
            } // for P
          Glu.gluTessEndContour(lTess);
        } // for C
      // Every callback, including privOnEnd filling the result, runs before gluTessEndPolygon
      // returns, and the tessellator is deleted only afterwards, also when a callback throws.
      Glu.gluTessEndPolygon(lTess);
        }
      finally
        {
      Glu.gluDeleteTess(lTess);
      foreach (GCHandle lH in this.mPinned)
        lH.Free();
      this.mPinned.Clear();
        }
    }

    /// <summary>
    /// Called on begin of the tesselation.
    /// </summary>
    /// <param name="Type">Type of the polygon.</param>
    private void privOnBegin(int Type)
    {
      // save type
      this.mBeginType = Type;

      // reset vertices
      this.mTempVertices.Reset();
    }

    /// <summary>
    /// Callback for creating the new intersection point between edges.
    /// </summary>
    /// <param name="coords">Vertex coordinates</param>
    /// <param name="vertex_data">Vertex data.</param>
    /// <param name="weight">Weighting.</param>
    /// <param name="outData">Output data.</param>
    private void privOnCombine(IntPtr coords, IntPtr vertex_data, IntPtr weight, IntPtr[] outData)
    {
      // GLU hands over a new intersection point plus up to four source records and their weights;
      // the normal and texture values of the new point are built from the weights.
      unsafe
      {
        // coordinates of the new vertex
        double[] lP         = new double[8];
        // Position is taken as is from the coordinates GLU computed.
        lP[0] = ((double*)coords)[0];
        lP[1] = ((double*)coords)[1];
        lP[2] = ((double*)coords)[2];
        // normals and texture coordinates
        lP[3] = privBlend(vertex_data, weight, 3);
        lP[4] = privBlend(vertex_data, weight, 4);
        lP[5] = privBlend(vertex_data, weight, 5);
        // normalise normal
        double lLen = System.Math.Sqrt(lP[3] * lP[3] + lP[4] * lP[4] + lP[5] * lP[5]);
        // A zero-length blended normal is kept as it is rather than divided by zero.
        if (lLen > double.Epsilon)
          {
            lP[3] /= lLen;
            lP[4] /= lLen;
            lP[5] /= lLen;
          }
        lP[6]      = privBlend(vertex_data, weight, 6);
        lP[7]      = privBlend(vertex_data, weight, 7);
        // outData receives a pointer into a managed array that stays pinned until the
        // tessellation ends.
        GCHandle lHandle = GCHandle.Alloc(lP, GCHandleType.Pinned);
        this.mPinned.Add(lHandle);
        outData[0] = lHandle.AddrOfPinnedObject();
      }
    }

    /// <summary>
    /// Weighted sum of one field over the (up to four) source records.
    /// </summary>
    private static unsafe double privBlend(IntPtr vertex_data, IntPtr weight, int Field)
    {
      double** lData = (double**)vertex_data;
      float*   lW    = (float*)weight;
      double   lSum  = 0.0;
      for (int lI = 0; lI < 4; lI++)
        if (lData[lI] != null)
          lSum += lW[lI] * lData[lI][Field];
      return lSum;
    }

    /// <summary>
    /// Called on vertex generation.
    /// </summary>
    /// <param name="vertex_data">Vertex data, usually the AP of a Vertex.</param>
    private void privOnVertex(IntPtr vertex_data)
    {
      // vertex_data points to an 8-double record, either one from privTesselate or one made by
      // privOnCombine; the field order follows that layout.
      unsafe
      {
        Vertex lV;

        double* lP = (double*)vertex_data;
        lV.x       = lP[0];
        lV.y       = lP[1];
        lV.z       = lP[2];
        lV.nx      = lP[3];
        lV.ny      = lP[4];
        lV.nz      = lP[5];
        lV.u       = lP[6];
        lV.v       = lP[7];
        // Vertices are collected per primitive, and privOnBegin clears the list at the start of
        // each one.
        this.mTempVertices.Add(ref lV);
      }
    }

    /// <summary>
    /// Callback for the end of the polygon.
    /// Fills the result vertices with the tesselated data.
    /// </summary>
    private void privOnEnd()
    {
      // nothing to do?
      if (this.mTempVertices.Count == 0)
        return;

      // do processing
      if (this.mBeginType == Gl.GL_TRIANGLES)
        {
          // triangles
          for (int lV = 0; lV < this.mTempVertices.Count; lV++)
            {
              // Plain triangles are copied over as they are, three vertices per triangle.
              Vertex lT = this.mTempVertices.GetItem(lV);
              this.mResult.Add(ref lT);
            }
        } // if Triangles
      else if (this.mBeginType == Gl.GL_TRIANGLE_STRIP)
        {
          // triangle strip: we rotate the order every second triangle to be in the right handed
          int lCnt = 2;
          // lIdx is the first vertex of the current triangle, and lCnt is the index of its last
          // vertex, starting at 2.
          int lIdx = 0;
          // A strip of n vertices gives n-2 triangles. Every second triangle swaps its last two
          // vertices so all share one winding; for vertices 0..4 the output is (0,1,2), (1,3,2),
          // (2,3,4).
          while (lCnt < this.mTempVertices.Count)
            {
              Vertex lV1, lV2, lV3;

              // cw and ccw are mixed in a strip!
              if (lCnt % 2 != 0)
                {
                  lV1 = this.mTempVertices.GetItem(lIdx);
                  lV2 = this.mTempVertices.GetItem(lIdx + 2);
                  lV3 = this.mTempVertices.GetItem(lIdx + 1);
                }
              else
                {
                  lV1 = this.mTempVertices.GetItem(lIdx);
                  lV2 = this.mTempVertices.GetItem(lIdx + 1);
                  lV3 = this.mTempVertices.GetItem(lIdx + 2);
                }
              this.mResult.Add(ref lV1);
              this.mResult.Add(ref lV2);
              this.mResult.Add(ref lV3);
              lCnt++;
              lIdx++;
            }
        } // if Type == triangle_strip
      else if (this.mBeginType == Gl.GL_TRIANGLE_FAN)
        {
          // triangle fan
          Vertex lV0 = this.mTempVertices.GetItem(0);
          // A fan of n vertices gives n-2 triangles, all sharing vertex 0; for 0..3 the output is
          // (0,1,2), (0,2,3).
          for (int lI = 2; lI < this.mTempVertices.Count; lI++)
            {
              Vertex lV1 = this.mTempVertices.GetItem(lI - 1);
              Vertex lV2 = this.mTempVertices.GetItem(lI);
              this.mResult.Add(ref lV0);
              this.mResult.Add(ref lV1);
              this.mResult.Add(ref lV2);
            }
        } // if Type == triangle_fan
    }

    /// <summary>
    /// Called on error.
    /// </summary>
    /// <param name="error">Error# provided by the tesselation methods.</param>
    private void privOnError(int error)
    {
      // The exception is thrown inside a callback invoked from native GLU code.
      throw new System.InvalidOperationException(Glu.gluErrorString(error));
    }


    /// <summary>
    /// Set a callback within Glu.
    /// </summary>
    /// <param name="Target">Target.</param>
    /// <param name="theCB">The callback.</param>
    private static void privSetCallback(Glu.GLUtesselator Target, int Which, myTessCombineCallback theCB) { Glu.gluTessCallback(Target, Which, theCB); }

    /// <summary>
    /// Set a callback within Glu.
    /// </summary>
    /// <param name="Target">Target.</param>
    /// <param name="theCB">The callback.</param>
    private static void privSetCallback(Glu.GLUtesselator Target, int Which, myTessVertexCallback theCB) { Glu.gluTessCallback(Target, Which, theCB); }


    // the two static variables which hold the instances of the delegates actually used
    // we need to store them within this class in order to prevent the garbage collector from collecting them
    private static myTessCombineCallback mCombCallback;
    private static myTessVertexCallback  mVertCallback;

    /// <summary>
    /// These signatures must match what glu32 calls back with: a record pointer for vertices, and
    /// coordinates, records, weights and output slot for combine.
    /// </summary>
    public delegate void myTessVertexCallback      ([In]IntPtr vertex_data);
    public delegate void myTessCombineCallback     ([In]IntPtr coords, [In]IntPtr vertex_data, [In]IntPtr weight, [Out]IntPtr[] outData);

    /// <summary>
    /// The kind of polygon which we are currently tesselating.
    /// </summary>
    private int mBeginType;
    /// <summary>
    /// The temporary vertices the result vertices are built from.
    /// </summary>
    private VertexArray mTempVertices = new VertexArray();
    /// <summary>
    /// The result vertices. Empty (not null!) at the beginning.
    /// </summary>
    private VertexArray mResult       = new VertexArray();
    /// <summary>
    /// Handles of the records kept pinned while glu32 holds pointers to them.
    /// </summary>
    [NonSerialized]
    private List<GCHandle> mPinned    = new List<GCHandle>();
  }
}
