/*
 * Builds the axis rays that roof timber is made from: it filters rafter axes lying on a crease,
 * copies rafters from one roof surface onto another, groups roof sections with their opposite
 * sections, turns tie pieces into rays between bounding planes, and places trimmer and packing
 * pieces around chimney holes. The work passes around RayXYZ rays whose Tag carries an info object
 * (RafterBeamInfo, TiePieceInfo or TrimmerInfo) that links an axis back to its beam, template or
 * node. Geometry is mostly handled in a crease's local frame and moved back to global coordinates
 * at the end. Most methods catch exceptions, log them through Logging.Log, and then return null or
 * leave their output as it was.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;

using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;

using Torvolio.CyMath.Geo3D;



using Torvolio.CyCore;
using Torvolio.CyMath.Collections;

using Torvolio.CaltaRa.Elements;

using Torvolio.PrilaZo;

using Torvolio.CaltaRa;

using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Beams;

using ab;
using FenviVan.MelvaTix.Elements.Common;
using System.Windows.Forms;


namespace FenviVan.MelvaTix.IxreTia
{
    public partial class RoofStaticalStructure
    {
        #region GB-VB
        internal RayXYZArray GetLocalRaftersOnCrease(BaseRoofCrease crease, RayXYZArray rays)
        {
            // A null input gives an empty array rather than null, so callers can iterate the
            // result directly.
            if ((object)rays == null)
                return new RayXYZArray();
            double levelZ = crease.ParentRoofShape.GetLevelZ();
            // The crease matrix is combined with a downward shift by the roof level. Its inverse
            // maps each ray end into the frame in which the z tests below are made.
            Matrix34 rootMatrix = BaseBeamArea.GetCreaseMatrix(crease) * Matrix34.Translation(0, 0, -levelZ);
            Matrix34 inverse = Matrix34.Invert(rootMatrix);
            // This 0.0001 tolerance is used both for the flatness test and for deciding that a ray
            // runs along local y.
            double dz = 0.0001;
            RayXYZArray arrayXYZ = new RayXYZArray();
            foreach (RayXYZ ray in rays.Rays)
            {
                Vector3 o = inverse.MultPoint(ray.Org);
                Vector3 e = inverse.MultPoint(ray.End);
                // Only rays whose two ends have the same local height within dz are kept. A ray
                // that slopes in the crease frame is dropped here.
                if (Util.Abs(o.z - e.z) <= dz)
                {
                    // A ray whose local x barely changes runs along local y. It is not required to
                    // lie at z = 0 and is instead compared with the beveled purlin height.
                    if (Util.Abs(o.x - e.x) < dz)
                    {
                        // Horizontal share of the ray direction: a ray rising 3 for every 4
                        // horizontal has length 5, giving 0.8. It scales the height from GetPurlinBevel so
                        // the expected local z matches a sloped ray.
                        double horizontalRatio = Util.Sqrt((ray.Dir.x * ray.Dir.x) + (ray.Dir.y * ray.Dir.y)) / ray.Dir.Length;
                        double expectedZ = GetPurlinBevel(crease.CreaseProperties.Data.Rafter.Width, rootMatrix, ray) * horizontalRatio;
                        // The tolerance here is 0.001, ten times dz. If the expected height is
                        // 0.05, then o.z = 0.0505 passes and o.z = 0.052 is skipped.
                        if (Util.Abs((double)(o.z - expectedZ)) > 0.001)
                            continue;
                    }
                    else if (Util.Abs(o.z) > dz || Util.Abs(e.z) > dz)
                        continue;
                    // The kept ray is rebuilt from the local end points, so the array holds
                    // crease-local geometry.
                    arrayXYZ.Add(new RayXYZ(true, o, e));
                }
            }
            // Duplicates are removed keeping the first occurrence, since FindJointedAxisOnCrease returns non-null when
            // a matching ray is already in the unique list. Input order therefore decides which of
            // two matching rays survives.
            RayXYZArray unique = new RayXYZArray();
            foreach (RayXYZ candidate in arrayXYZ.Rays)
            {
                if (this.FindJointedAxisOnCrease(candidate, unique) == null)
                    unique.Add(candidate);
            }
            arrayXYZ = unique;
            return arrayXYZ;
        }

        /// <summary>
        /// Copies the rafters under src onto des. Each source rafter's horizontal direction is
        /// intersected with the axis line of the target crease, the resulting rays are moved into
        /// the target crease frame, and they are clipped against the target surface outline. Each
        /// clipped ray then becomes a new BeamRafter raised by the roof level. Any exception is
        /// logged and gives null instead of a list.
        /// </summary>
        public static BaseObjectCollList CreateRaftersToCopy(BaseRoofSurface src, BaseRoofSurface des, bool cutRafters)
        {
            try
            {
                BaseObjectCollList copyRafters = new BaseObjectCollList();
                // Both creases are found as ancestors of the given surfaces. Their global matrices
                // define the source and target frames used throughout.
                BaseRoofCrease creaseSrc = src.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                BaseRoofCrease creaseDes = des.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;

                BaseObjectCollList oldRafters = src.FindChildren(typeof(BeamRafter), true);

                Matrix34 matChildSrc = creaseSrc.GetGlobalMatrix();
                Matrix34 matParentDes = creaseDes.GetGlobalMatrix();

                Vector3 xDir = new Vector3(1, 0, 0);
                Vector3 zDir = new Vector3(0, 0, 1);

                Vector3 xDirSrc = matChildSrc.MultNormalNotNormalize(xDir);
                Vector3 xDirDes = matParentDes.MultNormalNotNormalize(xDir);

                // The rafters are reversed only when the two crease x axes point clearly apart.
                // The small negative threshold keeps near-perpendicular axes from flipping. For
                // example, source (1,0,0) and target (-1,0,0) give a dot product of -1, so d
                // becomes -1. The vectors are not normalized, so the threshold is relative to
                // their lengths.
                bool otherDirection = Vector3.DotProduct(xDirSrc, xDirDes) < -0.0017;

                RayXYZArray oldRaftersDirections = new RayXYZArray();
                foreach (BaseObject bo in oldRafters)
                {
                    BeamRafter beamRafter = (BeamRafter)bo;

                    // The RafterBeamInfo records the source beam and travels with the ray as its
                    // Tag.
                    ab.RafterBeamInfo j = new ab.RafterBeamInfo();
                    j.parentBeam = beamRafter;

                    Matrix34 matChild = beamRafter.Bough.ComputeGlobalMatrix();

                    // The ray starts at the rafter's global origin and runs along the rafter's
                    // local x axis.
                    RayXYZ rayXYZ = new RayXYZ(false, matChild.Origin, matChild.MultNormalNotNormalize(xDir), j);

                    // Dropping z and normalizing keeps only the plan direction. For example,
                    // (3,0,4) becomes (1,0,0).
                    rayXYZ.Dir.z = 0;
                    rayXYZ.Dir.Normalize();

                    oldRaftersDirections.Add(rayXYZ);
                }

                double d = 1.0;
                if (otherDirection)
                {
                    d = -1;
                }


                // matDes maps global points into the target crease frame and is used for both the
                // rays and the surface outline.
                Matrix34 matDes = Matrix34.Invert(matParentDes);

                RayXYZArray newRaftersDirections = new RayXYZArray();
                // This is the axis line of the target crease, through its origin along its x
                // direction. Each copied rafter starts where its plan line meets this axis.
                RayXYZ rayNewCrease = new RayXYZ(false, matParentDes.Origin, xDirDes);
                Vector3 zDirInDes = matParentDes.MultNormalNotNormalize(zDir);

                foreach (RayXYZ rayXYZ in oldRaftersDirections.Rays)
                {
                    // A rafter whose line gives no intersection point with the target axis is not
                    // copied.
                    Vector3 p = RayXYZ.InterSectionTwoRays(rayNewCrease, rayXYZ);
                    if ((object)p != null)
                    {

                        // The J tag of the source rafter is carried on the new ray. ClipAxesBySurfaces is
                        // expected to keep it so the loop below can find the parent beam and the
                        // node it filled in.
                        RayXYZ rayXYZ2 = new RayXYZ(false, p, rayXYZ.Dir * d, rayXYZ.Tag);
                        rayXYZ2.Dir.z = 0;
                        rayXYZ2.Dir.Normalize();

                        // The ray end, the target origin and the target z direction are handed to
                        // PiercingVertialWidthPlane. When a point comes back, the direction is
                        // reset to run from p to that point.
                        Vector3 pp = Vector3.PiercingVertialWidthPlane(rayXYZ2.End, matParentDes.Origin, zDirInDes);

                        if (pp != null)
                        {
                            rayXYZ2.Dir = pp - p;
                            // The ray is moved into the target crease's local frame, because ClipAxesBySurfaces
                            // and the surface polygon below both work in that frame.
                            rayXYZ2 = RayXYZ.TransCoordinates(rayXYZ2, matDes);
                            // z is dropped again after the transform, so the ray stays horizontal
                            // in the target frame.
                            rayXYZ2.Dir.z = 0;
                            rayXYZ2.Dir.Normalize();
                            newRaftersDirections.Add(rayXYZ2);
                        }
                    }
                }

                // The outline is produced directly in target-local coordinates through matDes, so
                // it matches the transformed rays.
                Poly3 poly = des.GetRoofSurface(matDes);
                Poly3List allTotalHoles = new Poly3List();
                // The target surface outline is passed in the list of hole polygons that ClipAxesBySurfaces uses
                // to clip the rafters.
                allTotalHoles.Add(poly);

                // A separate instance is built for the roof element that owns des. This is because
                // ClipAxesBySurfaces is an instance method and the level height is read from that
                // instance's roof.
                RoofStaticalStructure r = new RoofStaticalStructure(des.FindParent(typeof(AECRoofElement)) as AECRoofElement);

                // null is passed as the third argument, and cutRafters is forwarded unchanged to
                // control the clipping.
                RayXYZArray newRaftersLocations = r.ClipAxesBySurfaces(creaseDes, newRaftersDirections, null, allTotalHoles, cutRafters);

                if ((object)newRaftersLocations != null)
                {
                    // Each surviving rafter is raised by the target roof level in two places: its
                    // node gets a translation movement, and the origin of the ray kept as the
                    // beam's Tag is moved up.
                    double dz = r.roof.GetLevelZ();
                    foreach (RayXYZ rayXYZ in newRaftersLocations.Rays)
                    {
                        // The Tag is the RafterBeamInfo set in the first loop. By this point its
                        // ncNode must have been filled in, or the next line throws and the whole
                        // call returns null.
                        ab.RafterBeamInfo j = rayXYZ.Tag as ab.RafterBeamInfo;

                        j.ncNode.Movements.Add(new NcMovementTranslation(new Vector3(0.0, 0.0, dz)));

                        // The new beam's properties are built from the source beam's properties
                        // combined with the newly placed node.
                        BaseNcBeamProperties beamProperties = new BaseNcBeamProperties(j.parentBeam.BeamProperties, j.ncNode);
                        // The copy is created in the source surface's document.
                        BeamRafter beamRafter = new BeamRafter(src.Document, beamProperties);
                        rayXYZ.Org.z += dz;
                        beamRafter.Tag = rayXYZ;
                        copyRafters.Add(beamRafter);
                    }
                }


                return copyRafters;

            }
            catch (Exception ex)
            {
                Logging.Log(null, ex);
                return null;
            }
        }


        /// <summary>
        /// Groups every roof section under the roof into pairs with its opposite section, and adds
        /// a single entry for each section that has no opposite. Returns null if an exception is
        /// logged.
        /// </summary>
        internal ab.SectionPairCollection GetSectionGroups()
        {
            try
            {
                ab.SectionPairCollection arrays = new ab.SectionPairCollection();
                BaseObjectCollList list = this.roof.FindChildren(typeof(BaseRoofSection), true);
                foreach (BaseRoofSection section in list)
                {
                    BaseRoofSection opposideSection = section.OpposideSection;
                    if (opposideSection != null)
                    {
                        // Opposite sections reach this point from both sides. For sections A and B
                        // that point at each other, A creates the pair and B then finds it through
                        // IsExistObjWithSameSection.
                        ab.SectionPair existing = arrays.IsExistObjWithSameSection(section, opposideSection);
                        if (existing == null)
                        {
                            arrays.Add(section, opposideSection);
                        }
                        else
                        {
                            ab.ExtendedSectionPair extended = existing as ab.ExtendedSectionPair;
                            // A found pair gets extra sections only when it is an
                            // ExtendedSectionPair and the section is not already its mSec2. This
                            // keeps the partner from being added twice.
                            if ((extended != null) && !section.Equals(extended.mSec2))
                            {
                                extended.AddExtSection(section);
                            }
                        }
                    }
                }
                // A second pass places all single sections after every pair in the collection.
                foreach (BaseRoofSection singleSection in list)
                {
                    if (singleSection.OpposideSection == null)
                    {
                        arrays.Add(new ab.SingleSectionPair(singleSection));
                    }
                }
                return arrays;
            }
            catch (Exception e)
            {
                Logging.Log(this, e);
                return null;
            }
        }

        /// <summary>
        /// Replaces a tie piece's bounding plane with one set off from the section's reference edge
        /// by the matching purlin's distance. The purlin matches when its support height equals the
        /// tie piece's support height within 0.001. If there is no rafter info or no matching
        /// purlin, the plane is left as it was. Exceptions are logged, and the plane keeps whatever
        /// it held.
        /// </summary>
        private void AdjustPlaneToPurlin(bool isBetween, ab.RafterBeamInfo rafter, TiePiece tiePiece, RayXYZ axis, ref PlanePN plane)
        {
            try
            {
                if ((object)rafter == null)
                {
                    return;
                }
                double tolerance = 0.001;
                double supportHeight = tiePiece.SupportHeight;
                Crease data = rafter.parentCrease.CreaseProperties.Data;
                TemplatePurlin purlin = null;
                foreach (TemplatePurlin candidate in data.Purlins)
                {
                    double purlinHeight = candidate.SuppHeight;
                    if (Util.Abs((double)(supportHeight - purlinHeight)) < tolerance)
                    {
                        purlin = candidate;
                        // The first purlin within tolerance wins, so later purlins at the same
                        // height are ignored.
                        break;
                    }
                }
                if ((object)purlin == null)
                {
                    return;
                }

                Line3 edge = (rafter.parentCrease.FindParent(typeof(BaseRoofSection)) as BaseRoofSection).SectionProperties.Data.ReferenceEdge;
                Vector3 direction = edge.p2 - edge.p1;
                // The edge direction is turned 90 degrees counterclockwise in plan. For an edge
                // from (0,0) to (4,0), the normal is (0,1,0). With GroundDist 0.3 and Size.x 0.12,
                // the plane point becomes (0,0.42) and its normal (0,-1,0).
                Vector3 normal = Vector3.Normalize(new Vector3(-direction.y, direction.x, 0));
                plane.Point = edge.p1 + normal * (purlin.GroundDist+purlin.Size.x);
                // The plane point is moved to the axis height so the plane passes through the tie
                // piece's level.
                plane.Point.z = axis.Org.z;
                plane.Normal = normal*-1;
            }
            catch (Exception ee)
            {
                Logging.Log(this, ee);
            }
        }

        /// <summary>
        /// Adds rays for one tie piece across a crease piece. The piece's base axis is lifted to
        /// the tie's top height and cut by two bounding planes, normally taken from the rafters on
        /// each side. The resulting segment is offset according to the alignment and tagged with a
        /// TiePieceInfo. Nothing is added if both rafter planes are missing, the segment is too
        /// short, or a fallback-ended segment meets an existing ray.
        /// </summary>
        private void AddTiePieceRays(CreasePiece area, TiePiece tiePiece, ref RayXYZArray rays)
        {
            try
            {
                double width = tiePiece.Width;
                // Heights are global. For example, support height 2.0, level 0.5 and tie height
                // 0.2 give a support height of 2.5 and a top of 2.7.
                double d_SupportHeight = tiePiece.SupportHeight + roof.GetLevelZ(); ;
                double d_topZ = d_SupportHeight + tiePiece.Height;
                PlanePN pn = area.GetPlane(area.mRafters1, d_topZ, d_SupportHeight, tiePiece);
                PlanePN pn2 = area.GetPlane(area.mRafters2, d_topZ, d_SupportHeight, tiePiece);
                if ((object)pn == null && (object)pn2 == null)
                {
                    return;
                }
                RayXYZ rXYZ = new RayXYZ(area.mBaseAxis);
                rXYZ.Org.z = d_topZ;
                // This is recorded before the fallbacks fill the gaps, so the overlap test below
                // knows that one end did not come from a rafter.
                bool missingPlane = (object)pn == null || (object)pn2 == null;
                if ((object)pn == null)
                {
                    pn = area.GetPlane(true, d_topZ, d_SupportHeight, roof.GetLevelZ());
                }
                if ((object)pn2 == null)
                {
                    pn2 = area.GetPlane(false, d_topZ, d_SupportHeight, roof.GetLevelZ());
                }
                // As a last resort, each missing plane is set perpendicular to the base axis. pn
                // faces back through the axis origin and pn2 faces forward through its end, so the
                // segment then spans the whole axis.
                if ((object)pn == null)
                {
                    pn = new PlanePN(rXYZ.Org, Vector3.Normalize(rXYZ.Dir * -1.0));
                }
                if ((object)pn2 == null)
                {
                    pn2 = new PlanePN(rXYZ.Org + rXYZ.Dir, Vector3.Normalize(rXYZ.Dir * 1.0));
                }
                // A plane without a tag borrows the Tag of the first rafter on its side. This
                // gives the purlin adjustment and the width averaging a RafterBeamInfo to work
                // with.
                if ((object)pn.Tag == null && (object)area.mRafters1 != null && area.mRafters1.Count > 0)
                {
                    pn.Tag = area.mRafters1.Item(0).Tag;
                }
                if ((object)pn2.Tag == null && (object)area.mRafters2 != null && area.mRafters2.Count > 0)
                {
                    pn2.Tag = area.mRafters2.Item(0).Tag;
                }

                if (tiePiece.Location == eTiePieceLocation.eBetween)
                {
                    ab.RafterBeamInfo rd1 = pn.Tag as ab.RafterBeamInfo;
                    ab.RafterBeamInfo rd2 = pn2.Tag as ab.RafterBeamInfo;

                    AdjustPlaneToPurlin(true, rd1, tiePiece, rXYZ, ref pn);
                    AdjustPlaneToPurlin(true, rd2, tiePiece, rXYZ, ref pn2);
                }

                // The segment's end points are where the raised base axis meets the two planes.
                Vector3 pp1 = rXYZ.InterSection(pn);
                Vector3 pp2 = rXYZ.InterSection(pn2);
                
               
                ab.RafterBeamInfo mRafter = pn.Tag as ab.RafterBeamInfo;
                if (mRafter == null)
                {
                    mRafter = pn2.Tag as ab.RafterBeamInfo;
                }
                if (mRafter != null)
                {
                    try
                    {
                        // The offset width becomes the mean of the tie width and the rafter width.
                        // For example, 0.08 and 0.12 give 0.10. If this fails, the tie width is
                        // kept.
                        width = 0.5 * (width + mRafter.parentBeam.NcBeamProperties.Width);
                    }
                    catch
                    {
                    }

                }

                rXYZ = new RayXYZ(true, pp1, pp2);
                // Segments 0.1 or shorter are discarded.
                if (rXYZ.Dir.Length > 0.1)
                {
                    bool intersects = false;
                    if (missingPlane)
                    {
                        // The overlap test runs only for segments with a fallback end. Meeting any
                        // existing ray within 0.02 suppresses the new one.
                        foreach (RayXYZ rXYZ2 in rays.Rays)
                        {
                            if (RayXYZ.InterSectionTwoLines(rXYZ, rXYZ2, 0.02) != null)
                            {
                                intersects = true;
                                break;
                            }
                        }
                    }
                    if (!intersects)
                    {
                        // Middle keeps the segment on the axis. Left shifts it by +width along the
                        // area plane normal, and the default case shifts it by -width.
                        // Double-sided adds two rays at plus and minus width, whose TiePieceInfo
                        // objects point to each other through neighBour.
                        switch (tiePiece.Alignment)
                        {
                            case eTiePieceAlignment.eMiddle:
                                rXYZ.Tag = new ab.TiePieceInfo(tiePiece, pn, pn2);
                                rays.Add(rXYZ);
                                break;

                            case eTiePieceAlignment.eLeft:
                                rXYZ.Org += area.mPlane.Normal * width;
                                rXYZ.Tag = new ab.TiePieceInfo(tiePiece, pn, pn2);
                                rays.Add(rXYZ);
                                break;

                            case eTiePieceAlignment.eDoubleSided:
                                {
                                    RayXYZ rXYZ3 = new RayXYZ(rXYZ);
                                    rXYZ3.Org += area.mPlane.Normal * width;
                                    rXYZ.Org -= area.mPlane.Normal * width;
                                    ab.TiePieceInfo k1 = new ab.TiePieceInfo(tiePiece, pn, pn2);
                                    ab.TiePieceInfo k2 = new ab.TiePieceInfo(tiePiece, pn, pn2);
                                    rXYZ.Tag = k1;
                                    rays.Add(rXYZ);
                                    rXYZ3.Tag = k2;
                                    rays.Add(rXYZ3);
                                    k1.neighBour = k2;
                                    k2.neighBour = k1;
                                    break;
                                }

                            default:
                                rXYZ.Org -= area.mPlane.Normal * width;
                                rXYZ.Tag = new ab.TiePieceInfo(tiePiece, pn, pn2);
                                rays.Add(rXYZ);
                                break;
                        }
                    }
                }
            }
            catch (Exception ee)
            {
                Logging.Log(this, ee);
            }
        }

        /// <summary>
        /// Finds the rafters on either side of a hole between minX and maxX, and the clear gaps
        /// from the hole edges to their faces. Only rays with Dir.x near zero (running along local
        /// y) are tested, in list order, so they are the nearest neighbours only when the list is
        /// ordered by increasing x. For example, with width 0.1, minX 1.0, maxX 1.8 and rafters at
        /// x 0.6, 1.2 and 2.0, left is the 0.6 ray with a gap of 0.35 and right is the 2.0 ray with
        /// a gap of 0.15.
        /// </summary>
        private void FindNeighbourRafters(double width, RayXYZArray rafters, double minX, double maxX, out RayXYZ left, out RayXYZ right, out double leftGap, out double rightGap)
        {
            leftGap = 0.0;
            rightGap = 0.0;
            left = null;
            right = null;
            for (int i = 0; i < rafters.Rays.Count; i++)
            {
                RayXYZ ray = rafters.Rays[i] as RayXYZ;
                if (Math.Abs(ray.Dir.x) <= 0.0001)
                {
                    // The left neighbour is the entry just before the first ray whose right face
                    // lies past minX. The i > 0 test leaves left null when that ray is first in
                    // the list.
                    double edgeX = ray.Org.x + (0.5 * width) - 1E-08;
                    if (((left == null) && (edgeX > minX)) && (i > 0))
                    {
                        left = rafters.Rays[i - 1] as RayXYZ;
                    }
                    // The first ray whose left face lies past maxX becomes the right neighbour and
                    // ends the scan. The 1E-08 nudges let faces that touch the hole edge count.
                    edgeX = (ray.Org.x - (0.5 * width)) + 1E-08;
                    if ((right == null) && (edgeX > maxX))
                    {
                        right = ray;
                        break;
                    }
                }
            }
            if (left != null)
            {
                // Gaps are clamped at zero, and anything below 1E-06 is treated as zero so
                // rounding noise does not extend the trimmers.
                leftGap = Math.Max((double)0.0, (double)(minX - (left.Org.x + (0.5 * width))));
            }
            if (right != null)
            {
                rightGap = Math.Max((double)0.0, (double)((right.Org.x - (0.5 * width)) - maxX));
            }
            if (leftGap < 1E-06)
            {
                leftGap = 0.0;
            }
            if (rightGap < 1E-06)
            {
                rightGap = 0.0;
            }
        }

        /// <summary>
        /// A missing trimmer can be created, so null gives true. An existing one flagged as
        /// geometrically manual must not be regenerated.
        /// </summary>
        private bool IsTrimmerRegenerable(BeamTrimmerJoint trimmer)
        {

            if ((object)trimmer == null)
            {
                return true;
            }
            if (trimmer.IsManuel(ComponentManuelFlags.geometrical))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Brings an existing manual node back into the local frame by applying its matrix times
        /// the inverse. The later transform by the crease matrix then restores its global position.
        /// The node object itself is changed and returned. null is returned if the transform
        /// throws.
        /// </summary>
        private NcNode ReuseManualNode(Matrix34 inverse, RayXYZ ray, NcNode node)
        {
            try
            {
                node.TransformCoordinates(true, node.Matrix * inverse);
                return node;
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// Creates the trimmer joists and packing pieces around one chimney hole for one tie-piece
        /// layer and appends their rays to result. The hole's Tag must be a ChimneyReplacementTag.
        /// Sizes come from the chimney's tie-piece replacement settings or the layer's tie piece.
        /// Top and bottom trimmers span the hole in x out to the neighbouring rafters, and packing
        /// pieces run in y beside the hole. Existing joints are matched by layer and position, and
        /// each side is either regenerated or reused as a manual node.
        /// </summary>
        private void CreateChimneyTrimmers(Matrix34 matrix, Poly3 hole, int layer, RayXYZArray rafters, ref RayXYZArray result)
        {
            try
            {
                Matrix34 inverse = Matrix34.Invert(matrix);
                ChimneyReplacementTag tag = hole.Tag as ChimneyReplacementTag;
                TimberReplacementProperties replacement = null;
                // The loop does not stop at a match, so the last tie-piece replacement in the list
                // wins. If there is none, the method returns before building anything.
                foreach (BaseProperties prop in tag.chimney.Properties)
                {
                    TimberReplacementProperties timberProps = prop as TimberReplacementProperties;
                    if ((timberProps != null) && (timberProps.Type == eReplacementTypes.TiePiece))
                    {
                        replacement = timberProps;
                    }
                }
                Crease data = tag.crease.CreaseProperties.Data;
                double trimmerWidth = data.Rafter.Width;
                double trimmerHeight = data.Rafter.Height;
                double packingWidth = data.Rafter.Width;
                double packingHeight = data.Rafter.Height;
                if ((object)replacement != null)
                {
                    trimmerWidth = replacement.TrimmerJoistWidth;
                    if (!replacement.TrimmerJoistRafterHeight)
                    {
                        trimmerHeight = replacement.TrimmerJoistHeight;
                    }
                    packingWidth = replacement.PackedPieceWidth;
                    if (!replacement.PackedPieceRafterHeight)
                    {
                        packingHeight = replacement.PackedPieceHeight;
                    }
                }
                else
                {
                    return;
                }
                // The loop above keeps only TiePiece replacements. So whenever the crease has tie
                // pieces, all four sizes come from the tie piece at this layer index, which must
                // be in range.
                if ((replacement.Type == eReplacementTypes.TiePiece) && (data.TiePieces.Count > 0))
                {
                    trimmerWidth = data.TiePieces[layer].Width;
                    trimmerHeight = data.TiePieces[layer].Height;
                    packingWidth = data.TiePieces[layer].Width;
                    packingHeight = data.TiePieces[layer].Height;
                }
                BaseChimney chimney = tag.chimney;
                BaseObjectCollList trimmers = tag.crease.FindChildren(typeof(BeamTrimmerJoint), true);
                BeamTrimmerJoint topJoint = null;
                BeamTrimmerJoint bottomJoint = null;
                BeamTrimmerJoint leftJoint = null;
                BeamTrimmerJoint rightJoint = null;
                foreach (BeamTrimmerJoint trimmer in trimmers)
                {
                    // Existing joints are matched through the Position attribute values that
                    // AddTrimmerAttributes writes. A later joint with the same position replaces
                    // an earlier one.
                    if ((trimmer.HasReferenceToReplacement(chimney) && trimmer.IsTiePieceTrimmer) && (trimmer.TiePieceLayerIndex == layer))
                    {
                        if (trimmer.Bough.Attributes.Find("Position").mVal == "Top")
                        {
                            topJoint = trimmer;
                        }
                        else if (trimmer.Bough.Attributes.Find("Position").mVal == "Btm")
                        {
                            bottomJoint = trimmer;
                        }
                        else if (trimmer.Bough.Attributes.Find("Position").mVal == "Lft")
                        {
                            leftJoint = trimmer;
                        }
                        else if (trimmer.Bough.Attributes.Find("Position").mVal == "Rgt")
                        {
                            rightJoint = trimmer;
                        }
                    }
                }
                // New nodes are created under a logical root node in a fresh tree.
                NcNode root = new NcTree().Root.CreateLogicalNode("replacement");
                string jstString = ResourceHelper.GetString("strTrimmerJoist");
                string packingString = ResourceHelper.GetString("strPackingPiece");
                Vector2 trimmerSize = new Vector2(trimmerWidth, trimmerHeight);
                Vector2 packingSize = new Vector2(packingWidth, packingHeight);
                BBox3 bBox = hole.GetBBox();
                RayXYZ rxlLft, rxlRgt;
                double dLft, dRgt;
                // The trimmer width is used as the rafter width for the neighbour search.
                this.FindNeighbourRafters(trimmerWidth, rafters, bBox.min.x, bBox.max.x, out rxlLft, out rxlRgt, out dLft, out dRgt);
                RayXYZ rXYZ1 = null;
                RayXYZ rXYZ2 = null;
                double x_start = bBox.min.x;
                double length = bBox.Width;
                // The trimmers are extended to the neighbours' faces. With the hole at x 1.0 to
                // 1.8, dLft 0.35 and dRgt 0.15, x_start becomes 0.65 and the length 1.3, so the
                // trimmer ends at 1.95.
                if (rxlLft != null && dLft > 0.00001)
                {
                    x_start -= dLft;
                    length += dLft;
                }
                if (rxlRgt != null && dRgt > 0.00001)
                {
                    length += dRgt;
                }
                var tj = new TrimmerInfo(eTrimmerLocation.top, tag.crease, tag.chimney, topJoint, layer);
                var btmj = new TrimmerInfo(eTrimmerLocation.bottom, tag.crease, tag.chimney, bottomJoint, layer);
                var lftj = new TrimmerInfo(eTrimmerLocation.left, tag.crease, tag.chimney, leftJoint, layer);
                var rgtj = new TrimmerInfo(eTrimmerLocation.right, tag.crease, tag.chimney, rightJoint, layer);
                // Each trimmer's centreline is inset by half its width from the hole's y edge, so
                // its outer face lies on that edge.
                rXYZ1 = new RayXYZ(false, new Vector3(x_start, bBox.max.y - (0.5 * trimmerWidth), 0), new Vector3(length, 0, 0),tj );
                rXYZ2 = new RayXYZ(false, new Vector3(x_start, bBox.min.y + (0.5 * trimmerWidth), 0), new Vector3(length, 0, 0),btmj );
                RayXYZ rXYZ3 = null;
                RayXYZ rXYZ4 = null;
                // The packing spans the hole depth minus two packing widths, starting one packing
                // width above min y. For example, a depth of 1.0 and a width of 0.1 give a length
                // of 0.8. Packing is made only when this exceeds 0.1.
                double packingLength = bBox.Depth - (2 * packingWidth);
                double packingY = bBox.min.y + packingWidth;
                if (packingLength > 0.1)
                {
                    // A packing piece is placed only when the gap to the neighbouring rafter is
                    // wider than the piece. It is centred just outside the hole edge.
                    if (dLft > packingWidth)
                    {
                        rXYZ3 = new RayXYZ(false, new Vector3((bBox.min.x - (0.5 * packingWidth)), packingY, 0), new Vector3(0, packingLength, 0), lftj);
                    }
                    if (dRgt > packingWidth)
                    {
                        rXYZ4 = new RayXYZ(false, new Vector3((bBox.max.x + (0.5 * packingWidth)), packingY, 0), new Vector3(0, packingLength, 0), rgtj);
                    }
                }
                NcNode topNode = null;
                NcNode bottomNode = null;
                NcNode leftNode = null;
                NcNode rightNode = null;

                // A side is regenerated when neither the replacement setting nor the existing
                // joint marks it as manual. A manual side with an existing joint reuses that
                // joint's node. In any other case the side gets no node and is left out.
                if (!replacement.GeometricManuelTop && this.IsTrimmerRegenerable(topJoint))
                {
                    topNode = this.MakeNcNode(jstString, root, rXYZ1, trimmerSize, 10023);
                    if (topNode != null)
                    {
                        this.AddTrimmerAttributes(topNode, layer, "Top");
                    }
                }
                else if ((replacement.GeometricManuelTop && (topJoint != null)))
                {
                    topNode = this.ReuseManualNode(inverse, rXYZ1, topJoint.Bough);
                }
                if (!replacement.GeometricManuelBtm && this.IsTrimmerRegenerable(bottomJoint))
                {
                    bottomNode = this.MakeNcNode(jstString, root, rXYZ2, trimmerSize, 10023);
                    if (bottomNode != null)
                    {
                        this.AddTrimmerAttributes(bottomNode, layer, "Btm");
                    }
                }
                else if ((replacement.GeometricManuelBtm && (bottomJoint != null)))
                {
                    bottomNode = this.ReuseManualNode(inverse, rXYZ2, bottomJoint.Bough);
                }
                if (!replacement.GeometricManuelLft && this.IsTrimmerRegenerable(leftJoint))
                {
                    leftNode = this.MakeNcNode(packingString, root, rXYZ3, packingSize, 10022);
                    if (leftNode != null)
                    {
                        this.AddTrimmerAttributes(leftNode, layer, "Lft");
                    }
                }
                else if ((replacement.GeometricManuelLft && (leftJoint != null)))
                {
                    leftNode = this.ReuseManualNode(inverse, rXYZ3, leftJoint.Bough);
                }
                if (!replacement.GeometricManuelRgt && this.IsTrimmerRegenerable(rightJoint))
                {
                    rightNode = this.MakeNcNode(packingString, root, rXYZ4, packingSize, 10022);
                    if (rightNode != null)
                    {
                        this.AddTrimmerAttributes(rightNode, layer, "Rgt");
                    }
                }
                else if ((replacement.GeometricManuelRgt && (rightJoint != null)))
                {
                    rightNode = this.ReuseManualNode(inverse, rXYZ4, rightJoint.Bough);
                }
                // Only the sides that produced a node go on to the transform and the result.
                NcBaseObjCollection objs = new NcBaseObjCollection();
                if ((object)topNode != null)
                {
                    objs.Add(topNode);
                }
                if ((object)bottomNode != null)
                {
                    objs.Add(bottomNode);
                }
                if ((object)leftNode != null)
                {
                    objs.Add(leftNode);
                }
                if ((object)rightNode != null)
                {
                    objs.Add(rightNode);
                }

                foreach (NcNode node in objs)
                {

                    // Nodes are moved from the crease-local frame into global coordinates through
                    // the crease matrix.
                    Matrix34 nodeMatrix = node.Matrix * matrix;
                    node.TransformCoordinates(true, nodeMatrix);

                    RayXYZ rXYZ5 = node.Tag as RayXYZ;

                    if (rXYZ5 != null)
                    {
                        // The tag is saved and put back on the transformed ray, so the TrimmerInfo
                        // stays attached to the global copy.
                        object oldTag = rXYZ5.Tag;

                        RayXYZ rXYZ6 = RayXYZ.TransCoordinates(rXYZ5, matrix);
                        rXYZ6.Tag = oldTag;
                        node.Tag = rXYZ6;
                    }
                }
                // Each TrimmerInfo is linked to its final node before its ray is added to result.
                foreach (NcNode node in objs)
                {
                    RayXYZ rXYZ7 = node.Tag as RayXYZ;
                    (rXYZ7.Tag as TrimmerInfo).ncNode = node;
                    result.Add(rXYZ7);
                }
            }
            catch (Exception ee)
            {
                Logging.Log(this, ee);
            }
        }
        /// <summary>
        /// Writes the layer and position that CreateChimneyTrimmers reads back to match existing
        /// joints. A failure is logged and the node is left with whatever attributes were added.
        /// </summary>
        private void AddTrimmerAttributes(NcNode node, int layer, string position)
        {
            try
            {
                node.Attributes.Add(new NcAttribute("TiePieceLayer", layer.ToString(), false));
                node.Attributes.Add(new NcAttribute("Position", position, false));
            }
            catch (Exception ee)
            {
                Logging.Log(this, ee);
            }
        }

        /// <summary>
        /// When the section group has chimney replacement holes, tie-piece rays are bucketed by
        /// template, and each bucket is trimmed against the holes at its top height. tiePieces is
        /// then rebuilt from the surviving rays. Rays without a TiePieceInfo are not carried into
        /// the rebuilt array. Without holes, nothing changes.
        /// </summary>
        private void SplitTiePiecesAtChimneys(ab.SectionPair group, ref RayXYZArray tiePieces, ref RayXYZArray trimmers)
        {
            Poly3List chimneyReplacementHoles = group.GetChimneyReplacementHoles();
            if (chimneyReplacementHoles.Count >= 1)
            {
                List<RayXYZArray> list = new List<RayXYZArray>();
                TiePieceCollection ties = new TiePieceCollection();
                foreach (RayXYZ ray in tiePieces.Rays)
                {
                    ab.TiePieceInfo tieInfo = ray.Tag as ab.TiePieceInfo;
                    if (tieInfo != null)
                    {
                        // ties and list are kept in step, so index i names both a template and its
                        // bucket of rays.
                        int index = ties.IndexOf(tieInfo.tiePieceTemplate);
                        if (index >= 0)
                        {
                            list[index].Add(ray);
                        }
                        else
                        {
                            ties.Add(tieInfo.tiePieceTemplate);
                            RayXYZArray layerRays = new RayXYZArray();
                            layerRays.Add(ray);
                            list.Add(layerRays);
                        }
                    }
                }
                RayXYZArray array = new RayXYZArray();
                for (int i = 0; i < list.Count; i++)
                {
                    // The top height is worked out as in AddTiePieceRays: support height plus roof
                    // level plus tie height.
                    double dz = ties[i].SupportHeight + this.roof.GetLevelZ() + ties[i].Height;
                    // Every template type except ridge straps is passed as an envelope.
                    bool isEnvelope = !(ties[i].Type == eTiePieceType.eRidgeStraps);

                    this.TiePieceRuleOutPartOnCrease(isEnvelope, chimneyReplacementHoles, group, dz, i, list[i], ref trimmers);
                    // Buckets left empty by the trimming add nothing to the rebuilt array.
                    if (list[i].Count > 0)
                    {
                        array.AddRange(list[i]);
                    }
                }
                tiePieces = array;
            }
        }
        #endregion
    }
}
