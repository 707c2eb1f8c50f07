/*
 * A drawing tool that collects a 3D polyline, open or closed, from clicks, keys or data handed
 * over by other tools, and turns it into a solid inserted into the document. The polyline's
 * consecutive points become the path in a shared PathConstructionProperties entry, and
 * CreateSolids builds a BaseSolidConstructionPath from that entry. ChangeInputDirection sets an
 * accumulated horizontal and vertical angle. In free mode this pushes a plane constraint; in
 * frozen mode it sets RestrictedLine, and UpdateCurrentFields projects the mouse onto that line.
 * Finish and an emptied polyline on key input reset the angles, the line and the constraints.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu.Collections;
using Torvolio.CySolid.Csg;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.PathConstruction;


namespace Torvolio.PlugIns.SolidConstruction.Tools
{
 public class SolidToolFree:ToolPolygon3D
 {
  bool _showParamDialog;
  BasePropertiesCollList m_freeLinProps;
  Poly3 m_inputPoly;
  /// <summary>
  /// Reference planes kept beside the polyline points: TransferPoint appends one per accepted
  /// point, and OnDataReceived fills one per point of a received polyline.
  /// </summary>
  List<Plane> planes;
  /// <summary>
  /// Starts equal to _showSegmentDialog and then takes the dialog's ShowAgain answer, so the
  /// segment dialog can be turned off for later points.
  /// </summary>
  bool _showAgain;
  bool _showSegmentDialog = true;

  #region CTORS
  /// <summary>
  /// showParamDialog both enables the options control and sets FreezeDirection, so parameter-dialog
  /// mode constrains input to a line instead of a plane.
  /// </summary>
  public SolidToolFree(Document doc,
                       BFoil foil,
                       bool closedPoly,
                       bool showParamDialog)
   : base(doc,foil,ResourceHelper.GetString("strSolidFree"),null,ExclusiveMode.SingleExclusive,(closedPoly)? PolyType.ClosedPoly : PolyType.OpenPoly)
  {
   _showParamDialog =showParamDialog;
   this.adjustAtObjectFlags = SnapOnObjectFlags.Face;
   _showAgain = _showSegmentDialog;
   restrictToWorkingPlane = false;
   base.FreezeDirection = showParamDialog;


   // When the list comes back empty, a default PathConstructionProperties entry is added so that
   // CreateSolids and the cursor have one to work with.
   this.m_freeLinProps = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BaseSolidConstructionPath),0);
   if (this.m_freeLinProps.Count == 0)
   {
    this.m_freeLinProps.Add(new PathConstructionProperties(typeof(BaseSolidConstructionPath),0));
   }
   this.planes = new List<Plane>();
   // The cursor gets the same properties list, so its preview uses the same settings as the solid.
   this.cursor  =new SweepFreeCursor(this,m_freeLinProps);
  }
  #endregion
  #region PROPERTIES
  public override BasePropertiesCollList Properties
  {
   get {return this.m_freeLinProps;}
  }

  public List<Plane> Planes
  {
    get { return this.planes; }
  }

  #endregion


  double horizontalAn;
  double verticalAn;

  /// <summary>
  /// Angles are added to the stored values, so repeated calls accumulate. When the angles are
  /// seeded, the polyline needs at least two points, and otherwise at least one, for the anchor.
  /// </summary>
  public void ChangeInputDirection(double verticalAngle, double horizontalAngle, double length=0)
  {
    suppressSnapping = FreezeDirection;

    if ((FreezeDirection && RestrictedLine == null) || (Poly.Points.Count == 2))
    {
      // The seed angles come from points 0 and 1 of the polyline.
      Line3 restrictedLine = new Line3(Poly.Points[0], Poly.Points[1]); // Last two points are being checked   

      Line2 restrictedLine2D = new Line2(restrictedLine);
      // The horizontal angle is the 2D angle of the first segment. The vertical angle is measured
      // against the YZ plane after the projection is rotated about p1 by its own angle and the
      // original z values are restored.
      horizontalAn = restrictedLine2D.Angle;
      Line2 test = new Line2(restrictedLine);
      restrictedLine2D.Rotate(restrictedLine2D.p1, test.Angle);
      Line3 restrictedLine3D = new Line3(restrictedLine2D);
      restrictedLine3D.p2.z = restrictedLine.p2.z;
      restrictedLine3D.p1.z = restrictedLine.p1.z;
      verticalAn = restrictedLine3D.GetAngleTo(Torvolio.CyMath.Util.PlaneType.YZ);
    }

    Vector3 anchor = Poly.Points[Poly.Points.Count - 1];

    horizontalAn = Torvolio.CyMath.Util.NormalizeAngle(horizontalAn + horizontalAngle);
    verticalAn = Torvolio.CyMath.Util.NormalizeAngle(verticalAn + verticalAngle);

    // Earlier constraints are dropped, so only the plane pushed below applies, or none in frozen
    // mode.
    ToolConstraintStack.Clear();

 

    // Free mode builds a thin quad, 1 long in x and 0.1 wide, at the anchor. It turns copies of it
    // into two planes, pushes one as a constraint and adds no point.
    if (!FreezeDirection)
    {
     var l  = new Line3(anchor, new Vector3(anchor.x + 1, anchor.y, anchor.z));
     var parl = l.CreateParallel(0.1);
     Poly3 plan2 = new Poly3();




     plan2.Points.Add(l.p1);
     plan2.Points.Add(l.p2);
     plan2.Points.Add(parl.p2);
     plan2.Points.Add(parl.p1);
     plan2.Closed = true;
     plan2.Winding = Torvolio.CyMath.Util.WindingRule.Positive;


     // plan1 is tilted only about Y by the vertical angle and becomes RestrictedPlane2.
     Poly3 plan1 = new Poly3(plan2);
     plan1.Rotate(plan2.FirstPoint, Vector3.unitY, verticalAn);



     // Horizontal direction from the previous point to the mouse point, with z zeroed so that it
     // lies in XY.
     Vector3 dir = new Line3(Poly.Points[Poly.Points.Count - 2], currentPoint).GetDirection(true);
     dir.z = 0;




     // With no horizontal change, the quad turns about the mouse direction by the angle plus 90
     // degrees; otherwise it turns about Z.
     if (horizontalAngle == 0)
     {
      plan2.Rotate(plan2.FirstPoint, dir, horizontalAn + Math.PI / 2);         
     }
     else
     {
      plan2.Rotate(plan2.FirstPoint, Vector3.unitZ, horizontalAn);
     }

     plan2.Rotate(plan2.FirstPoint, Vector3.unitX, verticalAn);


     if (verticalAngle == 0 )
     {
       plan2.Rotate(plan2.FirstPoint, Vector3.unitX, Math.PI / 2);
     }
     else
     {
      plan2.Rotate(plan2.FirstPoint, dir, +verticalAn);
     }



      restrictedPlane2 = plan1.GetPolygonPlane();
     restrictedPlane= plan2.GetPolygonPlane();
     // Only plan2's plane constrains input; it is also exposed as RestrictedPlane.
     ToolConstraintStack.Push(new ToolConstraintPlane(restrictedPlane));
     return;
    }



    // Frozen mode starts from a unit line along +x at the anchor, then turns it by the negative
    // vertical angle about Y and the negative horizontal angle about Z.
    RestrictedLine = new Line3(anchor, new Vector3(anchor.x + 1, anchor.y, anchor.z));
    RestrictedLine.Rotate(RestrictedLine.p1, Vector3.unitY, -verticalAn);
    RestrictedLine.Rotate(RestrictedLine.p1, Vector3.unitZ, -horizontalAn);

    if (length != 0)
    {
      // The line is 1 long here, so for length 5 the end argument is 4.
      RestrictedLine.Extend(0, length - RestrictedLine.Length);
    }

    // Only a positive length adds a point; zero just fixes the direction. currentPoint is synced
    // so the preview continues from the new point.
    if (length > 0)
    {
      this.Poly.Points.Add(this.RestrictedLine.p2);
      this.currentPoint.CopyValuesFrom(this.RestrictedLine.p2);
      UpdateAllViews(ViewUpdateReason.TemporaryDataChanged);
    }
  }

  Plane restrictedPlane;
  public Plane RestrictedPlane
  {
    get { return restrictedPlane; }
  }

  Plane restrictedPlane2;
  public Plane RestrictedPlane2
  {
    get { return restrictedPlane2; }
  }

  #region FUNCTIONS
  /// <summary>
  /// When not aborted, the solid is built and the tool state is reset, and Good is returned
  /// whatever the base result was. When aborted, only the 3D cursor is cleared.
  /// </summary>
  public override Result Finish(bool aborted)
  {
   this.UpdateAllViews(ViewUpdateReason.NeedRepaint);
   Result toolResult = base.Finish(aborted);
   if (!aborted)
   {
    // Must run before the points are cleared, because CreateSolids reads Poly.
    this.CreateSolids();
    this.Poly.Points.Clear();
    suppressSnapping = false;
    horizontalAn = 0;
    verticalAn = 0;
    RestrictedLine = null;
    this.ToolConstraintStack.Clear();
    return Result.Good;
   }
   cursor.ClearCursor3D();
   return toolResult;
  }


  /// <summary>
  /// A plane becomes the reference plane. A polyline is copied, its redundant points are removed,
  /// its Tag plane is taken as the reference, and a solid is built at once. The base handler runs
  /// in every case.
  /// </summary>
  public override void OnDataReceived(Result result)
  {
   if (this.resultingObject is Plane)
   {
    this.referencePlane  = this.resultingObject as Plane;
    if(_showParamDialog)
    {
     this.CreateOptionsControl();
     }
   }
   else if (this.resultingObject is Poly3)
   {
    this.m_inputPoly = this.resultingObject as Poly3;
    if(this.m_inputPoly!=null)
    {
     this.Poly.CopyValuesFrom(m_inputPoly);
     this.Poly.RemoveUnnecessaryPoints();
     this.referencePlane = m_inputPoly.Tag as Plane;
     this.planes.Clear();
     // For example, a received polyline with 4 points leaves 4 copies of its reference plane.
     while(this.Poly.PointCount > this.planes.Count)
     {
      this.planes.Add(this.referencePlane);
     }
     this.CreateSolids();
    }
   }
   base.OnDataReceived (result);
  }

  protected override Result TransferPoint(Vector3 point)
  {
    

    this.leaveCursor =true;


    Result transferPointResult = base.TransferPoint(point);
    // More planes than points means points were removed, so the list restarts.
    if (this.planes.Count>this.Poly.PointCount)
    {
      this.planes.Clear();
    }

    if (ToolStack.Kind(transferPointResult) == ToolStack.Kind(Result.Good) && Poly.IsValid)
    {
      CreateSolids();
      return Result.Good;
    }

    if (this.Poly.PointCount > 1)
    {
     // The second point copies the reference plane into the restricted plane.
     if(this.Poly.PointCount == 2 && this.referencePlane != null)
     {
       restrictedPlane= new Plane(this.referencePlane);
     }

     if(_showParamDialog)
     {
      this.CreateOptionsControl();
     }
     else
     {
      if (_showSegmentDialog)
      {
        // The dialog only appears while _showAgain holds. The length is written to both the tool
        // and the properties, and is 0 when segments are off.
        using (SegmentDialog showText = new SegmentDialog())

        if (_showAgain && showText.ShowDialog() == DialogResult.OK)
        {
          _showAgain = showText.ShowAgain;
          this.SegmentLength = showText.WithSegments ? showText.SegmentLength : 0;
          (this.Properties.GetTypedObject(typeof(PathConstructionProperties)) as PathConstructionProperties).SegmentLength = showText.WithSegments ? showText.SegmentLength : 0;
          if (showText.WithSegments)
          {
            // Lengths below about 0.01 skip subdivision. The dialog's Finish option builds the
            // solid and returns before a plane is appended.
            if (SegmentLength > 0.00999)
            {
              CreateSegments();
            }
            if (showText.Finish)
            {
              CreateSolids();
              return Result.Good;
            }
          }
        }
      }
     }
    }
    this.planes.Add(this.referencePlane);
    return Result.NOP;
  }


  /// <summary>
  /// Subdivides the last segment by its 2D length, inserting points before the last point. With
  /// length 10 and segment length 3, points go in at 3, 6 and 9; at 9, 9+3 &gt;= 10, so the last
  /// point is reset to the segment end. Callers only call it when SegmentLength is positive.
  /// </summary>
  private void CreateSegments()
  {
    Line3 line = new Line3(Poly.Points[Poly.Points.Count - 2], Poly.Points[Poly.Points.Count - 1]);

    Line2 line2D = new Line2(line);

    double currentLen = 0;

    ViewMap3D viewmap=null;
    foreach (IView view in document.Views)
    {
      if (view.ViewMap is ViewMap3D)
      { viewmap = (ViewMap3D)view.ViewMap; break; }

    }

    // Without a 3D view the segment is left undivided.
    if (viewmap == null) return; 
    // The excluded scene nodes are gathered once per call and reused for every inserted point.
    SceneNodeList snl = ViewMap3D.GetExcludedSceneNodes(document, viewmap, null, null);

    while (currentLen < line2D.Length)
    {
      if (currentLen + SegmentLength >= line2D.Length)
      {
        Vector3 t = (ViewMap3D.GetTopInterSectionPoint(new Vector3(line2D.p2), viewmap, snl, null, null)); 
        Poly.Points[Poly.PointCount - 1].CopyValuesFrom(line.p2); return;
      }
      else
      {
        currentLen += SegmentLength;
        Vector3 ps = (new Vector3(line2D.CreateCollinearPoint(currentLen)));
        ViewMap3D.GetTopInterSectionPoint(ps, viewmap, snl, null, null);
        Poly.Points.Insert(Poly.PointCount - 1, ps);
      }
    }
  }


  public override void UpdateAllViews(ViewUpdateReason reason)
  {

   // The sweep cursor preview is refreshed before the views repaint.
   if(reason == ViewUpdateReason.TemporaryDataChanged)
   {
    SweepFreeCursor cu = this.cursor as SweepFreeCursor;
    if(cu != null)
    {
     cu.Update();
    }
   }
   base.UpdateAllViews (reason);
  }

  protected override void UpdateCurrentFields(IViewMapGeo newViewMap, int newMousePosX, int newMousePosY)
  {
    base.UpdateCurrentFields(newViewMap, newMousePosX, newMousePosY);

    // Runs after the base has set currentPoint, and replaces it with a point on the restricted
    // line.
    if (FreezeDirection && Poly.Points.Count > 1 && (RestrictedLine != null))
    {//the restricted plane has to be aligned to view

      // The quad lies in the plane y = currentPoint.y, spanning 100 either side in x and -100 to
      // 100 in z; it becomes the restricted plane.
      Line3 zAlignedPlane = new Line3(new Vector3(currentPoint.x-100, currentPoint.y, currentPoint.z),
      new Vector3(currentPoint.x + 100, currentPoint.y, currentPoint.z));


      Poly3 p = new Poly3();
      p.Points.Add(new Vector3(zAlignedPlane.p1.x, zAlignedPlane.p1.y, -100 ));
      p.Points.Add(new Vector3(zAlignedPlane.p2.x, zAlignedPlane.p1.y, -100 ));
      p.Points.Add(new Vector3(zAlignedPlane.p2.x, zAlignedPlane.p1.y, 100 ));
      p.Points.Add(new Vector3(zAlignedPlane.p1.x, zAlignedPlane.p1.y, 100 ));
      p.Closed = true;



      Line3 restrLine = new Line3(RestrictedLine);
      // Extending the line by 110 at both ends lets the intersection fall beyond its original end
      // points.
      restrLine.Extend(110, 110);

      //Schnitt mit restr plane
      Vector3 nextPoint = restrLine.IntersectionPlaneNew(Vector3.unitY,currentPoint);

      // Planes with normals Y, X and Z through the mouse point are tried in that order, and the
      // first intersection found is used.
      if (nextPoint == null)
      {
        nextPoint = restrLine.IntersectionPlaneNew(Vector3.unitX, currentPoint);
        if (nextPoint ==null)
        {
          nextPoint = restrLine.IntersectionPlaneNew(Vector3.unitZ, currentPoint);
        }
      }

      this.restrictedPlane = p.GetPolygonPlane();
      this.currentPoint = nextPoint;
    }
  }

  public override Result OnKeyDown(Object sender, KeyEventArgs e, IViewMapGeo viewMap)
  {
    Result result = base.OnKeyDown(sender, e, viewMap);

    // A Good key result subdivides the last segment when a segment length is set, then builds the
    // solid.
    if (ToolStack.Kind(result) == ToolStack.Kind(Result.Good))
    {
      if (SegmentLength > 0) CreateSegments();
      CreateSolids();
      return Result.Good;
    }

    if (ToolStack.Kind(result) == ToolStack.Kind(Result.Reset))
    {
      this.ToolConstraintStack.Clear();
    }
    else if (this.Poly.Points.Count == 0)
    {
      suppressSnapping = false;
      horizontalAn = 0;
      verticalAn = 0;
      RestrictedLine = null;
      this.ToolConstraintStack.Clear();
    }
    UpdateAllViews(ViewUpdateReason.NeedRepaint);
    return result;
  }

  /// <summary>
  /// Returns silently without a PathConstructionProperties entry. n points give n-1 path lines from
  /// consecutive pairs, and no closing line is added here. Each call inserts a new solid under
  /// undoText.
  /// </summary>
  private void CreateSolids()
  {

    PathConstructionProperties prop = this.m_freeLinProps.GetTypedObject(typeof(PathConstructionProperties)) as PathConstructionProperties;
    if (prop == null) return;
    prop.Path = new Line3List();

    for (int i = 0; i < Poly.Points.Count - 1; i++)
    {
      prop.Path.Add(new Line3(Poly.Points[i], Poly.Points[i + 1]));
    }
    prop.CreateFace(true);

    BaseSolidConstructionPath solidPath = new BaseSolidConstructionPath(this.document,this.m_freeLinProps);
    solidPath.ConstructSolidGeometry();
    document.Insert(solidPath, foil, undoText);
    this.cursor.ClearCursor3D();
  }
  


  protected override void CreateOptionsControl()
  {
    // Needs at least two points. An existing options control of the right type is kept instead of
    // being recreated.
    if (Poly.PointCount < 2) return;
    if (this.optionsControl == null || !(optionsControl is ToolFreePathOptionControl))
    {
      optionsControl = new ToolFreePathOptionControl(this);
      optionsControl.Modal = true;
      (this.optionsControl as ToolFreePathOptionControl).SetFocus();
    }
  }
  #endregion

  public override void OnDeactivate(Result result)
  {
   base.OnDeactivate (result);
   // The preview scene node is emptied and disposed after base deactivation, then the views are
   // told the tool changed.
   SweepFreeCursor cu = this.cursor as SweepFreeCursor;
   if(cu != null && cu.VisuObject != null)
   {
     cu.VisuObject.Lines3D.Clear();
     cu.VisuObject.RemoveChildren();
     CyVisu.Public.SceneManager.DisposeSceneNode(cu.VisuObject);
   }

   this.UpdateAllViews(ViewUpdateReason.ToolChanged);
  }


  /// <summary>
  /// Intersects the line through Q with direction U with the plane through R with normal P, using f
  /// = ((Q-R)·P)/(U·P). For example, U=(0,0,1), Q=(0,0,5), P=(0,0,1) and R at the origin give f=5
  /// and the origin. Returns null when U·P is 0.
  /// </summary>
  private static Torvolio.CyMath.Vector3 pointFromLine(Vector3 U, Vector3 Q, Vector3 P, Vector3 R)
  {
    double f1 = (Q - R).DotProduct(P);
    double f2 = U.DotProduct(P);
    double f = f1 / f2;
    if (double.IsInfinity(Torvolio.CyMath.Util.Abs(f)) || double.IsNaN(f))
    {
      return null;
    }
    return Q - U * f;
  }


  /// <summary>
  /// Moves the given vector down onto the first terrain found, using a ray cast down from z=1000 in
  /// each 3D view. With no terrain or no hit, the vector is left unchanged.
  /// </summary>
  private void PushMouseToGround(Vector3 vector)
  {

    CyVisu.Public.ISceneNode terrNode = null;
    foreach (var baseObj in document.FoilShell.BaseObjectList)
    {
      BaseTerrain terr = baseObj as BaseTerrain;
      if (terr != null)
      {
      terrNode = terr.GetVisualizationObject();
      break;
      }
    }

    if(terrNode != null)
    {
      // Starts as "no hit"; PointHit must exist because the ray test writes the hit point into it.
      SnapResult sr = new SnapResult();

          sr.hit = false;
          sr.FaceHit = -1;
          sr.LineHit = null;
          sr.NodeHit = null;
          sr.PointHit = new Vector3();
          sr.PlaneHit = null;
          sr.SnappedOn = SnapFlags.None;

      foreach (var view in document.Views)
      {
       ViewMap3D map = view.ViewMap as ViewMap3D;
       if(map != null)
       {
        Ray r = new Ray(new Vector3(vector) {z= 1000},-Vector3.unitZ);
        ISceneNodeList excludeList = new SceneNodeList();


        foreach (ISceneNode node in map.SceneGraph.Objects)
        {
          if(node != null && !(node is ICameraNode) && !(node is ILightNode))
          {
            // Each node is judged by its third ancestor, or its highest one when it has fewer.
            // Anything not under the terrain node is excluded, while cameras and lights are never
            // added.
            ISceneNode helpNode = node;
            if(node.Parent != null)
            {
              if(node.Parent.Parent != null)
              {
                if(node.Parent.Parent.Parent != null)
                {
                  helpNode = node.Parent.Parent.Parent;
                 }
                 else
                 {
                 helpNode = node.Parent.Parent;
                }
              }
              else
              {
               helpNode = node.Parent;
              }
            }
            if(helpNode!= terrNode)
            {
              excludeList.Add(node);
            }
          }
        }

        int intersectedFace = 0;

        if (map.SceneGraph.GetRayIntersection(r,excludeList , ref sr.NodeHit, sr.PointHit, (Vector3)null, (Vector2)null, out intersectedFace))
        {
          vector.CopyValuesFrom(sr.PointHit);
          return;
        }
       }
      }
    }
  }
 }
}
