/*
 * Previews a mirror operation in a 2D view by XOR-drawing the outlines of the selected objects as
 * they would look after mirroring about the current cursor point. The outlines are collected once
 * into Lines3D: a bounding box for each construction element that has a visualization object, and
 * the closed outline of any other object when the view is 2D. On each Draw, every line is mirrored
 * with the tool's matrix, mapped to device pixels, stripped of duplicates and drawn. Draw3D is
 * empty, so 3D views get no mirror preview from this cursor.
 */
using System; 
using System.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;

namespace Torvolio.CyCore.Cursors
{
  #region class CursorMirrow
  // ************************************************************************
  public class CursorMirrow : CursorBaseObject
  {
    #region constructor
    public CursorMirrow (Tools.Tool tool, BaseObject baseObject,Vector3 refPoint)
      : base (tool,baseObject,refPoint)
    {
    }
    public CursorMirrow (Tools.Tool tool, BaseObjectCollList baseObjects,Vector3 refPoint)
      : base (tool,baseObjects, refPoint)
    {
    }
    #endregion constructor


    #region public methods

    #region Draw
    public override void Draw (Graphics graphics, IViewMapGeo viewMap ,Vector3 point)
    {
      // GdiXorDrawing is disposed at the end of the using block. XOR drawing inverts pixels, so
      // drawing the same picture a second time restores what was there.
      using (CyCore.Cursors.Cursor.GdiXorDrawing ctx = new CyCore.Cursors.Cursor.GdiXorDrawing (graphics, lineWidth, lineColor))
      {
        viewMap.WCtoDC (point);

        if (tool is Tools.ToolMirrow || tool is Tools.ToolMirror)
        {
          // tl is null when the tool is only a ToolMirror; the matrix then comes from its
          // GetMirrorMatrix.
          Tools.ToolMirrow tl = tool as Tools.ToolMirrow;

          Matrix4 mirrowMatrix = tl != null ? tl.GetMirrowMatrix (point) : ((Tools.ToolMirror)tool).GetMirrorMatrix (point);

          // The outline is gathered only while Lines3D is empty, so it is built on the first Draw
          // and reused after that. Changes to the objects do not show until Lines3D is cleared.
          if( Lines3D.Count == 0)
          {
            foreach( BaseObject propObject in baseObjects)
            {
              if( propObject is BConstructionalElement)
              {
                Torvolio.CyVisu.Public.ISceneNode vo = (propObject as BConstructionalElement).GetVisualizationObject();

                if( vo != null)
                {
                  // These are the twelve box edges: four around the bottom face at min.z, four
                  // around the top face at max.z and four verticals joining them. For example, min
                  // (0,0,0) and max (2,1,3) give a 2 by 1 rectangle at z 0 and again at z 3.
                  Torvolio.CyVisu.Public.IBounds bounds = vo.WorldBounds;
                  
                  Vector3 min = bounds.BoxMin;
                  Vector3 max = bounds.BoxMax;

                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( min.x, min.y, min.z,
                                                                max.x, min.y, min.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( max.x, min.y, min.z,
                                                                max.x, max.y, min.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( max.x, max.y, min.z,
                                                                min.x, max.y, min.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( min.x, max.y, min.z,
                                                                min.x, min.y, min.z));   
        
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( min.x, min.y, max.z,
                                                                max.x, min.y, max.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( max.x, min.y, max.z,
                                                                max.x, max.y, max.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( max.x, max.y, max.z,
                                                                min.x, max.y, max.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( min.x, max.y, max.z,
                                                                min.x, min.y, max.z));   
        
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( min.x, min.y, max.z,
                                                                min.x, min.y, min.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( max.x, max.y, max.z,
                                                                max.x, max.y, min.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( max.x, min.y, max.z,
                                                                max.x, min.y, min.z));           
                  Lines3D.Add( new Torvolio.CyMath.Geo3D.Line3( min.x, max.y, max.z,
                                                                min.x, max.y, min.z));     
                }
              }
              else
              if( viewMap is ViewMap2D)
              {
                CyMath.Geo2D.Poly2 poly = propObject.GetPoly2D( (ViewMan2D)viewMap.ViewMan);

                for( int i=0; i < poly.PointCount; i++)
                {
                  // j wraps to 0 on the last point, so n points give n edges, including the one
                  // closing back to the start. A single point gives one zero-length edge.
                  int j = i+1;
                  if( j >= poly.PointCount)
                    j = 0;

                  // F lifts each 2D point into world coordinates, so the same mirror matrix
                  // applies to both kinds of outline.
                  Vector3 v3Point = (viewMap as ViewMap2D).F( poly.Points[i]);
                  Vector3 v3Point2 = (viewMap as ViewMap2D).F( poly.Points[j]);
              
                  Lines3D.Add( new CyMath.Geo3D.Line3( v3Point.x, v3Point.y, v3Point.z, 
                                                v3Point2.x, v3Point2.y, v3Point2.z));
                }
              }
            }
          }

          LinePixList lineList = new LinePixList();

          foreach( CyMath.Geo3D.Line3 l3 in Lines3D)
          {
            // Mirroring happens in world coordinates, before the projection to device pixels.
            Vector3 p1 = l3.p1.Transformed( mirrowMatrix);
            Vector3 p2 = l3.p2.Transformed( mirrowMatrix);

            // transform into view plane
            Point pp1 = viewMap.WCtoDC( p1);
            Point pp2 = viewMap.WCtoDC( p2);

            LinePix l2 = new LinePix (pp1.X, pp1.Y, pp2.X, pp2.Y);
            // Lines that land on the same pixels are kept once, because under XOR a line drawn
            // twice cancels itself and vanishes. The check scans the whole list for each new line.
            bool doppelt = false;

            foreach( LinePix li in lineList)
            {
              doppelt = li.Equals( l2);
              if( doppelt)
                break;
            }

            if( !doppelt)
            // add 2D-line
              lineList.Add( l2);
          }

          foreach( LinePix l in lineList)
          {
            ctx.DrawLine (l.p1, l.p2);
          }
        }
      }
    }
    #endregion
    #region Draw3D
    public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
    {
    }

    #endregion

    #endregion public methods


    #region protected fields
    private double sAngle = 0.0;
    Vector3 sBasePoint = new Vector3 (0.0, 0.0, 0.0);
    #endregion
  } // class CursorMirrow
  // ************************************************************************
  #endregion
}
