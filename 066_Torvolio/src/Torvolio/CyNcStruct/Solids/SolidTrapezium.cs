/*
 * Builds a straight bar along X whose cross section has a flat bottom and a top made of one or two
 * sloped edges set by the pitch angles PiL and PiR, in degrees. CreateTrapeziumSolid computes the
 * corners of the two end sections, builds end and side faces from them, and returns the solid
 * moved by the given matrix, or null on zero sizes or an exception. CreateSolid stores that result
 * as the object's solid.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CyNcStruct.Solids {
  [Serializable()]
  public class SolidTrapezium : NcBaseSolid {

    #region Constructors / Destructor / Clone
    /// <summary>
    /// Used by Clone, which then copies the parameters over.
    /// </summary>
    private SolidTrapezium (NcBaseNode parent)
      : base (parent) {
    }

    /// <summary>
    /// Parameters are stored in the fixed order LX, WY, HZ, PiL, PiR, which CreateTrapeziumSolid
    /// reads by index.
    /// </summary>
    public SolidTrapezium (
      NcBaseNode parent,
      String name,
      String lenX,
      String widthY,
      String heightZ,
      String pitchL,
      String pitchR)
      : base (parent) {
      this.mName = name;
      this.mParameter.SetCapacity (5);
      this.mParameter.Add (new NcPara ("LX", 0, lenX));
      this.mParameter.Add (new NcPara ("WY", 0, widthY));
      this.mParameter.Add (new NcPara ("HZ", 0, heightZ));
      this.mParameter.Add (new NcPara ("PiL", 0, pitchL));
      this.mParameter.Add (new NcPara ("PiR", 0, pitchR));
    }


    // The following constructor is used for de-serialization
    protected SolidTrapezium(SerializationInfo info, StreamingContext context)
      : base (info, context) {
    }

    public override NcBaseObj Clone (object parentObj) {
      SolidTrapezium obj = new SolidTrapezium (parentObj as NcBaseNode);
      obj.Copy (this);
      return obj;
    }

    internal Torvolio.CySolid.Solid CreateTrapeziumSolid(Matrix34 gm) {
      try {
        Double xLen = this.Parameter[0].mVal.dVal;
        Double yWith = this.Parameter[1].mVal.dVal;
        Double zHeigth = this.Parameter[2].mVal.dVal;
        // A zero length, width or height yields no solid.
        if (Math.Abs (xLen) < 1e-08) {
          return null;
        }
        if (Math.Abs (yWith) < 1e-08) {
          return null;
        }
        if (Math.Abs (zHeigth) < 1e-08) {
          return null;
        }
        // Pitches are converted from degrees to radians. A pitch whose cosine is near zero is
        // reset to 0 so that its tangent stays finite.
        Double deg = (Math.PI * 2) / 360.0f;
        Double pL = this.Parameter[3].mVal.dVal * deg;
        Double pR = this.Parameter[4].mVal.dVal * deg;
        // From here xLen and yWith are half sizes, so the bar spans -xLen..xLen and -yWith..yWith.
        xLen = xLen / 2.0f;
        yWith = yWith / 2.0f;
        if (Math.Abs (Util.Cos(pL)) < 1e-08) {
          pL = 0;
        }
        if (Math.Abs (Util.Cos(pR)) < 1e-08) {
          pR = 0;
        }
        // h1 and h2 are the top heights at Y = +yWith and Y = -yWith, measured from Z = 0. If the
        // bottom at Z = -zHeigth would lie less than 0.1 below the lower of them, the height is
        // raised. Example: WY = 20 with both pitches at -45 gives h1 = h2 = -10; HZ = 5 fails
        // because 5 - 10 < 0.1, so zHeigth becomes 10.1.
        Double h1 = yWith * Util.Tan(pL);
        Double h2 = yWith * Util.Tan(pR);
        Double min = Util.Min(h1, h2);
        if (zHeigth + min < 0.1) {
          zHeigth = Util.Abs (min) + 0.1;
        }
        Vector3[] p3s = null;
        // If both heights are zero or h1 = -h2, the top edge is one straight line through Y = 0, Z
        // = 0, and four corners per section suffice. Otherwise a fifth point at Y = 0, Z = 0 forms
        // a ridge or valley. Points at -X come first and points at +X second, in the same order.
        if ((Util.Abs (h1) < 1e-08) && (Util.Abs (h2) < 1e-08) || Util.Abs (h1 + h2) < 1e-08) {
          p3s = new Vector3[8];
          //--- Point order equal for planes "left" and "right", because the order of the cross planes
          //--- is the only information that one has about usage of the hole hole, 
          //--- because the left and right plane are equal!

          p3s[3] = new Vector3 (-xLen, yWith, h1);
          p3s[2] = new Vector3 (-xLen, -yWith, h2);
          p3s[1] = new Vector3 (-xLen, -yWith, -zHeigth);
          p3s[0] = new Vector3 (-xLen, yWith, -zHeigth);
          p3s[7] = new Vector3 (xLen, yWith, h1);
          p3s[6] = new Vector3 (xLen, -yWith, h2);
          p3s[5] = new Vector3 (xLen, -yWith, -zHeigth);
          p3s[4] = new Vector3 (xLen, yWith, -zHeigth);
        } else {
          p3s = new Vector3[10];
          p3s[4] = new Vector3 (-xLen, 0, 0);
          p3s[3] = new Vector3 (-xLen, -yWith, h2);
          p3s[2] = new Vector3 (-xLen, -yWith, -zHeigth);
          p3s[1] = new Vector3 (-xLen, yWith, -zHeigth);
          p3s[0] = new Vector3 (-xLen, yWith, h1);
          p3s[9] = new Vector3 (xLen, 0, 0);
          p3s[8] = new Vector3 (xLen, -yWith, h2);
          p3s[7] = new Vector3 (xLen, -yWith, -zHeigth);
          p3s[6] = new Vector3 (xLen, yWith, -zHeigth);
          p3s[5] = new Vector3 (xLen, yWith, h1);
        }
        // oc is the vertex count of one section. The -X face takes the first half in order and the
        // +X face the second half reversed, giving opposite winding. Each side quad joins vertex i
        // and the next one, wrapping to 0, across both sections.
        Int32 oc = p3s.Length / 2;
        Torvolio.CySolid.Solid s = new Torvolio.CySolid.Solid();
        Poly3List pLst = new Poly3List();
        Poly3 p3 = new Poly3();
        for (int i = 0; i < oc; i++) {
          p3.Points.Add(p3s[i]);
        }
        pLst.Add(p3);

        p3 = new Poly3();
        for (int i = (oc - 1); i >= 0; i--) {
          p3.Points.Add(p3s[oc + i]);
        }
        pLst.Add(p3);
        int oc1 = oc;
        for (int i = 0; i < oc1; i++) {
          p3 = new Poly3();
          int ni = i + 1;
          if (ni >= oc1) {
            ni = 0;
          }
          p3.Points.Add(p3s[i]);
          p3.Points.Add(p3s[i + oc1]);
          p3.Points.Add(p3s[ni + oc1]);
          p3.Points.Add(p3s[ni]);
          pLst.Add(p3);
        }
        s.Construct (pLst, this.mMatID);
        s.Transform (new Matrix4 (gm));
        return s;
      } catch (Exception ex) {
        Logging.Log(this, ex.StackTrace, LoggingType.Debug);
        return null;
      }
    }

    /// <summary>
    /// Builds from a clone of globMatrix and stores the solid only when one was created; otherwise
    /// returns false.
    /// </summary>
    public override bool CreateSolid(Matrix34 globMatrix) {
      try {
        Matrix34 gm = (Matrix34)globMatrix.Clone();
        Torvolio.CySolid.Solid s = this.CreateTrapeziumSolid(gm);
        if (s != null) {
          this.mSolid = new SolidObj (gm, this, s, null);
          return true;
        }
        return false;
      } catch (Exception ex) {
        Logging.Log(this, ex.StackTrace, LoggingType.Debug);
        return false;
      }
    }

    #endregion
  }
}
