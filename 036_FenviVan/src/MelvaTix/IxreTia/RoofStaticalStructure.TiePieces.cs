/*
 * Works out the axes of tie pieces (Zangen/Laschen) and the trimmers beside them, turns those axes
 * into NC beam nodes with saw cuts at both ends, and writes the results into the roof as
 * BeamTiePiece and BeamTrimmerJoint components. TiePiecesCreateAxisArray walks the section groups
 * and returns two ray arrays. Each ray's Tag holds its info object: a TiePieceInfo with template
 * and cut planes for tie pieces, or a TrimmerInfo for trimmers. TiePiecesInsertIntoRoof and
 * TiePiecesInsertTrimmerJoists take these arrays, update or create components, and remove old
 * automatic ones. Every step reads the shared roof field.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;

using Torvolio.CyRoof;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;

using Torvolio.PrilaZo;

using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.IxreTia
{ 
    #region Class RoofStaticalStructure

    /// <summary>
    /// Statische Struktur des Daches - dient der Berechnung der Zangen/Laschen.
    /// </summary>
    public partial class RoofStaticalStructure
    {
        #region Private Methods

        /// <summary>
        /// Clips the tie-piece axes in lineArray against the crease cross-section polygons in crs
        /// and stores end cut planes in each surviving axis's TiePieceInfo. For upward tie pieces
        /// it also builds chimney trimmers into trimmerArray. lineArray is replaced in place, so
        /// the caller's array holds the clipped global axes afterwards.
        /// </summary>
        private void TiePieceRuleOutPartOnCrease( bool isUpwardTiePiece,
                                                  Poly3List crs, 
                                                  ab.SectionPair cache2, 
                                                  double levelZ, 
                                                  int creaseIndex, 
                                                  RayXYZArray lineArray, 
                                                  ref RayXYZArray trimmerArray)
        {
            Line3  refs = cache2.mSec1.SectionProperties.Data.ReferenceEdge;
            // Local frame of the first section: it runs along its reference edge, is rotated about
            // Z, and is lifted by levelZ. Clipping is done in this frame and the results are
            // mapped back with the same matrix.
            Matrix34 matLocal2Global = Matrix34.Translation( 0.0, 0.0, levelZ) * Matrix34.FromTwoPoints( refs.p1, refs.p2) * Matrix34.RotationZ( 0.0, -1.0);
            Matrix34 matGlobal2Local = Matrix34.Invert( matLocal2Global);

            RayXYZArray localLines = new RayXYZArray();
            foreach ( RayXYZ axis in lineArray.Rays)
            {
                // Axes and polygons must be in the same frame before ClippAxisList can compare
                // them.
                localLines.Add( RayXYZ.TransCoordinates( axis, matGlobal2Local));
            }

            Poly3List localSectionPolyList = new Poly3List();
            foreach ( Poly3 poly in crs)
            {
                Poly3 localPoly = new Poly3( poly);
                localPoly.Transform( new Matrix4( matGlobal2Local));
                localSectionPolyList.Add( localPoly);
            }

            // ClippAxisList gets local copies, so the caller's rays and polygons are not moved by
            // the transform.
            RayXYZArray result = FenviVan.MelvaTix.GeoTools.AxisClipping.ClippAxisList( localLines, localSectionPolyList, true);
            // On a null or empty result, lineArray keeps its unclipped axes and no cut planes are
            // written.
            if ( result != null && result.Count > 0)
            {
                // The old rays are dropped before the clipped ones are added back, so each axis
                // appears once in global coordinates.
                lineArray.Rays.Clear();

                foreach ( RayXYZ axis in result.Rays)
                {
                    lineArray.Add( RayXYZ.TransCoordinates( axis, matLocal2Global));
                }

                // Every polygon is treated as closed. With 4 points this gives 4 edges, and the
                // last one runs from point 3 back to point 0.
                Line2List localCrease2Lines = new Line2List();
                foreach ( Poly3 poly in crs)
                {
                    for ( int i = 0; i < poly.Points.Count; ++i)
                    {
                        int j = i + 1;
                        if ( j >= poly.Points.Count)
                            j = 0;
                        localCrease2Lines.Add( new Line2( new Vector2( poly.Points[i]), new Vector2( poly.Points[j])));
                    }
                }

                foreach ( RayXYZ axis in lineArray.Rays)
                {
                    // Each ray's info is replaced by CloneSpecial before mPlane1/mPlane2 are
                    // written below. This keeps those writes from reaching any other ray whose Tag
                    // pointed to the same object.
                    ab.TiePieceInfo dlgCache = axis.Tag as ab.TiePieceInfo;
                    if ( dlgCache != null)
                        axis.Tag = dlgCache.CloneSpecial();
                }

                foreach ( RayXYZ axis in lineArray.Rays)
                {
                    ab.TiePieceInfo cache = axis.Tag as ab.TiePieceInfo;
                    // Projected to XY by dropping z, because the crease edges are compared as 2D
                    // lines.
                    Line2 trimmerLine = new Line2( new Vector2( axis.Org), new Vector2( axis.End));
                    foreach ( Line2 ln in localCrease2Lines)
                    {
                        // The first non-parallel crease edge that the axis start lies on, ends
                        // included, gives the start cut. Later matching edges are ignored.
                        if ( !ln.IsParallelTo( trimmerLine) && trimmerLine.p1.OnLineSegment( ln.p1, ln.p2, true))
                        {
                            Vector2 dir = ln.p2 - ln.p1;
                            cache.cutInfo.mPlane1.Point = axis.Org.Clone() as Vector3;
                            // The normal is the edge direction turned in the XY plane. For dir (3,
                            // 4) it is (-4, 3, 0) normalised to (-0.8, 0.6, 0).
                            cache.cutInfo.mPlane1.Normal = Vector3.Normalize( new Vector3( -dir.y, dir.x, 0.0));
                            cache.cutInfo.mClippObj1 = ln;
                            break;
                        }
                    }

                    // Same search for the axis end, which sets the second cut plane.
                    foreach ( Line2 ln in localCrease2Lines)
                    {
                        if ( !ln.IsParallelTo( trimmerLine) && trimmerLine.p2.OnLineSegment( ln.p1, ln.p2, true))
                        {
                            Vector2 dir = ln.p2 - ln.p1;
                            cache.cutInfo.mPlane2.Point = axis.End;
                            cache.cutInfo.mPlane2.Normal = Vector3.Normalize( new Vector3( -dir.y, dir.x, 0.0));
                            cache.cutInfo.mClippObj2 = ln;
                            break;
                        }
                    }
                }
            }

            // Only wall-dormer groups get chimney trimmers here. Their tie-piece axes are not
            // returned by TiePiecesCreateAxisArray.
            if ( isUpwardTiePiece)
            {
                // A second frame, this time without the levelZ lift and the Z rotation, built from
                // the axes as already clipped.
                matLocal2Global = Matrix34.FromTwoPoints( refs.p1, refs.p2);
                matGlobal2Local = Matrix34.Invert( matLocal2Global);

                localLines = new RayXYZArray();
                foreach ( RayXYZ axis in lineArray.Rays)
                {
                    localLines.Add( RayXYZ.TransCoordinates( axis, matGlobal2Local));
                }

                // Indices are set on the local copies before they are passed to
                // CreateChimneyTrimmers.
                SetIndex( localLines);

                localSectionPolyList = new Poly3List();
                foreach ( Poly3 poly in crs)
                {
                    Poly3 localPoly = new Poly3( poly);
                    localPoly.Transform( new Matrix4( matGlobal2Local));
                    localSectionPolyList.Add( localPoly);
                }

                // The levelZ translation is applied after the frame transform. The trimmers, built
                // from polygons without the lift, are raised by levelZ on the way back to global.
                matLocal2Global = Matrix34.Translation( 0.0, 0.0, levelZ) * matLocal2Global;

                foreach ( Poly3 crsPoly in localSectionPolyList)
                {
                    // Called once per section polygon, and each call may add to trimmerArray.
                    CreateChimneyTrimmers( matLocal2Global, crsPoly, creaseIndex, localLines, ref trimmerArray);
                }
            }
        }

        /// <summary>
        /// Gives each tie-piece axis the index of its template among the templates of the list,
        /// in the order they first appear (one index a tie-piece layer).
        /// </summary>
        private static void SetIndex( RayXYZArray lines)
        {
            TiePieceCollection templates = new TiePieceCollection();
            foreach ( RayXYZ axis in lines.Rays)
            {
                ab.TiePieceInfo info = axis.Tag as ab.TiePieceInfo;
                if ( info == null)
                    continue;
                // Example: axes with templates A, B, A, none get indices 0, 1, 0, and the last
                // axis is skipped. The list is new on each call, so indices count from 0 for every
                // array passed in.
                int index = templates.IndexOf( info.tiePieceTemplate);
                if ( index < 0)
                    index = templates.Add( info.tiePieceTemplate);
                info.TemplateIndex = index;
            }
        }

        #endregion // Private Methods


        #region Public Methods

        /// <summary>
        /// Erzeugt für Zangen und Laschen Achslines, auf deren Basis die Komponenten erzeugt werden können.
        /// </summary>
        /// <param name="tiePieceAxList"></param>
        /// <param name="trimmerAxList"></param>
        /// <returns></returns>
        public bool TiePiecesCreateAxisArray( out RayXYZArray tiePieceAxList, out RayXYZArray trimmerAxList)
        {
            // A null section means every section group of the roof is used.
            return this.TiePiecesCreateAxisArray( null, out tiePieceAxList, out trimmerAxList);
        }

        /// <summary>
        /// Erzeugt für Zangen und Laschen Achslines, auf deren Basis die Komponenten erzeugt werden können.
        /// </summary>
        /// <param name="baseSection">Wenn angegeben sind nur Zangen/Laschen innerhalb dieses Dachabschitts gemeint</param>
        /// <param name="tiePieceAxList"></param>
        /// <param name="trimmerAxList"></param>
        /// <returns></returns>
        public bool TiePiecesCreateAxisArray( BaseRoofSection baseSection, out RayXYZArray tiePieceAxList, out RayXYZArray trimmerAxList)
        {
            // Both outputs are created before the try, so they are never null, even when false is
            // returned. After an exception they may be partly filled.
            tiePieceAxList = new RayXYZArray();
            trimmerAxList = new RayXYZArray();
            try
            {
                foreach ( ab.SectionPair cache2 in GetSectionGroups())
                {
                    // Groups whose first section belongs to a wall-type dormer give only trimmers,
                    // no tie-piece axes.
                    bool isUpwardTiePiece = false;
                    if ((cache2.mSec1 != null) && (cache2.mSec1.Parent is BaseDormer) &&
                        (((BaseDormer)cache2.mSec1.Parent).DormerProperties.Typ == eDormerTypes.Wall))
                    {
                        isUpwardTiePiece = true;
                    }

                    // Groups with no rafter pairs add nothing.
                    CreasePieceArray tiePieceListPairs = cache2.CreateRafterPairs();
                    if ( tiePieceListPairs == null)
                        continue;

                    // With a section given, only extended pairs are kept, and only if mSec1, mSec2
                    // or one of the extra sections equals it. Without a section every group is
                    // used, extended or not.
                    if ( baseSection != null)
                    {
                        ab.ExtendedSectionPair cache2Crease = cache2 as ab.ExtendedSectionPair;
                        if ( cache2Crease == null)
                            continue;

                        bool found = false;
                        foreach ( IBaseObject child in cache2Crease.mExtSections)
                        {
                            // The cast throws for a child that is not a BaseRoofSection. The
                            // exception is caught below and the method returns false.
                            BaseRoofSection extSection = (BaseRoofSection)child;
                            if ( extSection != null && extSection.Equals( baseSection))
                            {
                                found = true;
                                break;
                            }
                        }

                        if ( !cache2Crease.mSec1.Equals( baseSection) &&
                             !cache2Crease.mSec2.Equals( baseSection) &&
                             !found)
                            continue;
                    }

                    // Collected per group so that chimney splitting works on this group's axes
                    // only.
                    RayXYZArray localTiePieceAxList = new RayXYZArray();
                    foreach ( CreasePiece pair in tiePieceListPairs)
                    {
                        foreach ( TiePiece tp in pair.GetTiePieceTemplates())
                        {
                            // One ray set for each tie-piece template of each rafter pair.
                            AddTiePieceRays( pair, tp, ref localTiePieceAxList);
                        }
                    }

                    // Runs for upward groups too, so their trimmers still reach trimmerAxList.
                    SplitTiePiecesAtChimneys( cache2, ref localTiePieceAxList, ref trimmerAxList);

                    if ( localTiePieceAxList.Count > 0 && !isUpwardTiePiece)
                        tiePieceAxList.AddRange( localTiePieceAxList);
                }
                // True after all groups are done, even if no axis was produced.
                return true;
            }
            catch ( Exception ex)
            {
                Logging.Log( this, ex);
            }
            return false;
        }

        /// <summary>
        /// Erzeugt aus einer Achslinie den NC-Knoten einer Zange/Lasche inkl. der Sägeschnitte an den Enden.
        /// </summary>
        /// <param name="axis"></param>
        /// <returns></returns>
        public NcNode TiePieceGetNcNode( RayXYZ axis)
        {
            try
            {
                // Only rays tagged with a TiePieceInfo can become a node. All others give null.
                ab.TiePieceInfo cache = axis.Tag as ab.TiePieceInfo;
                if ( cache == null)
                    return null;

                Matrix34 mat = Matrix34.FromTwoPoints( axis.Org, axis.End);
                // The beam length is the axis length, width and height come from the template, and
                // the axis lies on the top centre. Each node lives in its own new NcTree.
                NcNode node = new NcTree().Root.CreateBeamNode( true, ResourceHelper.GetString( "strTiePiece"), mat, eAxisPosture.TopCenter, axis.Dir.Length, cache.tiePieceTemplate.Width, cache.tiePieceTemplate.Height, 0);
                if ( node != null)
                {
                    // The type code is set and the source axis is kept in Tag.
                    // TiePiecesInsertIntoRoof passes this Tag on to existing beams.
                    node.Typ = 10010;
                    node.Tag = axis;

                    // A saw cut is placed only at an end that has a cut plane. An end without one
                    // stays uncut.
                    if ( cache.cutInfo.mPlane1 != null)
                        CncSaws.CNC_PlaceSaw( node, axis.Org, cache.cutInfo.mPlane1, (PlanePN)null, 0.0, false);

                    if ( cache.cutInfo.mPlane2 != null)
                        CncSaws.CNC_PlaceSaw( node, axis.End, cache.cutInfo.mPlane2, (PlanePN)null, 0.0, false);
                }
                return node;
            }
            catch ( Exception ex)
            {
                Logging.Log( this, ex);
            }
            return null;
        }

        /// <summary>
        /// Erzeugt aus den gegebenen Achslinien neue Zangen/Laschen und ersetzt die
        /// in axisList überliegenden Komponenten. Nachdem die axisList abgearbeitet
        /// wurde, werden die nicht ersetzten Zangen/Laschen "aufgeräumt".
        /// </summary>
        /// <param name="axisList"></param>
        /// <returns></returns>
        public BaseObjectCollList TiePiecesInsertIntoRoof( RayXYZArray axisList)
        {
            // Uses the whole roof and always overrides existing tie pieces.
            return this.TiePiecesInsertIntoRoof( null, axisList);
        }

        /// <summary>
        /// Liefert alle Können eines ggf. angegegen Dachabschitts.
        /// </summary>
        /// <param name="roof"></param>
        /// <param name="rSection"></param>
        /// <returns></returns>
        internal static BaseObjectCollList GetListOfCreases( AECRoofElement roof, BaseRoofSection rSection)
        {
            // Collects BeamTiePiece components below the section, or below the whole roof when no
            // section is given.
            BaseObjectCollList creaseList = null;
            if ( rSection != null)
            {
                // take all crease from the given roof section
                creaseList = rSection.FindChildren( typeof( BeamTiePiece), true);
            }
            else
            {
                // no roof section defined - take all creases from the whole roof
                creaseList = roof.FindChildren( typeof( BeamTiePiece), true);
            }

            // Copied pieces are collected first and removed in a second loop, so creaseList is not
            // changed while it is being looped over.
            BaseObjectCollList copiedCreases = new BaseObjectCollList();
            foreach ( IBaseObject child in creaseList)
            {
                BeamTiePiece o = (BeamTiePiece)child;
                if ( o.IsManuel( ComponentManuelFlags.copied))
                {
                    copiedCreases.Add( o);
                }
            }

            foreach ( IBaseObject child in copiedCreases)
            {
                BeamTiePiece o = (BeamTiePiece)child;
                creaseList.Remove( o);
            }

            return creaseList;
        }

        /// <summary>
        /// Erzeugt aus den gegebenen Achslinien neue Zangen/Laschen und ersetzt die
        /// in axisList überliegenden Komponenten. Nachdem die axisList abgearbeitet
        /// wurde, werden die nicht ersetzten Zangen/Laschen "aufgeräumt".
        /// </summary>
        /// <param name="rSection">Dachabschnitt; wenn null, wird das ganze Dach betrachtet</param>
        /// <param name="axisList"></param>
        /// <returns>Liste der neuen Zangen</returns>
        public BaseObjectCollList TiePiecesInsertIntoRoof( BaseRoofSection rSection, RayXYZArray axisList)
        {
            // alwaysOverride is true, so every given axis is used, and pieces not matched are
            // removed.
            BaseObjectCollList existTieList = GetListOfCreases( roof, rSection);
            return TiePiecesInsertIntoRoof( axisList, existTieList, true);
        }

        private RayXYZ TiePieceCalculateAxis( BeamTiePiece tiePiece, double zCorrect, Vector3 pr, ref int idx)
        {
            try
            {
                // The axis starts at the bough origin and runs along its local X for the beam
                // length. Its Tag is the beam itself.
                Matrix34 mat = tiePiece.Bough.ComputeGlobalMatrix();

                RayXYZ res = new RayXYZ( true, mat.Origin, mat.MultPointX( tiePiece.NcBeamProperties.Length), tiePiece);

                BaseRoofCrease crease = ((AECElement)tiePiece.Parent).FindParent( typeof(BaseRoofCrease)) as BaseRoofCrease;
                // The template index stored as "TempIndex" when the beam was made lets the start
                // height be rebuilt. Only Org.z is changed, End keeps the height from the bough.
                if ( tiePiece.Bough.Attributes.GetValue( "TempIndex", ref idx))
                {
                    if ( idx >= 0)
                    {
                        TiePiece tiePieceTemplate = crease.CreaseProperties.Data.TiePieces[ idx];
                        // Start height = template support height + template height + roof level.
                        // For example, 2.40 + 0.20 + 0.30 gives 2.90.
                        res.Org.z = tiePieceTemplate.SupportHeight + tiePieceTemplate.Height + zCorrect;
                    }
                    else
                        Trace.WriteLine( "ACHTUNG: unsinniger Index auf Zange/Lasche");
                }
                return res;
            }
            catch( Exception ex)
            {
                // Any failure, such as a missing parent crease, is logged at debug level and
                // yields null. The caller skips null.
                Logging.Log( this, ex, LoggingType.Debug);
            }
            return null;
        }

        // Erzeuge axList aus Zangenliste, um den Aufwand einer CAxis zu vermeiden - wegen der Geschwindigkeit
        private RayXYZArray ConvertTiePiecesIntoAxisArray( BaseObjectCollList existTieList)
        {
            int idx = -1;
            RayXYZArray resultList = new RayXYZArray();
            // The roof level is read once and used as the z correction for every piece.
            double zCorrect = roof.GetLevelZ();
            
            var pre = new Vector3( 1.0, 0.0, 0.0);
            
            foreach ( IBaseObject child in existTieList)
            {
                BeamTiePiece tiePiece = (BeamTiePiece)child;
                // idx is shared across calls and updated only when a piece carries the attribute.
                RayXYZ axis = TiePieceCalculateAxis( tiePiece, zCorrect, pre, ref idx);
                if ( axis != null)
                {
                    resultList.Add( axis);
                }
            }

            return resultList;
        }

        /// <summary>
        /// Erzeugt aus den gegebenen Achslinien neue Zangen/Laschen und ersetzt die
        /// in axisList überliegenden Komponenten. Nachdem die axisList abgearbeitet
        /// wurde, werden die nicht ersetzten Zangen/Laschen "aufgeräumt".
        /// </summary>
        /// <param name="axisList"></param>
        /// <param name="existTieList">Liste der existierenden Zangen/Laschen</param>
        /// <param name="alwaysOverride">true: wird nach rebuild des Dachs ausgeführt; false: user hat F5 gedrückt (refresh)</param>
        /// <returns>Liste der neuen Zangen</returns>
        public BaseObjectCollList TiePiecesInsertIntoRoof( RayXYZArray axisList, BaseObjectCollList existTieList, bool alwaysOverride)
        {
            try
            {
                BaseObjectCollList newTieList = new BaseObjectCollList();

                // In override mode every given axis is used, and each keeps whatever parentTiePice
                // its info already held.
                RayXYZArray useAxisList = axisList;
                // In refresh mode only new axes that lie on an existing piece's axis (tolerance
                // 0.1) are used. All other new axes are dropped.
                if ( !alwaysOverride && existTieList.Count > 0)
                {
                    useAxisList = new RayXYZArray();

                    double dParam = 0.0;
                    RayXYZArray existTieWithAxis = ConvertTiePiecesIntoAxisArray( existTieList);
                    foreach ( RayXYZ newAxis in axisList.Rays)
                    {
                        RayXYZ foundAxis = null;
                        foreach ( RayXYZ existRay in existTieWithAxis.Rays)
                        {
                            // The first matching existing axis wins, and dParam is not used
                            // afterwards.
                            if ( RayXYZ.LineAboutLine( newAxis, existRay, 0.1, ref dParam))
                            {
                                foundAxis = existRay;
                                break;
                            }
                        }

                        // A matched axis links its info to the existing beam through
                        // parentTiePice. That beam's axis leaves the match pool unless the new
                        // axis is clipped, so a clipped piece can be matched by several new axes.
                        if ( foundAxis != null)
                        {
                            // Bestehende Zangen sollen ggf. ersetzt werden
                            useAxisList.Add( newAxis);

                            ab.TiePieceInfo cache = newAxis.Tag as ab.TiePieceInfo;
                            if ( cache != null)
                            {
                                cache.parentTiePice = foundAxis.Tag as BeamTiePiece;

                                // remove from the existing tie pieces, if not clipped
                                if ( !cache.IsClipped)
                                    existTieWithAxis.Rays.Remove( foundAxis);
                            }
                        }
                    }
                }

                AECMaterial mat = null;
                try
                {
                    // Material 7 of the roof is used for new beams. If the lookup throws, the
                    // beams get a null material.
                    int id = 7;
                    mat = roof.RoofProps.Materials[ id] as AECMaterial;
                }
                catch ( Exception ex)
                {
                    Logging.Log( this, ex);
                }

                // Template properties from which each new beam's properties are built together
                // with its node.
                BaseNcBeamProperties existProps = new BaseNcBeamProperties( typeof( BeamTiePiece), eNcBeamTypes.FreeTimber, true);
                // Starts as all existing pieces, and each piece that gets updated is taken out.
                // Whatever is left at the end may be removed.
                BaseObjectCollList remTies = new BaseObjectCollList( existTieList);
                // Existing beams already updated. A second axis pointing to the same beam creates
                // a new beam instead of updating it again.
                BaseObjectCollList doubles = new BaseObjectCollList();

                for ( int i = 0; i < useAxisList.Rays.Count; ++i)
                {
                    RayXYZ newAxis = useAxisList.Item( i);
                    NcNode tiePieceNewNode = TiePieceGetNcNode( newAxis);
                    if ( tiePieceNewNode != null)
                    {
                        ab.TiePieceInfo cache = newAxis.Tag as ab.TiePieceInfo;
                        BeamTiePiece existTiePiece = cache.parentTiePice;

                        if ( existTiePiece != null &&  !doubles.Contains( existTiePiece))
                        {
                            doubles.Add( existTiePiece);
                            // Pieces not edited by hand get a new bough and rebuilt solid.
                            // Hand-edited ones keep their geometry and get only the new axis as
                            // bough Tag.
                            if ( !existTiePiece.IsManuel( ComponentManuelFlags.geometrical))
                            {
                                // Geänderte Zangen auch korrigieren
                                NcTree tree = new NcTree();
                                existTiePiece.Bough = tree.Root.InsertBough( tiePieceNewNode);
                                existTiePiece.ConstructSolidGeometry();
                            }
                            else
                            {
                                // Rest kann geladen werden
                                existTiePiece.Bough.Tag = tiePieceNewNode.Tag;
                            }

                            remTies.Remove( existTiePiece);
                        }
                        else
                        {
                            // Here parentTiePice is null or already used, so a new beam is made.
                            BaseNcBeamProperties props = new BaseNcBeamProperties( existProps, tiePieceNewNode);

                            Document doc = null;
                            if ( roof != null)
                                doc = roof.Document;

                            BeamTiePiece beam = new BeamTiePiece( doc, props);
                            beam.CopyMaterialFrom( mat);

                            // index auf template
                            ab.RafterBeamInfo cutData = cache.cutInfo.mPlane1.Tag as ab.RafterBeamInfo;
                            // The rafter info of the start cut plane is used, or of the end cut
                            // plane if the start has none. Without either, the new beam is not
                            // added anywhere or returned.
                            if ( cutData == null)
                                cutData = cache.cutInfo.mPlane2.Tag as ab.RafterBeamInfo;
                            
                            if ( cutData != null)
                            {
                                // The beam is placed under the roof surface that holds the rafter.
                                // Without such a surface it is dropped and a debug line is logged.
                                BaseRoofSurface surface = cutData.parentBeam.FindParent( typeof(BaseRoofSurface)) as BaseRoofSurface;

                                if ( surface != null)
                                {
                                    Crease crease = cutData.parentCrease.CreaseProperties.Data;
                                    if ( crease != null)
                                    {
                                        int index = crease.TiePieces.IndexOf( cache.tiePieceTemplate);
                                        if ( index >= 0)
                                        {
                                            // Stores the template's position in the crease's
                                            // template list, which TiePieceCalculateAxis reads
                                            // back as "TempIndex".
                                            tiePieceNewNode.Attributes.Set( new NcAttribute( "TempIndex", index.ToString(), false));
                                        }
                                    }

                                    // The result holds only newly created beams, not existing ones
                                    // that were updated.
                                    newTieList.Add( beam);
                                    surface.AddChildElement( beam, false);
                                }
                                else
                                {
                                    Logging.Log( this, "--> no referece to a roof surface", LoggingType.Debug);
                                }
                            }
                        }
                    }
                }

                // Remove unused Components
                foreach ( IBaseObject o in remTies)
                {
                    BeamTiePiece tiePiece = (BeamTiePiece)o;

                    AECElement parentElem = tiePiece.Parent as AECElement;
                    // Leftover pieces are removed only when they have a parent and carry none of
                    // the copied, geometrical, transformed or rotated hand-edit flags.
                    if ( parentElem != null              && 
                         !tiePiece.IsManuel( ComponentManuelFlags.copied)      &&
                         !tiePiece.IsManuel( ComponentManuelFlags.geometrical) &&
                         !tiePiece.IsManuel( ComponentManuelFlags.transformed) &&
                         !tiePiece.IsManuel( ComponentManuelFlags.rotated))
                    {
                        parentElem.RemoveChildElement( tiePiece, false);
                    }
                }

                return newTieList;
            }
            catch ( Exception ex)
            {
                Logging.Log( this, ex);
            }
            // Null means an exception was logged. An empty list means no new beam was made.
            return null;
        }

        /// <summary>
        /// Setzt Abschnitt für alle im Trimmer-Array liegenden Trimmer-Joints.
        /// </summary>
        /// <param name="trimmerAxArray"></param>
        public void TiePiecesInsertTrimmerJoists( RayXYZArray trimmerAxArray)
        {
            try
            {
                // Get creases    
                BaseObjectCollList creaseList = roof.FindChildren( typeof(BaseRoofCrease), true);
                // Each crease of the whole roof is handled, whatever the trimmer array contains.
                foreach ( IBaseObject o in creaseList)
                {
                    BaseRoofCrease crease = (BaseRoofCrease)o;

                    // 1. Get local list of trimmer joints
                    BaseObjectCollList trimmerList = ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel( crease, typeof( BeamTrimmerJoint), true);
                    // Only automatic tie-piece trimmers are candidates. Trimmers edited
                    // geometrically by hand are not collected and so are never removed.
                    BaseObjectCollList tiePieceTrimmer = new BaseObjectCollList();
                    foreach ( IBaseObject child in trimmerList)
                    {
                        BeamTrimmerJoint child1 = (BeamTrimmerJoint)child;
                        if ( child1.IsTiePieceTrimmer)
                        {
                            tiePieceTrimmer.Add( child1);
                        }
                    }

                    // 2. Collect the trimmer axes belonging to this crease
                    RayXYZArray thisTrimmerAxArray = new RayXYZArray();
                    foreach ( RayXYZ axis in trimmerAxArray.Rays)
                    {
                        ab.TrimmerInfo cache = axis.Tag as ab.TrimmerInfo;
                        // Axes are assigned to a crease through the parentCrease in their
                        // TrimmerInfo. Axes without that info are ignored.
                        if ( cache != null && cache.parentCrease.Equals( crease))
                        {
                            thisTrimmerAxArray.Add( axis);
                        }
                    }

                    // 3. Insert new case
                    if ( thisTrimmerAxArray.Count > 0)
                    {
                        // CreateTrimmerBeam gets the old trimmers by ref. Whatever is left in the
                        // list afterwards is removed below.
                        CreateTrimmerBeam( crease, thisTrimmerAxArray, ref tiePieceTrimmer);
                    }

                    // With no axes for a crease, all its automatic tie-piece trimmers are removed.
                    foreach ( IBaseObject child in tiePieceTrimmer)
                    {
                        BeamTrimmerJoint o1 = (BeamTrimmerJoint)child;
                        crease.RemoveChildElement( o1, false);
                    }
                }
            }
            catch ( Exception ex)
            {
                Logging.Log( this, ex);
            }
        }

        private NcNode TiePieceGetFrontClipping( CyRoofEdge edge, int funcId)
        {
            try
            {
                CyRoofEdgeInfo info = edge.Info;
                if ( info == null)
                    return null;

                // The edge's own NC component is used if its type matches funcId.
                NcNode node = info.NcComponent as NcNode;
                if ( node != null && node.Typ == funcId)
                    return node;

                // check first neighbour
                CyRoofEdge neighbourEdge = info.NeighbourEdge;
                // Otherwise only the one direct neighbour edge is checked, not a chain of
                // neighbours.
                if ( neighbourEdge == null)
                    return null;

                info = neighbourEdge.Info;
                if ( info == null)
                    return null;

                node = info.NcComponent as NcNode;
                if ( node != null && node.Typ == funcId)
                    return node;

                return null;
            }
            catch ( Exception ex)
            {
                Logging.Log( this, ex);
            }
            return null;
        }

        private bool TieGetCuttingPlane( Vector3 p1, Vector3 p2, CyRoofEdge edge, double side, NcPage page, ref PlanePN plane)
        {
            try
            {
                // Looks for a front clipping component of type 10019 on the section edge or its
                // neighbour. Without one, false is returned and plane is left unchanged.
                NcNode clippingNode = TiePieceGetFrontClipping( edge, 10019);
                if ( clippingNode != null)
                {
                    // The cut plane is the node page's XZ plane shifted to one side by side times
                    // the page width. With side ±0.5 this is a long face of the beam.
                    PlanePN cutPlane = new PlanePN( page.GetPlaneXZ( side * page.sizeY));
                    NcPage clippingPage = new NcPage( clippingNode, eRefPageTyp.Rib, true);

                    // assume widht of two edges
                    RayXYZ left = new RayXYZ( clippingPage.GetRay( -0.5 * clippingPage.sizeY, 0.0));
                    // The two side edges of the clipping component, half its width left and right
                    // of its axis.
                    RayXYZ right = new RayXYZ( clippingPage.GetRay( 0.5 * clippingPage.sizeY, 0.0));

                    Vector3 res1 = null;
                    // Both side edges must meet the cut plane. Otherwise no plane is returned.
                    if ( ( res1 = left.InterSection( cutPlane)) != null)
                    {
                        Vector3 res2 = null; 
                        if ( ( res2 = right.InterSection( cutPlane)) != null)
                        {
                            Vector3 resFront = new Vector3( res1);

                            // Each hit is ranked by its projection parameter along p1→p2. The hit
                            // with the smaller value, nearer p1, becomes the cut point.
                            double len1 = Vector3.GetLambdaPlumb( p1, p2, res1);
                            double len2 = Vector3.GetLambdaPlumb( p1, p2, res2);
                            if ( len2 < len1)
                                resFront = res2;

                            Vector3 dir = ( p2 - resFront);
                            // The plane's normal is the XY direction from the cut point to p2,
                            // turned by a quarter turn in the plane.
                            plane = new PlanePN( resFront, Vector3.Normalize( new Vector3( -dir.y, dir.x, 0.0)));
                            return true;
                        }
                    }
                }
                return false;
            }
            catch ( Exception ex)
            {
                Logging.Log( this, ex);
            }
            return false;
        }

        private void TieGetCuttingPlaneSpecial( bool isWall, 
                                                NcNode node, 
                                                Vector3 p1, Vector3 p2,
                                                ref CyRoofEdge crsEdge1, ref CyRoofEdge crsEdge2,
                                                ref RayXYZ trimmerEdge1, ref RayXYZ trimmerEdge2,
                                                ref PlanePN plane1, ref PlanePN plane2)
        {
            // The trimmer edges are mapped into the frame of the p1→p2 axis so their sideways (y)
            // positions can be compared.
            Matrix34 gl1 = Matrix34.Invert( Matrix34.FromTwoPoints( p1, p2));
            Vector3 lref1 = gl1.MultPoint( trimmerEdge1.Org);
            Vector3 lref2 = gl1.MultPoint( trimmerEdge1.Org + trimmerEdge1.Dir);
            Vector3 rref1 = gl1.MultPoint( trimmerEdge2.Org);
            Vector3 rref2 = gl1.MultPoint( trimmerEdge2.Org + trimmerEdge2.Dir);

            // Each edge is ranked by the smaller y of its two ends. For example, left ends at y
            // 0.3 and 0.5 give 0.3, right ends at -0.2 and 0.1 give -0.2, so the edges are
            // swapped.
            double ref1y = Util.Min( lref1.y, lref2.y);
            double ref2y = Util.Min( rref1.y, rref2.y);
            // After the swap, edge 1 is the one further toward negative local y. The swap is
            // visible to the caller through ref.
            if ( ref2y < ref1y)
            {
                CyRoofEdge edgeTemp = crsEdge1;
                crsEdge1 = crsEdge2;
                crsEdge2 = edgeTemp;

                RayXYZ rayTemp = trimmerEdge1;
                trimmerEdge1 = trimmerEdge2;
                trimmerEdge2 = rayTemp;
            }

            // The p1/p2 swap for non-wall cases affects only this method's planes, because p1 and
            // p2 are not passed by ref.
            if ( !isWall)
            {
                Vector3 temp = p1;
                p1 = p2;
                p2 = temp;
            }

            NcPage page = new NcPage( node, eRefPageTyp.Rib, true);
            // Edge 1 is cut on the -0.5 side of the beam and edge 2 on the +0.5 side.
            if ( !TieGetCuttingPlane( p1, p2, crsEdge1, -0.5, page, ref plane1))
            {
                // Without a clipping component, the cut goes through the middle of the trimmer
                // edge, across it in XY.
                plane1 = new PlanePN( trimmerEdge1.Org + trimmerEdge1.Dir * 0.5, Vector3.Normalize( new Vector3( -trimmerEdge1.Dir.y, trimmerEdge1.Dir.x, 0.0)));
            }

            // get plane2
            if ( !TieGetCuttingPlane( p1, p2, crsEdge2, 0.5, page, ref plane2))
            {
                // The same fallback for the second side, using trimmer edge 2.
                plane2 = new PlanePN( trimmerEdge2.Org + trimmerEdge2.Dir * 0.5, Vector3.Normalize( new Vector3( -trimmerEdge2.Dir.y, trimmerEdge2.Dir.x, 0.0)));
            }
        }


        #endregion // Public Methods
    }
    #endregion // Class RoofStaticalStructure
}
