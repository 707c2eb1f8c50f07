/*
 * Draws the preview of a drag in progress: for each drag information it builds the polygon the
 * drag would produce at the cursor point and turns it into line segments. Draw serves 2D views: it
 * asks each DragInformation for its polygon, collects the segments in Lines3D and then hands over
 * to the base Draw. Draw3D serves 3D views: it splices the cursor point into the drag points
 * itself, projects the result onto the reference plane and fills a scene group node that is reused
 * from call to call. Both work only while the tool is a ToolDragging, and both discard any
 * exception, so a failing preview ends silently.
 */
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Cursors
{
#region class CursorDragging
// ************************************************************************
  public class CursorDragging : Cursor
  {
    #region constructors
  /// <summary>
  /// Both draw methods walk this list on every call.
  /// </summary>
  public CursorDragging(   Tools.Tool Tool
    ,  ViewMapGeo.DragInformationList dragInfoList)
    : base( Tool)
  {
    _DragInfoList = dragInfoList;
    _TagID = System.Guid.NewGuid();
  }
    #endregion constructors


  public override void Draw(  Graphics graphics, IViewMapGeo viewMap, Vector3 point)
  {
    // Cleared first so lines from the previous frame never mix in, even when one of the early
    // returns follows.
    Lines3D.Clear();
    if( !(viewMap is ViewMap2D))
      return;

    if( ((ViewMan2D)(viewMap as ViewMap2D).ViewMan) == null)
      return;

    try
    {
    if( Tool is Tools.ToolDragging)
    {
      foreach( ViewMapGeo.DragInformation di in _DragInfoList)
      {
        CyMath.Geo3D.Poly3 poly = new CyMath.Geo3D.Poly3();
        // The poly is used only when GetPolyFromDragInformation reports success; entries it
        // rejects add no lines.
        if( di.GetPolyFromDragInformation( null, point, ref poly))
        {
          // Repeating the first point adds the closing segment. It is done only for closed lists
          // of three or more points, since two points make just one segment.
          if( di.Points.Count > 2)
            if( di.Points.IsClosedPoly)
              poly.Points.Add( poly.Points[0]);
          Lines3DAddPoly( poly);
        }
      }

      base.Draw( graphics, viewMap, new Vector3());
    }
    }
    catch{}
  }

  public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
  {
    ViewMap3D vw = viewMap as ViewMap3D;
    if( vw== null)
      return;
    // The group node is made once and reused by every later call; only its line list is cleared
    // and refilled each time.
    if( visuObject == null)
    {
      visuObject = SceneManager.CreateGroupNode();
      visuObject.LockDispose = true;
    }
    try{
    Tools.ToolDragging tool = Tool as Tools.ToolDragging;
    if( tool == null)
      return;
    visuObject.Lines3D.Clear();

    foreach( ViewMapGeo.DragInformation di in _DragInfoList)
    {
      CyMath.Geo3D.Poly3 poly = new CyMath.Geo3D.Poly3();

      // Example with drag points A, B, C in a closed list, SelectedIndex 1 and cursor P:
      // change_coordinates gives A, P, C, A, so the selected point moves; insert gives A, B, P, C,
      // A, so a new point follows the selected one. Any other drag type, or fewer than two points,
      // leaves poly empty and draws nothing for this entry.
      switch (di.DragType)
      {
        case Torvolio.CyCore.Dragging.DragPoint.eType.change_coordinates:
        if( di.Points.Count > 1)
        {
          for (int i = 0; i < di.Points.Count; i++)
          {
            if (i != di.SelectedIndex)
              poly.Points.Add (di.Points[i].LinkPoint1);
            else
              poly.Points.Add (point);
          }

          if( di.Points.Count > 2)
            if( di.Points.IsClosedPoly)
              poly.Points.Add( poly.Points[0]);
        }
        break;

        case Torvolio.CyCore.Dragging.DragPoint.eType.insert:
        if( di.Points.Count > 1)
        {
          for (int i = 0; i < di.Points.Count; i++)
          {
            poly.Points.Add (di.Points[i].LinkPoint1);
            if (i == di.SelectedIndex)
              poly.Points.Add (point);
          }

          if( di.Points.Count > 2)
            if( di.Points.IsClosedPoly)
              poly.Points.Add( poly.Points[0]);
        }
        break;
      }

      // Flattens the polygon onto the reference plane at height 0. The null colour keeps
      // ColoredLine3's default.
      CyMath.Geo3D.Poly3 poly3 = TranslatePoints( di, poly, 0.00);
      LinesColoring( poly3, null);

      if( di.Points.ReferenceplaneMatrix != null)
      {
        // Maps the cursor into plane coordinates and back at zero height, giving fix, the foot of
        // the cursor on the reference plane. When the cursor lies more than 0.001 off the plane, a
        // blue line from fix to the cursor shows that offset.
        Vector2 fix2 = di.Points.ReferenceplaneMatrixInvers.MultPointUV( point);
        Vector3 fix = di.Points.ReferenceplaneMatrix.MultPoint( fix2.x, fix2.y, 0.0);

        if( fix.GetDistanceTo( point) > 0.001  )
        {
          CyMath.Geo3D.Line3 line3 = new CyMath.Geo3D.Line3( fix, point);
          CyMath.Geo3D.Line3[] lines3 = new CyMath.Geo3D.Line3[1]{line3};

          Draw3DLines( lines3, 1.0F, false, true, Color.Blue);
        }
      }
    }
    // Snap marks are drawn once after all entries; then the group node is handed to the 3D view.
    DrawSnap3D( viewMap, point, tool);
    vw.AddVisuObject( visuObject);
    }
    catch{}
  }


  /// <summary>
  /// Returns a new polygon. With a reference plane, each point is taken into the plane's UV
  /// coordinates and rebuilt at height z, which drops its distance from the plane: a point 5 above
  /// the plane comes back onto it when z is 0. Without a plane, the points are copied over
  /// unchanged.
  /// </summary>
  CyMath.Geo3D.Poly3 TranslatePoints( ViewMapGeo.DragInformation di, CyMath.Geo3D.Poly3 poly, double z)
  {
    CyMath.Geo3D.Poly3 retV = new Torvolio.CyMath.Geo3D.Poly3();

      if( di.Points.ReferenceplaneMatrix != null)
      {
        CyMath.Geo2D.Poly2 poly2 = new Torvolio.CyMath.Geo2D.Poly2();
        foreach( Torvolio.CyMath.Vector3 p in poly.Points)
        {
          poly2.Points.Add( di.Points.ReferenceplaneMatrixInvers.MultPointUV(p));
        }

        if ( poly.Points.Count > 2)
        poly2.Winding = Torvolio.CyMath.Util.WindingRule.GL_WINDING_ODD;

        foreach( Torvolio.CyMath.Vector2 p2 in poly2.Points)
        {
          retV.Points.Add( di.Points.ReferenceplaneMatrix.MultPoint(p2.x, p2.y, z));
        }
      }
      else
      {
        foreach( Torvolio.CyMath.Vector3 p in poly.Points)
          retV.Points.Add( p);
      }

      // A result of three or more points whose ends are more than 1e-8 apart gets its first point
      // appended. It therefore comes back closed whether or not the list is flagged closed; a
      // result that is already closed is left as it is.
      if( retV.Points.Count > 2)
      {
        if( retV.Points[0].GetDistanceTo( retV.Points[retV.Points.Count-1]) > 1e-8 )
          retV.Points.Add( retV.Points[0]);
      }

      return retV;
  }

  /// <summary>
  /// Turns n points into n-1 segment lines on the shared visuObject, drawn on top. Only consecutive
  /// points are joined, so any closing point must already be in the list. A null color keeps the
  /// line's default; a failure is logged, and the lines added so far stay.
  /// </summary>
  void LinesColoring( CyMath.Geo3D.Poly3 poly, Color4 color )
  {
    try
    {
      for (int i = 0; i < poly.Points.Count - 1; i++)
      {
        CyVisu.Public.ColoredLine3 l = new CyVisu.Public.ColoredLine3();
        if (color != null)
          l.Color = color;
        l.Line.p1.CopyValuesFrom (poly.Points[i]);
        l.Line.p2.CopyValuesFrom (poly.Points[i+1]);
        l.Endless = false;

        l.ParentNode = visuObject;
        l.StayOnTop = true;
        visuObject.Lines3D.Add( l);
      }
    }
    catch(System.Exception e)
    {
      Torvolio.PrilaZo.Logging.Log( this, ResourceHelper.GetString("NotDragRelatedView"), e, Torvolio.PrilaZo.LoggingType.Error);
    }
  }


  ViewMapGeo.DragInformationList _DragInfoList;
  System.Guid _TagID;
}
// ************************************************************************
#endregion
}
