/*
 * Extends a section pair with extra sections and builds crease pieces that group the rafters of
 * the sections along section 1's reference edge. CreateRafterPairs takes each section-1 rafter ray
 * that is perpendicular to that edge and pairs it with section-2 rays lying in the same plane.
 * RafterComputeAxisArray instead collects the corner positions of all roof surfaces along the edge
 * and attaches the rafters found at those positions. Sections added through AddExtSection take
 * part in both routes, and both routes need mSec1 and mSec2 to be set.
 */
using System;
using System.Collections.Generic;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyMath.Geo2D;
using FenviVan.MelvaTix.IxreTia.SectionPair;
using Torvolio.CyRoof;

namespace ab
{
    internal class ExtendedSectionPair : SectionPair
    {
        /// <summary>
        /// Items are cast to BaseRoofSection wherever they are read.
        /// </summary>
        public Torvolio.CyCore.Collections.BaseObjectCollList mExtSections = new Torvolio.CyCore.Collections.BaseObjectCollList();
        public ExtendedSectionPair(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s1, FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s2) : base(s1, s2)
        {
        }
        public void AddExtSection(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection sec)
        {
            mExtSections.Add(sec);
        }
        /// <summary>
        /// The positions along section 1's reference edge where the roof surfaces (given in the edge's frame) have
        /// corners, in world coordinates, one per position within 1 mm, in the order along the edge.
        /// </summary>
        private FenviVan.MelvaTix.IxreTia.InversionPosPointArray CreateSeperateVectors(Torvolio.CyMath.Matrix34 m, Torvolio.CyMath.Collections.Poly3List surfs2d)
        {
            var xs = new List<double>();
            foreach (var surface in surfs2d)
                foreach (var p in surface.Points)
                    if (!xs.Exists(x => Math.Abs(x - p.x) < 0.001))
                        xs.Add(p.x);
            xs.Sort();
            var positions = new FenviVan.MelvaTix.IxreTia.InversionPosPointArray(null);
            foreach (var x in xs)
                positions.Add(new FenviVan.MelvaTix.IxreTia.InversionPosPoint(m.MultPoint(new Torvolio.CyMath.Vector3(x, 0.0, 0.0))));
            return positions;
        }
        /// <summary>
        /// Adds the rafter rays of sec and gives every position lying in a rafter's plane across refSec's reference
        /// edge a crease piece holding that rafter (as its section 1 rafter when sec is section 1, else section 2).
        /// </summary>
        private void RafterComputeAxisArrayOneSection(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection refSec, FenviVan.MelvaTix.Elements.Roof.BaseRoofSection sec, FenviVan.MelvaTix.IxreTia.InversionPosPointArray positions, ref Torvolio.CyNcStruct.Lib3D.RayXYZArray rafterRays)
        {
            var sectionRays = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
            // The two-argument overload supplies the rays of sec alone; they are appended to the
            // caller's list and tested against every position.
            RafterComputeAxisArrayOneSection(sec, ref sectionRays);
            rafterRays.AddRange(sectionRays);
            var edge = refSec.SectionProperties.Data.ReferenceEdge;
            var dir = Torvolio.CyMath.Vector3.Normalize(edge.p2 - edge.p1);
            foreach (RayXYZ r in sectionRays.Rays)
            {
                foreach (FenviVan.MelvaTix.IxreTia.InversionPosPoint position in positions)
                {
                    // A position matches when its plumb lambda on the line through the ray origin
                    // along the edge direction is below 0.001 in size. The first matching ray
                    // creates the piece, and later rays from any section share it.
                    if (Math.Abs(Torvolio.CyMath.Vector3.GetLambdaPlumb(r.Org, r.Org + dir, position.mPos)) >= 0.001)
                        continue;
                    if (position.mPair == null)
                        position.mPair = new FenviVan.MelvaTix.IxreTia.CreasePiece(this, r.Org, dir);
                    // A reference comparison with mSec1 picks the side, whichever ray list the
                    // caller passed.
                    if (sec == mSec1)
                        position.mPair.mRafters1.Add(r);
                    else
                        position.mPair.mRafters2.Add(r);
                }
            }
        }
        protected void RafterComputeAxisArrayOneSectionEx(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection currSec, ref Torvolio.CyNcStruct.Lib3D.RayXYZArray rafterRays)
        {
            RafterComputeAxisArrayOneSection(currSec, ref rafterRays);
            if (mExtSections != null && mExtSections.Count > 0)
            {
                var l = currSec.SectionProperties.Data.ReferenceEdge;
                var v1 = Torvolio.CyMath.Vector3.Normalize(l.p2 - l.p1);
                foreach (FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s in mExtSections)
                {
                    var m = s.SectionProperties.Data.ReferenceEdge;
                    var v2 = Torvolio.CyMath.Vector3.Normalize(m.p2 - m.p1);
                    var d = v1.DotProduct(v2);
                    // Extra sections join only when their edge points the same way: 1 - cos θ ≤
                    // 0.0017 allows about 3.3 degrees, and an opposite edge with cos near -1 is
                    // skipped.
                    if (Torvolio.CyMath.Util.Abs(1 - d) > 0.0017)
                        continue;
                    RafterComputeAxisArrayOneSection(s, ref rafterRays);
                }
            }
        }
        public override FenviVan.MelvaTix.IxreTia.CreasePieceArray CreateRafterPairs()
        {
            // Also the tolerance for finding an existing piece and for plane membership.
            double lambdaEps = 0.001;//0.1cm
            var rPairs = new FenviVan.MelvaTix.IxreTia.CreasePieceArray();
            Torvolio.CyNcStruct.Lib3D.RayXYZArray rafterRays1 = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
            Torvolio.CyNcStruct.Lib3D.RayXYZArray rafterRays2 = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
            RafterComputeAxisArrayOneSectionEx(mSec1, ref rafterRays1);
            RafterComputeAxisArrayOneSectionEx(mSec2, ref rafterRays2);
            var l1 = mSec1.SectionProperties.Data.ReferenceEdge;
            var l2 = mSec2.SectionProperties.Data.ReferenceEdge;
            var l1v = Torvolio.CyMath.Vector3.Normalize(l1.p2 - l1.p1);
            foreach (RayXYZ r in rafterRays1.Rays)
            {
                var rv = Torvolio.CyMath.Vector3.Normalize(r.Dir);
                var d = l1v.DotProduct(rv);
                // Only rays within about 0.1 degree of perpendicular to section 1's edge take part
                // (|cos| ≤ 0.0017).
                if (Torvolio.CyMath.Util.Abs(d) > 0.0017)
                    continue;
                // A ray near an existing piece joins it on side 1 and is not matched against
                // section 2 again.
                var rp = rPairs.Find(r.Org, lambdaEps);
                Torvolio.CyMath.Vector3 rpo, rpn;
                if (rp == null)
                {
                    rp = new FenviVan.MelvaTix.IxreTia.CreasePiece(this, r.Org, l1v);
                    var o1 = l1.PerpendicularPoint(r.Org);
                    var o2 = l2.PerpendicularPoint(r.Org);
                    // The base axis runs from the ray origin's perpendicular foot on section 1's
                    // edge to its foot on section 2's edge.
                    rp.mBaseAxis = new RayXYZ(true, o1, o2);
                    rp.mRafters1.Add(r);
                    rPairs.Add(rp);
                }
                else
                {
                    rp.mRafters1.Add(r);
                    continue;
                }
                rpo = rp.mPlane.Point;
                rpn = rpo + rp.mPlane.Normal;
                foreach (RayXYZ r2 in rafterRays2.Rays)
                {
                    var rv2 = Torvolio.CyMath.Vector3.Normalize(r2.Dir);
                    var d2 = l1v.DotProduct(rv2);
                    if (Torvolio.CyMath.Util.Abs(d2) > 0.0017)
                        continue;
                    // A section-2 ray that passes the same perpendicularity test joins when its
                    // origin lies within lambdaEps of the piece's plane.
                    var lpl = Torvolio.CyMath.Vector3.GetLambdaPlumb(rpo, rpn, r2.Org);
                    if (Torvolio.CyMath.Util.Abs(lpl) >= lambdaEps)
                        continue;
                    rp.mRafters2.Add(r2);
                }
                // Removal happens only after the enumeration of rafterRays2 has finished, and it
                // stops a matched ray from joining a later piece.
                foreach (RayXYZ r3 in rp.mRafters2.Rays)
                {
                    rafterRays2.Rays.Remove(r3);
                }
            }
            return rPairs;
        }
        public FenviVan.MelvaTix.IxreTia.CreasePieceArray RafterComputeAxisArray()
        {
            var l1 = mSec1.SectionProperties.Data.ReferenceEdge;
            var l2 = mSec2.SectionProperties.Data.ReferenceEdge;
            // m maps the edge frame to world and mInv maps surfaces into that frame, so the x
            // values gathered later are positions along section 1's edge.
            Torvolio.CyMath.Matrix34 m = Torvolio.CyMath.Matrix34.FromTwoPoints(new Torvolio.CyMath.Vector3(l1.p1), new Torvolio.CyMath.Vector3(l1.p2));
            Torvolio.CyMath.Matrix34 mInv = Torvolio.CyMath.Matrix34.Invert(m);
            var surfs2d = new Torvolio.CyMath.Collections.Poly3List();
            GetRoofSurfaces(mInv, mSec1, surfs2d);
            GetRoofSurfaces(mInv, mSec2, surfs2d);
            foreach (var x in mExtSections)
            {
                var b1 = x as FenviVan.MelvaTix.Elements.Roof.BaseRoofSection;
                GetRoofSurfaces(mInv, b1, surfs2d);
            }
            var rPairs = CreateSeperateVectors(m, surfs2d);
            var resPurlinPairs = new FenviVan.MelvaTix.IxreTia.CreasePieceArray();
            if (rPairs == null)
                return resPurlinPairs;
            var rafterRays1 = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
            var rafterRays2 = new Torvolio.CyNcStruct.Lib3D.RayXYZArray();
            RafterComputeAxisArrayOneSection(mSec1, mSec1, rPairs, ref rafterRays1);
            RafterComputeAxisArrayOneSection(mSec1, mSec2, rPairs, ref rafterRays2);
            var v1 = Torvolio.CyMath.Vector3.Normalize(l1.p2 - l1.p1);
            foreach (var x in mExtSections)
            {
                var b1 = x as FenviVan.MelvaTix.Elements.Roof.BaseRoofSection;
                var l = b1.SectionProperties.Data.ReferenceEdge;
                var v2 = Torvolio.CyMath.Vector3.Normalize(l.p2 - l.p1);
                // An extra section whose edge points against section 1 (cos below -0.1) collects
                // into the second ray list; all others, perpendicular ones included, collect into
                // the first.
                if (Torvolio.CyMath.Vector3.DotProduct(v1, v2) < -0.1)
                {
                    RafterComputeAxisArrayOneSection(b1, b1, rPairs, ref rafterRays2);
                }
                else {
                    RafterComputeAxisArrayOneSection(b1, b1, rPairs, ref rafterRays1);
                }
            }

            var l1v = Torvolio.CyMath.Vector3.Normalize(new Torvolio.CyMath.Vector3 (l1.p2 - l1.p1));
            foreach (FenviVan.MelvaTix.IxreTia.InversionPosPoint rp in rPairs)
            {
                if (rp.mPair == null)
                {
                    continue;
                }
                var o1 = l1.PerpendicularPoint(rp.mPair.mPlane.Point);
                var o2 = l2.PerpendicularPoint(rp.mPair.mPlane.Point);
                rp.mPair.mBaseAxis = new RayXYZ(true, o1, o2);
                // Each returned piece gets section 1's edge direction as its plane normal; pieces
                // come out in the sorted order of positions along the edge.
                rp.mPair.mPlane.Normal = l1v;
                resPurlinPairs.Add(rp.mPair);
            }
            return resPurlinPairs;
        }
    }
}
