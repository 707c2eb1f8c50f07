/*
 * Models a roof surface as a thin plate and keeps its finish-surface children in step with it.
 * ConstructSolidGeometry sweeps the surface polygon, or each rung on its own, along its plane
 * normal, cuts the holes out and lifts the result to the roof level. GetVisualizationObject wraps
 * those solids in one cached white scene group, and Insert3DRep hands that group to the 3D view.
 * The static helpers rebuild living and outer finish surfaces: UpdateFinishSurfaces picks
 * properties, UpdateFinishSurface gathers plan outlines and reuses, adds or removes children,
 * ComputeFinishSurfacePolygons lifts clipped 2D areas onto the surface plane, and
 * ClipFinishSurfaceProfile does the 2D clipping.
 */
using System;

using System.Runtime.Serialization;

using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.Elements.Common;
using AxisType = Torvolio.CyMath.Util.AxisType;

namespace FenviVan.MelvaTix.Elements.Roof
{
    [Serializable]
    public class BaseRoofSurfacePlate : BaseRoofSurface
    {
        #region Public

        public BaseRoofSurfacePlate(Document doc, RoofSurfacePlateProperties props, CyRoofSurface surPoly)
          : base(doc, props, surPoly)
        {
        }

        public BaseRoofSurfacePlate(BaseRoofSurfacePlate src)
          : base(src)
        {
        }

        /// <summary>
        /// Deserialization constructor of the ISerializable pattern; it only forwards to the base.
        /// </summary>
        protected BaseRoofSurfacePlate(SerializationInfo a, StreamingContext b)
          : base(a, b)
        {
        }

        // public properties

        public RoofSurfacePlateProperties SurfacePlateProperties
        {
            get
            {
                // Yields null when the stored properties are not a RoofSurfacePlateProperties.
                return this.objectProps.GetTypedObject(typeof(RoofSurfacePlateProperties)) as RoofSurfacePlateProperties;
            }
        }

        //General

        public override object Clone()
        {
            // The clone gets its own guid so it counts as a new object, while CloneUndo below
            // keeps the source's guid for undo snapshots.
            return new BaseRoofSurfacePlate(this) { objectGuid = Guid.NewGuid() };
        }

        public override object CloneUndo()
        {
            return new BaseRoofSurfacePlate(this);
        }

        public override void Insert3DRep(ViewMan3D viewMan)
        {
            try
            {

                //Herstellung nur wenn es kein BRoofShape & IsFreeTimberWork = false ist
                BaseRoofShape brs = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                // A plate with no BaseRoofShape ancestor is always drawn; under a shape it is
                // drawn only when that shape's IsFreeTimberWork is true.
                if (brs != null && brs.ShapeProps.IsFreeTimberWork == false) 
                    return;

                // The node is built from the solids left by the last ConstructSolidGeometry call
                // and is cached, so this shows the last constructed geometry.
                ISceneNode visuObject = this.GetVisualizationObject();
                if (visuObject != null)
                {
                    // Copies the element's selection state onto the node before it is handed to
                    // the view.
                    visuObject.Selected = this.objectSelected;
                    viewMan.InsertVisualizationObject(this, visuObject);
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and swallowed, so a failing plate is simply missing from the
                // view.
                Logging.Log(this, ex);
            }
        }

        #endregion



        #region Construction and Construction Helpers

        public override void ConstructSolidGeometry()
        {
            try
            {
                // Dropping the cached node forces GetVisualizationObject to rebuild it from the
                // new solids.
                if (this.visualizationObject != null)
                {
                    this.DisposeVisualizationObject(false);
                }

                base.ClearSolidGeometry();

                // Surface coordinates are treated as relative to the level of the nearest
                // AECRoofElement ancestor; with no such ancestor no vertical shift is applied.
                double levelZ = 0.0;
                AECRoofElement roofElement = this.FindParent(typeof(AECRoofElement)) as AECRoofElement;
                if (roofElement != null)
                {
                    levelZ = roofElement.GetLevelZ();
                }

                // Surfaces with fewer than three points, or an area of 0.001 or less, leave the
                // solid list empty, so nothing is drawn for them.
                if (this.mCyRoofSurface != null && this.mCyRoofSurface.PointCount > 2 && this.mCyRoofSurface.Area > 0.001)
                {
                    // Both arguments are constants, so every plate gets the same thickness
                    // regardless of its properties.
                    double thickness = Util.Max(0.03, 0.001);

                    if (this.mCyRoofSurface.Rungs == null)
                    {
                        Solid solid = new Solid();
                        Vector3 normal = this.mCyRoofSurface.GetPolygonPlane().Normal;
                        Vector3 sweepVector = normal * thickness;
                        solid.Sweep(this.mCyRoofSurface, sweepVector);

                        // Sweeping along the normal and then moving back by the same vector makes
                        // the slab hang one thickness below the polygon, so the surface polygon is
                        // its top face. For example, a point at height 2 with normal (0,0,1) and
                        // thickness t sweeps to 2..2+t and is shifted back to 2−t..2.
                        Matrix4 mat = Matrix4.Translation(sweepVector * -1.0);
                        // The level shift is applied after the offset and moves the whole slab up
                        // by levelZ.
                        mat *= Matrix4.Translation(0.0, 0.0, levelZ);
                        solid.Transform(mat);

                        if (this.mCyRoofSurface.Holes != null)
                        {
                            foreach (CyRoofSurface hole in this.mCyRoofSurface.Holes)
                            {
                                Poly3 holePoly = new Poly3(hole);
                                // A hole whose normal is not within a dot product of 0.999 of the
                                // plate normal is reversed. A hole wound opposite to the plate
                                // (dot near −1) is thereby turned to match before sweeping.
                                Vector3 holeNormal = hole.GetPolygonPlane().Normal;
                                double dot = Vector3.DotProduct(normal, holeNormal);
                                Solid holeSolid = new Solid();
                                if (dot < 0.999)
                                {
                                    holePoly.Revert();
                                }

                                // The cutter is five thicknesses long and shifted back by half, so
                                // it reaches 2.5 thicknesses above and below the hole polygon.
                                // That is well past both faces of a slab only one thickness deep.
                                Vector3 holeSweepVector = sweepVector * 5.0;
                                try
                                {
                                    // Cleaning can drop points, and a hole left with fewer than
                                    // three is skipped instead of swept.
                                    holePoly.RemoveDuplicates();
                                    holePoly.RemoveUnnecessaryPoints();
                                    if (holePoly.PointCount > 2)
                                    {
                                        holeSolid.Sweep(holePoly, holeSweepVector);
                                        holeSolid.Translate(holeSweepVector * -0.5);
                                        holeSolid.Transform(Matrix4.Translation(0.0, 0.0, levelZ));
                                        solid.Difference(holeSolid);
                                    }
                                }
                                catch (Exception ex)
                                {
                                    // A failing hole is logged and skipped; the remaining holes
                                    // are still cut and the plate is still added.
                                    Logging.Log(this, ex);
                                }
                            }
                        }

                        this.solids.Add(solid);
                    }
                    else
                    {
                        // A surface with rungs gets one slab per rung. Each is swept along that
                        // rung's own plane normal, with the same offset and level shift as the
                        // single-slab case.
                        foreach (CyRoofSurface rung in this.mCyRoofSurface.Rungs)
                        {
                            Solid rungSolid = new Solid();
                            Vector3 rungSweepVector = rung.GetPolygonPlane().Normal * thickness;
                            rungSolid.Sweep(rung, rungSweepVector);

                            Matrix4 rungMat = Matrix4.Translation(rungSweepVector * -1.0);
                            rungMat *= Matrix4.Translation(0.0, 0.0, levelZ);
                            rungSolid.Transform(rungMat);

                            this.solids.Add(rungSolid);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

       #endregion


        #region Visualization

        public override ISceneNode GetVisualizationObject()
        {
            // Builds only when nothing is cached, so whatever changes the solids must drop the
            // cache first, as ConstructSolidGeometry does. Returns null when Solids is null and no
            // node exists.
            if (this.visualizationObject == null && this.Solids != null)
            {
                IGroupNode groupNode = SceneManager.CreateGroupNode();
                groupNode.GUID = this.ObjectGuid;

                foreach (Solid solid in this.solids)
                {
                    // One child node per solid, all grouped under the element's guid.
                    ISceneNode node = solid.VisualizationObject(this.VisualizationMaterials);
                    // Overrides whatever material each node received, so plates always show plain
                    // white, untextured and opaque.
                    if (node.Material != null)
                    {
                        node.Material.BaseColor = new Color4(1.0, 1.0, 1.0);
                        node.Material.BaseTexture = null;
                        node.Material.Transparency = 0.0;
                    }
                    groupNode.AddChild(node);
                }

                this.visualizationObject = groupNode;
                groupNode.Selectable = true;
                // LockDispose is set on the cached group, which ConstructSolidGeometry drops
                // through DisposeVisualizationObject before rebuilding.
                groupNode.LockDispose = true;
            }

            return this.visualizationObject;
        }

        #endregion


        #region static help

        /// <summary>
        /// Detaches every living and outer finish surface that FindChildren returns with false as
        /// its second argument. The cast to BaseRoofSurfacePlate requires both child types to
        /// derive from this class, or it throws.
        /// </summary>
        internal static void RemoveFinishSurfaces(BaseRoofSurface baseRoofSurface)
        {
            foreach (IBaseObject li in baseRoofSurface.FindChildren(typeof(BaseRoofLivingSurface), false))
            {
                BaseRoofSurfacePlate rs = (BaseRoofSurfacePlate)li;
                baseRoofSurface.RemoveChildElement(rs, false);
            }

            foreach (IBaseObject li in baseRoofSurface.FindChildren(typeof(BaseRoofOuterSurface), false))
            {
                BaseRoofSurfacePlate rs = (BaseRoofSurfacePlate)li;
                baseRoofSurface.RemoveChildElement(rs, false);
            }
        }

        /// <summary>
        /// Verlegungsplane: BaseRoofLivingSurface and BaseRoofOuterSurface
        /// </summary>
        /// <param name="baseRoofSurface"></param>
        internal static void UpdateFinishSurfaces(BaseRoofSurface baseRoofSurface)
        {
            try
            {
                // Without a RoofSurface no finish surface is touched.
                if (baseRoofSurface.RoofSurface == null) return;

                //BaseRoofLivingSurface
                RoofLivingSurfaceProperties livingSurfaceProps = (RoofLivingSurfaceProperties)
                    Application.BaseProps.FindBaseProperties(typeof(BaseRoofLivingSurface), 0, typeof(RoofLivingSurfaceProperties));
                // When the application holds no base properties at index 0 for this type, a fresh
                // default set is used for any new children.
                if (livingSurfaceProps == null)
                {
                    livingSurfaceProps = new RoofLivingSurfaceProperties(typeof(BaseRoofLivingSurface), 0);
                }

                //BaseRoofOuterSurface
                RoofOuterSurfaceProperties outerSurfaceProps = (RoofOuterSurfaceProperties)
                    Application.BaseProps.FindBaseProperties(typeof(BaseRoofOuterSurface), 0, typeof(RoofOuterSurfaceProperties));
                if (outerSurfaceProps == null)
                {
                    outerSurfaceProps = new RoofOuterSurfaceProperties(typeof(BaseRoofOuterSurface), 0);
                }

                // A rung surface is handled rung by rung, and each call clips that rung alone
                // against the outlines.
                if (baseRoofSurface.RoofSurface.Rungs != null)
                {
                    foreach (CyRoofSurface crs in baseRoofSurface.RoofSurface.Rungs)
                    {
                        UpdateFinishSurface(eFinishRoofSurfaceTyp.livingArea, livingSurfaceProps, baseRoofSurface, crs);
                        UpdateFinishSurface(eFinishRoofSurfaceTyp.outsideArea, outerSurfaceProps, baseRoofSurface, crs);
                    }
                }
                else
                {
                    UpdateFinishSurface(eFinishRoofSurfaceTyp.livingArea, livingSurfaceProps, baseRoofSurface, baseRoofSurface.RoofSurface);
                    UpdateFinishSurface(eFinishRoofSurfaceTyp.outsideArea, outerSurfaceProps, baseRoofSurface, baseRoofSurface.RoofSurface);
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Makes the children of one finish type match the clipped polygons by position in the
        /// child list.
        /// </summary>
        internal static void UpdateFinishSurface(eFinishRoofSurfaceTyp rstyp, RoofSurfacePlateProperties props, BaseRoofSurface baseRoofSurface, CyRoofSurface roofSurface)
        {
            try
            {
                Poly2List roofProfilList = null;
                AECRoofElement actRoof = null;

                BaseDormerShape bd = baseRoofSurface.FindParent(typeof(BaseDormerShape)) as BaseDormerShape;
                // A surface inside a dormer is clipped against the dormer's base outline,
                // projected to plan. Otherwise the outline contours of the roof shape's story are used.
                if (bd != null)
                {
                    roofProfilList = new Poly2List();
                    Poly3List bdBasePolyList = bd.GetBasePolygon(bd.Roof, 0.0);
                    if (bdBasePolyList != null)
                    {
                        foreach (Poly3 bdBasePoly in bdBasePolyList)
                        {
                            roofProfilList.Add(new Poly2(bdBasePoly, AxisType.Z));
                        }
                    }
                    
                    // The dormer serves as the roof element whose Document owns any children
                    // created below.
                    actRoof = (AECRoofElement)bd;
                }
                else 
                {
                    BaseRoofShape brs = baseRoofSurface.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                    // If the surface has neither a dormer nor a roof-shape ancestor, brs is null
                    // and this throws; the catch logs it and the children stay as they were.
                    roofProfilList = brs.TempOutLineConturs;

                    actRoof = (AECRoofElement)brs;
                }


                //aktuelle Surface
                BaseObjectCollList child = null;
                // Only children returned by ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel
                // take part, so only they are updated or removed here.
                if (rstyp == eFinishRoofSurfaceTyp.livingArea)
                {
                    //Wohnfläche
                    child = ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel(baseRoofSurface, typeof(BaseRoofLivingSurface), false);
                }
                else if (rstyp == eFinishRoofSurfaceTyp.outsideArea)
                {
                    //Außenfläche
                    child = ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel(baseRoofSurface, typeof(BaseRoofOuterSurface), false);
                }

                // Any other rstyp leaves child null and returns without changes.
                if (child == null) return;


                // Polygon i goes to existing child i, extra polygons become new children, and
                // leftover children are removed. With three children and two polygons, children 0
                // and 1 get new geometry and child 2 is removed. With one child and three
                // polygons, child 0 is updated and two children are added.
                Poly3List polyNew = ComputeFinishSurfacePolygons(rstyp, roofProfilList, roofSurface);
                if (polyNew != null && polyNew.Count > 0)
                {
                    for (int index = 0; index < polyNew.Count; index++)
                    {
                        if (index < child.Count)
                        {
                            if (rstyp == eFinishRoofSurfaceTyp.livingArea)
                            {
                                BaseRoofLivingSurface rs = child[index] as BaseRoofLivingSurface;
                                rs.RoofSurface = polyNew[index] as CyRoofSurface;
                                // Each finish surface takes the crease of the source surface or
                                // rung it was cut from before being cleaned.
                                rs.RoofSurface.Crease = roofSurface.Crease;


                                rs.RoofSurface.RemoveDuplicates();
                                rs.RoofSurface.RemoveUnnecessaryPoints();

                                // Rebuilds the child's solids so its display follows the new
                                // outline.
                                rs.ConstructSolidGeometry();
                            }
                            else if (rstyp == eFinishRoofSurfaceTyp.outsideArea)
                            {
                                BaseRoofOuterSurface rs = child[index] as BaseRoofOuterSurface;
                                rs.RoofSurface = polyNew[index] as CyRoofSurface;
                                rs.RoofSurface.Crease = roofSurface.Crease;


                                rs.RoofSurface.RemoveDuplicates();
                                rs.RoofSurface.RemoveUnnecessaryPoints();

                                rs.ConstructSolidGeometry();
                            }
                        }
                        else
                        {
                            //bestimmen neues BaseRoofLivingSurface/BaseRoofOuterSurface
                            CyRoofSurface newSurface = polyNew[index] as CyRoofSurface;
                            // New pieces get the same crease and cleanup as reused ones before a
                            // child is made from them.
                            newSurface.Crease = roofSurface.Crease;

                            newSurface.RemoveDuplicates();
                            newSurface.RemoveUnnecessaryPoints();

   

                            if (rstyp == eFinishRoofSurfaceTyp.livingArea)
                            {
                                // New children are created with the roof element's document and
                                // the properties chosen by UpdateFinishSurfaces, added to this
                                // surface, and then built.
                                BaseRoofLivingSurface rls = new BaseRoofLivingSurface(actRoof.Document, props as RoofLivingSurfaceProperties, newSurface);
                                baseRoofSurface.AddChildElement(rls, false);

                                rls.ConstructSolidGeometry();
                            }
                            else if (rstyp == eFinishRoofSurfaceTyp.outsideArea)
                            {
                                BaseRoofOuterSurface rsu = new BaseRoofOuterSurface(actRoof.Document, props as RoofOuterSurfaceProperties, newSurface);
                                baseRoofSurface.AddChildElement(rsu, false);

                                rsu.ConstructSolidGeometry();
                            }
                        }
                    }
                }

                //obsolete Objekte werden entfernt
                for (int index = polyNew.Count; index < child.Count; index++)
                {
                    // Removal runs after all updates, from the first position that received no
                    // polygon to the end of the child list.
                    baseRoofSurface.RemoveChildElement(child[index] as AECElement, false);
                }


            }
            catch (System.Exception ex)
            {
                Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Turns the 2D clip results back into 3D finish surfaces lying on the surface plane.
        /// </summary>
        internal static Poly3List ComputeFinishSurfacePolygons(eFinishRoofSurfaceTyp finishRoofSurfaceTyp, Poly2List profileList, CyRoofSurface roofSurface)
        {
            try
            {
                Poly3List poly3List = new Poly3List();

                // The base plane passes through the crease matrix's origin, with the matrix's
                // image of the Z axis as its normal.
                Matrix34 csMat = roofSurface.Crease.ComputeMatrix();
                PlanePN pl = new PlanePN(csMat.Origin, csMat.MultNormalNotNormalize(new  Vector3(0, 0, 1)));

                Poly2 roofSur = RoofSurfaceListData.ConvertPoly3ToPoly2(roofSurface);
                PlanePN plRung = pl;
                // For a rung, the normal is replaced by the rung polygon's own normal when that
                // normal is longer than 0.0001, so lifted points follow the rung's tilt.
                if (roofSurface.IsRung)
                {
                    Plane plRungRoofSurfaceRung = roofSurface.GetPolygonPlane();
                    if (plRungRoofSurfaceRung != null && plRungRoofSurfaceRung.Normal.Length  >  0.0001)
                    {
                        plRung.Normal.CopyValuesFrom(plRungRoofSurfaceRung.Normal);  // für die Schräge Schnitt (Ebene nehmen)  kann anch as eigentliche auch schräg sein
                    }
                }

                // Outlines are clipped in plan first, and every resulting point is then mapped
                // onto the plane with Vector3.PiercingVertialWidthPlane.
                Poly2ExList clip = ClipFinishSurfaceProfile(finishRoofSurfaceTyp, roofSur, profileList);
                foreach (Poly2Ex poly2Ex in clip)
                {
                    foreach (Poly2 poly2 in poly2Ex.Contours)
                    {
                        // Contours with NonZero winding are treated as outer boundaries, and each
                        // one collects every Positive contour of the same Poly2Ex as a hole.
                        if (poly2.Winding == Util.WindingRule.NonZero)
                        {
                            //outside Poly
                            CyRoofSurface poly3 = new CyRoofSurface(); 
                            foreach (Vector2 point in poly2.Points)
                            {
                                Vector3 pip = Vector3.PiercingVertialWidthPlane(new Vector3(point), plRung.Point, plRung.Normal);

                                poly3.Points.Add(new CyRoofEdge(pip.x, pip.y, pip.z, new CyRoofEdgeInfo(roofSurface)));
                            }

                            foreach (Poly2 contour in poly2Ex.Contours)
                            {
                                if (contour.Winding == Util.WindingRule.Positive)
                                {
                                    //inside Polygon (outer Surface)
                                    CyRoofSurface outer = new CyRoofSurface();
                                    contour.RemoveDuplicates();
                                    contour.RemoveUnnecessaryPoints();

                                    // Inner contours are cleaned and kept only with three or more
                                    // points and an area above 0.0001.
                                    if (contour.PointCount > 2 && contour.Area > 0.0001)
                                    {
                                        foreach (Vector2 point1 in contour.Points)
                                        {
                                            Vector3 pip1 = Vector3.PiercingVertialWidthPlane(new Vector3(point1), plRung.Point, plRung.Normal);
                                            outer.Points.Add(new CyRoofEdge(pip1.x, pip1.y, pip1.z, new CyRoofEdgeInfo(roofSurface)));
                                        }
                                        // The first point's Tag records the contour's position in
                                        // poly2Ex.Contours.
                                        outer[0].Tag = poly2Ex.Contours.IndexOf(contour);
                                        poly3.AddHole(outer);
                                    }
                                }
                            }

                            // Holes of the source surface are clipped to this outer boundary in
                            // plan and carried over as holes.
                            if (roofSurface.Holes != null)
                            {
                                Poly2List holeList = new Poly2List();
                                foreach (Poly3 holeSurface in roofSurface.Holes)
                                {
                                    Poly2 poly2Hole = RoofSurfaceListData.ConvertPoly3ToPoly2((CyRoofSurface)holeSurface);
                                    if (poly2Hole != null && poly2Hole.Points.Count > 2)
                                    {
                                        holeList.Add(poly2Hole);
                                    }
                                }
                                // holeIndex counts only holes that converted with more than two
                                // points. It rises once per hole whether or not that hole
                                // overlaps, so it equals the hole's position in holeList.
                                int holeIndex = 0;
                                foreach (Poly2 hole in holeList)
                                {
                                    Poly2Clipper.OperationType operationType = Poly2Clipper.OperationType.Intersection;

                                    Poly2List poly2List = Poly2Clipper.Clip(operationType, poly2, hole);
                                    // No intersection means the hole misses this piece and adds
                                    // nothing.
                                    if (poly2List == null)
                                    {
                                        holeIndex++;
                                    }
                                    else
                                    {
                                        // Each piece of one intersection becomes its own hole, so
                                        // a hole that overlaps the plate in several pieces gives
                                        // several holes with the same tag.
                                        foreach (Poly2 clipped in poly2List)
                                        {
                                            CyRoofSurface cyRoofSurface = new CyRoofSurface();
                                            foreach (Vector2 point2 in clipped.Points)
                                            {
                                                Vector3 pip2 = Vector3.PiercingVertialWidthPlane(new Vector3(point2), plRung.Point, plRung.Normal);

                                                cyRoofSurface.Points.Add(new CyRoofEdge(pip2.x, pip2.y, pip2.z, new CyRoofEdgeInfo(roofSurface)));
                                            }
                                            // Pieces with fewer than three points, or an area of
                                            // 0.0001 or less, are dropped.
                                            if (cyRoofSurface.PointCount > 2 && cyRoofSurface.Area > 0.0001)
                                            {
                                                cyRoofSurface[0].Tag = holeIndex;
                                                poly3.AddHole(cyRoofSurface);
                                            }
                                        }

                                        holeIndex++;
                                    }
                                }
                            }
                            // The finished piece is kept only if it meets the same point and area
                            // limits.
                            if (poly3.PointCount > 2 && poly3.Area > 0.0001)
                            {
                                poly3List.Add(poly3);
                            }
                        }
                    }
                }

                return poly3List;
            }
            catch (System.Exception exception)
            {
                Logging.Log(null, exception);
                // On any exception null is returned, not a partial list.
                return null;
            }
        }

        #region help clip
       

        /// <summary>
        /// Clips the roof plan against the outlines. Null input, or an empty point or outline list,
        /// yields an empty list, so neither finish type produces a surface in that case.
        /// </summary>
        internal static Poly2ExList ClipFinishSurfaceProfile(eFinishRoofSurfaceTyp finishRoofSurfaceTyp, Poly2 baseRoofPoly, Poly2List profileList)
        {
            Poly2ExList poly2ExList = new Poly2ExList();
            if (baseRoofPoly == null || profileList == null)
            {
                return poly2ExList;
            }
            try
            {
                // For the outer area, the roof minus all outlines at once gives at most one
                // Poly2Ex.
                if (finishRoofSurfaceTyp == eFinishRoofSurfaceTyp.outsideArea)  // outsideRoofSurface
                {
                    if (baseRoofPoly.PointCount > 0 && profileList.Count > 0)
                    {
                        //clipped
                        Poly2List poly2List = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, new Poly2Ex(baseRoofPoly), profileList);
                        // Only the first valid NonZero piece becomes the boundary, and every valid
                        // Positive piece becomes one of its holes. Valid means more than two
                        // points and an area above 0.001.
                        if (poly2List != null && poly2List.Count > 0)
                        {   // We need here  inner or outer 
                            Poly2Ex poly2Ex = null;

                            foreach (Poly2 poly2 in poly2List)
                            {
                                if (poly2.PointCount > 2 && poly2.Area > 0.001 && poly2.Winding == Util.WindingRule.NonZero)
                                {   // return the first outer poly
                                    poly2Ex = (new Poly2Ex(poly2));
                                    break;
                                }
                            }

                            if (poly2Ex != null)
                            {
                                foreach (Poly2 poly2 in poly2List)
                                {
                                    if (poly2.PointCount > 2 && poly2.Area > 0.001 && poly2.Winding == Util.WindingRule.Positive)
                                    {
                                        poly2Ex.AddHole(poly2);
                                    }
                                }

                                poly2ExList.Add(poly2Ex);
                            }
                        }
                    }
                }
                else if (finishRoofSurfaceTyp == eFinishRoofSurfaceTyp.livingArea)  //innerRoofSurface
                {
                    // For the living area, the roof is intersected with each outline on its own,
                    // and every overlap with positive area is a separate entry. A roof spanning
                    // two outlines gives two living pieces.
                    if (baseRoofPoly.PointCount > 0 && profileList.Count > 0)
                    {
                        foreach (Poly2 item in profileList)
                        {
                            Poly2Ex roofFinPoly = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, new Poly2Ex(baseRoofPoly), new Poly2Ex(item));  
                            if (roofFinPoly != null && roofFinPoly.Area > 0) 
                            {   
                                //all parts of   cutout which should be created must also be added
                                poly2ExList.Add(roofFinPoly);
                            }
                        }
                    }
                }

                return poly2ExList;
            }
            catch (System.Exception ex)
            {
                Logging.Log(null, ex);
                // On error, whatever was collected so far is returned.
                return poly2ExList;
            }
        }
        #endregion

        #endregion

    }
}
