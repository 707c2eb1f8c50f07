/*
 * Previews a strip foundation while the strip tool waits for its second point, as a wireframe in
 * 2D and as a box mesh in 3D. Draw and Draw3D act only once the tool holds a start point. Both
 * span from StartPoint to the cursor point. In Left and Right input modes they move that line
 * sideways by half the thickness, the same way the tool places the finished strip. The box covers
 * the full thickness across the axis and reaches down from the story top by the foundation height.
 * Draw3D remembers the last start and cursor points, so an unchanged pair reuses the mesh and only
 * repositions it.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Foundation
{
  using System;
  using Torvolio.CaltaRa.Elements.Foundation;
  using Torvolio.CyCore;
  using Torvolio.CyCore.Cursors;
  using Torvolio.CyCore.Tools;
  using Torvolio.CyMath;
  using Torvolio.PrilaZo;
  using Torvolio.CyVisu.Public;
  using Torvolio.PlugIns.ConstructionalParts.Wall;
  using System.Drawing;
  using Torvolio.CyMath.Geo3D;

  public class FoundationCursor : Cursor
  {
    /// <summary>
    /// Start point and cursor point that the current Cursor3D mesh was built from; Draw3D compares
    /// against them to decide whether it can skip rebuilding. Both stay null until the first mesh
    /// is built.
    /// </summary>
    Vector3 lastPt1;
    Vector3 lastP2;
    /// <summary>
    /// Set as the GUID of every geometry node this cursor creates, so each recreated preview node
    /// carries the same identifier.
    /// </summary>
    Guid id;
    public FoundationCursor(Tool Tool)
      : base(Tool)
    {
      lastPt1 = null;
      lastP2 = null;
      id = Guid.NewGuid();

    }

    /// <summary>
    /// Fills the preview node with six quad faces of a box around the segment between the two
    /// points. Only x and y of the points are read; the vertical range comes from the story and the
    /// properties. An existing Cursor3D geometry node is cleared and refilled rather than replaced,
    /// while a Cursor3D of another kind ends the method without drawing.
    /// </summary>
    private void CreateSolidCuboid(FoundationToolStripes tool, Vector3 startPoint, Vector3 endPoint)
    {
      BaseStripFoundationProperties props = (BaseStripFoundationProperties)tool.WallProps;
      double halfWallThickness = tool.WallProps.Thickness / 2;
      // bottom of the foundation below the top of the story
      double level = tool.Story.Level + tool.Story.Height - props.Height;
      // The box rises from level by this height, so its top sits at Story.Level + Story.Height;
      // e.g. story level 0, story height 2.5 and foundation height 0.8 give a bottom at 1.7 and a
      // top at 2.5.
      double columnHeight = props.Height;

      IGeometryNode node;
      if (this.Cursor3D == null)
      {
        node = SceneManager.CreateGeometryNode();
        node.GUID = id;
      }
      else
      {
        node = this.Cursor3D as IGeometryNode;
        if (node == null)
          return;

        node.ClearGeometry();
      }

      // Coincident points give no direction to build along, so the preview is dropped, even when a
      // reused node was just cleared.
      if (startPoint.NearEqual(endPoint))
      {
        this.Cursor3D = null;
        return;
      }

      // Every vertex uses this zero texture coordinate.
      Vector2 texCoord = new Vector2();
      Vector2 pt1 = new Vector2(startPoint);
      Vector2 pt2 = new Vector2(endPoint);
      // Unit direction along the axis plus its two perpendiculars; offsetting both ends by half
      // the thickness each way gives the four footprint corners, e.g. start (0,0), end (4,0) and
      // thickness 0.3 give corners (0,±0.15) and (4,±0.15).
      Vector2 dirFwdNrm = pt2.SubtractNormalized(pt1);

      Vector2 dirUpNrm = dirFwdNrm.Perpendiculared();
      Vector2 dirDnNrm = dirFwdNrm.PerpendicularedRight();

      Vector2 startUp = pt1.AddedToPoint(halfWallThickness, dirUpNrm);
      Vector2 startDown = pt1.AddedToPoint(halfWallThickness, dirDnNrm);
      Vector2 endUp = pt2.AddedToPoint(halfWallThickness, dirUpNrm);
      Vector2 endDown = pt2.AddedToPoint(halfWallThickness, dirDnNrm);

      // Faces in order: start cap, one long side, end cap, other long side, bottom, top; each face
      // is four AddVertex calls closed by AddFace.
      node.AddVertex(startDown.x, startDown.y, level, texCoord.x, texCoord.y);
      node.AddVertex(startDown.x, startDown.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(startUp.x, startUp.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(startUp.x, startUp.y, level, texCoord.x, texCoord.y);
      node.AddFace();

      node.AddVertex(endDown.x, endDown.y, level, texCoord.x, texCoord.y);
      node.AddVertex(endDown.x, endDown.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(startDown.x, startDown.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(startDown.x, startDown.y, level, texCoord.x, texCoord.y);
      node.AddFace();

      node.AddVertex(endUp.x, endUp.y, level, texCoord.x, texCoord.y);
      node.AddVertex(endUp.x, endUp.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(endDown.x, endDown.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(endDown.x, endDown.y, level, texCoord.x, texCoord.y);
      node.AddFace();

      node.AddVertex(startUp.x, startUp.y, level, texCoord.x, texCoord.y);
      node.AddVertex(startUp.x, startUp.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(endUp.x, endUp.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(endUp.x, endUp.y, level, texCoord.x, texCoord.y);
      node.AddFace();

      node.AddVertex(startDown.x, startDown.y, level, texCoord.x, texCoord.y);
      node.AddVertex(startUp.x, startUp.y, level, texCoord.x, texCoord.y);
      node.AddVertex(endUp.x, endUp.y, level, texCoord.x, texCoord.y);
      node.AddVertex(endDown.x, endDown.y, level, texCoord.x, texCoord.y);
      node.AddFace();

      node.AddVertex(startDown.x, startDown.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(endDown.x, endDown.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(endUp.x, endUp.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddVertex(startUp.x, startUp.y, level + columnHeight, texCoord.x, texCoord.y);
      node.AddFace();

      // Assigned last, so a newly created node becomes the cursor only after all its faces are
      // added.
      this.Cursor3D = node;
    }

    /// <summary>
    /// Rebuilds the 2D wireframe of the strip from the tool's start point to the cursor point;
    /// nothing happens unless the tool is a FoundationToolStripes holding at least one point.
    /// </summary>
    public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
    {
      FoundationToolStripes wt = this.Tool as FoundationToolStripes;

      if (wt != null)
      {
        if (wt.Count > 0)
        {
          Vector3 sp_ = new Vector3(wt.StartPoint);
          Vector3 ep_ = new Vector3(point);

          Vector2 sp_2 = new Vector2(sp_);
          Vector2 ep_2 = new Vector2(ep_);

          // center of wall
          double halfWallThickness = wt.WallProps.Thickness / 2;
          // adjust z Offset
          double level = wt.Story.Level + wt.Story.Height - wt.WallProps.Height;
          double columnHeight = wt.WallProps.Height;

          // Coincident points return before Lines3D is cleared, so no outline is rebuilt and
          // base.Draw is not called.
          if (sp_.NearEqual(ep_))
            return;

          // Left and Right treat the picked line as one face of the strip and move it half the
          // thickness sideways onto the axis; any other mode keeps the picked line as the axis.
          switch (wt.InputMode)
          {
            case WallTool.InputMode.Left:
              Vector2 dirLeft = ep_2.Subtracted(sp_2).Normalized().PerpendicularedRight();
              sp_2.AddToPoint(halfWallThickness, dirLeft);
              ep_2.AddToPoint(halfWallThickness, dirLeft);
              break;
            case WallTool.InputMode.Right:
              Vector2 dirRight = ep_2.Subtracted(sp_2).Normalized().Perpendiculared();
              sp_2.AddToPoint(halfWallThickness, dirRight);
              ep_2.AddToPoint(halfWallThickness, dirRight);
              break;
          }
          sp_.x = sp_2.x;
          sp_.y = sp_2.y;
          ep_.x = ep_2.x;
          ep_.y = ep_2.y;
          // Corners follow CreateSolidCuboid: t1 and t3 lie on one side of the axis, t2 and t4 on
          // the other.
          Vector2 dirFwdNrm = ep_2.SubtractNormalized(sp_2);

          Vector2 dirUpNrm = dirFwdNrm.Perpendiculared();
          Vector2 dirDnNrm = dirFwdNrm.PerpendicularedRight();

          Vector2 t1 = sp_2.AddedToPoint(halfWallThickness, dirUpNrm);
          Vector2 t2 = sp_2.AddedToPoint(halfWallThickness, dirDnNrm);
          Vector2 t3 = ep_2.AddedToPoint(halfWallThickness, dirUpNrm);
          Vector2 t4 = ep_2.AddedToPoint(halfWallThickness, dirDnNrm);
          // Cleared so that only this call's six outlines are in the line set when base.Draw is
          // called.
          Lines3D.Clear();

          // Each Poly3 outlines one face, in the same order as the mesh faces: start cap, side,
          // end cap, side, bottom, top.
          Poly3 polysolid = new Poly3();

          polysolid.Points.Add(new Vector3 (t2.x, t2.y, level));
          polysolid.Points.Add(new Vector3 (t2.x, t2.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t1.x, t1.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t1.x, t1.y, level));
          Lines3DAddPoly(polysolid);

          polysolid = new Poly3();

          polysolid.Points.Add(new Vector3 (t4.x, t4.y, level));
          polysolid.Points.Add(new Vector3 (t4.x, t4.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t2.x, t2.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t2.x, t2.y, level));
          Lines3DAddPoly(polysolid);

          polysolid = new Poly3();

          polysolid.Points.Add(new Vector3 (t3.x, t3.y, level));
          polysolid.Points.Add(new Vector3 (t3.x, t3.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t4.x, t4.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t4.x, t4.y, level));
          Lines3DAddPoly(polysolid);

          polysolid = new Poly3();

          polysolid.Points.Add(new Vector3 (t1.x, t1.y, level));
          polysolid.Points.Add(new Vector3 (t1.x, t1.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t3.x, t3.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t3.x, t3.y, level));
          Lines3DAddPoly(polysolid);

          polysolid = new Poly3();

          polysolid.Points.Add(new Vector3 (t2.x, t2.y, level));
          polysolid.Points.Add(new Vector3 (t1.x, t1.y, level));
          polysolid.Points.Add(new Vector3 (t3.x, t3.y, level));
          polysolid.Points.Add(new Vector3 (t4.x, t4.y, level));
          Lines3DAddPoly(polysolid);

          polysolid = new Poly3();

          polysolid.Points.Add(new Vector3 (t2.x, t2.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t4.x, t4.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t3.x, t3.y, level + columnHeight));
          polysolid.Points.Add(new Vector3 (t1.x, t1.y, level + columnHeight));
          Lines3DAddPoly(polysolid);

          // The outlines already carry absolute coordinates, and a zero point is handed to
          // base.Draw.
          base.Draw(graphics, viewMap, new Vector3());
        }
      }
    }

    /// <summary>
    /// Keeps the 3D preview box in step with the cursor, rebuilding the mesh only when the start
    /// point or cursor point changed since the last build.
    /// </summary>
    public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
    {
      FoundationToolStripes ctool = this.Tool as FoundationToolStripes;

      if (ctool != null)
      {
        if (ctool.Count > 0)
        {

          Vector2 sp_ = new Vector2(ctool.StartPoint);
          Vector2 ep_ = new Vector2(point);

          Vector3 sp = ctool.StartPoint;
          Vector3 ep = point;

          // Reuse path: when a mesh exists and both points are near-equal to the cached ones, only
          // the vertical position is recomputed before drawing.
          if (this.Cursor3D != null && lastPt1 != null && lastP2 != null)
          {

            if (lastPt1.NearEqual(sp) && lastP2.NearEqual(ep))
            {

              Vector3 lastPos = this.Cursor3D.GetWorldPosition();
              BaseStripFoundationProperties lastProps = (BaseStripFoundationProperties)ctool.WallProps;
              // Vertical position is point.z minus the foundation height plus its Level plus the
              // story height; e.g. z 0, height 0.8, Level 0 and story height 2.5 give 1.7.
              lastPos.z = point.z - lastProps.Height + lastProps.Level + ctool.StoryHeight;

              base.Draw3D(viewMap, lastPos);

              return;
            }
          }


          // Equal points would give a zero direction to normalize, so the preview is dropped.
          if (new Vector3(sp_.x, sp_.y, 0).NearEqual(new Vector3(ep_.x, ep_.y, 0)))
          {
            this.Cursor3D = null;
            return;
          }

          // Axis mode builds straight on the picked line; Left and Right first move both points
          // half the thickness sideways, the same shift CreateWallAndInsert applies when placing
          // the strip.
          switch (ctool.InputMode)
          {
            case WallTool.InputMode.Axis:
              
              CreateSolidCuboid(ctool, new Vector3(sp_.x, sp_.y, point.z + ctool.StoryHeight),
                new Vector3(ep_.x, ep_.y, point.z + ctool.StoryHeight));
              break;

            case WallTool.InputMode.Left:
              Vector2 dirLeft = ep_.Subtracted(sp_).Normalized().PerpendicularedRight();
              sp_.AddToPoint(ctool.WallProps.Thickness / 2, dirLeft);
              ep_.AddToPoint(ctool.WallProps.Thickness / 2, dirLeft);

              CreateSolidCuboid(ctool, new Vector3(sp_.x, sp_.y, point.z + ctool.StoryHeight),
                new Vector3(ep_.x, ep_.y, point.z + ctool.StoryHeight));

              break;

            case WallTool.InputMode.Right:
              Vector2 dirRight = ep_.Subtracted(sp_).Normalized().Perpendiculared();
              sp_.AddToPoint(ctool.WallProps.Thickness / 2, dirRight);
              ep_.AddToPoint(ctool.WallProps.Thickness / 2, dirRight);

              CreateSolidCuboid(ctool, new Vector3(sp_.x, sp_.y, point.z + ctool.StoryHeight),
                new Vector3(ep_.x, ep_.y, point.z + ctool.StoryHeight));

              break;
          }

          // Cursor3D is null when the points coincided or no box was built, and in that case the
          // cached points are left as they were.
          if (this.Cursor3D != null)
          {
            lastPt1 = ctool.StartPoint;
            lastP2 = point;
            Vector3 pos = Cursor3D.GetWorldPosition();
            BaseStripFoundationProperties props = (BaseStripFoundationProperties)ctool.WallProps;
            // Same formula as the reuse path, so both paths place the box at the same height.
            pos.z = point.z - props.Height + props.Level + ctool.StoryHeight;
            base.Draw3D(viewMap, pos);
          }
        }
      }
    }
  }
}
