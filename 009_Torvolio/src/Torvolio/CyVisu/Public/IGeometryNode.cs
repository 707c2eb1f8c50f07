// ---------------------------------------------------------------------
// Interface for all scene nodes
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{

  using System;
  using System.Runtime.InteropServices;

  using Torvolio.CyMath;
  using Torvolio.CyMath.Collections;
  using Torvolio.CyMath.Geo3D;

  // @interface IGeometryNode
  [ ComVisible(true) ]
  [ InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("E1C97F06-EA00-49AA-AC8F-1EBA013F44C9") ]
  public interface IGeometryNode : ISceneNode, ICloneable
  {

    /// <summary>
    /// Removes all vertices and faces so the node can be built again from scratch.
    /// </summary>
    void ClearGeometry();		// @fn void ClearGeometry();

    /// <summary> Add a vertex to the node's vertex array. </summary>
    /// <param name="vtx"> The vertex to add. </param>
    void AddVertex(Vertex3 vtx);	// @fn void AddVertex(Vertex3 vtx);

    /// <summary>
    /// Each AddVertex call adds to the outline being built; AddFace closes it as one face.
    /// </summary>
    void AddVertex(Vector3 vtx, Vector2 tex);
    					// @fn void AddVertex(Vector3 vtx, Vector2 tex);
    
    void AddVertex(Vector3 vtx, Vector3 nrm, Vector2 tex);
    					// @fn void AddVertex(Vector3 vtx, Vector3 nrm, Vector2 tex);

    void AddVertex(double x, double y, double z, double u, double v);
					// @fn void AddVertex(double x, double y, double z, double u, double v);

    void AddVertex(double x, double y, double z, double nx, double ny, 
                   double nz, double u, double v);
					// @fn void AddVertex(double x, double y, double z, double nx, double ny, double nz, double u, double v);

    void AddVertex2(double x, double y, double z, double nx, double ny, 
                    double nz, double u, double v);
					// @fn void AddVertex2(double x, double y, double z, double nx, double ny, double nz, double u, double v);


    void AddHoleVertex(int HoleIdx, Vector3 vtx, Vector2 tex);
    					// @fn void AddHoleVertex(int HoleIdx, Vector3 vtx, Vector2 tex);
    
    void AddHoleVertex(int HoleIdx, Vector3 vtx, Vector3 nrm, Vector2 tex);
    					// @fn void AddHoleVertex(int HoleIdx, Vector3 vtx, Vector3 nrm, Vector2 tex);

    void AddHoleVertex(int HoleIdx, double x, double y, double z, double u, double v);
					// @fn void AddHoleVertex(int HoleIdx, double x, double y, double z, double u, double v);

    void AddHoleVertex(int HoleIdx, double x, double y, double z, double nx, double ny, 
                       double nz, double u, double v);
					// @fn void AddHoleVertex(int HoleIdx, double x, double y, double z, double nx, double ny, double nz, double u, double v);

    void AddHoleVertex2(int HoleIdx, double x, double y, double z, double nx, double ny, 
                        double nz, double u, double v);
					// @fn void AddHoleVertex2(int HoleIdx, double x, double y, double z, double nx, double ny, double nz, double u, double v);

    void AddPolygon(Poly3 poly);	// @fn void AddPolygon(Poly3 poly);

    /// <summary>
    /// Adds each polygon in the list as its own face.
    /// </summary>
    void AddPolygons(Poly3List polys);	// @fn void AddPolygons(Poly3List polys);

    void AddPolygon(Poly3Ex poly);	// @fn void AddPolygon(Poly3Ex poly);

    void AddPolygons(Poly3ExList polys);
					// @fn void AddPolygons(Poly3ExList polys);

    void AddFace();			// @fn void AddFace();

    /// <summary>
    /// Takes over a finished mesh in place of adding vertices one at a time.
    /// </summary>
    void AddDisplayList(IDisplayList list);
					// @fn void AddDisplayList(IDisplayList list);

  }

}
