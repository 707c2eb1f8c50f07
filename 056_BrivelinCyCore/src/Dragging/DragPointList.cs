/*
 * An ordered list of drag points with a closed flag and a reference plane, given as a matrix and
 * its inverse. The cursors use the flag to close polygons and the plane to flatten them.
 */
using Torvolio.CyMath;
using System.Collections.Generic;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Dragging
{
  #region class DragPointList
  // ************************************************************************
  public class DragPointList : List<DragPoint>
  {
    #region constructor
    /// <summary>
    /// New lists are closed and hold zero translations for both matrices, so the cursors' plane
    /// checks find a matrix unless a caller sets it to null. The two matrices stay each other's
    /// inverse only if callers always set them together.
    /// </summary>
    public DragPointList()
    {
      IsClosedPoly = true;
      ReferenceplaneMatrix = Matrix34.Translation(0, 0, 0);
      ReferenceplaneMatrixInvers = Matrix34.Translation(0, 0, 0);
    }
    #endregion constructor

    #region public properties

    #region IsClosedPoly
    public bool IsClosedPoly
    {
      get { return _IsClosedPoly; }
      set { _IsClosedPoly = value; }
    }
    #endregion IsClosedPoly

    #region ReferenceplaneMatrix
    public Matrix34 ReferenceplaneMatrix
    {
      get { return _ReferenceplaneMatrix; }
      set { _ReferenceplaneMatrix = value; }
    }
    #endregion ReferenceplaneMatrix

    #region ReferenceplaneMatrixInvers
    public Matrix34 ReferenceplaneMatrixInvers
    {
      get { return _ReferenceplaneMatrixInvers; }
      set { _ReferenceplaneMatrixInvers = value; }
    }
    #endregion ReferenceplaneMatrixInvers

    #endregion public properties

    #region public methods

    #region IndexToLink1
    /// <summary>
    /// Matches by reference identity, not by coordinates: a separate Vector3 with equal values
    /// gives -1, as does an empty list. The index comes from IndexOf on the matching drag point.
    /// </summary>
    public int IndexToLink1(Vector3 linkToPointD)
    {
      foreach (DragPoint pointD in this)
      {
        if (ReferenceEquals(pointD.LinkPoint1, linkToPointD))
          return IndexOf(pointD);
      }

      return -1;
    }
    #endregion IndexToLink1

    #endregion public methods


    #region private fields

    private bool _IsClosedPoly;
    private Matrix34 _ReferenceplaneMatrix;
    private Matrix34 _ReferenceplaneMatrixInvers;
    #endregion

  } // class DragPointList
  // ************************************************************************
  #endregion
} // namespace
