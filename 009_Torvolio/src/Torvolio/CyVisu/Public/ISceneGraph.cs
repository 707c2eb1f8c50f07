// ---------------------------------------------------------------------
// Manager for scene graphs
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{

  using System;
  using System.Runtime.InteropServices;

  using Torvolio.CyMath;
  using Torvolio.CyVisu.Collections;

  // @interface ISceneGraph
  [ ComVisible(true) ]
  [ InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("CA0D8509-59B2-4527-95B3-399DDC9FE9B5") ]
  public interface ISceneGraph
  {

    /// <summary>
    /// Lights are kept apart from Objects so the renderer can set them up before drawing.
    /// </summary>
    ISceneNodeList Lights
    {
      get;				// @fn ISceneNodeList Lights { get; }
    }

    ISceneNodeList Objects
    {
      get;				// @fn ISceneNodeList Objects { get; }
    }

    /// <summary>
    /// Meshes of all objects, which the renderer draws and caches.
    /// </summary>
    IDisplayListList DrawableObjects
    {
      get;				// @fn IDisplayListList DrawableObjects { get; }
    }

    IMeasurement3DList Measures
    {
      get;				// @fn IMeasurement3DList Measures { get; }
    }

    IColoredLine3List Lines3D
    {
      get;				// @fn IColoredLine3List Lines3D { get; }
    }

    ISceneNodeList SnapTargets
    {
      get;				// @fn ISceneNodeList SnapTargets { get; }
    }

    ISceneNodeList ObjectsWithSnapPoints
    {
      get;				// @fn ISceneNodeList ObjectsWithSnapPoints { get; }
    }

    /// <summary>
    /// Bounds of everything in the scene, used by ShowAll.
    /// </summary>
    IBounds WorldBounds
    {
      get;				// @fn IBounds WorldBounds { get; }
    }

    bool Empty
    {
      get;				// @fn bool Empty { get; }
    }

    /// <summary>
    /// When set, the scene graph is kept when it would otherwise be disposed.
    /// </summary>
    bool LockDispose
    {
      get;
      set;				// @fn bool LockDispose { get; set; }
    }

    ISceneGraph Clone();		// @fn ISceneGraph Clone();

    /// <summary>
    /// Overwrites the contents of this graph with source; CopyValuesTo does the opposite.
    /// </summary>
    void CopyValuesFrom(ISceneGraph source);
					// @fn void CopyValuesFrom(ISceneGraph source);

    void CopyValuesTo(ISceneGraph destination);
					// @fn void CopyValuesTo(ISceneGraph destination);

    void AddObject(ISceneNode node);	// @fn void AddObject(ISceneNode node);

    void RemoveObject(ISceneNode node);	// @fn void RemoveObject(ISceneNode node);

    /// <summary>
    /// Must be called after a node gets a new parent so the lists are built again.
    /// </summary>
    void ObjectReparented(ISceneNode node);
					// @fn void ObjectReparented(ISceneNode node);

    void ClearScene();			// @fn void ClearScene();

    /// <summary>
    /// Nearest hit along the ray; node, pos, nrm, tex and face only count when true is returned.
    /// </summary>
    bool GetRayIntersection(Ray r, ISceneNode ignoreNode, 
                            ref ISceneNode node, Vector3 pos, Vector3 nrm, Vector2 tex, 
                            out int face);
					// @fn bool GetRayIntersection(Ray r, ISceneNode ignoreNode, ref ISceneNode node, Vector3 pos, Vector3 nrm, Vector2 tex, out int face);

    bool GetRayIntersection(Ray r, ISceneNodeList ignoreNodes, 
                            ref ISceneNode node, Vector3 pos, Vector3 nrm, Vector2 tex, 
                            out int face);
					// @fn bool GetRayIntersection(Ray r, ISceneNodeList ignoreNodes, ref ISceneNode node, Vector3 pos, Vector3 nrm, Vector2 tex, out int face);

    bool SaveAsObject(string filename);	// @fn bool SaveAsObject(string filename);

    /// <summary>
    /// Makes a new measurement and adds it to Measures.
    /// </summary>
    Measurement3D NewMeasure();		// @fn Measurement3D NewMeasure();

    void RemoveMeasure(int index);	// @fn void RemoveMeasure(int index);

    /// <summary>
    /// Builds the snap lists again after objects change.
    /// </summary>
    void UpdateSnapPoints();		// @fn void UpdateSnapPoints();

  }

}
