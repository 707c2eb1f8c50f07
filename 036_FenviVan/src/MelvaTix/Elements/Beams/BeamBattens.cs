/*
 * Builds batten solids for the parent roof crease: laths, a board swept from the first
 * cross-section profile, and extra laths and side sweeps next to dragging elements. All input
 * comes from the nearest BaseRoofCrease ancestor. Nothing is built when there is no such ancestor,
 * when battens are switched off or when the crease is a verge. Lath axes are made as rays in the
 * crease's local frame, clipped against the roof surfaces (or the double-roof crease's surfaces
 * when present), then turned into boxes or profile sweeps placed by the crease's global matrix. An
 * exception is logged and ends construction, and solids made before it are kept.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;

using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Tools;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.GeoTools;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
	/// <summary>
  /// SideBoards.
  /// </summary>
  [System.Serializable()]
  public class BeamBattens : AECRoofPartialElement
  {
    //-----------------------------------------------Constructor & Co.------------------------------------------
    public BeamBattens(Document doc, BaseNcBeamProperties properties): base(doc)
    {
      // The element takes ownership of the given properties. Visualization materials are cloned or
      // instantiated first, then the single Material pushes its settings into
      // visualizationMaterials.
      this.objectProps.Add(properties);
      properties.Materials.CloneOrInstantiateVisuMaterials();
      properties.Material.UpdateVisuMaterials(visualizationMaterials);
    }
    
    public BeamBattens(BeamBattens src): base(src)
    {}

    public BeamBattens(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
    {}

    public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
    {
	    base.GetObjectData(info, context);
    }

		//--------------------------------------------AbstractElement-------------------------------------------
    override public object Clone()
    {
      BeamBattens cCopy = new BeamBattens(this);
      // A clone gets a fresh guid; CloneUndo below does not assign one.
      cCopy.objectGuid = System.Guid.NewGuid();
      return cCopy;
    }

    override public object CloneUndo()
    {
      return new BeamBattens(this);
    }
    
    override public string GetTypeName(TypeNameCase nameCase)
    {
      // Singular and capitalized forms share "strBeamBatten"; only the plural uses a different
      // string.
      switch(nameCase)
      {
          case TypeNameCase.Singular:
              return ResourceHelper.GetString("strBeamBatten");
          case TypeNameCase.Plural:
              return ResourceHelper.GetString("strBeamBattens");
          case TypeNameCase.SingularCapitalized:
              return ResourceHelper.GetString("strBeamBatten");
          default:
              return ResourceHelper.GetString("strBeamBatten");
      }
    }

    //-------------------------------------------------InsertTool---------------------------------------------------
    static public void CreateAndInsert(ToolMulti3D theTool, BeamValleyBoardProperties properties, CyRoofEdge edge)
    {
      try
      {
        Document doc = theTool.Document;
        BFoil foil = theTool.FoilRef;
        string undoText = theTool.UndoTextRef;
      }
      catch(Exception ex)
      {
        Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.Error);
      }
    }
    
    
		//---------------------------------------ConstructGeometry--------------------------------------------
    override public void ConstructSolidGeometry()
    {
      try
      {

        if(this.visualizationObject != null)
          DisposeVisualizationObject(false);
        base.ClearSolidGeometry();
        BaseRoofCrease baseCrease = this.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        // Returning here leaves the element with its solids already cleared, so it shows no
        // geometry.
        if(baseCrease == null) return;
        Crease crease = baseCrease.CreaseProperties.Data;
        Battens lathing = crease.Battens;

        if(! lathing.CreateBattens) return;
        if(crease.IsVerge)
          return;
        Matrix34 basicMatrix = baseCrease.GetGlobalMatrix();
        // With a double roof the whole frame is lifted along local z by GetVertWood of the
        // double-roof height plus distance.
        if(crease.WithDoubleRoof)
        {
          double dist = crease.GetVertWood(crease.DoubleRoofHeight + crease.DoubleRoofDistance);
          basicMatrix *= Matrix34.Translation(0.0, 0.0, dist);
        }
        
        this.Transformation.Matrix = new Matrix4(basicMatrix);
        Matrix4 matrix = this.Transformation.InverseMatrix;
        Matrix34 matrixMat34 = matrix.GetMatrix34();

        // calc x-dist from roof edge to first lath-axis ( = fictiv middle of first lath)
        double xDist = lathing.GetDistanceEavespointToSecendBatten();
        Poly2List sideBoardPoly = new Poly2List();
        // CreateLocal fills the profile list: entry 0 is the profile swept for the board, and
        // entries from 1 on give the lath positions used below.
        lathing.CreateLocal(lathing.LathWidth, lathing.LathHeight, sideBoardPoly);
        // Example: where Util.Cos(Pitch) is 0.5, an overhang of 0.5 gives x = -1.0. That value is
        // then shifted by xDist minus FirstLathingDistance.
        double x = -crease.Overhang / Util.Cos(crease.Pitch);
        x += xDist - lathing.FirstLathingDistance;
        double y = lathing.RoofDistance;
        RayXYZArray LathRays = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
        for(int i = 1; i < sideBoardPoly.Count; i++)
        {
          Vector2 position = sideBoardPoly[i].Points[0];
          // Each lath ray starts at local x 0 with direction (1,0,0). Profile x plus the offset x
          // becomes the ray's y, and profile y becomes its z.
          LathRays.Add(new Torvolio.CyNcStruct.Lib3D.RayXYZ(0.0, position.x + x, position.y, 1.0, 0.0, 0.0));
        }

        Poly3List clippingPolyList = baseCrease.RoofSurfaces; // roof surfaces to use for ray clipping
        if(crease.WithDoubleRoof)
        {
          BaseRoofDoubleCrease secondCrease = baseCrease.DoubleRoofCrease;
          if(secondCrease != null)
            clippingPolyList = secondCrease.RoofSurfaces;
        }
        // Each ray is clipped against every surface and the pieces are concatenated. With no
        // surfaces the rays stay unclipped at unit length.
        if(clippingPolyList.Count > 0)
        {
          RayXYZArray clippedlLathRays = new RayXYZArray();
          foreach(Poly3 surface in clippingPolyList)
          {
            CyRoofSurface roofSurface = (CyRoofSurface)surface;
            RayXYZArray newArray = AxisClipping.ClippAxisList(LathRays, roofSurface);
            if(newArray != null)
              clippedlLathRays.AddRange(newArray);
          }
          LathRays = clippedlLathRays;
        }

        // >>> Dragging
        EavesBoard eavesSideBoard = crease.EavesBoard;
        double sideBoardWidth = eavesSideBoard.Width;
        Vector2 firstLathPosition = sideBoardPoly[0].Points[0];
        Torvolio.CyNcStruct.Lib3D.RayXYZ doorRay = new Torvolio.CyNcStruct.Lib3D.RayXYZ(0, firstLathPosition.x + x + sideBoardWidth, firstLathPosition.y, 1.0, 0.0, 0.0);
        
        // use dragging as clipping polyline list
        Poly3List topPolys = new Poly3List();
        // Each dragging child with a contour becomes a Poly3 tagged with its dragg object; null
        // contours are skipped. These polygons serve as extra clipping bounds.
        foreach(IBaseObject obj in baseCrease.FindChildren(typeof(BaseRoofDragg), false))
        {
          BaseRoofDragg dragg = (BaseRoofDragg)obj;
          Poly2 poly = BaseRoofDragg.GetContourPoly(dragg.DraggProps, baseCrease, true);
          if(poly != null)
          {
            Poly3 poly3 = new Poly3(poly);
            poly3.Tag = dragg;
            topPolys.Add(poly3);
          }
        }
        
        // clipping
        Torvolio.CyNcStruct.Lib3D.RayXYZArray clippedLathRays = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
        clippedLathRays.Add(doorRay);
        if(clippingPolyList.Count > 0)
        {
          Torvolio.CyNcStruct.Lib3D.RayXYZArray clippedRays = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
          foreach(Poly3 surface in clippingPolyList)
          {
            CyRoofSurface roofSurface = (CyRoofSurface)surface;
            // Unlike the lath clipping, the board ray is also clipped by the dragging contours in
            // topPolys.
            Torvolio.CyNcStruct.Lib3D.RayXYZArray newArray = AxisClipping.ClippAxisList(clippedLathRays, roofSurface, topPolys);
            if(newArray != null)
              clippedRays.AddRange(newArray);
          }
          clippedLathRays = clippedRays;
        }
          
        // create game tiles
        double sideBoardZ = y;
        // When an eaves board is created, the board sits at z offset 0 instead of at RoofDistance.
        if(eavesSideBoard.WithCreateEavesBoard)
          sideBoardZ = 0.0;
        Poly3 sideBoardSweepPoly = new Poly3();
        foreach(Vector2 point in sideBoardPoly[0].Points)
          sideBoardSweepPoly.Points.Add(new Vector3(0, point.x, point.y));
        foreach(RayXYZ ray in clippedLathRays.Rays)
        {
          Solid gameTile = new Solid();
          gameTile.Sweep(sideBoardSweepPoly, ray.Dir);
          // The ray origin is shifted back by sideBoardWidth in y, undoing the offset added to
          // doorRay.
          Matrix4 newMat = new Matrix4(Matrix34.Translation(ray.Org.x, ray.Org.y - sideBoardWidth, ray.Org.z + sideBoardZ) * basicMatrix);
          gameTile.Transform(newMat);
          gameTile.Tag = ray;
          this.solids.Add(gameTile);
        }
        

        // create lathes
        Vector3 size = new Vector3(1.0, lathing.LathHeight, lathing.LathWidth);
        for(int i = 0; i < LathRays.Count; i++)
        {
          Torvolio.CyNcStruct.Lib3D.RayXYZ ray = LathRays.Item(i);
          Solid lathSolid = new Solid();
          size.x = ray.Dir.Length;
          // Rays shorter than 0.001 produce no box, which drops degenerate pieces left after
          // clipping.
          if(size.x < 0.001) continue;
          lathSolid.Box(size);
          // Laths are raised by RoofDistance (y) along local z before the crease matrix places
          // them.
          Matrix4 newMat = new Matrix4(Matrix34.Translation(ray.Org.x, ray.Org.y, ray.Org.z + y) * basicMatrix);
          lathSolid.Transform(newMat);
          lathSolid.Tag = ray;
          this.solids.Add(lathSolid);
        }
        

        // >>> masonry
        if(topPolys.Count > 0)
        {
          // calc masonry height (position)
          double masonryY = 1e+99;
          // masonryY becomes the lowest y of all dragging contour bounding boxes, starting from
          // 1e+99 so that the first box always sets it.
          foreach (Poly3 poly in topPolys)
          {
            BBox3 bbox = poly.GetBBox();
            masonryY = Util.Min(masonryY, bbox.min.y);
          }

          double sideBoardPos = doorRay.Org.y + lathing.FirstLathingDistance;
          // The masonry laths start one lathing distance plus one lath height below the board
          // position.
          double y2 = sideBoardPos - lathing.LathingDistance - lathing.LathHeight;
          // Example: y2 = 3.0, masonryY = 1.0 and distance 0.35 give (int)(5.71)+1 = 6 laths,
          // stepping down from y2. If numLathes is not positive, no masonry laths are made.
          int numLathes = (int)((y2 - masonryY) / lathing.LathingDistance) + 1;
          // The earlier lath rays have already become solids, so this list is replaced with the
          // masonry rays.
          LathRays = new RayXYZArray();
          if(numLathes > 0)
          {
            double offset = y2;
            for(int i = 0; i < numLathes; i++)
            {
              LathRays.Add(new RayXYZ(0, offset, 0, 1.0, 0.0, 0.0));
              offset -= lathing.LathingDistance;
            }
          }

          // Masonry rays are clipped against the roof surfaces only, not against the dragging
          // contours.
          if(clippingPolyList.Count > 0)
          {
            RayXYZArray clippedlLathRays = new RayXYZArray();
            foreach(Poly3 surface in clippingPolyList)
            {
              CyRoofSurface roofSurface = (CyRoofSurface)surface;
              RayXYZArray newArray = AxisClipping.ClippAxisList(LathRays, roofSurface);
              if(newArray != null)
                clippedlLathRays.AddRange(newArray);
            }
            LathRays = clippedlLathRays;
          }
          for(int i = 0; i < LathRays.Count; i++)
          {
            Torvolio.CyNcStruct.Lib3D.RayXYZ ray = LathRays.Item(i);
            Solid lathSolid = new Solid();
            size.x = ray.Dir.Length;
            if(size.x < 0.001) continue;
            lathSolid.Box(size);
            Matrix4 newMat = new Matrix4(Matrix34.Translation(ray.Org.x, ray.Org.y, ray.Org.z + y) * basicMatrix);
            lathSolid.Transform(newMat);
            lathSolid.Tag = ray;
            this.solids.Add(lathSolid);
          }
          
          // side
          RayXYZArray usedRays = new RayXYZArray();
          // Collects a ray along every surface edge whose Info.TypeID is 1, from all clipping
          // surfaces.
          foreach(Poly3 surface in clippingPolyList)
          {
            foreach(Vector3 edge in ((CyRoofSurface)surface).GetEdgeList(false))
            {
              CyRoofEdge roofEdge = (CyRoofEdge)edge;
              if(roofEdge.Info.TypeID == 1) // side edge
              {
                usedRays.Add(new Torvolio.CyNcStruct.Lib3D.RayXYZ(true, roofEdge, roofEdge.P2, roofEdge));
              }
            }
          }
          // Horizontal contour segments, whose endpoint y values differ by less than 0.0001 with
          // the last point wrapping to the first, are compared with each collected edge ray. Where
          // LineAboutLine reports a match within that tolerance and the edge ray is longer than
          // it, the board profile is swept along that edge.
          double delta = 0.0001;
          double posDelta = 0.0;
          foreach(Poly3 poly in topPolys)
          {
            for(int j = 0; j < poly.Points.Count; j++)
            {
              int endIdx = j + 1;
              if(endIdx >= poly.Points.Count) endIdx = 0;
              if(Util.Abs(poly.Points[j].y - poly.Points[endIdx].y) < delta)
              {
                Torvolio.CyNcStruct.Lib3D.RayXYZ startRay = new Torvolio.CyNcStruct.Lib3D.RayXYZ(true, poly.Points[j], poly.Points[endIdx]);
                foreach(Torvolio.CyNcStruct.Lib3D.RayXYZ ray in usedRays.Rays)
                {
                  if(ray.Dir.Length > delta && Torvolio.CyNcStruct.Lib3D.RayXYZ.LineAboutLine(startRay, ray, delta, ref posDelta))
                  {
                    Solid lathSolid = new Solid();
                    lathSolid.Sweep(sideBoardSweepPoly, ray.Dir);
                    Matrix4 newMat = new Matrix4(Matrix34.Translation(ray.Org.x, ray.Org.y, ray.Org.z + sideBoardZ) * basicMatrix);
                    lathSolid.Transform(newMat);
                    lathSolid.Tag = ray;
                    this.solids.Add(lathSolid);
                  }
                }
              }
            }
          }
        }
        // <<< masonry
        // <<< dragging
      }
      catch(Exception ex)
      {
        // Only the stack trace is logged.
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }
  }
}
