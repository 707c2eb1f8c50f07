/*
 * Carries the per-edge data of a roof surface outline: a type code from the EDGE_ constants, an
 * active flag, the surface it belongs to, the neighbour surface and edge across it, an NC
 * component and a cross reference edge. Both constructors run Init first, so every link starts
 * null, the edge starts active and the type starts at EDGE_Nothing unless the two-argument
 * constructor sets one.
 */
namespace Torvolio.CyRoof
{
  public class CyRoofEdgeInfo
  {
    public CyRoofEdgeInfo(CyRoofSurface parent,int typ)
    {
      Init();
      parentSurface = parent;
      typeID = typ;
    }

    public CyRoofEdgeInfo(CyRoofSurface parent)
    {
      Init();
      parentSurface = parent;
    }

    public CyRoofEdge CrossReference
    {
      get{return crossReference;}
      set{crossReference = value;}
    }

    public object NcComponent
    {
      get{return ncComponent;}
      set{ncComponent=value;}
    }

    public int TypeID
    {
      get{return typeID;}
      set{typeID = value;}
    }

    public bool IsActive
    {
      get{return isActive;}
      set{isActive = value;}
    }

    /// <summary>
    /// The edge of the neighbour surface that lies on this edge.
    /// </summary>
    public CyRoofEdge NeighbourEdge
    {
      get{return neighbourEdge;}
      set{neighbourEdge = value;}
    }

    public CyRoofSurface ParentSurface
    {
      get{return parentSurface;}
      set{parentSurface = value;}
    }

    public CyRoofSurface NeighbourSurface
    {
      get{return neighbourSurface;}
      set{neighbourSurface = value;}
    }

    /// <summary>
    /// Resets everything except parentSurface, which each constructor sets right after this call.
    /// </summary>
    void Init()
    {
      typeID = 0;
      isActive = true;
      neighbourEdge = null;
      neighbourSurface = null;
      ncComponent = null;
      crossReference = null;
    }

    int typeID;
    bool isActive;
    CyRoofEdge neighbourEdge;
    CyRoofSurface parentSurface;
    CyRoofSurface neighbourSurface;
    object ncComponent;
    CyRoofEdge crossReference;
    /// <summary>
    /// Type codes for TypeID; EDGE_Nothing, 0, is the value Init gives.
    /// </summary>
    public const int EDGE_Nothing = 0;
    public const int EDGE_Eaves = 1;
    public const int EDGE_Ridge = 2;
    public const int EDGE_HalfRidge = 3;
    public const int EDGE_Verge = 4;
    public const int EDGE_Crease = 5;
    public const int EDGE_Angle = 6;
    public const int EDGE_AngleValley = 7;
    public const int EDGE_Valley = 8;
    public const int EDGE_ValleyBoard = 9;
    public const int EDGE_Aufschiebung = 10;
    public const int EDGE_Hole = 11;
    public const int EDGE_Replacement = 12;
    public const int EDGE_RoundSegment = 13;
  }
}
