/*
 * Places chimneys at a point picked relative to other geometry and previews the chimney as a 3D
 * cursor. The tool keeps a cursor chimney built from the registered chimney properties. On its
 * first activation it pushes a NestToolPointRelativeTo, which asks back for the roof surface under
 * the cursor through SurfaceUnderCursor and reports property changes. When a point comes back,
 * TransferPoint inserts a chimney tied to the roof and pushes another nested tool for the next
 * one. A Cancel or Abort from the nested tool sets finish, and the next activation pops this tool.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Windows.Forms;
using Torvolio.CyCore;
using Application = Torvolio.CyCore.Application;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;
using Torvolio.CyVisu;
using Torvolio.CySolid;

using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Roof.Cladding;

namespace Torvolio.PlugIns.ConstructionalParts.Chimney
{
  public class ChimneyToolRelative: ToolOnePoint
  {
    /// <summary>
    /// Preview chimney shown as the cursor; its properties are also used for every inserted
    /// chimney. It is disposed on deactivation.
    /// </summary>
    protected BaseChimney cursoringObject;
    /// <summary>
    /// Set when the nested tool ended with Cancel or Abort.
    /// </summary>
    bool finish = false;
    /// <summary>
    /// True until the first nested tool has been pushed; it stops OnActivate from pushing again on
    /// later activations.
    /// </summary>
    private bool firstT = true;

    public ChimneyToolRelative(Document doc,
                               BFoil          foil,
                               string         undoText,
                               CyCore.Cursors.Cursor cursor,
                               CyCore.Tools.Tool.ExclusiveMode exclusiveMode):
      base(doc, foil, undoText, cursor, exclusiveMode)
    {
      BasePropertiesCollList baseProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseChimney), 0);

      if(baseProps.Count == 0)
      {
        baseProps.Add(new BaseChimneyProperties(true));
      }
      
      // No parent chimney is passed; this object only carries the properties and the preview
      // shape.
      cursoringObject = new BaseChimney(document, (BaseChimney)null, (IList)baseProps);
      // Registers the preview's twist and scale toggle offsets with this tool.
      cursoringObject.AddToggleOffsets(toggleOffsets, Modifications.Twist | Modifications.Scale);
      UpdateCursor();    
    }

    public override BasePropertiesCollList Properties
    {
      get
      {
        return cursoringObject != null ? cursoringObject.Properties : null;
      }
    }

    public override void OnDataReceived(Result result)
    {
      // Reset on every result, so only a Cancel or Abort from the latest nested tool ends this
      // tool.
      finish = false;
      if(result == Result.Cancel || result == Result.Abort)
      {
        finish = true;
        return;
      }
      base.OnDataReceived(result);
    }
 
    //Se dispara el toolpointobjectrelative
    public override void OnActivate()
    {
      // On the first activation this pushes the relative-point tool; once finish is set, it
      // redraws the views and pops this tool with Abort instead.
      base.OnActivate();
      if(!finish)
      {
        // The push is skipped when a relative-point tool is already on top of the stack.
        if(Document.ToolStack.Peek().GetType() != typeof(NestToolPointRelativeTo) && firstT )
         { 
          // Falls back to new default chimney properties when the list holds none.
          BaseProperties properties = Properties.GetTypedObject(typeof(BaseChimneyProperties)) as BaseChimneyProperties ?? new BaseChimneyProperties(true);

          var ntp =  new NestToolPointRelativeTo(this, document, foil, ResourceHelper.GetString("strPointRelative"), null, properties)
                                                     as NestToolPointRelativeTo;

          // These handlers are attached only to the nested tool pushed here.
          ntp.OnSurfaceUnderCursor += new NestToolPointRelativeTo.OnSurfaceUnderCursorEventHandler(SurfaceUnderCursor);
          ntp.OnBasePropertiesChanged += OnRelativeToPropertiesChanged;

          document.ToolStack.Push( ntp, true);
          firstT = false;
        }
      }
      else
      {
        Document.UpdateAllViews(ViewUpdateReason.InsertingObjects, currentViewMap);
        Document.ToolStack.Pop(Result.Abort);
      }
    }

   
    
   /// <summary>
   /// Builds the triangles of the top cladding of the roof crease that owns the sheet element under
   /// the cursor, with roof window outlines cut out, so the nested tool can pick on them. It works
   /// only in a 3D view and returns null otherwise, or when no crease, no surfaces or no triangles
   /// are found.
   /// </summary>
   Triangle3List SurfaceUnderCursor(object sender, EventArgsRelativeTo e)
    {
      if(CurrentViewMap is ViewMap3D)
      {
        SheetBaseElement SBE = e.data as SheetBaseElement;
        
        if(SBE != null)
        {
          var parentCrease = SBE.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
         
          if(parentCrease != null && parentCrease.TempGlobalTopCladdingSurfaceList != null)
          {
            Triangle3List trianglist = new Triangle3List();

            foreach(Poly3 elemento in parentCrease.TempGlobalTopCladdingSurfaceList)
              {
                var cda = (CyRoofSurface)elemento;

                // Recuperamos el plano que define nuestra superficie
                Plane mPlane = cda.GetPolygonPlane();

                // Plane through the first surface point with the surface normal, used to flatten
                // the window outlines onto this surface.
                PlanePN pPlane = new PlanePN(cda.Points[0], mPlane.Normal); 
                          
                Poly3Ex surface = new Poly3Ex();

                
                        // Clones are added so that tessellation and the added holes leave the
                        // crease's own polygons untouched.
                        surface.AddPoly(cda.Clone() as Poly3);
                        
                        if(cda.Holes != null)
                        { 
                            foreach(Poly3 t in cda.Holes)
                            {
                              surface.AddHole(t.Clone() as Poly3);
                            }
                        }
                
                
                        // Windows are read from the crease data, and each one is cut as a hole
                        // into every surface of the crease.
                        if(((RoofCrease)(parentCrease.CreaseProperties.Data)).RoofWindowList != null)
                        { 

                            foreach(BaseOpening obj in ((RoofCrease)(parentCrease.CreaseProperties.Data)).RoofWindowList)
                            {
                                BaseRoofWindow obj1 = (BaseRoofWindow)obj;

                                Poly3 holeOpeningPoly = obj1.GetTopViewPoly();
                                
                                // Windows without a top-view outline are skipped; the others are
                                // moved to global coordinates with the window's matrix before
                                // projection.
                                if(holeOpeningPoly != null)
                                { holeOpeningPoly.Transform(obj1.Transformation.Matrix);
                                    
                                    // Each outline point is intersected with the line through it
                                    // along the plane normal, which drops it perpendicularly onto
                                    // the surface.
                                    Poly3 ho = new Poly3();
                                        // Recorremos los puntos
                                        foreach ( Vector3 point in holeOpeningPoly.Points )
                                        {
                                          // Proyectamos los puntos para que esten en el plano de nuestra superficie 
                                            Vector3 projected = pPlane.Intersection( point, ( point + pPlane.Normal ) );
                                          
                                          ho.Points.Add(projected);
                                        }
                                      
                                      surface.AddHole(ho);
                                }
                            }
              
                        }

                     
                      // Triangles from all surfaces of the crease are collected into one list.
                      foreach(var item in Tesselator.Tesselate(surface))
                      {
                       
                      // Only triangles with an area above 0.000001 are kept.
                      if(item.Area > 0.000001)
                        trianglist.Add(item);
                      }
                }
                  
                // An empty list is not returned; the method falls through to null instead.
                if(trianglist.Count > 0)
                  return trianglist;
              }
          }
        }
        return null;   
    }

    private void OnRelativeToPropertiesChanged(object sender, EventArgs e)
    {
      // Copies the properties changed in the nested tool into the preview chimney before its
      // toggles and cursor are rebuilt.
      cursoringObject.ApplyDataToObject((IList)Properties, null);
      ResetToggleOffsets();
      cursoringObject.AddToggleOffsets(toggleOffsets, Modifications.Twist | Modifications.Scale);
      foreach(IView view in Document.Views)
      {
        if(view.ViewMap is ViewMap3D)
        {
          // Clears the old 3D cursor geometry in every 3D view so the rebuilt preview is not drawn
          // over it.
          cursor.Clear3D((IViewMapGeo)(view.ViewMap));
        }
      }
      UpdateCursor();
    }

    protected override Result TransferPoint(Vector3 point)
    { 
      base.TransferPoint(point);
      bool layersState = document.DisableAllViewMans((ViewManEnableToggleFlags)(ViewManEnableToggleFlags.SetPropertiesDataVisibility | ViewManEnableToggleFlags.SetCurrentListCtrlCursorAdditionalPlace));
      try
      {
        // Applies the current toggle offset, then sets the point's height to the working plane.
        currentPoint += ToggleOffset;
        currentPoint.z = foil.WorkingPlane.PlanePoint.z;
        // Builds the chimney from the preview's properties on the foil's story.
        BaseChimney bChimney = new BaseChimney(document, currentPoint, (IList)cursoringObject.Properties, AECManager.GetStoryFromFoil(document, foil));
        // Ties the new chimney to the roof before it is inserted.
        bChimney.AssignWithRoof();
        document.Insert((BaseObject)bChimney, foil, undoText);
      }
      catch(Exception ex)
      {
        Logging.Log(this, ex);
      }
      finally
      {
        // Views are re-enabled only if this call disabled them.
        if(layersState) document.EnableAllViewMans(true);
      }
      
      // After a placement, pushes another nested tool so the next chimney can be picked; no
      // surface or property handlers are attached to it.
      if( !finish && !firstT )
      { 
       BaseProperties properties = Properties.GetTypedObject(typeof(BaseChimneyProperties)) as BaseChimneyProperties ?? new BaseChimneyProperties(true);
       var ntp =  new NestToolPointRelativeTo(this, document, foil, ResourceHelper.GetString("strPointRelative"), null, properties)
                                                     as NestToolPointRelativeTo;
        
        document.ToolStack.Push( ntp, true);
      }

      // OK is returned even when insertion threw and was only logged.
      return Result.OK;
    }

    public override void OnDeactivate(Result result)
    {
      base.OnDeactivate(result);
      if(cursoringObject != null)
      {
        cursoringObject.Dispose();
        // Properties returns null from here on.
        cursoringObject = null;
      }
    }

    public override void OnPropertiesChanged(int caseID, DialogEventArgs e)
    {
      // Only a dialog closed with OK updates the preview.
      if(e.DialogResult == DialogResult.OK)
      {
        cursoringObject.ApplyDataToObject((IList)Properties, null);
        ResetToggleOffsets();
        cursoringObject.AddToggleOffsets(toggleOffsets, Modifications.Twist | Modifications.Scale);
        UpdateCursor();
      }
    }

    /// <summary>
    /// Shows the preview chimney as a 3D cursor and adds the face outlines of each of its solids as
    /// lines; does nothing when the cursor is not a CursorStandard.
    /// </summary>
    protected void UpdateCursor()
    {
      CursorStandard _cursor = cursor as CursorStandard;
      if( _cursor != null )
      {
        _cursor.TypeOfCursor   = CursorStandard.CursorType.Cursor3D;
        _cursor.Lines3DClear();
        _cursor.Cursor3D       = cursoringObject.GetVisualizationObject();
        foreach(Solid s in cursoringObject.Solids)
        {
          Poly3ExList polyList = s.FacesPolys();
          _cursor.Lines3DAddPolys(polyList);
        }
      }
  }

}


   
}
