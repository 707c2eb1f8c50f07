/*
 * Builds purlin axis rays for the sections of a roof. For each section it sets up a frame from the
 * section's reference edge at roof level. It then makes axis rays on every crease: an inferior
 * purlin on the first crease, regular purlins on each crease, and plumb ridge axes on the last
 * crease. Non-plumb axes are clipped in plan against the roof surface edges, and each pair of
 * sorted crossings becomes one axis segment. Further passes trim axes that cross other axes at
 * overlapping heights, and drop axes that lie on earlier ones. The roof element and the three
 * static resource strings are the only state kept across calls, and each crease's
 * tempPurlinAxisList is rebuilt for every section.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Brivelin.CyAEC.Elements.Roof;
using Brivelin.CyAEC.Elements;
using Brivelin.BridaRen.Lib3D;
using Brivelin.CyMath;
using Brivelin.CyCore.Collections;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;
using Brivelin.PrilaZo;
using Brivelin.AECPlus.Elements.Roof;
using Brivelin.AECPlus.Elements;
using Brivelin.AECPlus.GeoTools;
using App.SettingsXml;
using C1Roof;
using Brivelin.CySolid;
using System.Windows.Forms;

namespace Brivelin.AECPlus.IxreTia
{
    public partial class RoofStaticalStructure
    {
        /// <summary>
        /// Roof element: GetLevelZ gives the height of the section frame and MatRidgePurlin is
        /// passed on for the ridge purlin.
        /// </summary>
        AECRoofElement roof;
        BaseObjectCollList surfaceList;
        /// <summary>
        /// Shared by all instances and loaded lazily, each one only while it is still null, so
        /// construction normally looks each one up just once.
        /// </summary>
        internal static string PrimaryResourceText;
        internal static string SecondaryResourceText;
        internal static string TertiaryResourceText;

        public RoofStaticalStructure(AECRoofElement roof)
        {
            this.roof = roof;

            if (PrimaryResourceText == null)
                PrimaryResourceText = ResourceHelper.GetString("I18N_C_COMBO_PSTATION_DRAFT_NAME");

            if (SecondaryResourceText == null)
                SecondaryResourceText = ResourceHelper.GetString("Pannes regulieres");

            if (TertiaryResourceText == null)
                TertiaryResourceText = ResourceHelper.GetString("Pannes faitieres");
        }

        /// <summary>
        /// Returns null for a crease whose type is None, so callers must test the result. Otherwise
        /// the purlin's offset matrix for this crease is composed with the crease axis. The ray
        /// starts at the frame origin, and its tag records the type (1 inferior, 2 regular as
        /// called here), the index and the owning crease.
        /// </summary>
        private RayXYZ GeneratePurlinAxisOnCrease(Matrix34 creaseAxis, double length, int typeID, int i, TemplatePurlin purlin, BaseRoofCrease crease)
        {
            if (crease.CreaseProperties.Data.Typ == eCreaseTyp.None)
            {
                return null;
            }

            Matrix34 axesPrl = Crease.GetPurAxisMatrix(purlin, crease.CreaseProperties.Data) * creaseAxis;
            RoofRayTag objFootPrint = new RoofRayTag(typeID, axesPrl, purlin, crease, i);
            // The direction is the transformed (length, 0, 0) vector and is left unnormalized, so
            // the ray's length carries the span of the reference edge.
            RayXYZ purlinAxis = new RayXYZ(false, axesPrl.Origin, axesPrl.MultNormalNotNormalize(new Vector3(length, 0, 0)), objFootPrint);

            return purlinAxis;
        }

        /// <summary>
        /// Builds a ridge (plumb) purlin axis along a roof edge from the two surfaces meeting
        /// there. Work is done in the edge's local frame and mapped back with m. Any exception is
        /// logged and null returned, so callers simply skip the edge.
        /// </summary>
        private RayXYZ GeneratePlumbVergeFromCrease(Matrix34 creaseAxis, C1RoofEdge edge, TemplatePurlin purlin, BaseRoofCrease crease)
        {
            try
            {
                Crease cr = crease.CreaseProperties.Data;
                C1RoofEdgeInfo info = edge.Info;
                C1RoofSurface surface0 = info.ParentSurface;
                C1RoofSurface surface1 = info.NeighbourSurface;
                // m places local coordinates on the edge from its start point to P2; m2 brings
                // both surface planes into that local frame.
                Matrix34 m = Matrix34.FromTwoPoints(new Vector3(edge), new Vector3(edge.P2));
                Matrix34 m2 = Matrix34.Invert(m);

                PlanePN plane0 = new PlanePN(surface0.Points[0], surface0.GetPolygonPlane().Normal) * m2;
                PlanePN plane1 = new PlanePN(surface1.Points[0], surface1.GetPolygonPlane().Normal) * m2;

                // Each plane is shifted by PlumbDis against its normal, so their intersection line
                // lies at the purlin depth below both surfaces.
                plane0.InParallelDisplace(-purlin.PlumbDis);
                plane1.InParallelDisplace(-purlin.PlumbDis);

                RayXYZ ray = RayXYZ.GetInterRay(plane0, plane1);
                if (ray == null)
                {
                    return null;
                }

                // Zeroing local x puts the line's origin on the cross-section through the edge's
                // start point.
                ray.Org.x = 0;

                Vector3 p0 = null;
                Vector3 pB = null;
                RayXYZ rayB = null;

                // First alignment: p0 is the mapped offset of the shifted intersection line. pB is
                // the corner of a purlin of width Size.x wedged between planes parallel to the two
                // surfaces. The axis origin is the edge start moved by p0 and back by pB.
                if (purlin.Alignment == ePurlinAlignment.First)
                {
                    p0 = m.MultNormalNotNormalize(ray.Org);                    
                    PlanePN pB1 = new PlanePN(new Vector3(), plane0.Normal);
                    PlanePN pB2 = new PlanePN(new Vector3(0, purlin.Size.x, 0), plane1.Normal);
                    RayXYZ interseptionPlane = RayXYZ.GetInterRay(pB1, pB2);

                    interseptionPlane.Org.x = 0;
                    pB = new Vector3(interseptionPlane.Org);
                    // The corner offset is flipped when its local z is clearly negative, so it is
                    // always taken on the non-negative z side.
                    if (pB.z < -EPSILON.E4) pB = pB * -1;
                    pB = m.MultNormalNotNormalize(pB);
                    rayB = new RayXYZ(false, new Vector3(edge) - pB + p0, new Vector3(edge.P2 - edge), null);

                }
                else
                {
                    // Other alignments: a local plane y = Size.x / 2 is cut with the shifted
                    // parent plane and the foot of the perpendicular from the edge start is taken.
                    // Since pB = edge − v3, the origin edge − pB is simply v3.
                    PlanePN pB0 = new PlanePN(0, purlin.Size.x * 0.5, 0, 0, 1, 0);
                    ray = RayXYZ.GetInterRay(plane0, pB0);
                    if (ray == null)
                    {
                        return null;
                    }

                    ray.Trans(m);
                    Vector3 v3 = ray.GetPlumbPoint(new Vector3(edge));
                    if (v3 == null)
                    {
                        return null;
                    }

                    pB = new Vector3(edge) - v3;
                    rayB = new RayXYZ(false, (new Vector3(edge)) - pB, new Vector3(edge.P2 - edge), null);
                }

                // Ends meeting a previous or next edge of type 6 or 7 are lengthened by 0.15. For
                // example, a 4.0 edge with both neighbours of type 6 gives a 4.3 axis starting
                // 0.15 before the edge.
                double minEdge = 0.15;
                double u1 = 0.0;
                double u2 = 0.0;

                C1RoofEdge prevEdge = edge.PrevEdge;
                C1RoofEdge aftEdge = edge.NextEdge;
                if ((Vector3)prevEdge != null)
                {
                    if (prevEdge.Info.TypeID == 6 || prevEdge.Info.TypeID == 7)
                    {
                        u1 = minEdge;
                    }
                }

                if ((Vector3)aftEdge != null)
                {
                    if (aftEdge.Info.TypeID == 6 || aftEdge.Info.TypeID == 7)
                    {
                        u2 = minEdge;
                    }
                }

                Vector3 dir = Vector3.Normalize(rayB.Dir);
                Vector3 un1 = dir * u1;
                Vector3 un2 = dir * u2;
                // Moving the origin back by un1 while growing the direction by un1 keeps the end
                // point fixed; adding un2 then pushes the end out.
                rayB.Org -= un1;
                rayB.Dir += un1;
                rayB.Dir += un2;

                Matrix34 axesPrl = null;
                // Incline
                if (Util.Abs(purlin.AngleX) > EPSILON.E5)
                {
                    // The axis frame is shifted by −Size.x in local y, tilted by AngleX − 90° only
                    // when AngleX exceeds 1e-5, placed along rayB and lifted to the crease axis
                    // height.
                    axesPrl = Matrix34.Translation(0, -purlin.Size.x, 0) * Matrix34.RotationX(purlin.AngleX - MathUtil.HALF_PI) * Matrix34.FromTwoPoints(rayB.Org, rayB.End) * Matrix34.Translation(0, 0, creaseAxis.Origin.z);
                }
                else
                {
                    axesPrl = Matrix34.Translation(0, -purlin.Size.x, 0) * Matrix34.FromTwoPoints(rayB.Org, rayB.End) * Matrix34.Translation(0, 0, creaseAxis.Origin.z);
                }

                // Type 3 marks plumb ridge axes, which GeneratePurlinsFromSection keeps out of
                // clipping. ParentCrease is set here because DetectLaps reads the purlin's section
                // through it.
                RoofRayTag objFootPrint = new RoofRayTag(3, axesPrl, purlin, crease);
                purlin.ParentCrease = (RoofCrease)cr;
                objFootPrint.isPlumb = true;

                // Only the origin is replaced by the frame origin; the extended direction is kept.
                rayB.Org.CopyValuesFrom(axesPrl.Origin);
                rayB.Tag = objFootPrint;
                return rayB;

            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// Tries the owning crease's surfaces first. If that gives fewer than two crossings, it
        /// tries every other crease in roofCreaseList in order and stops at the first one giving at
        /// least two. Each attempt clears intersectCreases, so after a false result the list holds
        /// the last attempt's crossings. ray.Tag must be a RoofRayTag.
        /// </summary>
        private bool GetIntersectRayClippingOnRectangularSurface(RayXYZ ray, BaseObjectCollList surfaceList, BaseObjectCollList roofCreaseList, ref Vector2List intersectCreases)
        {
            try
            {
                RoofRayTag draftData = ray.Tag as RoofRayTag;

                // 1) Intersect ray with creases belongs to the same residence.
                if (GetResultIntersectionToRay(ray, surfaceList, ref intersectCreases, draftData.creaseOwner))
                {
                    return true;
                }

                // 2) Intersect ray with creases belongs to the neighbourhood.
                if (roofCreaseList.Count > 1)
                {
                    foreach (BaseRoofCrease current in roofCreaseList)
                    {
                        if (draftData.creaseOwner.Equals(current))
                            continue;

                        if (GetResultIntersectionToRay(ray, surfaceList, ref intersectCreases, current))
                        {
                            return true;
                        }
                    }
                }
                return false;

            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// Intersects the ray in plan with every closed edge loop of the surfaces whose parent is
        /// creaseOwner. Each crossing keeps its hosting edge as tag. The result is true when at
        /// least two crossings remain after RemoveNeighbours; on exception it logs and returns
        /// false.
        /// </summary>
        private bool GetResultIntersectionToRay(RayXYZ ray, BaseObjectCollList surfaceList, ref Vector2List intersectCreases, BaseRoofCrease creaseOwner)
        {
            try
            {
                intersectCreases.Clear();
                // Only x and y of origin and direction are used, so heights play no part in the
                // crossing test.
                RayXYZ rayTmp = new RayXYZ(ray.Org.x, ray.Org.y, ray.Dir.x, ray.Dir.y);
                double ZERO = 0.0001; 

                Vector3 pInt = new Vector3();
                double r1 = 0d, r2 = 0d;
                Vector3List p = new Vector3List();

                // Test intersection with surfaces.
                foreach (BaseRoofSurface current in surfaceList)
                {
                    C1RoofSurface surface = current.RoofSurface;
                    if (null == surface)
                        continue;

                    // Skip surfaces of other creases.
                    if (!((((AECElement)current).Parent).Equals(creaseOwner)))
                        continue;


                    int indice = 0;

                    // Loop each edge.
                    while (indice < surface.PointCount)
                    {
                        C1RoofEdge extremity0 = surface.GetEdge(indice);
                        int k = indice + 1;

                        // Wrapping k to 0 closes the polygon with the edge from the last point
                        // back to the first.
                        if (k >= surface.PointCount)
                            k = 0;

                        C1RoofEdge extremity1 = surface.GetEdge(k);

                        RayXYZ rayEdge = new RayXYZ(extremity0.x, extremity0.y, extremity1.x - extremity0.x, extremity1.y - extremity0.y);

                        pInt = RayXYZ.InterSectionTwoRays(rayEdge, rayTmp, ref r1);
                        // r1 runs along the surface edge. The 0.0001 tolerance accepts hits at
                        // edge ends, so a crossing exactly at a vertex can be found on both
                        // adjoining edges.
                        if (pInt != null && r1 > -ZERO)
                        {
                            if (r1 < (rayEdge.Dir.Length + ZERO))
                            {
                                // The parameter along the purlin ray is parked in z. It is dropped
                                // when the points are copied into the 2D list below.
                                r2 = RayXYZ.GetLambdaPlumb(rayTmp, pInt);
                                pInt.z = r2;
                                pInt.Tag = extremity0;
                                p.Add(pInt);
                            }
                        }
                        indice++;
                    }
                }

                AxisClipping.RemoveNeighbours(ref p);
                foreach (Vector3 curr in p)
                {
                    intersectCreases.Add(new Vector2(curr.x, curr.y, curr.Tag));
                }

                return intersectCreases.Count > 1;

            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// Maps each crossing in place through the plan part of m (x' = x·m00 + y·m10 + m30), then
        /// sorts ascending by x. min is always 0 and max is count − 1. With an empty list max is
        /// −1, which the caller rejects.
        /// </summary>
        private void ComputeExtremaPurlinAxes(Matrix34 m, ref Vector2List intersections, out int min, out int max)
        {
            min = -1;
            max = -1;
            foreach (Vector2 c in intersections)
            {
                Vector2 v2Tmp = new Vector2(c);
                c.x = v2Tmp.x * m[0, 0] + v2Tmp.y * m[1, 0] + m[3, 0];
                c.y = v2Tmp.x * m[0, 1] + v2Tmp.y * m[1, 1] + m[3, 1];
            }

            // Shell Sorting.
            int count = intersections.Count;
            int k;
            int i;
            int x;
            object tag = null;
            Vector2 vect = new Vector2();

            // Shell sort with halving gaps: for 5 crossings the gaps are 2, then 1. For local x
            // values 3, 1, 2 the gap-1 pass gives 1, 2, 3.
            k = count / 2;
            while (k > 0)
            {
                x = k;
                for (i = x; i < count; i = i + 1)
                {
                    x = i - k;
                    while ((x >= 0) && (intersections[x].x > (intersections[x + k].x)))
                    {
                        // Tags are swapped explicitly alongside the coordinates, so each crossing
                        // keeps its hosting edge after sorting.
                        tag = intersections[x].Tag;
                        vect.CopyValuesFrom(intersections[x]);

                        intersections[x].CopyValuesFrom(intersections[x + k]);
                        intersections[x].Tag = intersections[x + k].Tag;

                        intersections[x + k].CopyValuesFrom(vect);
                        intersections[x + k].Tag = tag;

                        x = x - k;
                    }
                }
                k = k / 2;
            }

            min = 0;
            max = count - 1; // Farthest point away.
        }

        /// <summary>
        /// Lengthens an axis by 0.1 at its start (first) or at its end when the crossing edge's
        /// type is 6 to 9; other types leave it unchanged. For example, a 5.0 axis whose start edge
        /// is type 8 starts 0.1 earlier and becomes 5.1 long.
        /// </summary>
        private void TreatmentLink(bool first, C1RoofEdge edge, RayXYZ purlinAxe)
        {
            if (edge == (Vector3)null)
                return;

            double minEdge = 0;

            switch (edge.Info.TypeID)
            {
                case 6:
                case 7:
                case 8:
                case 9:
                    minEdge = 0.1;
                    break;
            }

            if (minEdge > EPSILON.E4)
            {
                Vector3 u = Vector3.Normalize(purlinAxe.Dir) * minEdge;

                if (first)
                {
                    purlinAxe.Org -= u;
                    purlinAxe.Dir += u;
                }
                else
                {
                    purlinAxe.Dir += u;
                }
            }
        }

        /// <summary>
        /// Any failure, such as a null surface or crease data that is not a RoofCrease, yields null
        /// instead of throwing.
        /// </summary>
        private RoofSection GetParentSection(C1RoofSurface surf)
        {
            try
            {
                RoofCrease crs = surf.Crease.CreaseDataReference as RoofCrease;
                return crs.ParentSection;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Trims each axis where it crosses another axis whose height band [Org.z − Size.y, Org.z]
        /// overlaps its own within 1e-3. The crossing must lie within 0.25 beyond either end of
        /// both axes. Trims are applied in place immediately, so later pairs see the shortened ray.
        /// Returns false only after a logged exception, keeping any trims already made.
        /// </summary>
        private bool DetectLaps(RayXYZArray sectionPurlinAxesList)
        {
            try
            {
                double halfPan = 0.25;
                double plusMinus = EPSILON.E3;

                Vector3 pInt = null;
                foreach (RayXYZ ray_i in sectionPurlinAxesList.Rays)
                {
                    RoofRayTag draftData = ray_i.Tag as RoofRayTag;
                    draftData.nextPurlinAxis = null;
                    Vector2 ll = draftData.purlin.Size;
                    double longRay = ray_i.Dir.Length;

                    foreach (RayXYZ ray_j in sectionPurlinAxesList.Rays)
                    {
                        if (ray_i.Equals(ray_j))
                            continue;

                        RoofRayTag informataion1 = ray_j.Tag as RoofRayTag;
                        Vector2 ll1 = informataion1.purlin.Size;
                        // Skips ray_j when its bottom is above ray_i's top, or its top is below
                        // ray_i's bottom.
                        if (ray_j.Org.z - ll1.y > ray_i.Org.z - plusMinus)
                            continue;

                        if (ray_j.Org.z + plusMinus < ray_i.Org.z - ll.y)
                            continue;

                        double r1 = 0, r2 = 0;
                        pInt = RayXYZ.InterSectionTwoRays(ray_i, ray_j, ref r1);
                        if (pInt == null)
                            continue;

                        if ((r1 < (-halfPan)) || r1 > (longRay + halfPan))
                            continue;

                        double longRay1 = (ray_j.Dir.Length);
                        r2 = RayXYZ.GetLambdaPlumb(ray_j, pInt);
                        if ((r2 < (-halfPan)) || r2 > (longRay1 + halfPan))
                            continue;
                        // A crossing within 0.01 of ray_i's end is ignored.
                        if (Math.Abs(r1 - longRay) < 0.01)
                            continue;

                        // Test sur les pannes.
                        double l1 = r1;
                        double l2 = longRay - r1;
                        Vector3 u1P = null;
                        C1RoofEdge dge = null;
                        EdgePair footPrintTmp = draftData.footprint as EdgePair;
                        if (footPrintTmp != null)
                        {
                            // The part kept is the longer side of the crossing, and dge is the
                            // edge hosting the end that would be cut. longTmp below is the length
                            // of the cut-off part.
                            if (l2 > l1)
                            {
                                u1P = ray_i.End - pInt;
                                dge = footPrintTmp.hostRoofEdge_1;
                            }
                            else
                            {
                                u1P = pInt - ray_i.Org;
                                dge = footPrintTmp.hostRoofEdge_0;
                            }

                            double longU1P = u1P.Length;

                            if (longU1P < 0.001)
                                continue;

                            // By default up to 0.25 may be cut. Behind an edge of type 6, 8 or 9
                            // the limit drops to 0, so only a zero-length piece qualifies. If that
                            // edge's neighbour surface belongs to ray_j's section, the limit
                            // becomes 1e+99, so any length is cut.
                            double minPurlinRetrait1 = halfPan;
                            double longTmp = longRay - longU1P;

                            if ((Vector3)dge != (Vector3)null)
                            {
                                switch (dge.Info.TypeID)
                                {
                                    case 6:
                                    case 8:
                                    case 9:
                                        minPurlinRetrait1 = 0;
                                        try
                                        {
                                            RoofSection rs2 = informataion1.purlin.ParentCrease.ParentSection;
                                            RoofSection rs3 = GetParentSection(dge.Info.NeighbourSurface);
                                            if (rs2.Equals(rs3))
                                            {
                                                minPurlinRetrait1 = 1e+99;
                                            }
                                        }
                                        catch (Exception ex)
                                        {
                                            Logging.Log(this, ex.StackTrace);
                                        }
                                        break;
                                }
                            }

                            // For example, a 6.0 axis crossed at r1 = 0.2 keeps 5.8 from the
                            // crossing onward, since 0.2 ≤ 0.25, and records ray_j as next. A
                            // crossing near the end instead shortens the direction and records
                            // ray_j as previous.
                            if (Math.Abs(longTmp) <= minPurlinRetrait1)
                            {
                                if (l2 > l1)
                                {
                                    ray_i.Org = new Vector3(pInt);
                                    ray_i.Dir = new Vector3(u1P);
                                    draftData.nextPurlinAxis = ray_j;
                                }
                                else
                                {
                                    ray_i.Dir = pInt - ray_i.Org;
                                    draftData.previousPurlinAxis = ray_j;
                                }
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// Returns false when the section's reference edge is shorter than 1e-8. It also returns
        /// false when the surface list is empty, but then adds nothing. Plumb ridge axes (type 3)
        /// stay only in their crease's tempPurlinAxisList. Only clipped segments are appended to
        /// sectionPurlinAxesList.
        /// </summary>
        private bool GeneratePurlinsFromSection(BaseRoofSection basesection, ref RayXYZArray sectionPurlinAxesList)
        {
            Line3 pts = basesection.SectionProperties.Data.ReferenceEdge;
            if (pts.Length < EPSILON.E8)
            {
                return false;
            }

            BaseObjectCollList surfaceList = basesection.FindChildren(typeof(BaseRoofSurface), true, typeof(BaseDormerShape));

            double longru = pts.p2.x - pts.p1.x;
            // For example, an edge from (0, 0) to (0, 5) gives atan2(5, 0) = π/2, so angleXY is
            // −π/2. m0 combines this angle with the edge start and the roof level, and its inverse
            // later gives each crossing a local x along the edge.
            double angleXY = -Util.Atan2(pts.p2.y - pts.p1.y, longru);
            Matrix34 m0 = Matrix34.RotationZ(angleXY) * Matrix34.Translation(pts.p1.x, pts.p1.y, roof.GetLevelZ());
            Matrix34 m0_inv = Matrix34.Invert(m0);

            Section sr = basesection.SectionProperties.Data;
            RayXYZArray sectionRidges = new RayXYZArray();

            BaseObjectCollList creaseList = basesection.FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormerShape));
            for (int ic = 0; ic < creaseList.Count; ic++)
            {
                BaseRoofCrease baseRoofCrease = creaseList[ic] as BaseRoofCrease;

                // Reset for every crease, verges included, before any skip, so axes from earlier
                // calls are discarded.
                baseRoofCrease.tempPurlinAxisList = new RayXYZArray();
                Crease cr = baseRoofCrease.CreaseProperties.Data;
                if (cr.IsVerge)
                {
                    continue;
                }

                BaseObjectCollList surfaceByCrease = baseRoofCrease.FindChildren(typeof(BaseRoofSurface), false);
                if (surfaceByCrease.Count < 1)
                {
                    continue;
                }
                
               // Only list position 0 gets the inferior purlin. If that crease is a verge or has
               // no surfaces, the section gets none.
               if( ic==0)
                {
                    TemplatePurlin p_0 = sr.InferiorPurlin;
                    if (null != p_0)
                    {
                        if (p_0.ToCreate && (p_0.Size.x > EPSILON.E4))
                        {
                            if (p_0.Size.y > EPSILON.E4)
                            {
                                RayXYZ v2 = GeneratePurlinAxisOnCrease(m0, pts.Length, 1, 0, p_0, baseRoofCrease);
                                if (v2 != null)
                                    baseRoofCrease.tempPurlinAxisList.Add(v2);
                            }
                        }
                    }
                }

                if (null != cr.Purlins)
                {
                    for (int j = 0; j < cr.Purlins.Count; j++)
                    {
                        TemplatePurlin p_1 = cr.Purlins[j];
                        if (p_1.ToCreate && (p_1.Size.x > EPSILON.E4) && (p_1.Size.y > EPSILON.E4))
                        {                               

                            RayXYZ v2 = GeneratePurlinAxisOnCrease(m0, pts.Length, 2, j, p_1, baseRoofCrease);
                            if (v2 != null)
                                baseRoofCrease.tempPurlinAxisList.Add(v2);
                        }
                    }
                }
                              

                // Ridge axes are made only for the last crease in the list, and only when that
                // crease is not skipped earlier in the loop.
                if (ic == creaseList.Count - 1)
                {                    
                    if (sr.RidgePurlin != null)
                    {
                        if (sr.RidgePurlin.ToCreate)
                        {
                            
                            if (sr.RidgePurlin.Size.x > EPSILON.E4)
                            {
                                if (sr.RidgePurlin.Size.y > EPSILON.E4)
                                {
                                    if (cr.CreaseReference is C1RoofCrease)
                                    {
                                        new TemplatePurlinRidge((RoofCrease)cr, Brivelin.CyAEC.ResourceHelper.GetString("I18N_E_100157"), sr.RidgePurlin.PlumbDis, roof.MatRidgePurlin);

                                        foreach (BaseRoofSurface baseRofSurf in surfaceByCrease)
                                        {
                                            C1RoofSurface surf = baseRofSurf.RoofSurface;
                                            if (null == surf)
                                                continue;

                                            for (int il_Edge = 0; il_Edge < surf.EdgeCount; il_Edge++)
                                            {
                                                C1RoofEdgeInfo ei = surf.GetEdgeInfo(il_Edge);
                                                if (ei == null)
                                                    continue;

                                                if (!ei.IsActive)
                                                    continue;

                                                // Only active edges of type 2 receive a plumb ridge
                                                // axis.
                                                if (ei.TypeID == 2)
                                                {
                                                    RayXYZ ray = GeneratePlumbVergeFromCrease(m0, surf.GetEdge(il_Edge), sr.RidgePurlin, baseRoofCrease);
                                                    if (ray != null)
                                                        baseRoofCrease.tempPurlinAxisList.Add(ray);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                sectionRidges.AddRange(baseRoofCrease.tempPurlinAxisList);

            }// Fin de boucle sur les plis

            if (surfaceList.Count > 0)
            {
                RayXYZArray sectionPurlinAxesList_2 = new RayXYZArray();
                foreach (RayXYZ ray in sectionRidges.Rays)
                {
                    RoofRayTag oinfo = ray.Tag as RoofRayTag;
                    // Plumb ridge axes are not clipped.
                    if (oinfo.typeID == 3) continue;

                    // Test des intersections exradossées.
                    Vector3 v1 = Vector3.Normalize(ray.Dir) * 10;
                    RayXYZ ray1 = new RayXYZ(false, ray.Org - v1, ray.Dir + (v1 * 2), ray.Tag);

                    Vector2List creaseIntersectionList = new Vector2List();
                    if (!GetIntersectRayClippingOnRectangularSurface(ray1, surfaceList, creaseList, ref creaseIntersectionList))
                    {
                        continue;
                    }

                    if (creaseIntersectionList.Count > 1)
                    {
                        oinfo.isPlumb = true;
                        int min, max;
                        ComputeExtremaPurlinAxes(m0_inv, ref creaseIntersectionList, out min, out max);

                        // The sorted crossings are now in m0's local frame. Spans are the pairs
                        // (0, 1), (2, 3) and so on; with 5 crossings the fifth is left unused.
                        if (min < 0 || max < 0)
                            continue;

                        if (creaseIntersectionList.Count > 1)
                        {
                            C1RoofEdge h = creaseIntersectionList[min].Tag as C1RoofEdge;
                            C1RoofEdge h2 = creaseIntersectionList[min + 1].Tag as C1RoofEdge;

                            if ((h != (Vector3)null)&& (h2 != (Vector3)null))
                            {
                                // Local crossing points are mapped back through m0 using the
                                // axis's own z.
                                Vector3 v3 = m0.MultPoint(new Vector3(creaseIntersectionList[min].x, creaseIntersectionList[min].y, ray1.Org.z));
                                Vector3 v4 = m0.MultPoint(new Vector3(creaseIntersectionList[min + 1].x, creaseIntersectionList[min + 1].y, ray1.Org.z));

                                // The original ray is reused for the first span, with its edge
                                // pair set as footprint. If either edge is missing, this span is
                                // dropped but later spans are still built.
                                ray.Org = v3;
                                ray.Dir = v4 - v3;
                                oinfo.footprint = new EdgePair(h, h2);
                                TreatmentLink(true, h, ray);
                                TreatmentLink(false, h2, ray);
                                sectionPurlinAxesList_2.Add(ray);
                            }
                            for (int i = 2; i < (creaseIntersectionList.Count - 1); i += 2)
                            {
                                Vector3 v3 = m0.MultPoint(new Vector3(creaseIntersectionList[i].x, creaseIntersectionList[i].y, ray1.Org.z));
                                Vector3 v4 = m0.MultPoint(new Vector3(creaseIntersectionList[i + 1].x, creaseIntersectionList[i + 1].y, ray1.Org.z));
                                h = creaseIntersectionList[i].Tag as C1RoofEdge;
                                h2 = creaseIntersectionList[i + 1].Tag as C1RoofEdge;
                                // Later spans get a copied tag with their own edge pair. They are
                                // also added to the owning crease's list, while the first span's
                                // ray is already there.
                                RoofRayTag no = new RoofRayTag(oinfo);
                                no.footprint = new EdgePair(h, h2);

                                RayXYZ r3 = new RayXYZ(true, v3, v4, no);
                                TreatmentLink(true, h, r3);
                                TreatmentLink(false, h2, r3);
                                sectionPurlinAxesList_2.Add(r3);
                                if (null != oinfo.creaseOwner)
                                {
                                    oinfo.creaseOwner.tempPurlinAxisList.Add(r3);
                                }
                            }
                        }
                    }

                }

                sectionPurlinAxesList.AddRange(sectionPurlinAxesList_2);
            }

            return true;
        }

        /// <summary>
        /// For each pair i &lt; j where ray j lies on ray i within 0.001, the later ray is removed
        /// and the earlier one kept. Removal waits until the scan ends so the indices used in the
        /// loops stay valid.
        /// </summary>
        private void UpdatePuplinExtrema(RayXYZArray Axes)
        {
            double lambda = 0;
            RayXYZArray axisPurlinAux = new RayXYZArray();

            // Deal with overlapping.
            int i = 0;
            while (i < Axes.Rays.Count)
            {
                RayXYZ ray_i = Axes.Item(i);
                int j = i + 1;
                while (j < Axes.Rays.Count)
                {
                    if (RayXYZ.LineAboutLine(ray_i, Axes.Item(j), 0.001, ref lambda))
                    {
                        axisPurlinAux.Add(Axes.Item(j));
                    }
                    j++;
                }
                i++;
            }

            if (axisPurlinAux.Count > 0)
            {
                foreach( RayXYZ ray in axisPurlinAux.Rays)
                 {                    
                    Axes.Rays.Remove(ray);
                }
            }
        }
    }
}
