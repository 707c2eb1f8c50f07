/*
 * Draws a 3D cursor preview for a tool acting on an element that sits under a roof surface. The
 * constructor finds the enclosing BaseRoofSurface and stores its edges as lines. For a flat
 * surface it also keeps matrices built from the surface plane. Each Draw3D clears the preview
 * node's lines and measures, redraws the stored edges relative to the node's position, and then
 * runs MakeMeasure.
 */
using System;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;


namespace FenviVan.MelvaTix.Elements.Roof
{
  public class CursorRoofSurfaceToolConstraint : CursorBaseObject
  {
    #region Fields

    /// <summary>
    /// Stays null when the element is not an AECElement or has no BaseRoofSurface ancestor, and
    /// then no edges are stored.
    /// </summary>
    private BaseRoofSurface _baseRoofSurface = null;

    //Path3
    private Line3List _line3List = new Line3List();

    /// <summary>
    /// _bm comes from the plane's inverse matrix and _fm is its inverse. Both stay unset for curved
    /// surfaces, which MakeMeasure detects through _fm.
    /// </summary>
    private Matrix34 _fm;
    private Matrix34 _bm;

    #endregion

    #region Constructors

    public CursorRoofSurfaceToolConstraint(Tool tool, BaseObject baseObject, Vector3 refPoint)
      : base(tool, baseObject, refPoint)
    {
      // Any failure is swallowed, so the cursor keeps whatever was stored before it, at worst no
      // edges and no matrices.
      try
      {
        AECElement tObject = baseObject as AECElement;
        if (tObject != null)
        {
          //Baupart for which the cursor object is to be created
          this._baseRoofSurface = tObject.FindParent(typeof(BaseRoofSurface)) as BaseRoofSurface;

          if (this._baseRoofSurface != null)
          {
            #region Path3

            // Edges are kept in world coordinates, and MakePath3 makes them relative to the node
            // on each draw.
            var tRayArr = this._baseRoofSurface.RoofSurface.GetEdges(true);
            if (tRayArr != null)
            {
              foreach (Torvolio.CyNcStruct.Lib3D.RayXYZ ray in tRayArr.Rays)
              {
                this._line3List.Add(new Line3(ray.Org, ray.End));
              }
            }

            if (this._baseRoofSurface.RoofSurface.IsCurved == false)
            {
              Plane pl = this._baseRoofSurface.RoofSurface.GetPolygonPlane();

              this._bm = pl.CreateInverseMatrix().GetMatrix34();
              this._fm = Matrix34.Invert(this._bm);
            }

            #endregion
          }
        }
      }
      catch
      {
      }
    }

    #endregion

    #region CursorPreview Members

    public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
    {
      base.Draw(graphics, viewMap, point);
    }

    public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
    {
      base.Draw3D(viewMap, point);

      // Without a preview node only the base drawing happens. The clears run first so lines and
      // measures from the previous draw do not pile up.
      if (this.visuObject != null)
      {
        this.visuObject.Lines3D.Clear();
        this.visuObject.Measures.Clear();

        this.MakePath3(viewMap, point);

        this.MakeMeasure(viewMap, point, 0.1);
      }
    }

    #endregion

    #region Help Methods

    private void MakePath3(IViewMapGeo viewMap, Vector3 point)
    {
      try
      {
        Color4 color = new Color4(Color.White);

        // Lines are parented to the node, so each endpoint is offset by the node's origin. An edge
        // point (5,2,3) with origin (4,2,0) becomes (1,0,3). Every line is set finite, on top and
        // two wide.
        Vector3 attachPt = this.visuObject.TransformControl.GetTransform().Matrix.Origin;

        foreach (Line3 item in this._line3List)
        {
          ColoredLine3 cLine3 = new ColoredLine3();

          cLine3.Line.p1.CopyValuesFrom(item.p1);
          cLine3.Line.p2.CopyValuesFrom(item.p2);

          cLine3.Line.p1 -= attachPt;
          cLine3.Line.p2 -= attachPt;

          cLine3.Endless = false;
          cLine3.StayOnTop = true;
          cLine3.ParentNode = this.visuObject;
          cLine3.Width = 2;

          this.visuObject.Lines3D.Add(cLine3);
        }

      }
      catch (Exception)
      {

      }
    }

    private void MakeMeasure(IViewMapGeo viewMap, Vector3 point, double d)
    {
      try
      {
        // Does nothing for curved surfaces, whose matrices were never set, or for tools other than
        // ToolMove.
        if (this._fm != null)
        {
          if (this.tool is ToolMove)
          {
            ToolMove tm = this.tool as ToolMove;
            this._bm.MultNormalNotNormalize(tm.Translation);
          }
        }
      }
      catch (Exception)
      {

      }
    }

    /// <summary>
    /// Adds up to two red measurements, start1 to end and end to start2, each only when it is
    /// longer than 0.001. Both are tied to the preview node and scaled by the presentation factor
    /// of the second configured unit.
    /// </summary>
    private void DrawDimension(Vector3 start1, Vector3 end, Vector3 start2)
    {
      Color4 lineColor = new Color4(Color.Red);

      Measurement3D measurement1;

      if (start1.GetDistanceTo(end) > 0.001)
      {
        measurement1 = new Measurement3D();
        measurement1.TextHeight = 36;
        measurement1.Color = lineColor;
        measurement1.Node1 = this.visuObject;
        measurement1.Node2 = this.visuObject;
        measurement1.Label = "";
        measurement1.Factor = GlobalConfig.Units[1].GetPresentationValue(1.0);
        measurement1.Position1.CopyValuesFrom(start1);
        measurement1.Position2.CopyValuesFrom(end);
        this.visuObject.Measures.Add(measurement1);
      }

      if (end.GetDistanceTo(start2) > 0.001)
      {
        measurement1 = new Measurement3D();
        measurement1.TextHeight = 36;
        measurement1.Color = lineColor;
        measurement1.Node1 = this.visuObject;
        measurement1.Node2 = this.visuObject;
        measurement1.Label = "";
        measurement1.Factor = GlobalConfig.Units[1].GetPresentationValue(1.0);
        measurement1.Position1.CopyValuesFrom(end);
        measurement1.Position2.CopyValuesFrom(start2);
        this.visuObject.Measures.Add(measurement1);
      }
    }

    #endregion
  }
}
