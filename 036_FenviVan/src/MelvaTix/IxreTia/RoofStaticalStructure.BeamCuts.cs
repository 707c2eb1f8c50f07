/*
 * Cuts, clips and rebuilds the rafters and beams of a roof crease against the edges and surfaces
 * of the roof. BuildRafters clips local rafter axes to each surface polygon, and CreateBeamArea
 * turns each clipped set into a beam area. That area's beams go through TerminateBeams and
 * CreateTerminatedAxes, which filter out jointed axes, sort them by x, clip them by the surfaces,
 * create NC nodes and lift them to the roof level. CutRafters then groups the rafter nodes by the
 * roof edge at either end and calls CutBeamsAtRoofEdge. That method picks a saw plane for each
 * edge type, after which each rafter is renamed by the hip and valley cuts it got and its geometry
 * is rebuilt.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

using u = FenviVan.MelvaTix.Elements.Roof;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyRoof;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.Elements.Beams;


namespace FenviVan.MelvaTix.IxreTia
   {
   public partial class RoofStaticalStructure
      {
      #region Beam cuts

      /// <summary>
      /// Places saw cuts on every node in c that ends on edge b of crease a, raising the cut by d,
      /// which CutRafters passes as the roof level Z; e selects the double roof cut for ridge
      /// edges. Returns true when c is empty or the edge type needs no cut, and false when the edge
      /// has no info or an exception was logged.
      /// </summary>
      private bool CutBeamsAtRoofEdge (Crease a , CyRoofEdge b , NcBaseObjCollection c , Double d , bool e)
         {
         try
            {
            // No saw nodes on this edge means nothing to cut, which counts as success.
            if (c.Count < 1)
               {
               return true;
               }

            CyRoofEdgeInfo info = (CyRoofEdgeInfo) b.Info;

            if (info == null)
               {
               return false;
               }

            // The edge type selects the saw plane; any type without its own case gets a vertical
            // plane through the edge.
            switch (info.TypeID)
               {
               // ridge (First-, Gratgaube/Mittelpfette)
               case 1:
                  {
                  RayXYZ ray = null;
                  CreasePieceRef axis = null;
                  Vector3 xAxis = null, yAxis = null, zAxis = null;
                  double cutorg = 0.0;
                  // Ridge cuts need the rafter head plane axes; without them no saw is placed. The
                  // out order is x, z, y, so zAxis and yAxis receive the second and third
                  // directions.
                  if (a.GetRafterHeadPlaneDirs(out xAxis , out zAxis , out yAxis))
                     {
                     cutorg = 0;
                     if (a.Rafter.CutType1 == Torvolio.CaltaRa.Elements.Roof.eRafterCutType.double_parallel_to_plumb)
                        {
                        cutorg = 0;
                        }

                     foreach (NcNode node in c)
                        {
                        // Nodes that yield no axis reference are skipped.
                        if (CreasePieceRef.FromNode(node , out ray , out axis))
                           {
                           Vector3 pointOnSawPlane = null;
                           Vector3 pointOnMasterPlane = null;

                           // The saw reference point sits 10 units outside the beam, beyond
                           // whichever end touches this edge, while the master plane passes
                           // through that end itself. Nodes whose axis starts and ends on other
                           // edges are skipped.
                           if (((Vector3) b) == ((Vector3) axis.mEdgeOnBegin))
                              {
                              pointOnSawPlane = new Vector3(ray.Org - (Vector3.Normalize(ray.Dir) * 10.0));
                              pointOnMasterPlane = new Vector3(ray.Org);
                              }
                           else if (((Vector3) b) == ((Vector3) axis.mEdgeOnEnd))
                              {
                              pointOnSawPlane = new Vector3(ray.Org + ray.Dir + (Vector3.Normalize(ray.Dir) * 10.0));
                              pointOnMasterPlane = ray.Org + ray.Dir;
                              }
                           else
                              {
                              continue;
                              }

                           PlanePN masterplane = null;
                           PlanePN slavePlane = null;

                           // With a double roof the master plane takes the double roof cut normal
                           // and the projection becomes the cut origin. Otherwise the plane is set
                           // back from the end by cutorg along xAxis, with a slave plane along
                           // yAxis shifted up by zAxis when yAxis exists.
                           if (e)
                              {
                              masterplane = new PlanePN(pointOnMasterPlane , a.GetRafterDoubleRoofCut());
                              // The master plane and the saw point are both raised by d so that
                              // they sit in the same Z frame.
                              masterplane.Point.z += d;
                              pointOnSawPlane.z += d;
                              cutorg = a.DoubleRoofCutProjection;
                              }
                           else
                              {
                              masterplane = new PlanePN(pointOnMasterPlane - (xAxis * cutorg) , xAxis);
                              masterplane.Point.z += d;
                              pointOnSawPlane.z += d;

                              if (yAxis != ((Vector3) null))
                                 {
                                 slavePlane = new PlanePN(masterplane.Point + zAxis , yAxis);
                                 }
                              }

                           CncSaws.CNC_PlaceSaw(node , pointOnSawPlane , masterplane ,
                                                slavePlane , cutorg , false);
                           }
                        }
                     }
                  } break;

               // an roof surface.
               case 5:
               case 10:
                  {
                  // Edges shared with a neighbour surface are cut by that surface's polygon plane;
                  // with no neighbour there is nothing to cut against.
                  CyRoofSurface neighbour = info.NeighbourSurface;
                  if (neighbour == null)
                     {
                     return true;
                     }

                  double zPos = 0.0;
                  CyRoofCreaseBase neighbourCrease = neighbour.Crease;

                  if ((neighbourCrease != null) && (a.CreaseReference != null))
                     {
                     // The saw plane is shifted by the rafter height when the neighbour crease is
                     // both further along y and steeper, or both nearer and flatter; mixed cases
                     // keep zero.
                     if (neighbourCrease.Pos.y > a.CreaseReference.Pos.y && neighbourCrease.Pitch > a.CreaseReference.Pitch)
                        {
                        zPos = a.Rafter.Height;
                        }
                     if (neighbourCrease.Pos.y < a.CreaseReference.Pos.y && neighbourCrease.Pitch < a.CreaseReference.Pitch)
                        {
                        zPos = a.Rafter.Height;
                        }

                     // A shed dormer on either side overrides this with the neighbour crease's
                     // rafter height, and the check on the crease's own type is applied last.
                     if (neighbourCrease is CyDormerCreaseShed && neighbourCrease.CreaseDataReference != null)
                        {
                        zPos = (neighbourCrease.CreaseDataReference as RoofCrease).Rafter.Height;
                        }

                     if (a.CreaseReference is CyDormerCreaseShed)
                        {
                        zPos = (neighbourCrease.CreaseDataReference as RoofCrease).Rafter.Height;
                        }
                     }

                  // The plane passes through a copy of the neighbour's first point, so the
                  // surface's own point is not moved by the later Z shifts.
                  PlanePN neighbourPlane = new PlanePN(neighbour.Points[0].Clone() as Vector3 ,
                                                                   neighbour.GetPolygonPlane().Normal , null);

                  _Place_Saws_With_Normal_Height_On_Purlins(b , c , neighbourPlane , null , zPos , d);
                  } break;

               // hip edge
               case 2:
                  {
                  // For hip edges the rafter ridge type decides the cut: flat_vertical uses a
                  // vertical plane along the edge shifted by the section's ridge cut projection,
                  // aligned follows the pitch angle, and any other type places no saw.
                  Vector3 dir = new Vector3(b.P2 - (Vector3) b);
                  double ridgeCutProjection = a.ParentSection.RafterRidgeCutProjection;

                  if (a.RafterRidgeType == eRafterRidgeType.flat_vertical)
                     {
                     // Normal (-dir.y, dir.x, 0) is the edge direction turned 90 degrees in plan,
                     // so the plane is vertical and contains the edge; for an edge along (1,0,0)
                     // the normal is (0,1,0).
                     PlanePN p = new PlanePN(new Vector3((Vector3) b) ,
                                             Vector3.Normalize(new Vector3(-dir.y , dir.x , 0.0)));

                     _Place_Saws_With_Normal_Height_On_Purlins(b , c , p , null , ridgeCutProjection , d);
                     }
                  else if (a.RafterRidgeType == eRafterRidgeType.aligned)
                     {
                     _Place_Saws_With_PitchAngle_On_Purlins(a , b , c , d);
                     }
                  }
                  break;

               // parent edge
               case 3:
                  {
                  // Parent edges get a vertical plane through the edge with no height offset.
                  Vector3 dir = new Vector3(b.P2 - (Vector3) b);
                  PlanePN p = new PlanePN(new Vector3((Vector3) b) , Vector3.Normalize(new Vector3(-dir.y , dir.x , 0.0)));

                  _Place_Saws_With_Normal_Height_On_Purlins(b , c , p , null , 0 , d);
                  }
                  break;

               case 6:
               case 7:
               case 8:
               case 9:
                  {
                  // Types 6 to 9 are the hip and valley edges that CutRafters flags; they cut
                  // against the face of the element found for the edge, and a plain vertical plane
                  // is used when none is found.
                  NcNode parent = GetPitchFacedEdge(b);

                  if (parent != null)
                     {
                     Vector3 dir = Vector3.Normalize(b.P2 - (Vector3) b);

                     PlanePN p = null;

                     switch (parent.Typ)
                        {
                        // Type 10021 cuts on the XY plane of the parent's bottom page at its full
                        // Z size.
                        case 10021:
                           {
                           uint currentpage = (uint) NcPage.GetBottomPage(parent);
                           NcPage pageX = new NcPage(parent , NcPage.Page((int) currentpage) , false);
                           p = pageX.GetPlaneXY(pageX.sizeZ);
                           }
                           break;

                        // Type 10024 leaves p null, so no saw is placed for that parent.
                        case 10024:
                           break;

                        default:
                           {
                           // For other parents the XZ plane of the lower edge page is moved half
                           // the page's Y size to one side. The side is picked from the first
                           // beam's x axis expressed in page coordinates, with the test flipped
                           // for type 10020.
                           NcPage page = new NcPage(parent , eRefPageTyp.LOWER_EDGE , true);

                           Vector3 boardernormal = parent.Matrix.MultNormalNotNormalize(new Vector3(1.0 , 0.0 , 0.0));
                           Vector3 beamnormal = ((NcNode) c[0]).Matrix.MultNormalNotNormalize(new Vector3(1.0 , 0.0 , 0.0));

                           double origin = 0.0;

                           Vector3 testDir = page.matrixInvers.MultNormalNotNormalize(beamnormal);

                           if (((parent.Typ == 10020) && (testDir.y < 0.0)) ||
                                 ((parent.Typ != 10020) && (testDir.y > 0.0)))
                              {
                              origin = -0.5 * (page.sizeY);
                              }
                           else
                              {
                              origin = +0.5 * (page.sizeY);
                              }

                           // A beam whose x axis points downward has the side flipped again.
                           if (beamnormal.z < -0.001)
                              {
                              origin *= -1.0;
                              }

                           p = page.GetPlaneXZ(origin);
                           }
                           break;
                        }

                     if (p != null)
                        {
                        // The parent plane is lowered by the roof level, which is the same amount
                        // CutRafters passes in as d.
                        p.Point.z -= roof.GetLevelZ();

                        _Place_Saws_With_Normal_Height_On_Purlins(b , c , p , null , 0.0 , d);
                        }
                     }
                  else
                     {
                     Vector3 dir = new Vector3(b.P2 - (Vector3) b);
                     PlanePN p = new PlanePN(new Vector3((Vector3) b) , Vector3.Normalize(new Vector3(-dir.y , dir.x , 0.0)));
                     _Place_Saws_With_Normal_Height_On_Purlins(b , c , p , null , 0 , d);
                     }
                  } break;

               // inner eve
               case 12:
                  {
                  // For an inner eave the crease's local Z axis in global coordinates is crossed
                  // with the edge direction, giving a normal that lies in the roof plane at right
                  // angles to the edge.
                  Vector3 normal = a.GetMatrix().MultNormalNotNormalize(new Vector3(0.0 , 0.0 , 1.0));
                  Vector3 dir = Vector3.CrossProduct(Vector3.Normalize(b.P2 - (Vector3) b) , normal);

                  // If the edge runs parallel to the crease normal, the cross product is near zero
                  // and no saw is placed.
                  if (dir.Length > 0.00001)
                     {
                     PlanePN p = new PlanePN(new Vector3((Vector3) b) , dir);

                     _Place_Saws_With_Normal_Height_On_Purlins(b , c , p , null , 0.0 , d);
                     }
                  } break;

               default:
                  {
                  Vector3 dir = new Vector3(b.P2 - (Vector3) b);

                  PlanePN p = new PlanePN(new Vector3((Vector3) b) ,
                                          Vector3.Normalize(new Vector3(-dir.y , dir.x , 0.0)));

                  _Place_Saws_With_Normal_Height_On_Purlins(b , c , p , null , 0 , d);
                  } break;
               }

            return true;
            }
         catch (Exception E)
            {
            Logging.Log(this , E);
            return false;
            }
         }

      /// <summary>
      /// Builds one plan-view direction ray per rafter in b, each from the beam's global matrix
      /// combined with the crease's section axis matrix, with the element kept in the ray tag. A
      /// null or empty list gives an empty array. The section planes are refreshed first when the
      /// parent section plane is missing.
      /// </summary>
      internal RayXYZArray GetBeamDirectionRays (u.BaseRoofCrease a , BaseObjectCollList b)
         {
         RayXYZArray raylist = new RayXYZArray();

         if (b == null)
            {
            return raylist;
            }
         else if (b.Count < 1)
            {
            return raylist;
            }

         if (a.ParentSectionPlane == null)
            {
            a.UpdateSectionPlanes();
            }

         PlanePN plane = new PlanePN(new Vector3() , new Vector3(0.0 , 0.0 , 1.0));
         Vector3 vx = new Vector3(1.0 , 0.0 , 0.0);

         foreach (IBaseObject element in b)
            {
            BeamRafter parentBeam = (BeamRafter) element;

            ab.RafterBeamInfo axis = new ab.RafterBeamInfo();
            axis.parentBeam = parentBeam;

            Matrix34 m = parentBeam.Bough.ComputeGlobalMatrix() * a.SectionAxisXLocalMatrix;

            RayXYZ ray = new RayXYZ(false , m.Origin , m.MultNormalNotNormalize(vx) , axis);

            // The direction is flattened to the XY plane and normalised, so the ray carries only
            // the plan bearing of the beam.
            ray.Dir.z = 0;
            ray.Dir.Normalize();

            // An origin off z = 0 is slid along the beam's local Z axis onto the z = 0 plane. If
            // there is no intersection, the original origin is kept.
            if (Util.Abs(ray.Org.z) > 1e-05)
               {
               Vector3 zAxis = m.MultNormalNotNormalize(new Vector3(0.0 , 0.0 , 1.0));
               Vector3 pCut = plane.Intersection(ray.Org , ray.Org + zAxis);

               if (pCut != ((Vector3) null))
                  {
                  ray.Org.CopyValuesFrom(pCut);
                  }
               }

            raylist.Add(ray);
            }

         return raylist;
         }

      /// <summary>
      /// Like GetBeamDirectionRays, except that each ray spans the beam's real length from
      /// Parameter[0], clamped to at least 0.001 so that the direction is never zero. Both the
      /// origin and the end are projected along the beam's local Z onto z = 0.
      /// </summary>
      internal RayXYZArray GetBeamAxisRays (u.BaseRoofCrease a , BaseObjectCollList b)
         {
         RayXYZArray raylist = new RayXYZArray();

         if (b == null)
            {
            return raylist;
            }
         if (b.Count < 1)
            {
            return raylist;
            }

         if (a.ParentSectionPlane == null)
            {
            a.UpdateSectionPlanes();
            }

         PlanePN planez = new PlanePN(new Vector3() , new Vector3(0.0 , 0.0 , 1.0));

         foreach (IBaseObject element in b)
            {
            BeamRafter parentBeam = (BeamRafter) element;

            ab.RafterBeamInfo axis = new ab.RafterBeamInfo();
            axis.parentBeam = parentBeam;

            Matrix34 m = parentBeam.Bough.ComputeGlobalMatrix() * a.SectionAxisXLocalMatrix;

            Vector3 v = new Vector3(Util.Max(parentBeam.Bough.Parameter[0].mVal.dVal , 0.001) , 0.0 , 0.0);

            RayXYZ ray = new RayXYZ(false , m.Origin , m.MultNormalNotNormalize(v) , axis);

            if (Util.Abs(ray.Org.z) > 1e-05)
               {
               Vector3 zAxis = m.MultNormalNotNormalize(new Vector3(0.0 , 0.0 , 1.0));
               Vector3 pCut = planez.Intersection(ray.Org , ray.Org + zAxis);

               if (pCut != ((Vector3) null))
                  {
                  ray.Org.CopyValuesFrom(pCut);
                  }
               }

            // A sloped axis has its end point dropped along local Z onto z = 0 as well, and the
            // direction is rebuilt from the projected origin to that point. Both ends then lie in
            // the base plane.
            if (Util.Abs(ray.Dir.z) > 1e-05)
               {
               Vector3 zAxis = m.MultNormalNotNormalize(new Vector3(0.0 , 0.0 , 1.0));

               Vector3 endPoint = ray.End;
               Vector3 pCut = planez.Intersection(endPoint , endPoint + zAxis);

               if (pCut != ((Vector3) null))
                  {
                  ray.Dir = pCut - ray.Org;
                  }
               }

            raylist.Add(ray);
            }

         return raylist;
         }

      /// <summary>
      /// Keeps the surface beams from c whose axes are not jointed with any hip axis from b, and
      /// drops duplicates. The kept beams are then passed alone to CreateTerminatedAxes, with d
      /// collecting the rays it produces.
      /// </summary>
      internal RayXYZArray TerminateBeams (u.BaseRoofCrease a ,
                                                          BaseObjectCollList b , BaseObjectCollList c , RayXYZArray d)
         {
         // Section and roof polygon planes are refreshed before any axes are built from them.
         a.UpdateSectionPlanes();
         a.UpdateRoofPolygonPlanes();

         BaseObjectCollList beams = new BaseObjectCollList();

         // get the rayx from the hip axis
         RayXYZArray norayz = GetBeamAxisRays(a , b);

         // get the rayX from the surface axis
         RayXYZArray surfacez = GetBeamAxisRays(a , c);

         Matrix34 m = a.CreaseProperties.Data.GetMatrix();

         RayXYZArray relevantrays = new RayXYZArray();

         foreach (RayXYZ r in surfacez.Rays)
            {
            // A surface ray is kept only if it joins no hip axis and no ray already kept.
            if ((FindJointedAxisOnCrease(r , norayz) == null) && (FindJointedAxisOnCrease(r , relevantrays) == null))
               {
               bool isSameBeam = false;

               ab.RafterBeamInfo ax = r.Tag as ab.RafterBeamInfo;

               foreach (object r2 in relevantrays.Rays)
                  {
                  ab.RafterBeamInfo ax2 = (r2 as RayXYZ).Tag as ab.RafterBeamInfo;

                  // Two rays from the same parent beam count as one beam, so each beam enters the
                  // list once.
                  if (ax.parentBeam != null)
                     {
                     if (ax.parentBeam.Equals(ax2.parentBeam))
                        {
                        isSameBeam = true;
                        break;
                        }
                     }
                  }

               if (!isSameBeam)
                  {
                  relevantrays.Add(r);
                  }
               }
            }

         foreach (Object o in relevantrays.Rays)
            {
            ab.RafterBeamInfo ax = (o as RayXYZ).Tag as ab.RafterBeamInfo;
            beams.Add(ax.parentBeam);
            }

         return CreateTerminatedAxes(a , beams , null , null , d);
         }

      /// <summary>
      /// Cuts every rafter of the crease at the roof edges its ends lie on, then names and rebuilds
      /// the rafters. Verge creases and creases without rafter axes are skipped. Exceptions are
      /// logged, not thrown.
      /// </summary>
      public void CutRafters(u.BaseRoofCrease creaseElement)
         {
         try
            {
            bool withDoubleRoof = false;
            // The double roof cut applies only when the crease data asks for it and the crease
            // does not sit inside a dormer shape.
            if (creaseElement.CreaseProperties.Data.WithDoubleRoof &&
                (creaseElement.FindParent(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape)) == null))
               {
               withDoubleRoof = true;
               }

            if (creaseElement.CreaseProperties.Data.IsVerge)
               {
               return;
               }

            double levelZ = roof.GetLevelZ();

            RayXYZArray rafterAxes = creaseElement.RafterAxes;

            if ((rafterAxes == null) || (rafterAxes.Count < 1))
               {
               return;
               }

            // Each edge ray from GetEdgeRays carries its CyRoofEdge in the tag. The saw nodes for
            // an edge are the nodes of all rafter axes whose begin or end edge equals it.
            foreach (Object o in creaseElement.GetEdgeRays(true).Rays)
               {
               CyRoofEdge roofEdge = (o as RayXYZ).Tag as CyRoofEdge;

               NcBaseObjCollection saws = new NcBaseObjCollection();

               foreach (RayXYZ raw in rafterAxes.Rays)
                  {
                  CreasePieceRef ax = CreasePieceRef.FromAxis(raw);
                  if (ax != null)
                     {
                     if (((Vector3) roofEdge == (Vector3) ax.mEdgeOnBegin) ||
                         ((Vector3) roofEdge == (Vector3) ax.mEdgeOnEnd))
                        {
                        ab.RafterBeamInfo raydata = raw.Tag as ab.RafterBeamInfo;
                        saws.Add(raydata.ncNode);

                        if (roofEdge.Info != null)
                           {
                           // Edge types 6 and 7 mark the rafter as cut on a hip edge, and 8 and 9
                           // as cut on a valley edge. These flags gather across all edges before
                           // the naming pass.
                           switch (roofEdge.Info.TypeID)
                              {
                              case 6:
                              case 7:

                                 raydata.isCutedOnHipEdge = true;
                                 break;

                              case 8:
                              case 9:

                                 raydata.isCutedOnValleyEdge = true;
                                 break;
                              }
                           }
                        }
                     }
                  }

               CutBeamsAtRoofEdge(creaseElement.CreaseProperties.Data , roofEdge , saws , levelZ ,
                                            withDoubleRoof);
               }

            foreach (Object o in rafterAxes.Rays)
               {
               ab.RafterBeamInfo axis = (o as RayXYZ).Tag as ab.RafterBeamInfo;

               if ((axis != null) && (axis.parentBeam != null))
                  {
                  // A rafter cut on both a hip and a valley gets the double jackrafter name, and
                  // one cut on either gets the matching jackrafter name. A rafter cut on neither
                  // keeps its name, though its geometry is still rebuilt.
                  if ((axis.isCutedOnHipEdge) && (axis.isCutedOnValleyEdge))
                     {
                     axis.parentBeam.Bough.Name = strJackrafterDouble;
                     }
                  else if ((axis.isCutedOnHipEdge) && (!axis.isCutedOnValleyEdge))
                     {
                     axis.parentBeam.Bough.Name = strJackrafter;
                     }
                  else if ((!axis.isCutedOnHipEdge) && (axis.isCutedOnValleyEdge))
                     {
                     axis.parentBeam.Bough.Name = strJackrafterValley;
                     }

                  (axis.parentBeam as BConstructionalElement).ConstructSolidGeometry();
                  }
               }
            }
         catch (Exception E)
            {
            Logging.Log(this , E);
            }
         }

      /// <summary>
      /// Clips the axes b by each surface polygon in d, drops pieces jointed to a surface axis in
      /// c, moves the rest into crease coordinates and creates their NC nodes. Returns only the
      /// rays that got a node. Returns null when d is empty, when no piece is left, or when an
      /// exception was logged.
      /// </summary>
      internal RayXYZArray ClipAxesBySurfaces (u.BaseRoofCrease a , RayXYZArray b , RayXYZArray c , Poly3List d , bool e)
         {
         try
            {
            Matrix34 m = a.CreaseProperties.Data.GetMatrix();

            if (d.Count > 0)
               {
               // clip axes by surface polygon
               RayXYZArray newrays = new RayXYZArray();

               foreach (CyRoofSurface ar in d)
                  {
                  RayXYZArray rays = a.ClipAxesBySurface(b , ar);

                  if (rays != null)
                     {
                     foreach (RayXYZ denyRay in rays.Rays)
                        {
                        // Pieces lying on a surface axis within 0.005 are left out, since that
                        // axis already covers them.
                        if (FindJointedAxisOnPurlin(denyRay , c , true , 0.005) == null)
                           {
                           RayXYZ newRay = RayXYZ.TransCoordinates(denyRay , m);
                           ab.RafterBeamInfo oldAxisData = denyRay.Tag as ab.RafterBeamInfo;

                           // Each kept piece gets a fresh tag holding the source beam and the
                           // surface that clipped it, so the tags of the input rays stay
                           // unchanged.
                           ab.RafterBeamInfo newData = new ab.RafterBeamInfo();
                           newData.parentBeam = oldAxisData.parentBeam;
                           newData.parentSurface = ar;

                           newRay.Tag = newData;
                           newrays.Add(newRay);
                           }
                        }
                     }
                  }

               b = newrays; // new rays are set
               }
            else
               {
               return null;
               }

            if (b.Rays.Count < 1)
               {
               return null;
               }

            // With e set, any ray whose start or end lies on an edge of a parent surface, within
            // 0.001, records those edges. CutRafters later matches rafters to roof edges through
            // this reference.
            if (e)
               {
               foreach (CyRoofSurface srf in a.ParentSurfaces)
                  {
                  foreach (RayXYZ denyRay in b.Rays)
                     {
                     CyRoofEdge edge1 = srf.FindEdge(denyRay.Org , denyRay.Dir , 0.001);
                     CyRoofEdge edge2 = srf.FindEdge(denyRay.Org + denyRay.Dir , denyRay.Dir , 0.001);

                     if ((edge1 != ((Vector3) null)) || (edge2 != ((Vector3) null)))
                        {
                        (denyRay.Tag as ab.RafterBeamInfo).axisEdgeRefs = new CreasePieceRef(edge1 , edge2);
                        }
                     }
                  }
               }

            // clip axes by other axes
            if (a.CreaseProperties.Data.CreaseReference.CurvePoints == null)
               {
               _Create_Purlin_Nodes(a , b);
               }
            else
               {
               _Create_Rafter_Nodes(a , b);
               }

            RayXYZArray newRayz = new RayXYZArray();

            // Rays for which no node was created are dropped, so every returned tag has a node.
            foreach (RayXYZ ray in b.Rays)
               {
               if ((ray.Tag as ab.RafterBeamInfo).ncNode != null)
                  {
                  newRayz.Add(ray);
                  }
               }

            b = newRayz;

            return b;
            }
         catch (Exception E)
            {
            Logging.Log(this , E);
            return null;
            }
         }

      /// <summary>
      /// Sorts the rays in place by origin x with a Shell sort that halves the gap on each pass.
      /// For 5 rays the gaps are 2 and then 1. With fewer than two rays the gap starts at 0 and
      /// nothing moves.
      /// </summary>
      internal static void SortRaysByX (RayXYZArray a)
         {
         int N = a.Count;

         int i;
         int j;
         int gap;

         RayXYZ value = null;

         gap = N / 2;
         while (gap > 0)
            {
            i = gap;
            while (i < N)
               {
               j = i - gap;
               // Each out-of-order pair is swapped, and the check steps back by the gap until the
               // earlier element is no larger; this is an insertion sort over each gap-spaced
               // sub-list.
               while (j >= 0 && a.Item(j).Org.x > a.Item(j + gap).Org.x)
                  {
                  value = a.Item(j);

                  a.Rays[j] = a.Rays[j + gap];
                  a.Rays[j + gap] = value;

                  j = j - gap;
                  }
               i = i + 1;
               }
            gap = gap / 2;
            }
         }


      /// <summary>
      /// Same Shell sort as SortRaysByX, keyed on origin y instead.
      /// </summary>
      internal static void SortRaysByY (RayXYZArray a)
         {
         int N = a.Count;

         int i;
         int j;
         int gap;

         RayXYZ value = null;

         gap = N / 2;
         while (gap > 0)
            {
            i = gap;
            while (i < N)
               {
               j = i - gap;
               while (j >= 0 && a.Item(j).Org.y > a.Item(j + gap).Org.y)
                  {
                  value = a.Item(j);

                  a.Rays[j] = a.Rays[j + gap];
                  a.Rays[j + gap] = value;

                  j = j - gap;
                  }
               i = i + 1;
               }
            gap = gap / 2;
            }
         }

      /// <summary>
      /// Lifts every node in the array by the roof level through an added Z translation, then
      /// recomputes its movements and parameters. Every ray tag must hold a node, and a null array
      /// is ignored.
      /// </summary>
      internal void TranslateToLevel(RayXYZArray a)
         {
         if (a != null)
            {
            double levelZ = roof.GetLevelZ();

            foreach (Object o in a.Rays)
               {
               ab.RafterBeamInfo axisData = (o as RayXYZ).Tag as ab.RafterBeamInfo;
               axisData.ncNode.Movements.Add(new NcMovementTranslation(new Vector3(0.0 , 0.0 , levelZ)));

               axisData.ncNode.ComputeMovementsAndParameter();
               }
            }
         }

      /// <summary>
      /// Turns the beams in b into terminated axes. It drops jointed and duplicate axes, sorts them
      /// by x, builds packed pieces or trimmer joists, clips them by the crease surfaces and lifts
      /// them to the roof level. Returns null for an empty b, when clipping leaves nothing, or when
      /// an exception was logged.
      /// </summary>
      internal RayXYZArray CreateTerminatedAxes(u.BaseRoofCrease a , BaseObjectCollList b , BaseObjectCollList c , BaseObjectCollList d , RayXYZArray e)
         {
         try
            {
            if (b.Count < 1)
               {
               return null;
               }

            RayXYZArray norayz = GetBeamAxisRays(a , b);
            RayXYZArray surfacez = GetBeamAxisRays(a , c);

            RayXYZArray relevantrays = new RayXYZArray();

            foreach (RayXYZ r in norayz.Rays)
               {
               // A ray is kept only if it joins no ray already kept and no surface axis from c
               // within 0.005. With c null the surface list is empty, so only the joint check
               // remains.
               if ((FindJointedAxisOnCrease(r , relevantrays) == null) && (FindJointedAxisOnPurlin(r , surfacez , true , 0.005) == null))
                  {
                  relevantrays.Add(r);
                  }
               }

            // sort rays by pos(x)
            SortRaysByX(relevantrays);

            MelvaTix.Elements.Roof.BaseRoofShape roofshape = roof as FenviVan.MelvaTix.Elements.Roof.BaseRoofShape;

            // Packed pieces or trimmer joists are built when there is no roof or when the roof
            // shape is not a hall construction.
            if (roof == null)
               {
               CreateTimberPackedPieceOrTrimmerJoist(a , relevantrays , d , e);
               }
            else if (roofshape.ShapeProps.IsHallConstruction == false)
               {
               CreateTimberPackedPieceOrTrimmerJoist(a , relevantrays , d , e);
               }

            // Get all Beams and clip them by axes.
            RayXYZArray terminatedRayz = ClipAxesBySurfaces(a , relevantrays , surfacez , a.SurfacePolygons , true);

            // Transpose beams
            TranslateToLevel(terminatedRayz);

            return terminatedRayz;
            }
         catch (Exception E)
            {
            Logging.Log(this , E);
            return null;
            }
         }

      /// <summary>
      /// Shortcut that terminates b with no surface beams, no further list and no result
      /// collection.
      /// </summary>
      internal RayXYZArray TerminateBeams (u.BaseRoofCrease a , BaseObjectCollList b)
         {
         return CreateTerminatedAxes(a , b , null , null , null);
         }

      /// <summary>
      /// Creates a beam area on the roof surface tagged on c, divided to match the given axes, and
      /// adds one new rafter under it for every terminated axis. d is added to the area's manual
      /// status. Returns null when an exception was logged.
      /// </summary>
      internal BaseBeamArea CreateBeamArea (RayXYZArray a , u.BaseRoofCrease b , CyRoofSurface c , int d)
         {
         try
            {
            u.BaseRoofSurface psurf = (c as Poly3W).Tag as u.BaseRoofSurface;

            double rafterWidth = b.CreaseProperties.Data.Rafter.Width;
            double rafterHeight = b.CreaseProperties.Data.Rafter.Height;

            // The area spans from the leftmost to the rightmost ray origin in x, widened by half a
            // rafter width on each side.
            double minPos = 1e99;
            double maxPos = -1e99;
            foreach (RayXYZ ray in a.Rays)
               {
               minPos = Util.Min(minPos , ray.Org.x - (0.5 * rafterWidth));
               maxPos = Util.Max(maxPos , ray.Org.x + (0.5 * rafterWidth));
               }

            BeamDivideProperties property = new BeamDivideProperties(eDivideType.between_variable , typeof(BaseBeamArea) , 0);
            property.ManuelStatus |= d;

            ParamFieldDivider param = property.Divider;
            // Spacing example: 3 rays at x = 0, 600 and 1200 with width 80 span −40 to 1240,
            // giving (1280 − 80) / 2 = 600.
            param.AxisMeasure = (maxPos - minPos - rafterWidth) / Math.Max(a.Count - 1 , 1);
            param.mStartPos = minPos;
            param.mEndPos = maxPos;
            param.mBeamHeight = rafterHeight;
            ParamFieldDivider paramField = param;
            ParamFieldDivider paramField2 = paramField;
            paramField.mBeamWidth = paramField2.mBeamWidthLeft = paramField2.mBeamWidthRight = rafterWidth;
            param.mAngleZ = 0;

            // The area is attached to the surface element and built before its beams are read,
            // since GetBeams returns the beams of the built area.
            BaseBeamArea beamArea = new BaseBeamArea(roof.Document , property , b.ParentSectionPlane);
            psurf.AddChildElement(beamArea , false);
            beamArea.ConstructSolidGeometry();

            AECElementList beams = beamArea.GetBeams();

            BaseObjectCollList bcoll1 = new BaseObjectCollList();
            BaseObjectCollList bcoll2 = new BaseObjectCollList();

            foreach (IAECElement element in beams)
               {
               BaseObject o = (BaseObject)element;
               bcoll2.Add(o as IBaseObject);
               }

            //get terminated beams
            RayXYZArray terminatedRayz = new RayXYZArray();
            // The area's beams go in as surface beams with an empty hip list, so no hip axis
            // removes any of them. A null result becomes an empty array, and then no rafter is
            // added.
            foreach (Object data in (TerminateBeams(b , bcoll1 , bcoll2 , terminatedRayz) ?? new RayXYZArray()).Rays)
               {
               ab.RafterBeamInfo axis = (data as RayXYZ).Tag as ab.RafterBeamInfo;

               // Each new rafter copies the source beam's properties but takes the NC node made
               // for its terminated axis.
               BaseNcBeamProperties beamProps1 = new BaseNcBeamProperties(axis.parentBeam.BeamProperties , axis.ncNode);
               BeamRafter parentBeam = b.NewRafter(roof.Document , beamProps1);
               beamArea.AddChildElement(parentBeam , false);
               }
            return beamArea;
            }
         catch (Exception E)
            {
            Logging.Log(this , E);
            return null;
            }
         }

      /// <summary>
      /// Builds beam areas for a crease: the local rafter axes are clipped to each surface polygon,
      /// and each non-empty set becomes an area with manual status 64. Verge creases count as done,
      /// and false means an exception was logged.
      /// </summary>
      internal bool BuildRafters (u.BaseRoofCrease a , RayXYZArray b)
         {
         try
            {
            if (a.CreaseProperties.Data.IsVerge)
               {
               return true;
               }

            RayXYZArray rafterAxes = GetLocalRaftersOnCrease(a , b);

            foreach (Object o in a.SurfacePolygons)
               {
               CyRoofSurface neighbourSurface = (CyRoofSurface) o;

               RayXYZArray relevantRays = FenviVan.MelvaTix.GeoTools.AxisClipping.ClippAxisList(rafterAxes , neighbourSurface);

               if ((relevantRays != null) && (relevantRays.Count > 0))
                  {
                  CreateBeamArea(relevantRays , a , neighbourSurface , 64);
                  }
               }

            return true;
            }
         catch (Exception E)
            {
            Logging.Log(this , E);
            return false;
            }
         }
      #endregion
      }
   }
