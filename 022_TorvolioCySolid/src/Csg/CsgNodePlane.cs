using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace Torvolio.CySolid.Csg {
  /// <summary>
  /// Represents a plane node within the CSG tree.
  /// </summary>
  [Serializable()]
  public class CsgNodePlane : CsgNodeSolid {
    /// <summary>
    /// Initializes a new instance of <see cref="CsgNodePlane"/>
    /// </summary>
    /// <param name="parentNode">The node\'s parent node.</param>
    /// <param name="isLeaf">True if the node is to be created as a leaf node.</param>
    public CsgNodePlane(CsgTreeNode parentNode, bool isLeaf) : base(parentNode, isLeaf) {
      textureModeParams = new TextureModeParams(TextureMode.Normal);
      name = ResourceHelper.GetString("strPlane");
      width = 10;
      depth = 10;
      // A leaf plane node is a thin 10 by 10 box, 0.01 thick.
      height = .01;
      plane = new Plane();
    }

    /// <summary>
    /// Initializes a new instance of <see cref="CsgNodePlane"/> as a copy of the specified
    /// source instance. 
    /// </summary>
    /// <param name="source">The source instance to create a copy of.</param>
    public CsgNodePlane(CsgNodePlane source) : base(source) {
      if (source == null)
        throw new BaseArgumentNullException("source");
      width = source.width;
      depth = source.depth;
      height = source.height;
      // Copies the plane into a new Plane object so that the source and the copy never share one.
      plane = new Plane(source.plane);
    }

    /// <summary>
    /// Initializes a new instance of <see cref="CsgNodePlane"/>. Is used when the instance
    /// is recreated from a serialized data stream.
    /// </summary>
    /// <param name="info">The serialization info that contains the persistent properties.</param>
    /// <param name="context">The current serialization context.</param>
    protected CsgNodePlane(SerializationInfo info, StreamingContext context) :
      base(info, context) {
      textureModeParams = new TextureModeParams(TextureMode.Normal);
      width = info.GetDouble("width");
      depth = info.GetDouble("depth");
      height = info.GetDouble("height");
      plane = (Plane)info.GetValue("plane", typeof(Plane));
    }

    #region ICloneable Members

    public override object Clone() {
      return new CsgNodePlane(this);
    }

    #endregion

    #region ISerializable members

    public override void GetObjectData(SerializationInfo info, StreamingContext context) {
      base.GetObjectData(info, context);
      info.AddValue("width", width);
      info.AddValue("depth", depth);
      info.AddValue("height", height);
      info.AddValue("plane", plane);
    }

    #endregion

    /// <summary>
    /// The geometric width of the box.
    /// </summary>
    public double Width {
      get {return width;}
      set {width = value;}
    }

    /// <summary>
    /// The geometric depth of the box.
    /// </summary>
    public double Depth {
      get {return depth;}
      set {depth = value;}
    }

    /// <summary>
    /// The geometric height of the box.
    /// </summary>
    public double Height {
      get {return height;}
      set {height = value;}
    }

    public Plane Plane {
      get {return plane;}
    }

    /// <summary>
    /// Computes the box represented by the node instance and returns it.
    /// </summary>
    /// <returns>The geometric box represented by the node instance.</returns>
    public override Solid ComputeSolid(Transform3DList texTransformList) {
      Solid solid;
      if (IsLeaf) {
        solid = new Solid();
        // Builds the box at the origin, then centres it, so a 10x10x0.01 box spans -5..5, -5..5
        // and -0.005..0.005. It is then placed into the plane's frame by inverting the plane's
        // inverse matrix.
        solid.Box(new Vector3(width, depth, height), matIndex, matIndex, matIndex);
        solid.Translate(-0.5 * width, -0.5 * depth, -0.5 * height);
        Matrix4 m = plane.CreateInverseMatrix();
        solid.Transform(m.Inverse());
        solidInfo = new CsgSolidInfo(solid, this);
        solidInfo.RecalcTexcoords();
        solidInfo.TransformToFinal();
        solidInfo.GetVisualizationObjectInternal();
      }
      else {
        // As an inner node it cuts only its first child by the plane and keeps the part above.
        // Every child solid is still computed and then disposed, along with the part below.
        if (leaves.Count < 1)
          return null;
        List<Solid> solidList = new List<Solid>(leaves.Count);
        foreach (CsgTreeNode cn in leaves)
          solidList.Add(cn.ComputeSolid(texTransformList));
        Solid sAbove = new Solid();
        Solid sBelow = new Solid();
        solidList[0].Split(plane, sAbove, sBelow, -666);
        foreach (Solid s in solidList)
          s.Dispose();
        solidList.Clear();
        sBelow.Dispose();
        solid = sAbove;
        // Only the root matches its faces against all leaf faces to inherit texture parameters.
        // Inner nodes only keep bounds and a transform, because CsgSolidInfo builds no faces for
        // them.
        if (IsRoot) {
          List<CsgTreeNode> leafs = CollectLeafNodes();
          List<CsgSolidInfo> leafSolidInfos = new List<CsgSolidInfo>(leafs.Count);
          foreach (CsgTreeNode leaf in leafs)
            leafSolidInfos.Add(leaf.SolidInfo);
          solidInfo = new CsgSolidInfo(solid, this);
          solidInfo.RecalcNormals();
          solidInfo.TransformToFinal();
          solidInfo.ComputeFaceParameters(leafSolidInfos, texTransformList);
          solidInfo.GetVisualizationObjectInternal();
        }
        else {
          solidInfo = new CsgSolidInfo(solid, this);
          solidInfo.TransformToFinal();
        }
      }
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
      CsgNodePlane csgNodePlane = destNode as CsgNodePlane;
      if (csgNodePlane == null)
        return;
      destNode.Name = name;
      destNode.MaterialIndex = matIndex;
      csgNodePlane.Width = width;
      csgNodePlane.Depth = depth;
      csgNodePlane.Height = height;
      // The plane field is readonly, so its values are copied into the target's existing plane.
      csgNodePlane.plane.CopyValuesFrom(plane);
    } // CopyNodeParams

    public override void ReadDefaults(CyConfigCategory configCategory) {
      if (configCategory == null)
        return;
      name = configCategory.GetValue<string>("Name", ResourceHelper.GetString("strPlane"));
      width = configCategory.GetValue<double>("Width", 10.0);
      depth = configCategory.GetValue<double>("Depth", 10.0);
      height = configCategory.GetValue<double>("Height", 0.01);
    } // ReadDefaults

    public override void WriteDefaults(CyConfigCategory configCategory) {
      if (configCategory == null)
        return;
      configCategory.SetValue("Name", name);
      configCategory.SetValue("Width", width);
      configCategory.SetValue("Depth", depth);
      configCategory.SetValue("Height", height);
    } // WriteDefaults

    public override double SolidWidth {
      get {
        return Width;
      }
      set {
        Width = value;
      }
    } // SolidWidth

    public override double SolidDepth {
      get {
        return Depth;
      }
      set {
        Depth = value;
      }
    } // SolidDepth

    public override double SolidHeight {
      get {
        return Height;
      }
      set {
        Height = value;
      }
    } // SolidHight

    private double width;
    private double depth;
    private double height;
    private readonly Plane plane;
    private const double DefaultWidth = 10.0;
    private const double DefaultDepth = 10.0;
    private const double DefaultHeight = 0.01;
  } // CsgNodePlane
} // namespace Torvolio.CySolid.Csg
