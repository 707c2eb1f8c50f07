/*
 * Describes a prism whose cross section is a polygon in the YZ plane, with each vertex's Y and Z
 * kept as evaluable parameters in two parallel lists. ComputeValues evaluates those parameters
 * against the parent's parameters. CreatePolyYZ turns the evaluated values into a 3D polygon at a
 * chosen X, and CreateSolid sweeps it along X by the length LX. SetCrossPolyKoords replaces both
 * lists from a 2D polyline.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CySolid;

namespace Torvolio.CyNcStruct.Solids {
  [Serializable()]
  public class SolidPolyCrossSection : NcBaseSolid {

    /// <summary>
    /// Y and Z values are matched by index. CreatePolyYZ reads one Z for each Y, so polyZKoords
    /// needs at least as many entries as polyYKoords.
    /// </summary>
    internal NcParaCollection polyYKoords = new NcParaCollection ();
    internal NcParaCollection polyZKoords = new NcParaCollection ();

    internal SolidPolyCrossSection (NcBaseNode parent)
      : base (parent) {
    }

    /// <summary>
    /// Parameter order LX, ExB, ExE is fixed, because they are read back by index 0, 1 and 2. The
    /// coordinate lists are stored as clones of the passed collections.
    /// </summary>
    internal SolidPolyCrossSection(NcBaseNode parent,
      String name,
      String dX,
      String tB,
      String tE,
      NcParaCollection polyYKoords,
      NcParaCollection polyZKoords) : base (parent) {
      this.mName = name;
      this.mParameter.SetCapacity(3);
      this.mParameter.Add(new NcPara("LX", 0, dX));
      this.mParameter.Add(new NcPara("ExB", 0, tB));
      this.mParameter.Add(new NcPara("ExE", 0, tE));
      this.polyYKoords = polyYKoords.Clone();
      this.polyZKoords = polyZKoords.Clone();
    }

    // The following constructor is used for de-serialization
    protected SolidPolyCrossSection(SerializationInfo info, StreamingContext context)
      : base (info, context) {
      this.polyYKoords = (NcParaCollection)info.GetValue("polyYKoords", typeof(NcParaCollection));
      this.polyZKoords = (NcParaCollection)info.GetValue("polyZKoords", typeof(NcParaCollection));
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
      info.AddValue("polyYKoords", this.polyYKoords);
      info.AddValue("polyZKoords", this.polyZKoords);
    }

    public override NcBaseObj Clone (object parentObj) {
      SolidPolyCrossSection obj = new SolidPolyCrossSection (parentObj as NcBaseNode);
      obj.Copy (this);
      obj.polyYKoords = this.polyYKoords.Clone ();
      obj.polyZKoords = this.polyZKoords.Clone ();
      return obj;
    }

    /// <summary>
    /// Rejects other types before the base comparison, then requires equal list lengths and
    /// evaluated values within eps at each index.
    /// </summary>
    internal override bool CheckEqual(NcBaseObj cmp, double eps) {
      SolidPolyCrossSection o = cmp as SolidPolyCrossSection;
      if (o == null) {
        return false;
      }
      if (!base.CheckEqual(cmp, eps)) {
        return false;
      }
      if (this.polyYKoords.Count != o.polyYKoords.Count) {
        return false;
      }
      for (int i = 0; i < this.polyYKoords.Count; i++) {
        if (Util.Abs (this.polyYKoords[i].mVal.dVal - o.polyYKoords[i].mVal.dVal) > eps) {
          return false;
        }
      }
      if (this.polyZKoords.Count != o.polyZKoords.Count) {
        return false;
      }
      for (int i = 0; i < this.polyZKoords.Count; i++) {
        if (Util.Abs (this.polyZKoords[i].mVal.dVal - o.polyZKoords[i].mVal.dVal) > eps) {
          return false;
        }
      }
      return true;
    }

    /// <summary>
    /// Evaluates the base parameters first, then each coordinate against the parent's parameter
    /// collection, or against null when the parent is not an NcBaseObj. Any exception gives false.
    /// </summary>
    internal override bool ComputeValues() {
      try {
        base.ComputeValues();
        NcBaseObj pObj = this.mParent as NcBaseObj;
        NcParaCollection pParaColl = null;
        if (pObj != null) {
          pParaColl = pObj.Parameter;
        }
        foreach (NcPara f in this.polyYKoords) {
          f.ComputeValues (this, pParaColl);
        }
        foreach (NcPara f in this.polyZKoords) {
          f.ComputeValues (this, pParaColl);
        }
        return true;
      } catch {
        return false;
      }
    }

    //--- creates a 3D YZ cross section at the given X value
    public Poly3 CreatePolyYZ (double defaultX) {
      // Each vertex becomes (defaultX, y, z), with the 2D x going to Y and the 2D y going to Z, in
      // list order.
      Poly2 p2 = new Poly2 ();
      int j = this.polyYKoords.Count;
      for (int i = 0; i < j; i++) {
        p2.Points.Add (
          new Vector2 (
            this.polyYKoords[i].mVal.dVal,
            this.polyZKoords[i].mVal.dVal));
      }
      Poly3 p3 = new Poly3 ();
      p2.Winding = Util.WindingRule.NonZero;
      foreach (Vector2 v2 in p2.Points) {
        p3.Points.Add (
          new Vector3(defaultX, v2.x, v2.y));
      }
      return p3;
    }

    /// <summary>
    /// Places the section at X = -LX/2 and sweeps it by LX along X, so the prism is centred on the
    /// origin; LX = 200 spans X from -100 to 100. The result is then moved by globMatrix.
    /// </summary>
    public override bool CreateSolid(Matrix34 globMatrix) {
      try {
        Double len = this.Parameter[0].mVal.dVal;
        //--- the thickness is given in X direction per default:
        Poly3 p3 = this.CreatePolyYZ(-0.5f*len);
        Vector3 extX = new Vector3(len, 0, 0);
        Torvolio.CySolid.Solid sld = new Torvolio.CySolid.Solid ();
        sld.Sweep (p3, extX, this.mMatID, this.mMatID, this.mMatID);
        sld.Transform (new Matrix4 (globMatrix));
        this.mSolid = new SolidObj (globMatrix, this, sld, null);
        return true;
      }
      catch {
        return false;
      }
    }
    
    /// <summary>
    /// Nothing changes for fewer than three points. Otherwise point i becomes parameters named
    /// y&lt;i&gt; and z&lt;i&gt; holding its values with no expression, and the new lists replace
    /// the old ones.
    /// </summary>
    public void SetCrossPolyKoords(Poly2 polyCross) {
      //--- expects, that the polyline is NOT closed:
      if (polyCross.Points.Count < 3) {
        return;
      }
      NcParaCollection dY = new NcParaCollection ();
      NcParaCollection dZ = new NcParaCollection ();
      for (int i=0; i<polyCross.Points.Count;i++) {
        String s = i.ToString();
        dY.Add(new NcPara ("y" + s, polyCross.Points[i].x, (String)null));
        dZ.Add (new NcPara ("z" + s, polyCross.Points[i].y, (String)null));
      }
      this.polyYKoords = dY;
      this.polyZKoords = dZ;
    }
  }
}
