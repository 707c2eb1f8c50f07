/*
 * Builds a solid by sweeping the inherited polygon cross section along a polyline of 3D points
 * held in spline. CreateSolid places one copy of the YZ section at each point. ComputeCutPlane
 * gives it either an end plane or a mitre plane between the neighbouring segments. Sections that
 * do not move forward past the previous one are dropped, and the rest are joined with side faces
 * and closed at both ends. ExB and ExE shift the first and last plane. DisassemblerObject moves
 * the path in X and may move one end point onto a bounding plane.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;


namespace Torvolio.CyNcStruct.Solids {
  [Serializable()]
  public class SolidPolyAlongSpline : SolidPolyCrossSection {
    /// <summary>
    /// Path points of the sweep, in order. CreateSolid writes mitre frames into their Tag
    /// properties, and DisassemblerObject changes their coordinates in place.
    /// </summary>
    internal Vector3List spline = new Vector3List();

    #region Consructors / Destructor / Clone
    internal SolidPolyAlongSpline (NcBaseNode parent)
      : base (parent) {
    }

    internal SolidPolyAlongSpline (NcBaseNode parent,
      String name,
      String lX,
      String eB,
      String eE,
      NcParaCollection polyYKoords,
      NcParaCollection polyZKoords,
      Vector3List spline) :
      base (parent, name, lX, eB, eE, polyYKoords, polyZKoords) {
      // Keeps a new Vector3List built from the passed path rather than the caller's list object.
      this.spline = new Vector3List (spline);
    }

    // The following constructor is used for de-serialization
    protected SolidPolyAlongSpline(SerializationInfo info, StreamingContext context)
      : base (info, context) {
      // Reads the path under the same "spline" key that GetObjectData writes; the base constructor
      // has already restored the coordinate lists.
      this.spline = (Vector3List)info.GetValue("spline", typeof(Vector3List));
    }
    
    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
      info.AddValue("spline", this.spline);
    }

    public override NcBaseObj Clone (object parentObj) {
      // Copy(this) brings over the base state. The coordinate lists and the path are then replaced
      // by new list objects, so the clone does not share them with this instance.
      SolidPolyAlongSpline obj = new SolidPolyAlongSpline (parentObj as NcBaseNode);
      obj.Copy (this);
      obj.polyYKoords = polyYKoords.Clone ();
      obj.polyZKoords = polyZKoords.Clone ();
      obj.spline = new Vector3List (spline);
      return obj;
    }

    /// <summary>
    /// Equal only when the base comparison passes, cmp is also a SolidPolyAlongSpline, both paths
    /// have the same point count, and each pair of points at the same index lies no more than eps
    /// apart.
    /// </summary>
    internal override bool CheckEqual(NcBaseObj cmp, double eps) {
      if (!base.CheckEqual(cmp, eps)) {
        return false;
      }
      SolidPolyAlongSpline o = cmp as SolidPolyAlongSpline;
      if (o == null) {
        return false;
      }
      if (spline.Count != o.spline.Count) {
        return false;
      }
      for (int i = 0; i < spline.Count; i++) {
        if (spline[i].GetDistanceTo (o.spline[i]) > eps) {
          return false;
        }
      }
      return true;
    }

    #endregion

    #region Helpers

    /// <summary>
    /// The first three triples of the matrix are the x, y and z axes, and the last triple is the
    /// origin o.
    /// </summary>
    private Matrix34 MatrixFromAxes(Vector3 o, Vector3 x, Vector3 y, Vector3 z) {
      return new Matrix34 (
        x.x, x.y, x.z,
        y.x, y.y, y.z,
        z.x, z.y, z.z,
        o.x, o.y, o.z);
    }

    /// <summary>
    /// Returns the cutting plane at spline[i], with i1 as the index of the previous point. For the
    /// first point (or a negative i1) and for the last point, the plane goes through that point
    /// with its normal along the end segment, pointing away from the path. At an interior corner
    /// the normal lies in the plane of both segments and is perpendicular to their angle bisector,
    /// which gives a mitre. m1 receives that normal, m2 the negated bisector and vz the binormal;
    /// all three stay null for end, collinear and failed cases.
    /// </summary>
    internal PlanePN ComputeCutPlane(int i, int i1, out Vector3 m1, out Vector3 m2, out Vector3 vz) {
      Vector3 nulval = null;
      vz = null;
      m1 = m2 = nulval;
      try {
        if (i == 0 || i1 < 0) {
          return new PlanePN (spline[0], Vector3.Normalize (spline[0] - spline[1]));
        }
        int n = spline.Count - 1;
        if (i >= n) {
          return new PlanePN (spline[n], Vector3.Normalize (spline[n] - spline[n - 1]));
        }
        double par = 0;
        Vector3 p = new Vector3(spline[i]);
        if (p == null) {
          return null;
        }
        // ri is the incoming direction and ri1 the outgoing one. Their normalized cross product is
        // the corner's binormal. A near-zero length is treated as parallel segments, and the plane
        // then simply takes the incoming direction as its normal.
        Vector3 ri = Vector3.Normalize(spline[i] - spline[i1]);
        Vector3 ri1 = Vector3.Normalize(spline[i + 1] - spline[i]);
        Vector3 m2a = Vector3.Normalize(Vector3.CrossProduct(ri, ri1));
        if (m2a.Length < 1e-08) {
          //--- process colinear points
          return new PlanePN(p, ri);
        }
        // m and m11 are unit vectors in the bending plane, perpendicular to the incoming and
        // outgoing segment and turned the same way about the binormal. Shifting each segment line
        // one unit along them gives two lines whose crossing is one unit from both, so it lies on
        // an angle bisector of the corner.
        Vector3 m = Vector3.Normalize(Vector3.CrossProduct(ri, m2a));
        Vector3 m11 = Vector3.Normalize(Vector3.CrossProduct(ri1, m2a));
        // determine the intersection of the two rays:
        RayXYZ r0 = new RayXYZ(false, spline[i1] + m, ri);
        RayXYZ r1 = new RayXYZ(false, spline[i] + m11, ri1);
        Vector3 pnt = RayXYZ.InterSectionTwoRays(r0, r1, ref par);
        if (pnt == null) {
          return null;
        }
        //--- determine the middle cut plane:
        Vector3 mid = pnt - p;
        double len = mid.Length;
        mid /= len;
        Vector3 m12 = Vector3.CrossProduct(m2a, mid);
        if (m12.Length < 1e-08) {
          return null;
        }
        m1 = m12;
        m2 = mid * (-1.0);
        vz = m2a;
        return new PlanePN(p, m12);
      } catch (Exception ex) {
        Logging.Log(this, ex.StackTrace, LoggingType.Debug);
        return null;
      }
    }

    /// <summary>
    /// Static version of the interior case of ComputeCutPlane for the corner p1, p2, p3. It returns
    /// the mitre plane through p2, or a plane with normal along p2 - p1 when the points are
    /// collinear. It returns null when the offset lines do not meet or an exception is logged, and
    /// it gives back no frame vectors.
    /// </summary>
    public static PlanePN ComputeCutPlaneHalf(Vector3 p1, Vector3 p2, Vector3 p3) {
      try {
        double param = 0;
        Vector3 p = new Vector3(p2);
        if (p == null) {
          return null;
        }
        Vector3 v1 = Vector3.Normalize(p2 - p1);
        Vector3 v2 = Vector3.Normalize(p3 - p2);
        Vector3 m2 = Vector3.Normalize(Vector3.CrossProduct(v1, v2));
        if (m2.Length < 1e-08) {
          //--- process colinear points
          return new PlanePN(p, v1);
        }
        Vector3 m = Vector3.Normalize(Vector3.CrossProduct(v1, m2));
        Vector3 m1 = Vector3.Normalize(Vector3.CrossProduct(v2, m2));
        // determine the intersection of the two rays:
        RayXYZ r0 = new RayXYZ(false, p1 + m, v1);
        RayXYZ r1 = new RayXYZ(false, p2 + m1, v2);
        Vector3 pnt = RayXYZ.InterSectionTwoRays(r0, r1, ref param);
        if (pnt == null) {
          return null;
        }
        //--- determine the middle cut plane:
        Vector3 op = pnt - p;
        double len = op.Length;
        op /= len;
        Vector3 m12 = Vector3.CrossProduct(m2, op);
        if (m12.Length < 1e-08) {
          return null;
        }
        return new PlanePN(p, m12);
      } catch(Exception ex) {
        Logging.Log(null, ex.StackTrace, LoggingType.Debug);
        return null;
      }
    }

    #endregion

    /// <summary>
    /// Works in two passes. The first turns each path point into a placed copy of the section. The
    /// second joins consecutive kept sections with side faces, adds both end caps and transforms
    /// everything by globMatrix. Returns false when fewer than two sections survive or anything
    /// throws.
    /// </summary>
    public override bool CreateSolid(Matrix34 globMatrix) {
      try {
        // Indices follow the base constructor's order LX, ExB, ExE. ExB and ExE only take effect
        // above 1e-05.
        Double extX0 = this.Parameter[1].mVal.dVal;
        Double extX1 = this.Parameter[2].mVal.dVal;
        Double length = this.Parameter[0].mVal.dVal;
        // The untransformed section lies in the plane X = 0, so each frame's X axis becomes the
        // sweep direction at its point.
        Poly3 p0 = this.CreatePolyYZ(0.00);
        Poly3List polyLst = new Poly3List();
        Vector3 m1; 
        Vector3 m2;
        Vector3 v3; 
        int index = this.spline.Count - 1;
        // k is the index in polyLst of the last kept section and is passed as the previous-point
        // index, so the first call (k = -1) yields the start plane. For a three-point path with
        // nothing dropped, k goes -1, 0, 1, 2 and polyLst ends with three sections.
        Int32 k = -1;
        for (int i = 0; i <= index; i++) {
          PlanePN pn = ComputeCutPlane(i, k, out m1, out m2, out v3);
          if (pn == null) {
            continue;
          }
          // Moves the start plane parallel to itself by ExB, and the end plane by ExE.
          if (i == 0 && extX0 > 1e-05) {
            pn.InParallelDisplace(extX0);
          }
          if (i == index && extX1 > 1e-05) {
            pn.InParallelDisplace(extX1);
          }
          Matrix34 mLocX = null; 
          // At a mitre the frame's X axis is the mitre normal m1. Mapping local Y and Z through
          // this frame combined with the inverse frame of the outgoing segment gives ty and tz.
          // Scaling the frame's Y and Z by 1/ty.y and 1/tz.z compensates for the tilt of the mitre
          // plane against the segment. The scaled frame is also kept in the point's Tag.
          if (m1 != null) {
            Matrix34 tmLocX = Matrix34.FromTwoPointsInvers (this.spline[i], this.spline[i + 1]);
            Vector3 p1 = pn.Point;
            Vector3 p2 = pn.Point + m1;
            mLocX = Matrix34.FromTwoPoints (p1, p2);
            Matrix34 gm = mLocX * tmLocX;
            Vector3 ty = gm.MultNormalNotNormalize (new Vector3 (0, 1, 0));
            Vector3 tz = gm.MultNormalNotNormalize (new Vector3 (0, 0, 1));
            double sy = 1.0f / ty.y;
            Double k2 = 1.0f / tz.z;
            mLocX = Matrix34.Scaling(1.0f, sy, k2) * mLocX;
            this.spline[i].Tag = mLocX;
          } else if (i >= index) {
            Vector3 p1 = pn.Point - this.spline[i - 1];
            Vector3 p2 = pn.Point + p1;
            mLocX = Matrix34.FromTwoPoints (pn.Point, p2);
          }
          else {
            mLocX = Matrix34.FromTwoPoints (pn.Point, this.spline[i + 1]);
          }
          Poly3 p1x = new Poly3 ();
          foreach (Vector3 li in p0.Points) {
            p1x.Points.Add (mLocX.MultPoint (li));
          }
          // A section counts as not moving forward if any vertex's offset from the matching vertex
          // of the previous section has a component below 1e-06 along the direction from spline[k]
          // to spline[i].
          bool fg = false;
          if (k > -1) {
            Poly3 p = polyLst[k] as Poly3;
            Vector3 trp = Vector3.Normalize(this.spline[i] - this.spline[k]);
            for (int j = 0; j < p1x.Points.Count && !fg; j++) {
              Vector3 v = p1x.Points[j] - p.Points[j];
              double f = Vector3.DotProduct(trp, v);
              if (f < 1e-06) {
                fg = true;
              }
            }
          }
          // A kept section stores its frame in its first vertex's Tag for the second pass.
          // Otherwise the previous section is removed and both k and i step back, so after the
          // loop's i++ the same point is tried again against the section before.
          if(!fg) {
            p1x.Points[0].Tag = mLocX;
            polyLst.Add (p1x);
            k++;
          } else {
            k--;
            i--;
            int last = polyLst.Count - 1;
            if (last >= 0) {
              polyLst.RemoveAt (last);
            }
          }
        }
        // At least two sections are needed for one band of side faces.
        int j2 = polyLst.Count - 1;
        if (j2 < 1) {
          return false;
        }
        Torvolio.CySolid.Solid sld = new Torvolio.CySolid.Solid ();
        Poly3List polyLsts = new Poly3List();
        Vector3 xAxis = new Vector3(1, 0, 0);
        Vector3 zAxis = new Vector3(0, 0, 1);
        // currDir holds the frame Z axis of the current section; it is compared with the next
        // section's axis to choose how side faces are split.
        Vector3 currDir = (polyLst[0].Points[0].Tag as Matrix34).MultNormalNotNormalize(zAxis);
        for (int i = 0; i < j2; i++) {
          int j = i + 1;
          Poly3 p1 = polyLst[i];
          Poly3 p2 = polyLst[j];
          Vector3 p1p = p1.Points[0].Tag as Vector3;
          Matrix34 mp2 = p2.Points[0].Tag as Matrix34;
          // lines[k2] joins vertex k2 of one section to vertex k2 of the next. Both sections come
          // from p0, so they share vertex count and order.
          Line3[] lines = new Line3[this.polyYKoords.Count];
          for (int k2 = 0; k2 < this.polyYKoords.Count; k2++) {
            lines[k2] = new Line3(
              p1[k2],
              p2[k2]);
          }
          Vector3 nextDir = mp2.MultNormalNotNormalize(zAxis);
          Vector3 dcp = Vector3.CrossProduct(currDir, nextDir);
          //--- for colinear panels, diagonal panels have to be removed:
          bool hasDiag = dcp.LengthSquared > 1e-06;
          currDir = nextDir;
          for (int k2 = 0; k2 < this.polyYKoords.Count; k2++) {
            int h = k2 + 1;
            if (h >= this.polyYKoords.Count) {
              h = 0;
            }
            Line3 l1 = lines[k2];
            Line3 l2 = lines[h];
            if (hasDiag) {
              Poly3 p0a = new Poly3();
              p0a.Points.Add(l1.p1);
              p0a.Points.Add(l2.p1);
              p0a.Points.Add(l2.p2);
              polyLsts.Add(p0a);
              p0a = new Poly3();
              p0a.Points.Add(l2.p2);
              p0a.Points.Add(l1.p2);
              p0a.Points.Add(l1.p1);
              polyLsts.Add(p0a);
            } else {
              Poly3 p0b = new Poly3();
              p0b.Points.Add(l1.p1);
              p0b.Points.Add(l2.p1);
              p0b.Points.Add(l2.p2);
              p0b.Points.Add(l1.p2);
              polyLsts.Add(p0b);
            }
          }
          //--- the first cross section has to be closed (only one)
          if(i == 0) {
            Poly3 p20 = new Poly3();
            for (int k2 = (this.polyYKoords.Count - 1); k2 >= 0; k2--) {
              p20.Points.Add(lines[k2].p1);
            }
            polyLsts.Add(p20);
          }
          //--- the last cross section has to be closed (only one)
          if(j >= j2) {
            Poly3 p20 = new Poly3();
            for (int k2 = 0; k2 < this.polyYKoords.Count; k2++) {
              p20.Points.Add(lines[k2].p2);
            }
            polyLsts.Add(p20);
          }
        }
        // The faces are assembled in local coordinates with MaterialID and then moved by
        // globMatrix.
        sld.Construct (polyLsts, this.MaterialID);
        sld.Transform (new Matrix4 (globMatrix));
        this.mSolid = new SolidObj (globMatrix, this, sld, null);
        return true;
      } catch {
        return false;
      }
    }

    /// <summary>
    /// Shifts every path point by -d/2 in X, changing the stored points. With b1 false, the first
    /// segment's line meets the plane X = -(LX - d)/2, and the first point moves there if the hit
    /// lies more than 0.01 left of it. With b1 true, the last segment's line meets X = (LX + d)/2,
    /// and the last point moves there if the hit lies more than 0.01 right of the second-to-last
    /// point.
    /// </summary>
    internal override bool DisassemblerObject(bool b1, double d) {
      double eps = 0.5*d;
      foreach (Vector3 v in spline) {
        v.x = v.x - eps;
      }
      if (!b1) {
        double j2 = this.GetParaDouble (0) - d;
        // Example: LX = 100 and d = 10 put the plane at X = -45, so a first point at X = -40 after
        // the shift moves out to X = -45.
        PlanePN pn = new PlanePN(new Vector3(-0.5*j2, 0, 0), new Vector3(-1, 0, 0));
        Vector3 p = null;
        Line3 li = new Line3 (this.spline[0], this.spline[1]);
        if (Vector3.IntersectionLinePlane (li.p1, li.p2, pn.Point, pn.Normal, ref p)) {
          double e = li.p1.x - 0.01;
          if (p.x < e) {
            this.spline[0].CopyValuesFrom (p);
          }
        }
        return true;
      }
      else {
        double j2 = this.GetParaDouble (0) + d;
        PlanePN pn = new PlanePN (new Vector3 (0.5 * j2, 0, 0), new Vector3(1, 0, 0));
        Vector3 p = null;
        int index = this.spline.Count - 1;
        Line3 li = new Line3 (this.spline[index - 1], this.spline[index]);
        if (Vector3.IntersectionLinePlane (li.p1, li.p2, pn.Point, pn.Normal, ref p)) {
          double e = li.p1.x + 0.01;
          if (p.x > e) {
            this.spline[index].CopyValuesFrom (p);
          }
        }
        return true;
      }
    }
  }
}
