/*
 * Describes one grip of a dragged geometry: its kind, one or two linked points, and modified and
 * selected flags. GetCenter places the grip according to its kind, either at a point's own
 * position or at the middle of an edge. Hit tests a 2D view point against the grip within a
 * radius. Copies go through CopyFrom, which the copy constructor uses.
 */
using System;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Dragging
{
  #region class DragPoint
// ************************************************************************
public class DragPoint
{
  /// <summary>
  /// Several names share a value: normal_point and standard both equal change_coordinates, so code
  /// that tests or switches on Type cannot tell them apart. The plain members run from 0 to 8, and
  /// the explicit values 9 to 16 follow close without overlapping it.
  /// </summary>
  public enum eType
  {
    change_coordinates,
    remove,
    insert,
    touch_point,
    change_edge_coordinates,
    poly3Point,
    point,
    line,
    close,
    /// <summary>056 Measurement/BMeasure.cs GetDragPoints asks change_coordinates || touch_point where the same method of 056 Graphics2D/BaseLine.cs asks normal_point || touch_point; both answer with the two end points as change_coordinates drag points.</summary>
    normal_point = change_coordinates,
    /// <summary>056 Graphics2D/BaseInsulationlineTrapez.cs GetDragPoints adds the second line's ends as change_coordinates drag points to those of its base BaseLine under standard || touch_point ("the extra points").</summary>
    standard = change_coordinates,
    /// <summary>Named by the thermal bridge colour bar, evaluation line and print box (034 Elements); each has its own value.</summary>
    TYPE_FREE_POINT = 9,
    TYPE_VERTEX_2D_POLY = 10,
    TYPE_LINE_2D_POLY = 11,
    Project = 12,
    Individual = 13,
    StartOrEndPoint = 14,
    InnerPoint = 15,
    Section = 16,
  };

  #region constructor

/// <summary>
/// Type stays at its default, change_coordinates, and both link points are null, so GetCenter
/// returns null until LinkPoint1 is set.
/// </summary>
public DragPoint()
{
  IsModified = false;
  IsSelected = false;
}
  
public DragPoint( DragPoint src)
{
  CopyFrom( src); 
}
  #endregion constructor

#region public properties

  #region Type
public eType Type
{
  get { return _Type; }
  set { _Type = value; }
}
  #endregion Type

  #region LinkPoint1
public Vector3 LinkPoint1
{
    get { return _LinkPoint1 ; }
    set { _LinkPoint1 = value; }
}
  #endregion LinkPoint1

  #region LinkPoint2
public Vector3 LinkPoint2
{
    get { return _LinkPoint2; }
    set { _LinkPoint2 = value; }
}
  #endregion LinkPoint2

  #region IsModified
public bool IsModified
{
    get { return _IsModified; }
    set { _IsModified = value; }
}
  #endregion IsModified

  #region IsSelected
public bool IsSelected
{
    get { return _IsSelected; }
    set { _IsSelected = value; }
}
  #endregion IsSelected

#endregion public properties

// public methods
#region CopyFrom
public void CopyFrom( DragPoint src)
{
  Type = src.Type;
  // The link points are assigned as they are, not rebuilt with new Vector3 as GetCenter does, so
  // the copy refers to the same point objects as src.
  LinkPoint1 = src.LinkPoint1;
  LinkPoint2 = src.LinkPoint2;
  IsModified = src.IsModified;
  IsSelected = src.IsSelected;
}
#endregion CopyFrom


#region GetCenter
  /// <summary>
  /// insert and change_edge_coordinates grips sit at the middle of the edge between the two link
  /// points; for example, (0,0,0) and (4,2,0) give (2,1,0). A change_coordinates grip sits on a new
  /// Vector3 built from LinkPoint1. Every other type gives null, as do a missing LinkPoint1 and an
  /// edge grip without LinkPoint2.
  /// </summary>
  public Vector3 GetCenter()
  {
    if( LinkPoint1 != null)
    {
      if( Type == eType.insert || Type == eType.change_edge_coordinates)
      {
        if( LinkPoint2 != null)
          return (LinkPoint2 + LinkPoint1) * 0.5;
      }
      else if( Type == eType.change_coordinates)
      {
        return new Vector3( LinkPoint1);
      }
    }
    return null;
  }
#endregion GetCenter

#region Hit

public bool Hit( Vector3 viewManPoint2D, double hitRad)
{
  // An edge grip is hit only along its edge. A point within hitRad of the middle or of either end
  // counts as a miss.
  if( Type == eType.change_edge_coordinates)
  {
    Vector3 center = GetCenter();
    if( center != null && center.GetDistanceTo( viewManPoint2D) < hitRad)
      return false;

    if( LinkPoint1.NearEqual( viewManPoint2D, hitRad))
      return false;

    if( LinkPoint2.NearEqual( viewManPoint2D, hitRad))
      return false;

    // Edges of length 1E-4 or less are never hit. lambdaPlumb is used as a distance along the
    // edge, since it is compared with leng and scaled by 1/leng. With ends (0,0,0) and (10,0,0)
    // and a lambdaPlumb of 3, projPoint is (3,0,0), and the view point (3,0.2,0) is hit at hitRad
    // 0.5.
    Vector3 vec = LinkPoint2 - LinkPoint1;
    double leng = vec.Length;
    if( leng > 1E-4)
    {
      double lambdaPlumb = Vector3.GetLambdaPlumb( LinkPoint1, LinkPoint2, viewManPoint2D);

      if( lambdaPlumb > 0.0 && lambdaPlumb < leng)
      {
        Vector3 projPoint = LinkPoint1 + vec * lambdaPlumb / leng;
        if( Math.Abs(viewManPoint2D.GetDistanceTo( projPoint)) < hitRad)
          return true;
      }
    }
  }
  else 
  {
    // Every other type is hit within hitRad of its center; types for which GetCenter returns null
    // are never hit.
    Vector3 center = GetCenter();
    if( center != null && center.GetDistanceTo( viewManPoint2D) < hitRad)
      return true;
  }

  return false;
}
#endregion Hit


#region private fields

private eType _Type;
private Vector3 _LinkPoint1;
private Vector3 _LinkPoint2;
private bool _IsModified;
private bool _IsSelected;
#endregion private fields

} //class DragPoint
// ************************************************************************
#endregion class DragPoint
}
