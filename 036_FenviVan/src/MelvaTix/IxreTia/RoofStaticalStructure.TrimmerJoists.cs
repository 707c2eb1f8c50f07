/*
 * Builds the timber framing around roof-window and chimney holes in a roof crease. Horizontal
 * trimmer joists go above and below each hole and vertical packing pieces go beside it, with their
 * axes worked out in the crease's local frame. Each axis is trimmed against the roof surface
 * edges. An NC node is then either regenerated or reused from a manually edited joint, moved into
 * global coordinates, and cut at any roof edge its trimmed axis refers to. Helpers remove AutoCNC
 * client nodes, test two elements' solids for overlap, and fire birdmouth CNC events where rafters
 * hit purlins.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Collections;
using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Torvolio.CyNcStruct.Lib3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyCore;
using Torvolio.CySolid;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CyNcStruct;
using FenviVan.MiviLio.NcStruct.CAM.Birdmouths;
using Torvolio.CaltaRa;

namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// <c><b>RoofStaticalStructure</b></c>
    /// </summary>
    public partial class RoofStaticalStructure
    {
        /// <summary>createTimberPackedPieceOrTrimmerJoist()
        /// </summary>
        private bool CreateTimberPackedPieceOrTrimmerJoist(BaseRoofCrease selectedCrease, RayXYZArray selectedCreaseRays, int i, Poly3List serfacePs, Poly2List windowPs,
            Poly2List serfacePs2, RayXYZArray SurfaceEdges, BaseObjectCollList ncSurfaceList, RayXYZArray crossEdgeRays)
        {
            try
            {
                // The element that owns the hole, a window or a chimney, is what existing trimmer
                // joints are matched against further down.
                AECElement tag = null;
                TimberReplacementProperties prop = null;
                if (serfacePs[i].Tag is BaseRoofWindow)
                {
                    tag = serfacePs[i].Tag as BaseRoofWindow;
                    prop = (((serfacePs[i].Tag as BaseRoofWindow).Properties.GetTypedObject(typeof(TimberReplacementProperties))) as TimberReplacementProperties);
                }
                else if (serfacePs[i].Tag is ChimneyReplacementTag)
                {
                    ChimneyReplacementTag ch = serfacePs[i].Tag as ChimneyReplacementTag;
                    tag = ch.chimney;
                    // A chimney can carry several property objects, so the first
                    // TimberReplacementProperties whose type is Rafter is taken.
                    foreach (BaseProperties item in ch.chimney.Properties)
                    {
                        TimberReplacementProperties item1 = item as TimberReplacementProperties;
                        if (item1 != null && item1.Type == eReplacementTypes.Rafter)
                        {
                            prop = item1; break;
                        }
                    }
                }

                Crease crease = selectedCrease.CreaseProperties.Data;
                Matrix34 matrix = selectedCrease.MatrixToLocal;
                Poly3 serfaceP = serfacePs[i];
                BBox3 bBox = serfaceP.GetBBox();

                // x and z are the joist and packing-piece widths and y and h their heights,
                // matching how prop overrides them below. Both pairs start from the crease's
                // rafter section.
                double x = crease.GetWoodDimension(RoofComponentType.Rafter, false);
                double y = crease.GetWoodDimension(RoofComponentType.Rafter, true);
                double z = crease.GetWoodDimension(RoofComponentType.Rafter, false);
                double h = crease.GetWoodDimension(RoofComponentType.Rafter, true);

                // For a tie-piece replacement the first tie piece's section is used. The prop
                // block right after still overrides both widths, so only the heights survive, and
                // only when the matching RafterHeight flag is set.
                if (prop != null && prop.Type == eReplacementTypes.TiePiece && crease.TiePieces.Count > 0)
                {
                    x = crease.TiePieces[0].Width; y = crease.TiePieces[0].Height;
                    z = crease.TiePieces[0].Width; h = crease.TiePieces[0].Height;
                }

                if (prop != null)
                {
                    x = prop.TrimmerJoistWidth;
                    if (!prop.TrimmerJoistRafterHeight) { y = prop.TrimmerJoistHeight; }

                    z = prop.PackedPieceWidth;
                    if (!prop.PackedPieceRafterHeight) { h = prop.PackedPieceHeight; }
                }
                else if (serfacePs[i].Tag is BaseRoofWindow)
                {
                    prop = new TimberReplacementProperties(typeof(BaseRoofWindow), eReplacementTypes.RoofWindow, 0);
                }
                else if (serfacePs[i].Tag is ChimneyReplacementTag)
                {
                    prop = new TimberReplacementProperties(typeof(BaseChimney), eReplacementTypes.Rafter, 0);
                }

                // Every node created for this hole is made under one fresh logical root.
                NcNode replacementNode = new NcTree().Root.CreateLogicalNode("replacement");
                string strTrim = ResourceHelper.GetString("strTrimmerJoist");
                string strPack = ResourceHelper.GetString("strPackingPiece");
                Vector2 trimJoistSize = new Vector2(x, y);
                Vector2 packPieceSize = new Vector2(z, h);

                RayXYZ axisTop = null;
                RayXYZ axisBtm = null;

                // Top and bottom joists are only laid out for hole outlines with more than three
                // points.
                if (serfaceP.Points.Count > 3)
                {
                    double axMinX = bBox.min.x;
                    double axMaxX = bBox.Width;
                    // The top axis runs from bBox.min.x with direction length bBox.Width and sits
                    // half a joist width inside the top edge. For example, with max.y = 2.0 and x
                    // = 0.08 it lies at y = 1.96, so the joist's outer face is flush with the box.
                    axisTop = new RayXYZ(false, new Vector3(axMinX, bBox.max.y - 0.5 * x, 0),
                        new Vector3(axMaxX, 0, 0), new ab.TrimmerInfo(eTrimmerLocation.top, serfaceP as CyRoofSurface));
                    axisBtm = new RayXYZ(false, new Vector3(axMinX, bBox.min.y + 0.5 * x, 0),
                        new Vector3(axMaxX, 0, 0), new ab.TrimmerInfo(eTrimmerLocation.bottom, serfaceP as CyRoofSurface));
                }

                Poly2 window = windowPs[i];
                BBox2 wBox = window.GetBBox();

                RayXYZ axisLeftVert, axisRightVert;
                double leftSpace, rightSpace;

                // The window's x range is used to find the nearest rafters on each side and the
                // free space between window and rafter.
                this.FindNeighbourRafters(x, selectedCreaseRays, wBox.min.x, wBox.max.x, out axisLeftVert, out axisRightVert, out leftSpace, out rightSpace);

                RayXYZ axisLeft = null;
                RayXYZ axisRight = null;

                // The side pieces fill the height left between the bottom and top, one piece width
                // from each end. For example, with a Depth of 1.2 and z = 0.1, h0 = 1.0 starting
                // at min.y + 0.1. Heights of 0.1 or less produce no side pieces.
                double h0 = bBox.Depth - 2 * z;
                double cy = bBox.min.y + z;

                if (h0 > 0.1)
                {
                    // A side piece is only laid out if it fits into the gap to the neighbouring
                    // rafter, and it sits half its width outside the window.
                    if (leftSpace > z)
                    {
                        axisLeft = new RayXYZ(false, new Vector3(wBox.min.x - 0.5 * z, cy, 0),
                            new Vector3(0, h0, 0), new ab.TrimmerInfo(eTrimmerLocation.left, serfaceP as CyRoofSurface));

                        // A side axis is dropped when PolyLineClip reports true against the window
                        // polygons.
                        if (PolyLineClip(axisLeft, windowPs)) { axisLeft = null; }
                    }
                    if (rightSpace > z)
                    {
                        axisRight = new RayXYZ(false, new Vector3(wBox.max.x + 0.5 * z, cy, 0),
                            new Vector3(0, h0, 0), new ab.TrimmerInfo(eTrimmerLocation.right, serfaceP as CyRoofSurface));
                        if (PolyLineClip(axisRight, windowPs)) { axisRight = null; }
                    }
                   
                }
                // All four axes are clipped against the 2D roof surface outlines. Axes still null
                // afterwards are not added below.
                axisTop = this.RayClip(axisTop, serfacePs2);
                axisBtm = this.RayClip(axisBtm, serfacePs2);
                axisLeft = this.RayClip(axisLeft, serfacePs2);
                axisRight = this.RayClip(axisRight, serfacePs2);

                RayXYZArray selectedAxis = new RayXYZArray();
                if (axisTop != null) { selectedAxis.Add(axisTop); }
                if (axisBtm != null) { selectedAxis.Add(axisBtm); }
                if (axisLeft != null) { selectedAxis.Add(axisLeft); }
                if (axisRight != null) { selectedAxis.Add(axisRight); }

                int modifiedCreaseAxis = 0;
                // Each axis is intersected with every surface edge. With one hit, the part on the
                // side of the axis origin is kept if the origin lies inside the surface that owns
                // the hit edge, and otherwise the part from the hit to the end. With two hits, the
                // span between them is kept. With none or more than two, the axis stays unchanged.
                foreach (RayXYZ axis in selectedAxis.Rays)
                {
                    Vector3List interPoints = new Vector3List();
                    CreasePieceRef axisInfo = null;


                    foreach (RayXYZ edge in SurfaceEdges.Rays)
                    {
                        Vector3 pPoint = RayXYZ.InterSectionTwoLines(axis, edge, 1e-08);
                        if (pPoint != null)
                        {
                            // The hit point is tagged with its edge so the edge's cross reference
                            // can be recovered below.
                            pPoint.Tag = edge;
                            interPoints.Add(pPoint);
                        }
                    }

                    RayXYZ newAxis = null;
                    if (interPoints.Count == 1)
                    {
                        if (new Poly2(((interPoints[0].Tag as RayXYZ).Tag as CyRoofEdge).Info.ParentSurface, AxisType.XZ).IsPointInside(new Vector2(axis.Org), true, false))
                        {
                            CyRoofEdge cyRoofEdge = (interPoints[0].Tag as RayXYZ).Tag as CyRoofEdge;
                            // The hit edge becomes the end reference when the origin side is kept
                            // and the begin reference otherwise, in line with the CreasePieceRef
                            // argument order.
                            axisInfo = new CreasePieceRef(null, cyRoofEdge.Info.CrossReference);
                            newAxis = new RayXYZ(axis.Org, interPoints[0]);
                        }
                        else
                        {
                            axisInfo = new CreasePieceRef(((interPoints[0].Tag as RayXYZ).Tag as CyRoofEdge).Info.CrossReference, null);
                            newAxis = new RayXYZ(interPoints[0], axis.End);
                        }

                        // Trims shorter than 0.30 are discarded. Otherwise the axis object is
                        // changed in place, so the stored references and the count that enables
                        // edge cutting later stay tied to it.
                        if (newAxis.Dir.Length > 0.30)
                        {
                            axis.Org.CopyValuesFrom(newAxis.Org);
                            axis.Dir.CopyValuesFrom(newAxis.Dir);
                            (axis.Tag as ab.TrimmerInfo).axisEdgeRefs = axisInfo;

                            modifiedCreaseAxis++;
                        }
                    }
                    else if (interPoints.Count == 2)
                    {
                        newAxis = new RayXYZ(interPoints[0], interPoints[1]);
                        if (newAxis.Dir.Length > 0.30)
                        {
                            RayXYZ pray1 = interPoints[0].Tag as RayXYZ;
                            RayXYZ pray2 = interPoints[1].Tag as RayXYZ;
                            CyRoofEdge rEdge1 = pray1.Tag as CyRoofEdge;
                            CyRoofEdge rEdge2 = pray2.Tag as CyRoofEdge;
                            axisInfo = new CreasePieceRef(rEdge1.Info.CrossReference, rEdge2.Info.CrossReference);
                            axis.Org.CopyValuesFrom(newAxis.Org);
                            axis.Dir.CopyValuesFrom(newAxis.Dir);
                            (axis.Tag as ab.TrimmerInfo).axisEdgeRefs = axisInfo;

                            modifiedCreaseAxis++;
                        }
                    }
                }

                // Existing trimmer joints that belong to this hole, excluding tie-piece trimmers,
                // are sorted into the four sides by their Position attribute. The attribute values
                // are the same ones written onto newly made nodes below.
                BaseObjectCollList replTies = selectedCrease.FindChildren(typeof(BeamTrimmerJoint), true);
                BeamTrimmerJoint tjTop = null;
                BeamTrimmerJoint tjBtm = null;
                BeamTrimmerJoint tjLeft = null;
                BeamTrimmerJoint tjRight = null;

                foreach (IBaseObject jointObj in replTies)
                {
                    BeamTrimmerJoint trimmerJoint = (BeamTrimmerJoint)(jointObj);
                    if (trimmerJoint.HasReferenceToReplacement(tag) && !trimmerJoint.IsTiePieceTrimmer)
                    {
                        NcAttribute nca = trimmerJoint.Bough.Attributes.Find("Position");
                        if (nca != null)
                        {
                            if (nca.mVal == "Top") { tjTop = trimmerJoint; }
                            else if (nca.mVal == "Btm") { tjBtm = trimmerJoint; }
                            else if (nca.mVal == "Lft") { tjLeft = trimmerJoint; }
                            else if (nca.mVal == "Rgt") { tjRight = trimmerJoint; }
                        }
                    }
                }
                NcNode replTop = null;
                NcNode replBtm = null;
                NcNode replLeft = null;
                NcNode replRight = null;
                // The inverse of the crease's global matrix is what manual reuse uses to bring an
                // existing bough back into the local frame.
                Matrix34 mtxBack = Matrix34.Invert(selectedCrease.MatrixToGlobal);

                // For each side, a node is generated only if the side is not flagged as manually
                // edited and the existing joint can be regenerated. A manual side reuses its
                // existing bough, and a manual side with no existing joint gets nothing. Trimmer
                // joists and packing pieces are made with different numeric codes.
                if (!prop.GeometricManuelTop && IsTrimmerRegenerable(tjTop))
                {
                    replTop = MakeNcNode(strTrim, replacementNode, axisTop, trimJoistSize, 10023);
                    // The Position attribute lets the next run match this node to its side again.
                    if (replTop != null) { replTop.Attributes.Add(new NcAttribute("Position", "Top", false)); }
                }
                else if (prop.GeometricManuelTop && tjTop != null)
                {
                    replTop = ReuseManualNode(mtxBack, axisTop, tjTop.Bough);
                }

                if (!prop.GeometricManuelBtm && IsTrimmerRegenerable(tjBtm))
                {
                    replBtm = MakeNcNode(strTrim, replacementNode, axisBtm, trimJoistSize, 10023);
                    if (replBtm != null) { replBtm.Attributes.Add(new NcAttribute("Position", "Btm", false)); }
                }
                else if (prop.GeometricManuelBtm && tjBtm != null)
                {
                    replBtm = ReuseManualNode(mtxBack, axisBtm, tjBtm.Bough);
                }

                if (!prop.GeometricManuelLft && IsTrimmerRegenerable(tjLeft))
                {
                    replLeft = MakeNcNode(strPack, replacementNode, axisLeft, packPieceSize, 10022);
                    if (replLeft != null) { replLeft.Attributes.Add(new NcAttribute("Position", "Lft", false)); }
                }
                else if (prop.GeometricManuelLft && tjLeft != null)
                {
                    replLeft = ReuseManualNode(mtxBack, axisLeft, tjLeft.Bough);
                }

                if (!prop.GeometricManuelRgt && IsTrimmerRegenerable(tjRight))
                {
                    replRight = MakeNcNode(strPack, replacementNode, axisRight, packPieceSize, 10022);
                    if (replRight != null) { replRight.Attributes.Add(new NcAttribute("Position", "Rgt", false)); }
                }
                else if (prop.GeometricManuelRgt && tjRight != null)
                {
                    replRight = ReuseManualNode(mtxBack, axisRight, tjRight.Bough);
                }

                NcBaseObjCollection replAxisMembers = new NcBaseObjCollection();
                if (replTop != null) replAxisMembers.Add(replTop);
                if (replBtm != null) replAxisMembers.Add(replBtm);
                if (replLeft != null) replAxisMembers.Add(replLeft);
                if (replRight != null) replAxisMembers.Add(replRight);
                foreach (NcNode replacme in replAxisMembers)
                {
                    // Each node's own matrix is combined with the crease's global matrix so that
                    // its coordinates end up in the global frame.
                    Matrix34 mBack = replacme.Matrix * selectedCrease.MatrixToGlobal;
                    replacme.TransformCoordinates(true, mBack);

                    RayXYZ axis = replacme.Tag as RayXYZ;
                    if (axis != null)
                    {
                        object axisInfo = axis.Tag;
                        // The axis carried in the node's tag is moved to global coordinates as
                        // well, and its info object is carried over onto the new ray.
                        RayXYZ axisnew = RayXYZ.TransCoordinates(axis, selectedCrease.MatrixToGlobal);
                        axisnew.Tag = axisInfo;
                        replacme.Tag = axisnew;
                    }
                }

                // Edge cutting only runs when at least one axis was trimmed against a surface
                // edge.
                if (modifiedCreaseAxis > 0)
                {
                    foreach (RayXYZ refRay in SurfaceEdges.Rays)
                    {
                        try
                        {
                            // The edge's cross reference is the one the trimmed axes recorded as
                            // their begin or end reference.
                            CyRoofEdge refRoofEdge = (refRay.Tag as CyRoofEdge).Info.CrossReference;
                            NcBaseObjCollection refReps = new NcBaseObjCollection();
                            foreach (NcNode repN in replAxisMembers)
                            {
                                // Only nodes whose axis tag is an ab.RafterBeamInfo with edge
                                // references take part. The inner loop keeps each node at most
                                // once per edge.
                                ab.RafterBeamInfo axisInfo = ((repN as NcNode).Tag as RayXYZ).Tag as ab.RafterBeamInfo;
                                if (axisInfo != null && axisInfo.axisEdgeRefs != null)
                                {
                                    if (refRoofEdge.Equals(axisInfo.axisEdgeRefs.mEdgeOnBegin) ||
                                        refRoofEdge.Equals(axisInfo.axisEdgeRefs.mEdgeOnEnd))
                                    {
                                        bool yet = false;
                                        foreach (NcNode exRef in refReps)
                                        {
                                            if (repN.Equals(exRef)) { yet = true; break; }
                                        }
                                        if (!yet) { refReps.Add(repN); }
                                    }
                                }
                            }
                            if (refReps.Count > 0)
                            {
                                this.CutBeamsAtRoofEdge(crease, refRoofEdge, refReps, 0d, false);
                            }
                        }
                        catch (Exception ex)
                        {

                            // A failure on one edge is logged and the remaining edges are still
                            // processed.
                            Logging.Log(this, ex);
                        }
                    }
                }

                #region ReplAxis

                foreach (NcNode replaxis in replAxisMembers)
                {
                    // Each axis info is linked back to its node, and the axis is handed to the
                    // caller's list when one is given.
                    RayXYZ axis = (replaxis as NcNode).Tag as RayXYZ;
                    (axis.Tag as ab.TrimmerInfo).ncNode = replaxis;
                    if (crossEdgeRays != null) { crossEdgeRays.Add(axis); }
                }

                #endregion

                return true;
            }
            catch (Exception ex)
            { Logging.Log(this, ex); return false; }

        }
        /// <summary>
        /// Collects the window and chimney holes of all local surfaces of the crease and frames
        /// each of them with the per-hole overload. Returns true when there is nothing to frame and
        /// false when no usable hole is found or an exception occurs.
        /// </summary>
        private bool CreateTimberPackedPieceOrTrimmerJoist(BaseRoofCrease selectedCrease, RayXYZArray seletedCreaseSurfaces, BaseObjectCollList ncSurfaceList, RayXYZArray crossEdgeRays)
        {
            try
            {
                Crease selectedReplacements = selectedCrease.CreaseProperties.Data;
                if (seletedCreaseSurfaces == null || seletedCreaseSurfaces.Count < 1) { return true; }
                // Without roof windows the method only continues if the parent section has
                // chimneys.
                if (selectedReplacements.RoofWindowList == null || selectedReplacements.RoofWindowList.Count < 1)
                {
                    if (selectedCrease.ParentSectionElement.Chimneys.Count < 1) { return true; }
                }

                Matrix34 mtxToRep = selectedCrease.MatrixToLocal;
                Matrix34 mtxBackO = selectedCrease.MatrixToGlobal;
                Poly3List serfacePs = selectedCrease.LocalSurfaces;

                // This runs on the local surfaces before any hole is read, so hole geometry is
                // collected afterwards.
                selectedReplacements.ReplacementHoleMoveCoordinatesNearRafters(mtxToRep, serfacePs, seletedCreaseSurfaces);

                Poly3List serfacePs2 = new Poly3List();
                Poly2List windowPs = new Poly2List();
                #region SFList, collect windows in shape
                foreach (Poly3 item in serfacePs)
                {
                    CyRoofSurface cyRoofSurface = (CyRoofSurface)item;
                    if (cyRoofSurface.Holes != null)
                    {
                        foreach (Poly3 item2 in cyRoofSurface.Holes)
                        {
                            CyRoofSurface cyRoofSurface2 = (CyRoofSurface)item2;
                            BaseRoofWindow baseRoofWindow = (cyRoofSurface2).Tag as BaseRoofWindow;
                            if (baseRoofWindow != null)
                            {
                                // serfacePs2 and windowPs are filled in step, so index i addresses
                                // the same hole in both. The owner tag is copied onto each entry.
                                serfacePs2.Add(cyRoofSurface2); serfacePs2[serfacePs2.Count - 1].Tag = cyRoofSurface2.Tag;
                                // For a window, the 2D outline comes from the replacement polygon
                                // of that window, projected onto XZ, not from the hole itself.
                                windowPs.Add(new Poly2(selectedReplacements.GetReplacementPoly(null, mtxToRep, baseRoofWindow), AxisType.XZ));
                                windowPs[windowPs.Count - 1].Tag = cyRoofSurface2.Tag;
                            }
                            else if (cyRoofSurface2.Tag is ChimneyReplacementTag)
                            {
                                Poly2 p = new Poly2(cyRoofSurface2, AxisType.XZ);
                                // Chimney holes are only framed when
                                // TryMoveHoleCoordinatesNearRafter succeeds. Otherwise they are
                                // skipped.
                                if (selectedReplacements.TryMoveHoleCoordinatesNearRafter(cyRoofSurface2, seletedCreaseSurfaces))
                                {

                                    serfacePs2.Add(cyRoofSurface2); serfacePs2[serfacePs2.Count - 1].Tag = cyRoofSurface2.Tag;
                                    windowPs.Add(p);
                                    windowPs[windowPs.Count - 1].Tag = p.Tag;
                                }
                            }
                        }
                    }
                }
                if (serfacePs2.Count < 1) { return false; }
                #endregion

                Poly2List serfacePs3 = new Poly2List();
                RayXYZArray SurfaceEdges = new RayXYZArray();
                #region SurfaceEdges (2D),SurfaceEdges3D
                // The edges of all surfaces go into one shared array, and each surface is also
                // projected to 2D for clipping.
                foreach (Poly3 item in serfacePs)
                {
                    CyRoofSurface cyRoofSurface = (CyRoofSurface)item;
                    SurfaceEdges.AddRange(cyRoofSurface.GetEdges(false));
                    serfacePs3.Add(new Poly2(cyRoofSurface, AxisType.XZ));

                }
                #endregion

                // Holes are handled one at a time. A hole whose framing fails is logged inside the
                // call, and the loop moves on to the next.
                for (int i = 0; i < serfacePs2.Count; i++)
                { CreateTimberPackedPieceOrTrimmerJoist(selectedCrease, seletedCreaseSurfaces, i, serfacePs2, windowPs, serfacePs3, SurfaceEdges, ncSurfaceList, crossEdgeRays); }

                return true;
            }
            catch (System.Exception ex)
            { Logging.Log(this, ex); return false; }
        }

        /// <summary>
        /// Removes the node's clients that carry an AutoCNC attribute, restricted to those the
        /// filter accepts when a filter is given. Returns true if any were removed and false on
        /// none or on error.
        /// </summary>
        internal static bool RemoveAutoCncClients(NcNode node, NcNodeFilterCollection filter)
        {
            try
            {
                NcBaseObjCollection arr = new NcBaseObjCollection();
                if (filter == null)
                {
                    foreach (NcBaseNode bn in node.Clients)
                    {
                        if (bn.Attributes.Find("AutoCNC") != null) { arr.Add(bn); }
                    }
                }
                else
                {
                    foreach (NcBaseNode bn in node.Clients)
                    {
                        if (filter.IsIn(bn))
                        {
                            if (bn.Attributes.Find("AutoCNC") != null) { arr.Add(bn); }
                        }
                    }
                }
                // Matches are gathered first and removed afterwards, so node.Clients is not
                // changed while it is being enumerated.
                foreach (NcBaseNode bn in arr)
                {
                    node.Clients.Remove(bn);
                }

                return arr.Count > 0;
            }
            catch (System.Exception ex)
            { Logging.Log(null, ex); return false; }
        }

        /// <summary>
        /// Two elements collide if any pair of their solids intersects with more than the volume
        /// threshold. An element without solids never collides, and any exception is logged and
        /// reported as no collision.
        /// </summary>
        public static bool TestCollisonOfTwoElements(AECElement ele1, AECElement ele2)
        {
            try
            {
                if (ele1.Solids.Count < 1 || ele2.Solids.Count < 1) { return false; }
                foreach (var solid11 in ele1.Solids)
                {
                    foreach (var solid22 in ele2.Solids)
                    {
                        Solid solid33 = Solid.Intersection(solid11, solid22);
                        if (solid33 != null && solid33.Volume() > 0.0000005)  //cm3
                        { return true; }
                    }
                }
                return false;
            }
            catch { Logging.Log(null, "TestCollisonOfTwoElements", LoggingType.ERROR); return false; }
        }
        /// <summary>
        /// Mit den Auflagerbalken(aus der Gaube) die ungebrochene Sparren trennen.
        /// </summary>
        private void CutRaftersAtPurlins(BaseRoofCrease serface, BaseObjectCollList purlins)
        {
            try
            {
                if (purlins.Count < 1) { return; }

                // All rafters below the crease are checked against every purlin given.
                BaseObjectCollList rafters = serface.FindChildren(typeof(BeamRafter), true);

                // One event parameter object and one event args object are shared. Their element
                // fields are overwritten before each event is fired.
                ParaBirdmouthEvent pa = new ParaBirdmouthEvent(null, null, true);
                pa.isAutoCnc = true;
                AECEventArgs ea = new AECEventArgs(pa, eAECEventArgsDescription.eRoofStyleCncJointsAutomatic);

                foreach (IBaseObject io in rafters)
                {
                    BeamRafter rafter = (BeamRafter)(io);
                    // Rafters flagged as manually removed from CNC are left alone.
                    if (rafter.IsManuel(ComponentManuelFlags.removed_CNC)) { continue; }

                    // The solid is built first when missing, because the collision test works on
                    // the element solids.
                    if (rafter.Bough.SolidObject == null)
                    { rafter.ConstructSolidGeometry(); }

                    bool consturct = false;
                    foreach (IBaseObject iop in purlins)
                    {
                        BeamPurlin purlin = (BeamPurlin)(iop);
                        if (TestCollisonOfTwoElements(rafter, purlin))
                        {
                            pa.birdMouthElement = rafter; pa.supportingElement1 = purlin;
                            pa.withMarkingOnSupportingElement = true;
                            // One birdmouth event is fired per colliding purlin, with marking on
                            // the purlin.
                            AECEvents.FireOnPlaceCnc(this, ea); consturct = true;
                        }
                    }
                    // Rafters that received at least one event are queued in constuctAgainList.
                    if (consturct) constuctAgainList.Add(rafter);
                }
            }
            catch (System.Exception ex)
            { Logging.Log(this, ex); }
        }
        /// <summary>
        /// Picks out the ridge purlins from the given list. For each roof section it then adds them
        /// to the section's own purlins and runs the per-crease cut on each crease of that section.
        /// </summary>
        private void CutRaftersAtPurlins(BaseObjectCollList ncPurlins)
        {
            try
            {
                BaseObjectCollList ridgePurlins = new BaseObjectCollList();
                foreach (IBaseObject ridgePurlinObj in ncPurlins)
                {
                    BeamPurlin ridgePurlin = (BeamPurlin)(ridgePurlinObj);
                    NcAttribute nca = ridgePurlin.Bough.Attributes.Find("Purlin");
                    // Ridge purlins are recognised by a Purlin attribute equal to TypRidgePurlin,
                    // compared without regard to case.
                    if (nca != null && string.Compare("TypRidgePurlin", (nca).mVal, true) == 0)
                    { ridgePurlins.Add(ridgePurlin); }
                }
                foreach (IBaseObject so in roof.FindChildren(typeof(BaseRoofSection), true))
                {
                    BaseRoofSection section = (BaseRoofSection)(so);
                    // The section's purlins are searched with BaseDormerShape passed as the extra
                    // type argument to FindChildren.
                    BaseObjectCollList purlins = section.FindChildren(typeof(BeamPurlin), true, typeof(BaseDormerShape));
                    BaseObjectCollList serfaces = section.FindChildren(typeof(BaseRoofCrease), false);
                    foreach (IBaseObject po in ridgePurlins)
                    {
                        BeamPurlin purlin = (BeamPurlin)(po);
                        // The ridge purlins are shared by every section, so each one is added only
                        // if the section list does not already contain it.
                        if (!purlins.Contains(purlin))
                        { purlins.Add(purlin); }
                    }
                    foreach (IBaseObject ro in serfaces)
                    {
                        BaseRoofCrease roofCrease = (BaseRoofCrease)(ro);
                        CutRaftersAtPurlins(roofCrease, purlins);
                    }
                }


            }
            catch (System.Exception ex)
            { Logging.Log(this, ex); }
        }


    }
}
