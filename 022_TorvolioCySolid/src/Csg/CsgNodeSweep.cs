using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg {
  /// <summary>
  /// Represents a sweep node within the CSG tree.
  /// </summary>
  [Serializable()]
  public class CsgNodeSweep : CsgNodeSolid {
    /// <summary>
    /// Initializes a new instance of <see cref="CsgNodeSweep"/>
    /// </summary>
    /// <param name="parentNode">The node\'s parent node.</param>
    public CsgNodeSweep(CsgTreeNode parentNode) : base(parentNode) {
      textureModeParams = new TextureModeParams(TextureMode.Normal);
      name = ResourceHelper.GetString("strSweep");
      // The default path is a two-point line 3 units long along X, and planes holds one XY plane
      // for each of its points.
      Poly3 poly3 = new Poly3(2, false);
      poly3.Points.Add(new Vector3(0.0, 0.0, 0.0));
      poly3.Points.Add(new Vector3(3.0, 0.0, 0.0));
      path = poly3;
      profile = new Profile2();
      // The top and bottom materials start equal to the node's general material.
      planes = new BaseList<Plane>(2);
      planes.Add(Plane.planeXY);
      planes.Add(Plane.planeXY);
      topMatIndex = matIndex;
      bottomMatIndex = matIndex;
    }

    /// <summary>
    /// Initializes a new instance of <see cref="CsgNodeSweep"/> as a copy of the specified
    /// source instance. 
    /// </summary>
    /// <param name="source">The source instance to create a copy of.</param>
    public CsgNodeSweep(CsgNodeSweep source) : base(source) {
      if (source == null)
        throw new BaseArgumentNullException("source");
      // Deep-copies the path, profile and planes, so editing the copy never changes the source's
      // geometry.
      path = (IGeo3D)((ICloneable)source.Path).Clone();
      profile = new Profile2(source.Profile);
      planes = (BaseList<Plane>)source.Planes.Copy();
      topMatIndex = source.topMatIndex;
      bottomMatIndex = source.bottomMatIndex;
    }

    /// <summary>
    /// Initializes a new instance of <see cref="CsgNodeSweep"/>. Is used when the instance
    /// is recreated from a serialized data stream.
    /// </summary>
    /// <param name="info">The serialization info that contains the persistent properties.</param>
    /// <param name="context">The current serialization context.</param>
    protected CsgNodeSweep(SerializationInfo info, StreamingContext context) :
      base(info, context) {
      textureModeParams = new TextureModeParams(TextureMode.Normal);
      path = (IGeo3D)info.GetValue("path", typeof(IGeo3D));
      profile = (Profile2)info.GetValue("profile", typeof(Profile2));
      // Runs before the planes fallback below, because closing the path drops its last point and
      // the fallback counts the remaining points.
      ValidatePath();
      try {
        // Streams with no more than nine members were written without "planes"; a failed read is
        // logged, and planes stays null so the fallback below rebuilds it.
        if (info.MemberCount > 9)
          planes = (BaseList<Plane>)info.GetValue("planes", typeof(BaseList<Plane>));
      }
      catch (Exception ex) {
        Logging.Log(this, ex);
      }
      if (planes == null) {
        planes = new BaseList<Plane>(2);
        Poly3 poly3 = path as Poly3;
        if (poly3 != null) {
          // Pads the plane list to one plane per path point, so a polyline path of n points gets n
          // XY planes; any other path type gets a single plane.
          while (planes.Count < poly3.PointCount)
            planes.Add(Plane.planeXY);
        }
        else {
          planes.Add(Plane.planeXY);
        }
      }
      topMatIndex = info.GetInt32("topMatIndex");
      bottomMatIndex = info.GetInt32("bottomMatIndex");
	  }
    #region ICloneable Members

    public override object Clone() {
      return new CsgNodeSweep(this);
    }

    #endregion

    #region ISerializable members

    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
      info.AddValue("path", path);
      info.AddValue("profile", profile);
      info.AddValue("planes", planes);
      info.AddValue("topMatIndex", topMatIndex);
      info.AddValue("bottomMatIndex", bottomMatIndex);
    }

    #endregion

    /// <summary>
    /// The center line of the sweep.
    /// </summary>
    public IGeo3D Path {
      get {return path;}
    }

    /// <summary>
    /// The profile of the sweep.
    /// </summary>
    public Profile2 Profile {
      get {return profile;}
    }

    /// <summary>
    /// A list of planes along the sweep's path.
    /// </summary>
    public BaseList<Plane> Planes {
      get {return planes;}
    }

    /// <summary>
    /// The index of the material that is to be assigned to the sweeps top plane.
    /// </summary>
    public int TopMatIndex {
      get {return topMatIndex;}
      set {topMatIndex = value;}
    }

    /// <summary>
    /// The index of the material that is to be assigned to the sweeps bottom plane.
    /// </summary>
    public int BottomMatIndex {
      get {return bottomMatIndex;}
      set {bottomMatIndex = value;}
    }

    public void ValidatePath() {
      Poly3 poly3 = path as Poly3;
      // A polyline whose first and last points nearly coincide is turned into a closed path. The
      // duplicate end point is removed so that a later call finds the ends apart and changes
      // nothing.
      if (poly3 != null && poly3.FirstPoint.NearEqual(poly3.LastPoint)) {
        poly3.Closed = true;
        poly3.Points.Remove(poly3.LastPoint);
      }
    }

    /// <summary>
    /// Computes the sweep represented by the node instance and returns it.
    /// </summary>
    /// <returns>The geometric sweep represented by the node instance.</returns>
    public override Solid ComputeSolid(Transform3DList texTransformList) {
      Poly3 polyPath = path as Poly3;
      // Only polyline paths can be swept; any other path type, or an invalid polyline or profile,
      // yields no solid.
      if (polyPath == null || !polyPath.IsValid)
        return null;
      Poly2 polyProfile = profile.GetPoly2(true);
      if (polyProfile == null || !polyProfile.IsValid)
        return null;
      Solid solid = new Solid();
      // The node's material is passed for both side arguments, so only the two end caps can take
      // their own materials.
      solid.Sweep(polyProfile, polyPath, planes, topMatIndex, bottomMatIndex, matIndex, matIndex);
      solidInfo = new CsgSolidInfo(solid, this);
      solidInfo.RecalcNormals();
      solidInfo.RecalcTexcoords();
      // Normals and texture coordinates are computed before the face data is moved into final
      // coordinates. The solid itself is transformed last, by the node's own transformation.
      solidInfo.TransformToFinal();
      solidInfo.GetVisualizationObjectInternal();
      solid.Transform(transformation);
      return solid;
    } // ComputeSolid

    /// <summary>
    /// Copies the geometric parameters of the specified source node to the instance.
    /// </summary>
    /// <param name="destNode">The source node whose geometric parameters are to be copied.</param>
    public override void CopyNodeParams(CsgNodeSolid destNode) {
      if (destNode == null || ReferenceEquals(this, destNode))
        return;
      CsgNodeSweep csgNodeSweep = destNode as CsgNodeSweep;
      if (csgNodeSweep == null)
        return;
      destNode.Name = name;
      destNode.MaterialIndex = matIndex;
      // Copies values into the target's existing path and profile instead of sharing references,
      // because those fields are readonly. Planes are copied into the target's existing list.
      csgNodeSweep.path.CopyValuesFrom(path);
      csgNodeSweep.profile.CopyValuesFrom(profile);
      csgNodeSweep.planes.Clear();
      foreach (Plane plane in planes)
        csgNodeSweep.planes.Add(plane);
      csgNodeSweep.topMatIndex = topMatIndex;
      csgNodeSweep.bottomMatIndex = bottomMatIndex;
    }

    public override void ReadDefaults(CyConfigCategory configCategory) {
      if (configCategory == null)
        return;
      name = configCategory.GetValue<string>("Name", ResourceHelper.GetString("strSweep"));
    } // ReadDefaults

    public override void WriteDefaults(CyConfigCategory configCategory) {
      if (configCategory == null)
        return;
      configCategory.SetValue("Name", name);
    } // WriteDefaults

    public override double SolidWidth {
      get {
        // Width and height come from the profile's bounding box, and depth is the length of the
        // path. The setters are empty on purpose, since a sweep is resized by editing its profile
        // or path.
        return profile.GetBBox().Width;
      }
      set {
// SweepNodes can not be edited like this.
      }
    } // SolidWidth

    public override double SolidDepth {
      get {
        Poly3 polyPath = path as Poly3;
        if (polyPath != null)
          return polyPath.Length;
        return 0.0;
      }
      set {
// SweepNodes can not be edited like this.
      }
    } // SolidDepth

    public override double SolidHeight {
      get {
        return profile.GetBBox().Height;
      }
      set {
// SweepNodes can not be edited like this.
      }
    } // SolidHight

    /// <summary>
    /// Inserts an index of a frequently used material into a list o material indexes.
    /// </summary>
    /// <param name="matIndexList">The list to which material indexes are to be added.</param>
    internal override void CollectUsedMaterialIndices(List<int> matIndexList) {
      base.CollectUsedMaterialIndices(matIndexList);
      // Each index is added only if it is not already in the list, so the list holds no
      // duplicates.
      if (!matIndexList.Contains(topMatIndex))
        matIndexList.Add(topMatIndex);
      if (!matIndexList.Contains(bottomMatIndex))
        matIndexList.Add(bottomMatIndex);
    }

    /// <summary>
    /// Adjusts all references to material by adding the specified amount to each
    /// reference material index.
    /// </summary>
    /// <param name="amount">The amount to be added to each material index.</param>
    internal override void FixMaterialIndices(int amount) {
      base.FixMaterialIndices(amount);
      topMatIndex += amount;
      bottomMatIndex += amount;
    }

    /// <summary>
    /// Adjusts all references to material indices according to a re-mapping table. 
    /// </summary>
    /// <param name="s">Contains the material indices to be adjusted.</param>
    /// <param name="t">
    /// Contains the corresponding material indices after adjustment. 
    /// </param>
    internal override void FixMaterialIndices(List<int> s, List<int> t) {
      base.FixMaterialIndices(s, t);
      // An index not found in s, or with no matching entry in t, is left unchanged.
      int index = s.IndexOf(topMatIndex);
      if (index >= 0 && index < t.Count)
        topMatIndex =  t[index];
      index = s.IndexOf(bottomMatIndex);
      if (index >= 0 && index < t.Count)
        bottomMatIndex = t[index];
    }

    /// <summary>
    /// Adjusts all references from toMatIndex to fromMatIndex.
    /// </summary>
    /// <param name="fromMatIndex">The material index to be replaced.</param>
    /// <param name="toMatIndex">The material index which replaces fromMatIndex</param>
    internal override void FixMaterialIndices(int fromMatIndex, int toMatIndex) {
      base.FixMaterialIndices(fromMatIndex, toMatIndex);
      // Applies the node's shared single-index mapping to the two cap materials.
      topMatIndex = AdjustMaterialIndex(topMatIndex, fromMatIndex, toMatIndex);
      bottomMatIndex = AdjustMaterialIndex(bottomMatIndex, fromMatIndex, toMatIndex);
    }

    private readonly IGeo3D path;
    private readonly Profile2 profile;
    private readonly BaseList<Plane> planes;
    private int topMatIndex;
    private int bottomMatIndex;
  } // CsgNodeSweep
} // namespace Torvolio.CySolid.Csg
