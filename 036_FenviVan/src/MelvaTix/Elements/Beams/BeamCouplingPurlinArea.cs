using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.Elements.Beams
{
  /// <summary>
  /// Beam area of the coupling (hall) purlins of a crease: the purlins run across the rafters, its
  /// frame is the crease frame turned about z, and it lies under a cladding surface of the crease.
  /// </summary>
  [Serializable]
  public class BeamCouplingPurlinArea : BaseBeamArea
  {
    // the cladding surface the purlins carry; set again by the crease on every rebuild
    [NonSerialized]
    private CyRoofSurface claddingSurface;

    public BeamCouplingPurlinArea(Document doc, BeamDivideProperties properties, Matrix34 trans)
      : base(doc, properties, trans)
    {
    }

    public BeamCouplingPurlinArea(BeamCouplingPurlinArea src)
      : base(src)
    {
      claddingSurface = src.claddingSurface;
    }

    public BeamCouplingPurlinArea(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    public override object Clone()
    {
      return new BeamCouplingPurlinArea(this) { objectGuid = Guid.NewGuid() };
    }

    public override object CloneUndo()
    {
      return CloneWithChildren(null, true, null, true) as BeamCouplingPurlinArea;
    }

    /// <summary>
    /// The beam axes the divider lays on the crease's roof surfaces, as GetBeams lays them: the area matrix
    /// (axes to world), the crease matrix, the axes in the area's frame; no extra rays.
    /// </summary>
    internal void apn(ParamFieldDivider divider, FenviVan.MelvaTix.Elements.Roof.BaseRoofCrease crease, out Matrix34 areaMatrix, out Matrix34 creaseMatrix, out Torvolio.CyMath.Collections.Line3List lines, out Torvolio.CyNcStruct.Lib3D.RayXYZArray rays)
    {
      areaMatrix = Transformation.Matrix.GetMatrix34();
      if (crease.CreaseMatrix == null)
      {
        crease.UpdateCreaseMatrix();
      }
      creaseMatrix = crease.CreaseMatrix;
      Matrix34 invAreaMatrix = Matrix34.Invert(areaMatrix);
      Torvolio.CyMath.Collections.Poly3List roofPolys = new Torvolio.CyMath.Collections.Poly3List();
      foreach (IBaseObject surface in crease.FindRoofSurfaces(false))
      {
        CyRoofSurface roofSurface = ((FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface)surface).GetRoofSurface(invAreaMatrix);
        if (roofSurface != null)
        {
          roofPolys.Add(roofSurface);
        }
      }
      lines = divider.GetBeamAxisList(new Matrix34(), roofPolys);
      rays = null;
    }

    /// <summary>
    /// The cladding surface (world coordinates) the purlins of this area carry.
    /// </summary>
    public CyRoofSurface CladdingSurface
    {
      get { return claddingSurface; }
      set { claddingSurface = value; }
    }
  }
}
