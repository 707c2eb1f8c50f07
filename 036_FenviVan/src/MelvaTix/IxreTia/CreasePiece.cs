/*
 * Gathers the rafter axes of one crease piece and derives tie-piece templates and cutting planes
 * from them. A CreasePiece keeps a plane, two rafter lists and the section pair it belongs to.
 * GetRafters merges the two lists. GetTiePieceTemplates walks the merged rafters and collects the
 * tie pieces of their creases and the ridge straps of their sections, skipping overlapping
 * entries. One GetPlane overload builds a plane from the first rafter that spans a height band.
 * The other builds one from the creases of one of the parent's two sections. CreasePieceArray is a
 * typed list of pieces that can pool their rafters and look up a piece by a tolerance test.
 */
using System;
using System.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyRoof;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia
{
    class CreasePiece
    {
        /// <summary>
        /// Owning section pair; GetPlane(bool, ...) reads its mSec1 or mSec2.
        /// </summary>
        public ab.SectionPair mParent;
        /// <summary>
        /// Crease plane, used as the first factor of the cross product in GetPlane and as the
        /// reference for CreasePieceArray.Find.
        /// </summary>
        public PlanePN mPlane;
        public RayXYZ mBaseAxis;
        /// <summary>
        /// Two rafter lists; GetRafters returns mRafters1 first, then mRafters2.
        /// </summary>
        public RayXYZArray mRafters1 = new RayXYZArray();
        public RayXYZArray mRafters2 = new RayXYZArray();

        public CreasePiece(ab.SectionPair parent, Vector3 planePoint, Vector3 planeDir)
        {
            mParent = parent;
            mPlane = new PlanePN(planePoint, planeDir);
        }

        /// <summary>
        /// Appends to the caller's array instead of replacing it, so earlier entries stay;
        /// CreasePieceArray.GetRafters relies on this to pool rafters across pieces.
        /// </summary>
        public void GetRafters(ref RayXYZArray rafters)
        {
            rafters.AddRange(mRafters1);
            rafters.AddRange(mRafters2);
        }

        /// <summary>
        /// Treats templ as already present when both it and an existing piece are ridge straps, so
        /// at most one ridge-strap entry is kept. It is also present when an existing piece's
        /// mid-height lies strictly inside templ's band. Example: existing SupportHeight 2.0,
        /// Height 0.2 gives a mid-height of 2.1; templ SupportHeight 2.0, Height 0.3 spans (2.0,
        /// 2.3), so it counts as a duplicate. An empty collection gives false.
        /// </summary>
        bool TiePieceExists(TiePiece templ, TiePieceCollection existingPieces)
        {
            foreach (TiePiece t in existingPieces)
            {
                if (templ.Type == eTiePieceType.eRidgeStraps && t.Type == eTiePieceType.eRidgeStraps)
                    return true;
                double top = t.SupportHeight + 0.5 * t.Height;
                if (top > templ.SupportHeight && top < templ.SupportHeight + templ.Height)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// The first template found wins, so order follows the rafters as GetRafters returns them.
        /// Rafters without a RafterBeamInfo tag or parent crease add nothing. On an exception the
        /// stack trace is logged and whatever was collected so far is returned.
        /// </summary>
        public TiePieceCollection GetTiePieceTemplates()
        {
            TiePieceCollection all = new TiePieceCollection();
            try
            {
                RayXYZArray rafters = new RayXYZArray();
                GetRafters(ref rafters);
                foreach (object o in rafters.Rays)
                {
                    RayXYZ ray = o as RayXYZ;
                    ab.RafterBeamInfo bri = ray.Tag as ab.RafterBeamInfo;
                    if (bri != null && bri.parentCrease != null)
                    {
                        Crease rrc = bri.parentCrease.CreaseProperties.Data;

                        if (rrc.TiePieces != null)
                        {
                            foreach (TiePiece t in rrc.TiePieces)
                            {
                                if (!TiePieceExists(t, all))
                                    all.Add(t);
                            }
                        }

                        // Ridge straps of the enclosing roof section are added only when the ridge
                        // purlin is to be created and the straps are flagged Create.
                        BaseRoofSection roofSection = bri.parentCrease.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
                        if (roofSection != null)
                        {
                            Section sec = roofSection.SectionProperties.Data;
                            if (sec != null && sec.RidgeStraps != null && sec.RidgePurlin != null
                                && sec.RidgePurlin.ToCreate && sec.RidgeStraps.Create
                                && !TiePieceExists(sec.RidgeStraps, all))
                            {
                                all.Add(sec.RidgeStraps);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
            return all;
        }

        /// <summary>
        /// Returns the plane for the first rafter, in list order, whose vertical span contains the
        /// band from botHeight to topHeight, or null if none does.
        /// </summary>
        public PlanePN GetPlane(RayXYZArray rafters, double topHeight, double botHeight, TiePiece template)
        {
            for (int pos = 0; pos < rafters.Count; pos++)
            {
                double rafterHeight = 0;
                RayXYZ ray = rafters.Item(pos);
                // Span of the rafter segment, for example Org.z 3 and Dir.z -2 give maxZ 3 and
                // minZ 1.
                double maxZ = Math.Max(ray.Org.z, ray.Org.z + ray.Dir.z);
                double minZ = Math.Min(ray.Org.z, ray.Org.z + ray.Dir.z);
                ab.RafterBeamInfo bri = ray.Tag as ab.RafterBeamInfo;
                if (bri != null && bri.parentCrease != null)
                {
                    Crease rrc = bri.parentCrease.CreaseProperties.Data;
                    // For non-verge creases the lower bound becomes the eaves height and the
                    // rafter height is kept for the middle-alignment shift; otherwise rafterHeight
                    // stays 0.
                    if (!rrc.IsVerge)
                    {
                        minZ = rrc.EavesHeight;
                        rafterHeight = rrc.Rafter.Height;
                    }
                }
                if (topHeight <= maxZ && botHeight >= minZ)
                {
                    // The normal is perpendicular to both the crease plane normal and the rafter;
                    // it is flipped when its z is below -0.0001, so it never points clearly
                    // downward.
                    Vector3 wpN = Vector3.CrossProduct(mPlane.Normal, Vector3.Normalize(ray.Dir));
                    if (wpN.z < -0.0001)
                    {
                        wpN *= -1;
                    }
                    PlanePN plane = new PlanePN(ray.Org, wpN, ray.Tag);

                    // Only on-rafter, beside-rafter and free locations are shifted: middle
                    // alignment by the rafter height, left, right and double-sided alignment by
                    // CutProjection. Other cases keep displace at 0.
                    double displace = 0;
                    eTiePieceLocation location = template.Location;
                    if (location == eTiePieceLocation.eOnRafter || location == eTiePieceLocation.eBesideRafter || location == eTiePieceLocation.eFree)
                    {
                        switch (template.Alignment)
                        {
                            case eTiePieceAlignment.eMiddle:
                                displace = rafterHeight;
                                break;
                            case eTiePieceAlignment.eLeft:
                            case eTiePieceAlignment.eRight:
                            case eTiePieceAlignment.eDoubleSided:
                                displace = template.CutProjection;
                                break;
                        }
                    }
                    plane.InParallelDisplace(-displace);
                    return plane;
                }
            }
            return null;
        }

        /// <summary>
        /// Picks mSec1 when left is true, otherwise mSec2, and walks its creases from last to
        /// first. The first verge crease met returns at once, whatever the heights. A non-verge
        /// crease returns only when botHeight lies above its level. If no crease returns, the
        /// fallback is a vertical plane through the section reference edge. Exceptions are logged
        /// and give null.
        /// </summary>
        public PlanePN GetPlane(bool left, double topHeight, double botHeight, double roofLevel)
        {
            try
            {
                BaseRoofSection parSec = null;
                if (left)
                    parSec = mParent.mSec1;
                else
                    parSec = mParent.mSec2;
                BaseObjectCollList creases = parSec.FindChildren(typeof(BaseRoofCrease), false);
                for (int cpos = creases.Count - 1; cpos >= 0; cpos--)
                {
                    Crease rrc = (creases[cpos] as BaseRoofCrease).CreaseProperties.Data;
                    CyRoofCreaseBase refCrease = rrc.CreaseReference;
                    if (!refCrease.IsVerge)
                    {
                        // Crease level in absolute height, for example Pos.y 2.5 with roofLevel 3
                        // gives 5.5; a botHeight of 6 then returns this crease's plane.
                        double creaseZ = refCrease.Pos.y + roofLevel;
                        if (botHeight > creaseZ)
                        {
                            Matrix34 mat = rrc.GetMatrix() * Matrix34.Translation(0, 0, roofLevel);
                            // The normal is the crease matrix applied to +Z and is not normalized.
                            return new PlanePN(mat.Origin, mat.MultNormalNotNormalize(new Vector3(0, 0, 1)));
                        }
                    }
                    else
                    {
                        RayXYZ si = refCrease.GetRefline();
                        si.Org.z += roofLevel;
                        // Vertical plane through the reference line, lifted by roofLevel, with the
                        // horizontal normal (-dy, dx, 0) of the line direction.
                        return new PlanePN(si.Org, Vector3.Normalize(new Vector3(-si.Dir.y, si.Dir.x, 0)));
                    }
                }
                Line3 secRefLine = parSec.SectionProperties.Data.ReferenceEdge;
                Vector3 secRefDir = secRefLine.p2 - secRefLine.p1;
                return new PlanePN(new Vector3(secRefLine.p1), Vector3.Normalize(new Vector3(-secRefDir.y, secRefDir.x, 0)));
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
    }

    /// <summary>
    /// Typed list of crease pieces on top of CollectionBase.
    /// </summary>
    class CreasePieceArray : System.Collections.CollectionBase
    {
        public int Add(CreasePiece p)
        {
            return this.List.Add(p);
        }

        /// <summary>
        /// Appends each piece of pcol in order, with no duplicate check.
        /// </summary>
        public void AddRange(CreasePieceArray pcol)
        {
            foreach (CreasePiece p in pcol)
            {
                this.List.Add(p);
            }
        }

        public CreasePiece this[int i]
        {
            get { return (CreasePiece)List[i]; }
            set { List[i] = value; }
        }

        public void GetRafters(ref RayXYZArray rafters)
        {
            foreach (Object o in this)
            {
                (o as CreasePiece).GetRafters(ref rafters);
            }
        }

        /// <summary>
        /// Returns the first piece whose absolute Vector3.GetLambdaPlumb value is below dTol. That
        /// value is computed for the plane point, the point one normal further on, and nearPoint.
        /// Returns null when no piece passes.
        /// </summary>
        public CreasePiece Find(Vector3 nearPoint, double dTol)
        {
            foreach (CreasePiece cp in this)
            {
                double dis = Util.Abs(Vector3.GetLambdaPlumb(cp.mPlane.Point, cp.mPlane.Point + cp.mPlane.Normal, nearPoint));
                if (dis < dTol)
                    return cp;
            }
            return null;
        }
    }
}
