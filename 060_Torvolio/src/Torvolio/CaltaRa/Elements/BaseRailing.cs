/*
 * Builds and maintains a 3D railing from a base polyline. The railing path is the input polyline
 * offset sideways by a distance, and is held at a set height above the working plane.
 * ConstructSolidGeometry drops the old geometry and calls ConstructSolids. ConstructSolids cuts
 * each path edge into segment points, lets the properties create segments, builds each segment's
 * solids with BuildSegmentSolids and appends one continuous handrail solid last.
 * GetVisualizationObject turns the cached solids and any object-file parts into a scene node tree.
 * The rebuildAll flag is set by OnApplyingData or Reshape and consumed by the next rebuild. In the
 * static preview path, parts that belong to the following segment are tagged so
 * UpdatePreviewAndSceneNode draws them semi-transparent.
 */
using System;
using System.Runtime.Serialization;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.Attributes;
using Path = System.IO.Path;
using Application = Torvolio.CyCore.Application;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Hatchures;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Geometry;

namespace Torvolio.CaltaRa.Elements
{
    #region BaseRailing-Klasse
    /// <summary>
    /// Die Basisklasse für ein Geländer
    /// </summary>
    [Serializable()]
    public class BaseRailing : BaseSolidConstructionPath, ICustomTaskProvider,IReshapeable
    {
        /// <summary>
        /// Set by OnApplyingData when distance or segment-length settings change, and by Reshape.
        /// It is passed to ConstructSolids as changeSegments and reset after each rebuild, so a
        /// forced full rebuild happens only once.
        /// </summary>
        private bool rebuildAll = false;
        /// <summary>
        /// Distance value captured in OnApplyingData before the base call; OnAppliedData compares
        /// it with the new Distance to shift the path by the difference.
        /// </summary>
        private double lastDistance = 0;

        /// <summary>
        /// Erzeugt ein neues Geländer anhand der angegebenen Properties
        /// </summary>
        public BaseRailing(Document doc, BaseRailingProperties fenceProps)
        : base(doc, new BasePropertiesCollList() { fenceProps })
        {
            
        }

        /// <summary>Kopiert ein bestehendes Geländer</summary>
        private BaseRailing(BaseRailing b) : base((AECElement)b)
        {

        }
 
        #region Deserialization / Serialization

        /// <summary>Deserialisiert ein Geländer aus einem Stream</summary>
        public BaseRailing(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
       
        #endregion
        #region Clone | CloneUndo
        /// <summary>
        /// Kopiert das Geländer für die UndoList.
        /// </summary>
        /// <returns>Geländer</returns>
        public override object CloneUndo()
        {
            // Unlike Clone, no new objectGuid is assigned, so the undo copy keeps the same
            // identity as this railing.
            return new BaseRailing(this);
        }

        /// <summary>
        /// Kopiert das Geländer.
        /// </summary>
        /// <returns>Geländer.</returns>
        public override object Clone()
        {
            // A duplicate gets a fresh objectGuid so it is a distinct object in the document.
            BaseRailing duplicate = new BaseRailing(this);
            duplicate.objectGuid = System.Guid.NewGuid();
            return duplicate;
        }
        #endregion

        #region overrides & virtuals

        /// <summary>
        /// Gibt zurück, ob diese Geometrie von der angegebenen Änderung betroffen sein kann.
        /// </summary>
        /// <param name="modification">Modifikation, die überprüft wird</param>
        /// <returns>True wenn dieses Obekt von der Änderung beeinflusst werden kann, ansonsten false.
        /// </returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // Any modification that includes the AssignProperties flag is reported as not
            // affecting this railing; every other modification is.
            if (Torvolio.PrilaZo.FlagSet.AnyFlagsSet(modification, Modifications.AssignProperties))
                return false;
            return true;
        }

        /// <summary>
        /// Gibt an, ob dieses Objekt beim manuellen zeichnen vor der Fertigstellung gezeichnet werden kann.
        /// </summary>
        public override bool AllowDrawCustom
        {
            get
            {
                // The railing is not drawn while it is still being placed by hand.
                return false;
            }
        }

        /// <summary>
        /// Erstellt die Geometrie des Objektes neu.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            // The visualization node is dropped first so the next GetVisualizationObject call
            // rebuilds it from the new solids rather than returning stale nodes.
            DisposeVisualizationObject(false);
            ClearSolidGeometry();
            solidFacePolys.Clear();
            // rebuildAll decides whether segment objects are recreated, not just the solids of the
            // existing segments.
            ConstructSolids(null, rebuildAll);
            // Reset here so a single forced rebuild does not carry over into later ordinary
            // rebuilds.
            rebuildAll = false;
        }

        /// <summary>
        /// Erstellt einen 3D-Vorschau-Knoten für ein Geländersegment.
        /// </summary>
        /// <param name="props"> "Properties" des Geländers</param>
        /// <returns>Knoten der Vorschau</returns>
        public static ISceneNode 
            ConstructPreviewSegment(BaseRailingProperties props, MaterialList visuMats, Transform3DList texTrans, bool changeScale)
        {
            // When only the current segment is being edited and one exists, the preview shows it;
            // otherwise it shows the default segment. Both are cast to RailingSegment.
            RailingSegment defaultSegment
                = (RailingSegment)(props.OnlyCurrentSegment && props.CurrentSegment != null ? props.CurrentSegment : props.DefaultSegment);

            ISceneNode transferNode = SceneManager.CreateGeometryNode();
            // The preview is built in local coordinates along the positive x axis from the origin,
            // with the chosen segment's length, so it does not depend on where the segment lies in
            // the model.
            Line3 baseLine = new Line3(new Vector3(), new Vector3(defaultSegment.SegmentLine.Length, 0, 0));
        
            // The grid of the source segment is refreshed before the copy is made, so baseSegment
            // starts from the current bar layout.
            defaultSegment.Filling.CreateOrUpdateGrid();
            // Working copy whose line is replaced by the local baseLine; BuildSegmentSolids then
            // changes the copy's grids rather than the source's.
            RailingSegment baseSegment = new RailingSegment(defaultSegment);
            baseSegment.SegmentLine.CopyValuesFrom(baseLine);
            // In 3D-object mode the whole segment is one loaded model, stretched to the segment
            // length and the filling height.
            if (props.UseSegmentObject3D)
            {
                ISceneNode visu = SceneManager.LoadSceneNode(IOManager.IORegistry[CyFileType.Object3D].
                       DefaultPaths.GetAbsolutePath(props.ObjFile));
                Vector3 ext = visu.GetWorldExtends();
                
                 
                // The model fills only the height below the handrail, so the handrail height is
                // taken off when a handrail is present.
                double height = props.Height;
                if (props.WithHandrail)
                    height -= props.DefaultSegment.Handrail.Height;


                // x is scaled so the model's width equals the segment length, and z so its height
                // equals the filling height; y is kept. Example: a model 2.0 wide on a 1.5 segment
                // gets an x factor of 0.75.
                visu.TransformControl.ScaleBy(
                  baseLine.Length / ext.x, 1, height / ext.z);
             
                // Extents are read again after scaling because the move below must use the scaled
                // size.
                ext = visu.GetWorldExtends();
                visu.Moveable = true;
                // The node is moved to half its scaled extents in each axis.
                visu.TransformControl.MoveTo(ext.x / 2, ext.y / 2, ext.z / 2);

                transferNode.AddChild(visu);
            }
            else
            {
                // onlyPreview is true, so BuildSegmentSolids also adds the following segment's
                // pole and base, tagged for transparent drawing.
                SolidCollList solids = BuildSegmentSolids(props, baseLine, baseSegment, defaultSegment.IsLastSegment, true);
                // BuildSegmentSolids set the pole sizes on the copy's grids; they are copied back
                // so the source segment's grids carry the same values.
                defaultSegment.Filling.HorizontalGrid.FullPoleSize = baseSegment.Filling.HorizontalGrid.FullPoleSize;
                defaultSegment.Filling.HorizontalGrid.PoleSize = baseSegment.Filling.HorizontalGrid.PoleSize;
                defaultSegment.Filling.VerticalGrid.FullPoleSize = baseSegment.Filling.VerticalGrid.FullPoleSize;
                defaultSegment.Filling.VerticalGrid.PoleSize = baseSegment.Filling.VerticalGrid.PoleSize;
                for (int i = 0; i < solids.Count; i++)
                {
                    // Each solid becomes its own child node, using the given materials.
                    ISceneNode vObj = solids[i].VisualizationObject(visuMats);
                    transferNode.AddChild(vObj);
                
                }
                
                // Pole aus CYG laden
                if (defaultSegment.Pole.ProfileType == ProfileType.FromObjectFile)
                {
                    // Poles from an object file: the first call loads the pole at the segment
                    // start and the second loads the other one. Unless this is the last segment,
                    // the second pole is shifted by one pole width and tagged as the next
                    // segment's pole.
                    ISceneNode poleNode = defaultSegment.Pole.LoadPoleNode(defaultSegment.SegmentLine, false);
                    if (poleNode != null)
                        transferNode.AddChild(poleNode);
                    poleNode = defaultSegment.Pole.LoadPoleNode(defaultSegment.SegmentLine, true);
                    // For the last segment the second pole stays untagged, because it closes this
                    // railing rather than starting another segment.
                    if (poleNode != null && !defaultSegment.IsLastSegment)
                    {
                        poleNode.Tag = true;
                        poleNode.TransformControl.MoveBy(defaultSegment.Pole.Size.x, 0, 0);
                    }
                    if (poleNode != null)
                        transferNode.AddChild(poleNode);
                }
                // Grid and horizontal fillings can take vertical bars from an object file.
                if (defaultSegment.Filling.FillingType == FillingType.Grid || defaultSegment.Filling.FillingType == FillingType.Horizontal)
                {
                    if (defaultSegment.Filling.VerticalGrid.ProfileType == ProfileType.FromObjectFile)
                    {
                        // Bars are loaded when the segment was changed by the user, or when its
                        // bar object file (compared case-insensitively) and node size match the
                        // default segment's.
                        if (defaultSegment.UserChanged || // Alle Stäbe benutzerdefiniert,Aber das übergebene Material steht
                            // auf Default Material. Also muss...

                        (defaultSegment.Filling.VerticalGrid.ObjectFile.ToLower().Equals(
                        props.DefaultSegment.Filling.VerticalGrid.ObjectFile.ToLower()) &&
                        defaultSegment.Filling.VerticalGrid.NodeSize.NearEqual(props.DefaultSegment.Filling.VerticalGrid.NodeSize)))
                        {

                            // The default segment's bar node is loaded once and kept, provided the
                            // file exists, so later loads can reuse it.
                            if (props.DefaultSegment.Filling.VerticalGrid.ObjectNode == null 
                                    && File.Exists(props.DefaultSegment.Filling.VerticalGrid.ObjectFile))
                                props.DefaultSegment.Filling.VerticalGrid.ObjectNode =
                                    (SceneNode)SceneManager.LoadSceneNode(props.DefaultSegment.Filling.VerticalGrid.ObjectFile);

                            // The first argument true requests the preview form of the bars; no
                            // shared node is passed.
                            foreach (ISceneNode node in defaultSegment.LoadStabs(true, null, props.PlaneType, defaultSegment.SegmentLine.p1.z, props.WithHandrail, changeScale))
                                transferNode.AddChild(node);
                        }
                    }
                }

                // Grid and vertical fillings can take horizontal bars from an object file. A grid
                // filling may pass both this test and the one above.
                if (defaultSegment.Filling.FillingType == FillingType.Grid || defaultSegment.Filling.FillingType == FillingType.Vertical)
                {
                    if (defaultSegment.Filling.HorizontalGrid.ProfileType == ProfileType.FromObjectFile)
                    {
                        foreach (ISceneNode node in defaultSegment.LoadStabs(true, null, props.PlaneType, defaultSegment.SegmentLine.p1.z, props.WithHandrail, changeScale))
                            transferNode.AddChild(node);
                    }
                }

                // The solids were only needed to make scene nodes; the preview returns nodes, so
                // the solids are disposed here.
                solids.ClearAndDispose();
            }
            //Handläufe und PolsVerbinder

            BuildHandrailSolids(defaultSegment, props, transferNode, visuMats);
            // Applies materials and texture transforms, and gives every tagged child the shared
            // transparent material.
            UpdatePreviewAndSceneNode(transferNode, visuMats, texTrans);
            return transferNode;
        }

        /// <summary>
        /// Builds the preview handrail along a local x-axis line of the segment's length. When the
        /// segment is not the last, it adds a tagged piece bridging the next pole. With connectors
        /// it adds upright connector pieces at both segment ends.
        /// </summary>
        private static void BuildHandrailSolids(RailingSegment defaultSegment, BaseRailingProperties props, ISceneNode transferNode, MaterialList visuMats)
        {
            #region Handrails & PoleConnectors
            // Nothing is built when the railing has no handrail.
            if (props.WithHandrail)
            {
                Handrail handrail = props.DefaultSegment.Handrail;
                Poly2 profile = handrail.Profile.GetPoly2(false);
                // The profile is turned a quarter turn about its own center before sweeping; the
                // full build in ConstructSolids turns it half a turn instead.
                profile.Rotate(profile.GetCenter(), Math.PI / 2);

                profile.Winding = CyMath.Util.WindingRule.Clockwise;
                Solid handSolid = new Solid();

                Poly3 sweepPoly = new Poly3();

                Line3 lLine = new Line3(new Vector3(), new Vector3(defaultSegment.SegmentLine.Length, 0, 0));

                // Length of the stretch across the next pole. The base width is used when the pole
                // has a base offset greater than zero, otherwise the pole width.
                double ofs =
                    defaultSegment.Pole.BaseOffset > 0 ? defaultSegment.Pole.BaseSize.x : defaultSegment.Pole.Width;

                sweepPoly.Points.Add(lLine.p1);
                sweepPoly.Points.Add(lLine.p2);
                // The handrail is swept along the two-point line from the local origin to the
                // segment end.
                handSolid.Sweep(new Poly3(profile), sweepPoly, 4, 4, 4, 4);

                Solid connectorSolid = new Solid();

                // Height of the handrail sweep: the handrail position plus half its height, plus
                // OffsetZ when connectors lift it. Example: position 0.9, size 0.04 and offset
                // 0.05 give 0.97.
                double z = handrail.Position.z + handrail.Size.z / 2 + (handrail.WithConnector ? handrail.OffsetZ : 0);
                // On every segment but the last, a short piece from the segment end to length plus
                // ofs stands in for the handrail over the next pole. It is tagged so it is drawn
                // transparent.
                if (!defaultSegment.IsLastSegment)
                {
                    Poly3 poly = new Poly3();
                    poly.Points.Add(lLine.p2);
                    poly.Points.Add(lLine.CreateCollinearPoint(lLine.Length + ofs));
                    connectorSolid.Sweep(new Poly3(profile), poly, 4, 4, 4, 4);

                    connectorSolid.Translate(0, 0, z);
                    ISceneNode vis = connectorSolid.VisualizationObject(visuMats);
                    vis.Tag = true;
                    transferNode.AddChild(vis);

                }

                // The main handrail piece gets the same height as the bridging piece.
                handSolid.Translate(0, 0, z);

                transferNode.AddChild(handSolid.VisualizationObject(visuMats));

                // Connector pieces carry the handrail above the poles: one at the start, one at
                // the end.
                if (defaultSegment.Handrail.WithConnector)
                {
                    Solid manualConnector = new Solid();
                    // Duplicate and unneeded points are removed from the connector profile before
                    // sweeping.
                    Poly3 connectorPoly = new Poly3(props.DefaultSegment.Handrail.ConnectorProfile.GetPoly3(true));
                    connectorPoly.RemoveDuplicates();
                    connectorPoly.RemoveUnnecessaryPoints();
                    connectorPoly.Translate(lLine.CreateCollinearPoint(ofs / 2));
                    // The connector is swept straight up by RealOffsetZ from half a pole width
                    // along the line, then lifted to the pole height.
                    manualConnector.Sweep(connectorPoly, new Vector3(0, 0, props.DefaultSegment.Handrail.RealOffsetZ), 0, 0, 0);
                    manualConnector.Translate(0, 0, defaultSegment.Pole.Height);
                    transferNode.AddChild(manualConnector.VisualizationObject(visuMats));
                    // The end copy's shift from the origin. Example: length 2.0 and ofs 0.1 give
                    // (1.9, 0, 0) on the last segment and (2.0, 0, 0) otherwise.
                    Vector3 trans = lLine.CreateCollinearPoint(
                        lLine.Length - (defaultSegment.IsLastSegment ? ofs : 0))
                        - lLine.p1;
                    // The end connector is a copy, so the start connector stays in place. On
                    // non-last segments it is tagged as the next segment's part.
                    Solid tmpConnector = new Solid(manualConnector);
                    tmpConnector.Translate(trans);
                    if (!defaultSegment.IsLastSegment)
                    {
                        tmpConnector.Tag = true;
                    }
                    transferNode.AddChild(tmpConnector.VisualizationObject(visuMats));

                }
            }
            #endregion
        }

        /// <summary>
        /// (Neu-)Laden aller Solids, je nach Typ des Geländers (vertikaler Stab, horizontale Bar,
        /// Handlauf, Pfosten, etc.)
        /// </summary>
        /// <param name="path"> Pfad des Geländersegments</param>
        protected override void ConstructSolids(Poly3List path, bool changeSegments)
        {
            // Makes sure a default segment exists; the pole, base and handrail sizes below are
            // read from it.
            BaseRailingProperties props = RailingProps;
            props.CreateDefaultSegment();

            // The terrain scene node is only used when segments follow the terrain.
            SceneNode terrainObj = (AECManager.GetEnvironment(Document).Terrain.TerrainObject.GetVisualizationObject() as SceneNode);

            // Segments must be created from scratch when none exist yet, even if no rebuild was
            // requested.
            if (!changeSegments)
                changeSegments = props.Segments.Count == 0;

            if (!changeSegments)
            {
                // The path height is checked against the intended height: DistanceToLevel above
                // the foil's working plane point.
                if (props.Path?.Count > 0 && Foil != null)
                {
                    // "Height to Level" wurde nachträglich geändert. PlanPoint des Foil Fragen, mit dem izg geladen wurde.
                    double heightToPlanPoints = props.DistanceToLevel + Foil.WorkingPlane.PlanePoint.z;
                    heightToPlanPoints = heightToPlanPoints - props.Path[0].p1.z;

                    // Example: DistanceToLevel 1.0, plane point z 3.0 and path start z 3.5 give a
                    // difference of +0.5. The path data is moved up by 0.5 without changing
                    // DistanceToLevel, because the second argument is false.
                    if (Util.Abs(heightToPlanPoints) > 0.00001)      // Differenz entstand nach Fangfenster-Überprüfung.
                    {                                                   // und muss entfernt werden.
                        Vector3 transVector = new Vector3(0, 0, heightToPlanPoints);
                        MoveCorrespondingObjects(transVector, false);
                    }
                }
            }


            // The segment points are recomputed unless the user changed segments and segment
            // points already exist.
            if (!props.UserChanged || props.SegmentedPath.Count == 0)
            {
                props.SegmentedPath.Clear();
                for (int j = 0; j < props.Path.Count; j++)
                {
                    // Every path edge is flattened to one height: the foil's plane point, or the
                    // active foil's when this railing has none, plus DistanceToLevel.
                    double z1 = (Foil != null ? Foil.WorkingPlane.PlanePoint.z : Application.ActiveFoil.WorkingPlane.PlanePoint.z) + props.DistanceToLevel;
                    props.Path[j].p1.z = z1;
                    props.Path[j].p2.z = z1;

                    // A copy is used so the extension below does not alter props.Path.
                    Line3 pathSegLine = new Line3(props.Path[j]);

                    // When poles are enabled, every edge after the first is extended at its start
                    // by the pole base offset plus half the pole depth, so its first pole sits at
                    // the corner.
                    if (j > 0)
                    {
                        double poleOffset = props.PoleOptions.HasFlag(PoleSettings.WithPoles) ? props.DefaultSegment.Pole.BaseOffset + props.DefaultSegment.Pole.Size.x / 2 : 0;
                        pathSegLine.Extend(poleOffset, 0);
                    }
                    // With segments on, each edge is cut into pieces; without them the whole edge
                    // becomes one segment.
                    if (props.WithSegments)
                    {
                        props.RealSegmentLength = props.SegmentLength;
                        // Averaging makes the segments fit the edge. The count is the number of
                        // whole segment lengths that fit; on the last edge, when PoleOptions is
                        // exactly AtEnd, the divisor is shortened by the pole width. The remainder
                        // is measured against the full segment length.
                        if (props.AverageSegmentLength)
                        {
                            double offset = 0;
                            if (j == props.Path.Count - 1)
                                offset = props.PoleOptions == PoleSettings.AtEnd ? props.DefaultSegment.Pole.Width : 0;
                            // Example: an edge of 5.5 with segment length 2.0 and no end offset
                            // gives 2 segments and a remainder of 1.5.
                            int tmpSegCount = (int)(pathSegLine.Length / (props.SegmentLength - offset));
                            double reminder = pathSegLine.Length - tmpSegCount * props.SegmentLength;

                            // With UseNextLargestSegSize the remainder is spread over the existing
                            // segments (2.0 + 1.5 / 2 = 2.75). Otherwise one more segment is added
                            // and the edge is divided evenly (5.5 / 3 ≈ 1.833).
                            if (reminder > 0.00001)
                            {
                                if (props.UseNextLargestSegSize)
                                {
                                    props.RealSegmentLength = props.SegmentLength + reminder / tmpSegCount;
                                }
                                else
                                {
                                    tmpSegCount = tmpSegCount + 1;
                                    props.RealSegmentLength = pathSegLine.Length / tmpSegCount;
                                }
                            }
                        }

                        // New segment points are only made when the user has not changed the
                        // segments and the base class is not reconstructing.
                        if (!props.UserChanged && !reconstructing)
                        {
                            Poly3 tmpPath;
                            if (props.FollowTerrain)
                            {
                                // When following the terrain, the points are produced by
                                // ViewMap3D.CreateSegments against the terrain node.
                                tmpPath = ViewMap3D.CreateSegments(null, pathSegLine, Document, props.RealSegmentLength, null, true, (SceneNodeList)new SceneNodeList() { terrainObj }, true, false, true);
                            }
                            else
                            {
                                // Otherwise points are placed at multiples of the segment length
                                // from the edge start. A zero-length edge gives no points.
                                double actPos = 0;
                                tmpPath = new Poly3();
                                while (actPos < pathSegLine.Length)
                                {
                                    tmpPath.Points.Add(pathSegLine.CreateCollinearPoint(actPos));
                                    actPos += props.RealSegmentLength;
                                    // Once the next position is within 0.00001 of the edge end or
                                    // past it, the exact end point is added and the loop stops.
                                    // Example: length 5 and step 2 give points at 0, 2, 4 and 5.
                                    if (actPos + 0.00001 >= pathSegLine.Length)
                                    {
                                        tmpPath.Points.Add(new Vector3(pathSegLine.p2));
                                        break;
                                    }
                                }
                            }

                            // The list is added before it is cleaned, so the cleaning below acts
                            // on the stored list.
                            props.SegmentedPath.Add(tmpPath);
                            tmpPath.RemoveDuplicates();
                            // A final piece shorter than the pole depth plus 0.02 is merged into
                            // the previous one by dropping the next-to-last point. Example: points
                            // 0, 2, 4, 4.05 with pole depth 0.08 become 0, 2, 4.05.
                            if (tmpPath.PointCount > 2 && tmpPath.LastPoint.GetDistanceTo(tmpPath.Points[tmpPath.PointCount - 2]) < props.DefaultSegment.Pole.Size.x + 0.02)
                                tmpPath.Points.RemoveAt(tmpPath.PointCount - 2);
                        }
                    }
                    else
                    {
                        // Without segments the edge's two ends form the only segment.
                        Poly3 tmpPath = new Poly3();
                        tmpPath.Points.Add(pathSegLine.p1);
                        tmpPath.Points.Add(pathSegLine.p2);
                        props.SegmentedPath.Add(tmpPath);
                    }
                }

                // The input polyline is brought to the same height as the path start so 2D and 3D
                // data agree.
                foreach (Vector3 pnt in props.InputPoly.Points)
                {
                    pnt.z = props.Path[0].p1.z;
                }
            }

            // props.CreateSegments builds the segment objects. The loop below expects
            // props.Segments[j] to hold one segment per edge of SegmentedPath[j].
            props.CreateSegments(changeSegments, 0);
            
            // Poles
            if (props.Path.Count > 1)
            {
                //Überprüfen ob Pole links oder Rechts angesetzt werden muß 
                Poly2 polyTest = new Poly2();

                // With two or more path edges, the side of the pole base is decided from the first
                // corner. A triangle is formed from the first edge and the end of the second.
                RailingSegment testSg = props.DefaultSegment;

                polyTest.Points.Add(new Vector2(props.Path[0].p1));
                polyTest.Points.Add(new Vector2(props.Path[0].p2));
                polyTest.Points.Add(new Vector2(props.Path[1].p2));
                polyTest.Closed = true;

                Vector2 middle = new Vector2(props.Path[0].CreateCollinearPoint(props.Path[0].Length / 2));
                Vector2 dir = new Vector2(props.Path[0].GetDirection(true));

                // The test point lies right of the first edge's midpoint, at half the pole depth
                // plus the base thickness.
                Vector2 test2 = middle.AddedToPoint(testSg.Pole.Size.y / 2 + testSg.Pole.BaseSize.z,
                    dir.PerpendicularedRight());


                // If the point falls inside the triangle, the right side faces into the corner;
                // SwapBaseDir inverts the result. The stored flag steers wall-mounted pole bases
                // in BuildSegmentSolids.
                bool res = polyTest.IsPointInside(test2);
                if (testSg.Pole.SwapBaseDir)
                    res = !res;
                props.PoleBaseIsOuter = res;
            }
            
            // BuildSegmentSolids reads PoleOffset, so it is reset before any segment is built.
            props.PoleOffset = 0;

            for (int j = 0; j < props.Segments.Count; j++)
            {
                // Segment i of path j is built on edge i of the segmented path j.
                Line3List push = props.SegmentedPath[j].GetEdges();
                for (int i = 0; i < props.Segments[j].Count; i++)
                {
                    Line3 fLine = push[i];
                    RailingSegment seg = ((RailingSegment)props.Segments[j][i]);

                    // Only the final segment of the final path edge counts as the last segment.
                    // Its solids are kept on the segment and also added to the railing's own list.
                    seg.Solids = BuildSegmentSolids(props, fLine, seg, j == props.Segments.Count - 1 && i == props.Segments[j].Count - 1, false);
                    solids.AddRange(seg.Solids);
                }
            }
            // decline für handrail


            if (props.WithHandrail)
            {
                // The full handrail is one continuous sweep along the whole path rather than one
                // piece per segment.
                Handrail handrail = props.DefaultSegment.Handrail;
                Poly2 profile = handrail.Profile.GetPoly2(false);
                profile.Winding = CyMath.Util.WindingRule.Clockwise;
                profile.Rotate(profile.GetCenter(), Math.PI);
                Solid handSolid = new Solid();

                // The sweep line takes the start of every path edge plus the end of the last one.
                Poly3 lLine = new Poly3();
                for (int i = 0; i < props.Path.Count; i++)
                {
                    Line3 edge = props.Path[i];
                    lLine.Points.Add(edge.p1);
                    if (i == props.Path.Count - 1)
                    {
                        lLine.Points.Add(edge.p2);
                    }
                }

                // Duplicates and unneeded points are removed so that corner planes are only made
                // at real bends.
                lLine.RemoveDuplicates();
                lLine.RemoveUnnecessaryPoints();

                // For each sweep edge, a plane through the edge and a point shifted sideways by
                // 0.2 at the edge end's height is passed to the sweep.
                BaseList<Plane> planes = new BaseList<Plane>();
                for (int i = 0; i < lLine.Points.Count - 1; i++)
                {
                    Line3 myEdge = new Line3(lLine.Points[i], lLine.Points[i + 1]);
                    Line3 parallel = myEdge.CreateParallel(0.2);
                    parallel.p1.z = myEdge.p1.z;
                    parallel.p2.z = myEdge.p2.z;
                    planes.Add(new Plane(myEdge.p1, myEdge.p2, parallel.p2));
                }


                // The half-turned profile is swept along the whole line using these planes.
                handSolid.Sweep(new Poly2(profile), lLine, planes, 4, 4, 4, 4);

                // The handrail is lifted to its position plus its height, less half its profile
                // height.
                handSolid.Translate(0, 0, handrail.Position.z + handrail.Height - handrail.Size.z / 2);

                // The handrail is added after all segment solids. GetVisualizationObject relies on
                // this when it takes the last solid as the handrail.
                solids.Add(handSolid);

                // The texture matrix is built from the profile's first and last points.
                Matrix34 texMat = Matrix34.FromTwoPointsInvers(
              new Vector3(profile.FirstPoint), new Vector3(profile.LastPoint));
                handSolid.TextureMatrixInverted = texMat;
            }
           // The element's transformation is centered on the bounding box of all segment points.
           if (props.SegmentedPath != null)
                transformation.MoveTo(props.SegmentedPath.GetBBox().GetCenter());
        }

        /// <summary>
        /// Erzeugt die Solids für ein Geländersegment.
        /// </summary>
        /// <param name="props"> "RailingProperties" des Geländers </param>
        /// <param name="centerLine"> Die Mittellinie des Segments</param>
        /// <param name="segment"> Segment, das gebaut werden soll </param>
        /// <param name="isLastSegment">Falls es sich um das letzte Segment handelt.</param>
        /// <returns>gebaute Solids.</returns>
        public static SolidCollList BuildSegmentSolids(BaseRailingProperties props, Line3 centerLine, RailingSegment segment, bool isLastSegment, bool onlyPreview)
        {
            // In 3D-object mode a segment has no solids; the loaded models stand in for them.
            if (props.UseSegmentObject3D)
                return new SolidCollList();

            // swap picks how the pole and connector profiles are turned: by π minus the line
            // angle, or by minus the angle. It starts from the 2D direction and is adjusted by the
            // line's angles to the XZ and XY planes.
            Line2 line2 = new Line2(centerLine);
            bool swap = line2.GetDirection().IsNegative();
            if (centerLine.GetAngleTo(PlaneType.XZ) > 0)
            {
                if (centerLine.GetAngleTo(PlaneType.XY) < -0.00001)
                {
                    swap = !swap;
                }
            }
            else if (swap && centerLine.GetAngleTo(PlaneType.XY) > -0.00001)
            {
                swap = false;
            }
            SolidCollList solids = new SolidCollList();
            Poly3 sweepPoly = new Poly3(new Poly3() { Points = { new Vector3(centerLine.p1), new Vector3(centerLine.p2) } });

            // Position of the segment: end of the railing, last on its path edge, or an ordinary
            // segment.
            SegmentPosition position = segment.IsLastSegment ? SegmentPosition.EndSegment : segment.LastInRow ? SegmentPosition.LastInRow : SegmentPosition.Normal;

            // Den Pole-Offset für den Füllungsstab bestimmen.
            double poleS = props.PoleOptions != PoleSettings.NoPoles ? (segment.Pole.Size.x) : 0;
            // Start and end offsets for the filling sweep. Without a wider base, both equal the
            // pole depth (or 0 with no poles). A wider base adds half its overhang. Example: pole
            // 0.06 and base 0.10 give poleWidth 0.10, offsex 0.08 and offset2 0.02.
            double poleWidth = poleS;
            double offsex = poleS;
            double offset2 = 0;
            if (poleS > 0)
            {
                if (segment.Pole.WithBase && segment.Pole.BaseSize.x > poleS)
                {
                    poleWidth = segment.Pole.BaseSize.x;
                    offsex = poleS + ((poleWidth - poleS) / 2);
                    offset2 = (poleWidth - poleS) / 2;
                }
            }
            // The sweep starts after the pole (and half of any base overhang).
            sweepPoly.Points[0] = (centerLine.CreateCollinearPoint(offsex));

            // End of the sweep, with the numbers above and a 2.0 line: the last segment stops at
            // 1.92, last-in-row at 2.0 − 0.03 + 0.02 = 1.99, and an ordinary segment at 2.02.
            if (isLastSegment)
                sweepPoly.Points[1] = (centerLine.CreateCollinearPoint(centerLine.Length - offsex));
            else if (segment.LastInRow)
            {
                sweepPoly.Points[1] = (centerLine.CreateCollinearPoint(centerLine.Length - poleS / 2 + offset2));
            }
            else
                sweepPoly.Points[1] = (centerLine.CreateCollinearPoint(centerLine.Length + offset2));

            // if followTerrain ...

            if (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar)
            {
                // In top-planar terrain mode both ends of the sweep take the higher of the two
                // heights.
                if (sweepPoly.FirstPoint.z > sweepPoly.LastPoint.z)
                    sweepPoly.LastPoint.z = sweepPoly.FirstPoint.z;
                else
                    sweepPoly.FirstPoint.z = sweepPoly.LastPoint.z;
            }

            // Whether this segment gets a pole at its start and at its end is decided by the
            // segment. Whether a pole offset is in use is also passed.
            bool leftPole = segment.PlacePole(props.PoleOptions, props.Path.Count, true, props.PoleOffset > 0.00001);
            bool rightPole = segment.PlacePole(props.PoleOptions, props.Path.Count, false, props.PoleOffset > 0.00001);

            foreach (RailingFilling filling in segment.Fillings)
            {
                RailingBarGrid hGrid = filling.HorizontalGrid;
                RailingBarGrid vGrid = filling.VerticalGrid;
                // The grids only see pole sizes when a start pole exists; otherwise they lay out
                // bars as if there were none.
                hGrid.PoleSize = (leftPole ? poleS : 0);
                hGrid.FullPoleSize = (leftPole ? poleWidth : 0);
                vGrid.PoleSize = (leftPole ? poleS : 0);
                vGrid.FullPoleSize = (leftPole ? poleWidth : 0);
                bool swapUpDown = false;

                // A grid filling copies the base grid settings from the horizontal to the vertical
                // grid, so both share one layout.
                if (filling.FillingType == FillingType.Grid)
                    hGrid.CopyBaseGridPropsToOtherGrid(vGrid);

                // Horizontale Stäbe bei horizontaler Füllung
                if (filling.FillingType == FillingType.Horizontal)
                {
                    // The width of the filling profile is used for bar heights and frame
                    // positions.
                    double vWidth = filling.Profile.GetBBox().Width;

                    // The path for horizontal bars comes from the vertical grid. It is requested
                    // planar unless the railing follows the terrain.
                    sweepPoly = vGrid.GetHorizontalSweepPath(centerLine, swapUpDown, false, position, !(props.PlaneType == PathPlaneType.FollowTerrain));

                    // With no sweep path the rest of this filling is skipped, including its
                    // vertical bars and solid panel.
                    if (sweepPoly == null)
                        continue;

                    // In top-planar mode both ends are leveled, unless the bottom crossbar follows
                    // the terrain.
                    if (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar && !vGrid.BottomCrossbarFollowTerrain)
                    {
                        if (sweepPoly.FirstPoint.z > sweepPoly.LastPoint.z)
                            sweepPoly.LastPoint.z = sweepPoly.FirstPoint.z;
                        else
                            sweepPoly.FirstPoint.z = sweepPoly.LastPoint.z;
                    }

                    // Bars with an object-file profile are not built as solids;
                    // GetVisualizationObject loads them as scene nodes.
                    if (vGrid.ProfileType != ProfileType.FromObjectFile)
                    {
                        solids.AddRange(vGrid.BuildHorizontalBars(centerLine, position, !(props.PlaneType == PathPlaneType.FollowTerrain)));
                    }

                    // baut den inneren waagerechten Stab
                    if (vGrid.FrameLayout != FrameType.Default)
                    {
                        // A non-default frame layout adds an inner bottom bar (hStab) and a top
                        // bar (hOutStab), both swept with the filling profile.
                        Solid hStab = new Solid();
                        Poly3 profile = new Poly3(filling.Profile.GetPoly3(true));
                        if (vGrid.FrameLayout == FrameType.Frame)
                            sweepPoly = vGrid.GetHorizontalSweepPath(centerLine, false, true, position, true);

                        // When the bottom crossbar follows the terrain in top-planar mode without
                        // a full frame, the bottom and top bars get separate paths. They are
                        // requested with the last argument false and true.
                        bool tmpsw = vGrid.BottomCrossbarFollowTerrain && (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar) && (vGrid.FrameLayout != FrameType.Frame);
                        if (tmpsw)
                            sweepPoly = vGrid.GetHorizontalSweepPath(centerLine, swapUpDown, true, position, false);

                        hStab.Sweep(new Poly3(profile), sweepPoly, 3, 3, 3, 3);

                        Solid hOutStab = new Solid();
                        if (tmpsw)
                            sweepPoly = vGrid.GetHorizontalSweepPath(centerLine, swapUpDown, true, position, true);

                        if (sweepPoly != null)
                        {
                            hOutStab.Sweep(new Poly3(profile), sweepPoly, 3, 3, 3, 3);
                            // The bottom bar sits at the grid's real z offset plus half the
                            // profile width.
                            hStab.Translate(0, 0, vGrid.RealOffset.z + vWidth / 2);
                            solids.Add(hOutStab);
                            // Top bar height: segment height, less handrail height, less the top
                            // offset when set, less half the frame size. The fixed bottom offset
                            // is taken off too, unless the bars use separate paths.
                            hOutStab.Translate(0, 0, segment.Height - (props.WithHandrail ? segment.Handrail.Height : 0) -
                                (vGrid.WithOffsetTop ? vGrid.Offset.z : 0) - vGrid.FrameSize.x / 2 - (tmpsw ? 0 : vGrid.FixedOffsetBottom));
                            solids.Add(hStab);
                        }
                        // Rahmen im Gitter
                        if (vGrid.FrameLayout == FrameType.Frame)
                        {
                            // The full frame adds two upright posts. The profile is grown by
                            // 0.0001 and turned to the line's direction, then swept up by the grid
                            // length less one frame size.
                            Poly3 numBoxBase = new Poly3(filling.Profile.GetPoly3(true));
                            numBoxBase.MoveEdgesParallel(0.0001);
                            Solid frameSolid = new Solid();
                            numBoxBase.Rotate(numBoxBase.GetCenter(), Vector3.unitZ, -centerLine.GetAngleTo(PlaneType.XZ));

                            frameSolid.Sweep(new Poly3(numBoxBase), new Vector3(0, 0,
                                vGrid.RealLength - vGrid.FrameSize.x), 3, 3, 3);
                            frameSolid.Translate(0, 0, ((vGrid.WithOffsetY) ? vGrid.Offset.y : 0) + (vGrid.FrameSize.x / 2));



                            Solid frameSolid2 = new Solid(frameSolid);

                            // The first post stands at the grid's x offset less half the profile
                            // width, measured along the segment's flattened line and raised by the
                            // fixed bottom offset.
                            double translationFrame = vGrid.RealOffset.x - ((vWidth) / 2);
                            Vector3 pushFrame = segment.FlattenLine.CreateCollinearPoint(translationFrame);
                            pushFrame.z += vGrid.FixedOffsetBottom;
                            frameSolid.Translate(pushFrame);
                            solids.Add(frameSolid);


                            // Example: length 2.0, x offset 0.05, profile width 0.04 and poleWidth
                            // 0.10 put the second post at 1.98. The last segment gives 1.88 and
                            // last-in-row 1.93.
                            double positionFrame = (centerLine.Length -
                                         ((vGrid.WithOffsetX) ? vGrid.Offset.x : 0)
                                         - ((vWidth / 2))) + poleWidth / 2;

                            if (segment.IsLastSegment)
                                positionFrame = positionFrame - poleWidth;
                            else if (segment.LastInRow)
                                positionFrame = positionFrame - poleWidth / 2;

                            frameSolid2.Translate(centerLine.CreateCollinearPoint(positionFrame));

                            solids.Add(frameSolid2);

                            // Baut Halteklammern für Pfosten ein.
                            if (filling.VerticalGrid.WithFastener)
                            {
                                // Fastener span: the segment width less two pole widths on the
                                // last segment, less one pole width otherwise.
                                double seg = segment.IsLastSegment ? segment.Width - 2 * segment.Pole.Width
                                    : segment.Width - segment.Pole.Width;

                                solids.AddRange(BuildFastener(centerLine, segment, new Vector3(seg, vGrid.FrameSize.y, vGrid.RealLength),
                                    filling.VerticalGrid.Offset, vGrid.GetFastenerSolid(centerLine, segment.Pole.Width), false));
                            }

                        }
                    }
                }
                // Stäbe bei Gridmuster
                if (filling.FillingType == FillingType.Grid)
                {
                    // The frame's x offset only counts when the frame layout is Frame and the
                    // offset is switched on; hWidth is half the vertical profile width.
                    double offsetX = (hGrid.WithOffsetX && hGrid.FrameLayout == FrameType.Frame) ?
                            hGrid.Offset.x : 0;
                    double hWidth = vGrid.Profile.GetBBox().Width / 2;
                    if (hGrid.FrameLayout == FrameType.Frame)
                    {
                        sweepPoly.Extend(-poleS / 2 - hGrid.FrameSize.x / 2, isLastSegment ? -poleS / 2 - vGrid.FrameSize.x / 2 : -vGrid.FrameSize.x / 2);
                    }
                    // Bars are only built when the shortened path is longer than both x offsets,
                    // the profile width and any frame. The bars themselves are swept along the
                    // path returned by GetHorizontalSweepPath.
                    if (sweepPoly.Length >
                                (offsetX * 2 + 2 * hWidth
                                + ((vGrid.FrameLayout == FrameType.Frame) ? 2 * vGrid.FrameSize.x : 0)))
                    {
                        // Getting sweep of vBar considering Frame
                        sweepPoly.Extend(-offsetX, -offsetX);
                        sweepPoly = vGrid.GetHorizontalSweepPath(centerLine, swapUpDown, false, position, false);

                        if (sweepPoly != null && vGrid.ProfileType != ProfileType.FromObjectFile)
                        {
                            // One horizontal bar per position in BarPositions; object-file
                            // profiles are left to the scene-node loading.
                            foreach (double value in vGrid.BarPositions)
                            {
                                Poly3 profile = new Poly3(vGrid.Profile.GetPoly2(true));
                                Solid bar = new Solid();
                                bar.Sweep(new Poly3(profile), sweepPoly, 1, 1, 1, 1);
                                Matrix34 texMat = Matrix34.FromTwoPointsInvers(
                                    new Vector3(sweepPoly.FirstPoint), new Vector3(sweepPoly.LastPoint));
                                bar.TextureMatrixInverted = texMat;
                                // Each bar is raised to its position plus half the profile width,
                                // so the position gives the bar's lower edge.
                                bar.Translate(0, 0, value + hWidth);
                                solids.Add(bar);
                            }
                        }
                    }

                }
                // The horizontal grid's vertical bars are requested for every filling type;
                // BuildVerticalBars decides what applies.
                solids.AddRange(hGrid.BuildVerticalBars(segment, props, centerLine));

                // A solid panel is built unless the panel comes from a 3D object.
                if (filling.FillingType == FillingType.Solid && filling.SolidFilling.FillingType != SolidFillingType.Object3D)
                {
                    solids.AddRange(BuildSolidFilling(segment, centerLine, poleS, sweepPoly, props));
                }
            }

            // Pole solids are built when poles are enabled or this segment places one, except in
            // 3D-object mode and for poles loaded from object files.
            if ((props.PoleOptions.HasFlag(PoleSettings.WithPoles)||leftPole||rightPole) && !(props.UseSegmentObject3D))
            {
                if (segment.Pole != null && segment.Pole.ProfileType != ProfileType.FromObjectFile)
                {
                    // The pole outline is cleaned and turned to the segment's direction, using the
                    // swap choice from above.
                    Poly3 poleBox = new Poly3(segment.Pole.GetProfilePoly(false));
                    poleBox.RemoveDuplicates();
                    poleBox.RemoveUnnecessaryPoints();
                    poleBox.Rotate(poleBox.GetCenter(), Vector3.unitZ, swap ? Math.PI - centerLine.GetAngleTo(PlaneType.XZ) : -centerLine.GetAngleTo(PlaneType.XZ));
                    // Distance of the pole center from the line start. When only AtBeginning is
                    // set, without WithPoles, it is half the wider of base and pole.
                    double alp = poleS / 2;

                    if (props.PoleOptions.HasFlag(PoleSettings.AtBeginning) && !props.PoleOptions.HasFlag(PoleSettings.WithPoles))
                    {
                        alp = (segment.Pole.BaseSize.x > segment.Pole.Size.x) ?
                           (segment.Pole.BaseSize.x / 2) : (segment.Pole.Size.x / 2);
                    }

                    // Only the first segment of a path edge adds the pole offset.
                    Vector3 turoff = centerLine.CreateCollinearPoint(alp + (segment.Index == 0 ? props.PoleOffset : 0));
                    turoff.z = centerLine.p1.z;

                    poleBox.Translate(turoff);
                    

                    Solid poleSolid = new Solid();

                    // Sweep height: the pole height, less the base thickness when it stands on a
                    // base, plus PoleDistanceBottom when it is fixed at a wall.
                    poleSolid.Sweep(poleBox,
                        new Vector3(0, 0, segment.Pole.Size.z - (segment.Pole.WithBase && !segment.Pole.FixedAtWall ?
                          segment.Pole.BaseSize.z : 0) +
                          ((segment.Pole.FixedAtWall) ? segment.Pole.PoleDistanceBottom : 0)), 0, 0, 0);
                    // A standing pole is lifted onto its base.
                    if (segment.Pole.WithBase && !segment.Pole.FixedAtWall)
                    {
                        poleSolid.Translate(0, 0, segment.Pole.BaseSize.z);
                    }

                    // A wall-fixed pole is lowered by PoleDistanceBottom, so it reaches below the
                    // railing line.
                    if (segment.Pole.FixedAtWall)
                    {
                        poleSolid.Translate(0, 0, -segment.Pole.PoleDistanceBottom);
                    }

                    // The end pole is a copy of the start pole, placed in the preview or when this
                    // segment places a right pole.
                    if (onlyPreview||rightPole)
                    {
                        Solid poleTmpSolid = new Solid(poleSolid);
                        alp = poleS;

                        if (props.PoleOptions.HasFlag(PoleSettings.AtEnd) && !props.PoleOptions.HasFlag(PoleSettings.WithPoles))
                        {
                            alp = segment.Pole.BaseSize.x > segment.Pole.Size.x ?
                                segment.Pole.BaseSize.x : segment.Pole.Size.x;
                        }

                        // The last segment moves the end pole in by alp plus the pole offset;
                        // other segments only by the pole offset. With AtEnd only, alp is the
                        // wider of base and pole.
                        double offsetP = isLastSegment ? alp + props.PoleOffset : props.PoleOffset;
                        Vector3 oMov = centerLine.CreateCollinearPoint(centerLine.Length - offsetP) - centerLine.p1;
                        poleTmpSolid.Translate(oMov);
                        solids.Add(poleTmpSolid);
                        // In the preview the end pole belongs to the next segment unless this is
                        // the last one, so it is tagged.
                        if (onlyPreview && !isLastSegment)
                            poleTmpSolid.Tag = true;
                    }
                    // The base outline starts from the pole outline projected on z and is then
                    // replaced by the chosen shape.
                    if (segment.Pole.WithBase)
                    {
                        Vector3 box = segment.Pole.BaseSize;
                        Poly2 baseBox = new Poly2(poleBox, AxisType.Z);
                        switch (segment.Pole.BaseType)
                        {
                            // Rectangular bases are built around the origin and moved under the
                            // pole unless the pole is wall-fixed.
                            case ProfileType.Rectangle:
                                baseBox = new Rect2(new Vector2(-box.x / 2, -box.y / 2), box.x, box.y).CreatePolygon();
                                if (!segment.Pole.FixedAtWall)
                                    baseBox.Translate(new Vector2(poleBox.GetCenter()));
                                break;
                            // Elliptic bases become a closed 32-point polygon. It is centered at
                            // the origin for wall-fixed poles and on the pole otherwise.
                            case ProfileType.Ellipse:
                                baseBox = new Ellipse2(segment.Pole.FixedAtWall ?
                                    new Vector2() : baseBox.GetCenter(), box.x / 2, box.y / 2).Discretize(32, true);
                                baseBox.RemoveDuplicates();
                                baseBox.RemoveUnnecessaryPoints();
                                baseBox.Closed = true;
                                break;
                            // Polygon bases keep the projected pole outline.
                            case ProfileType.Polygon:
                                break;
                        }
                        baseBox.Winding = CyMath.Util.WindingRule.Clockwise;
                        Poly3 po3 = new Poly3(baseBox);
                        Solid poleBaseTmp = new Solid();

                        #region poleBaseTmp

                        // A wall-fixed base is a plate stood upright and placed beside the pole,
                        // across from the railing line.
                        if (segment.Pole.FixedAtWall)
                        {
                            Poly2 polyboxbase = new Poly2(poleBox, AxisType.Z);
                            Poly3 numBoxBase = new Poly3(po3);

                            poleBaseTmp.Sweep(numBoxBase, new Vector3(0, 0,
                                segment.Pole.BaseSize.z), 0, 0, 0);

                            // Shift across the plate after it is stood up. It is minus the base
                            // thickness, or 0 when the base faces outward.
                            double dir = -segment.Pole.BaseSize.z;


                            Vector2 fMid = polyboxbase.GetCenter();
                            Vector2 fp3 = new Vector2(
                                new Line2(centerLine).PerpendicularPoint(fMid + new Vector2(props.PoleOffset, props.PoleOffset)));
                            Vector2 pd = new Vector2(centerLine.GetDirection(true));

                            Vector3 tmmm = new Vector3(fp3.AddedToPoint(segment.Pole.Size.y / 2 + segment.Pole.BaseSize.z,
                                pd.Perpendiculared()));

                            Vector2 test2 = fp3.AddedToPoint(segment.Pole.Size.y / 2 + segment.Pole.BaseSize.z,
                                pd.PerpendicularedRight());


                            // The plate goes right of the line when the base faces outward, or
                            // when a single-edge path has SwapBaseDir; otherwise it goes left.
                            if (props.PoleBaseIsOuter ||
                                (props.Path.Count == 1 && props.DefaultSegment.Pole.SwapBaseDir))
                            {
                                dir = 0;
                                tmmm = new Vector3(test2);
                            }

                            // Order matters here: stand the plate up about x, shift it, turn it to
                            // the segment angle, move it beside the pole, then raise it.
                            poleBaseTmp.Rotate(numBoxBase.GetCenter(), Vector3.unitX, Math.PI / 2);
                            poleBaseTmp.Translate(0, dir, 0);
                            poleBaseTmp.Rotate(po3.GetCenter(), Vector3.unitZ, -(new Line2(segment.SegmentLine)).Angle);
                            poleBaseTmp.Translate(tmmm);

                            // Raised to half the plate height less PoleDistanceBottom, starting
                            // from the pole outline's z.
                            poleBaseTmp.Translate(0, 0, (segment.Pole.BaseSize.y / 2) - segment.Pole.PoleDistanceBottom
                                + poleBox.FirstPoint.z);

                            //Sweep base vom Pfosten an Wand

                        }
                        #endregion
                        else
                        {
                            // A floor base is swept up by its thickness, turned to the segment
                            // angle and placed at the pole's foot height.
                            poleBaseTmp.Sweep(po3, new Vector3(0, 0, segment.Pole.BaseSize.z), 0, 0, 0);
                            poleBaseTmp.Rotate(po3.GetCenter(), Vector3.unitZ, -(new Line2(segment.SegmentLine)).Angle);
                            poleBaseTmp.Translate(0, 0, poleBox.FirstPoint.z);
                        }
                        // The start base belongs to the start pole and is only added when that
                        // pole is placed.
                        if (leftPole)
                            solids.Add(poleBaseTmp);
                        if (onlyPreview||rightPole)
                        {
                            // The end base copy is moved back from the segment end: by alp on the
                            // last segment, by the pole offset when a right pole is placed, else
                            // by 0.
                            double poleOffSetBase = isLastSegment ?
                                alp : (rightPole ? props.PoleOffset : 0);

                            Vector3 oMov = centerLine.CreateCollinearPoint(
                                    centerLine.Length - poleOffSetBase) - centerLine.p1;

                            if (poleBaseTmp != null)
                            {
                                poleBaseTmp = new Solid(poleBaseTmp);
                                poleBaseTmp.Translate(oMov);
                                if (onlyPreview && !isLastSegment)
                                    poleBaseTmp.Tag = true;
                                solids.Add(poleBaseTmp);
                            }
                        }
                    }

                    // The start pole is added after its base.
                    if (leftPole)
                        solids.Add(poleSolid);
                }
            }

            // baue Handlaufstück für letztes Segment
            if (!onlyPreview && props.WithHandrail && props.DefaultSegment.Handrail.WithConnector)
            {
                    // In the full build, connectors carry the handrail above the poles. The
                    // profile is turned like the poles, placed at half a pole depth and swept up
                    // by RealOffsetZ.
                    Solid manualConnector = new Solid();
                    Poly3 connectorPoly = new Poly3(props.DefaultSegment.Handrail.ConnectorProfile.GetPoly3(true));

                    connectorPoly.RemoveDuplicates();
                    connectorPoly.RemoveUnnecessaryPoints();
                    connectorPoly.Rotate(connectorPoly.GetCenter(), Vector3.unitZ, swap ? Math.PI - centerLine.GetAngleTo(PlaneType.XZ) : -centerLine.GetAngleTo(PlaneType.XZ));
                    connectorPoly.Translate(centerLine.CreateCollinearPoint(poleS / 2));

                    manualConnector.Sweep(connectorPoly,
                        new Vector3(0, 0, props.DefaultSegment.Handrail.RealOffsetZ), 0, 0, 0);

                    // Connectors start at the pole height, or at the segment height less the
                    // handrail height when the segment has no pole.
                    double ti = segment.Pole != null ? segment.Pole.Height : segment.Height - props.DefaultSegment.Handrail.Height;
                    manualConnector.Translate(0, 0, ti);

                    if (leftPole)
                        solids.Add(manualConnector);

                    // The end connector is a copy moved to one pole depth before the segment end.
                    if (rightPole)
                    {
                        double alp = poleS;

                        Vector3 oMov = centerLine.CreateCollinearPoint(centerLine.Length - alp) - centerLine.p1;
                        if (manualConnector != null)
                        {
                            Solid tmpC = new Solid(manualConnector);
                            tmpC.Translate(oMov);
                            solids.Add(tmpC);
                        }
                    }
            }

            return solids;
        }


        /// <summary>
        /// Baut eine vollständige Solid-Füllung in ein Geländersegment ein.
        /// </summary>
        /// <param name="segment">Geländersegment</param>
        /// <param name="fLine">Grundlinie des Solids</param>
        /// <param name="poleS">Breite des Pfostens</param>
        /// <param name="swpPath">Weg beim Sweepen</param>
        /// <param name="props">Eigenschaften des Geländersegments</param>
        /// <returns>Eine Solid-Collection</returns>
        private static SolidCollList BuildSolidFilling(RailingSegment segment, Line3 fLine, double poleS, Poly3 swpPath, BaseRailingProperties props)
        {
            // Builds the panel as a four-point outline in the local XZ plane and sweeps it across
            // by the filling depth. It then turns and moves the panel onto the segment.
            SolidFilling solidFilling = segment.Filling.SolidFilling;
            Solid solidPanel = new Solid();
            Poly3 polyTMP = new Poly3();
            Line3 lineTMP = new Line3(fLine);
            double diff = lineTMP.p2.z - lineTMP.p1.z;
            // In top-planar mode with a leveled bottom, when the start is higher, the bottom edge
            // is raised by the height difference.
            double downFixed = props.PlaneType == PathPlaneType.FollowTerrainTopPlanar && !solidFilling.BottomCrossbarFollowTerrain && lineTMP.p1.z > lineTMP.p2.z ? Util.Abs(diff) : 0;
            //Die heraufzusetzenden 2D-Koordinaten notieren
            double higherZ = lineTMP.p1.z > lineTMP.p2.z ? lineTMP.p1.z : lineTMP.p2.z;
            // Leveling in top-planar mode: the sweep path ends go to the higher height, and the
            // line ends too unless the bottom follows the terrain.
            if (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar)
            {
                if (swpPath.FirstPoint.z > swpPath.LastPoint.z)
                {
                    swpPath.LastPoint.z = swpPath.FirstPoint.z;
                    if (!solidFilling.BottomCrossbarFollowTerrain)
                        lineTMP.p2.z = lineTMP.p1.z;
                }
                else
                {
                    swpPath.FirstPoint.z = swpPath.LastPoint.z;
                    if (!solidFilling.BottomCrossbarFollowTerrain)
                        lineTMP.p1.z = lineTMP.p2.z;
                }
            }
            // With poles, the panel starts after the pole and its base offset. It ends the same
            // way on the last segment and half a pole early when last in row.
            double offs = props.PoleOptions.HasFlag(PoleSettings.WithPoles) ? poleS + segment.Pole.BaseOffset : 0;
            double offs2 = 0;

            if (props.PoleOptions.HasFlag(PoleSettings.WithPoles))
            {
                if (segment.IsLastSegment)
                    offs2 = poleS + segment.Pole.BaseOffset;
                else if (segment.LastInRow)
                    offs2 = poleS / 2;
            }

            // Framed layouts also keep the filling's x offset free at both ends. Example: pole
            // 0.06, base offset 0.01 and x offset 0.02 give 0.09 at the start and 0.09, 0.05 or
            // 0.02 at the end.
            if (props.PoleOptions.HasFlag(PoleSettings.WithPoles))
            {
                offs += solidFilling.FrameLayout != FrameType.Default ? solidFilling.Offset.x : 0; ;
                offs2 += (solidFilling.FrameLayout != FrameType.Default) ? solidFilling.Offset.x : 0;
            }
            // The working line is shortened at both ends by these offsets.
            lineTMP.Extend(-offs, -offs2);
            double horTrans = solidFilling.GetTranslation(AxisType.Z);

            // pos1 is the bottom offset plus the frame size when framed. pos2 is the panel height
            // less the frame parts, or less pos1 and the vertical shift otherwise.
            double pos1 = solidFilling.Offset.z + ((solidFilling.FrameLayout == FrameType.Frame) ? solidFilling.FrameSize.x : 0);
            double pos2 = solidFilling.Size.z - ((solidFilling.FrameLayout == FrameType.Frame) ?
                (solidFilling.FrameSize.x + solidFilling.FrameOffset.y + solidFilling.FrameOffset.z) : pos1 + horTrans);
            // Panel length is the 2D length of the shortened line. The base offset is added except
            // on last-in-row and last segments.
            double dist2 = new Line2(lineTMP).Length + ((segment.LastInRow || segment.IsLastSegment) ? 0 : segment.Pole.BaseOffset);
            double pos3 = lineTMP.p1.z + horTrans + pos2 + Util.Abs(diff);
            double pos4 = lineTMP.p2.z + horTrans + pos2 + Util.Abs(diff);

            // In top-planar mode both top corners sit at the higher end's height; otherwise each
            // top corner follows its own end's height.
            if (props.PlaneType == PathPlaneType.FollowTerrainTopPlanar)
            {
                pos3 = higherZ + horTrans + pos2 - pos1;
                pos4 = higherZ + horTrans + pos2 - pos1;
            }
            else
            {
                pos3 = lineTMP.p1.z + horTrans + pos2;
                pos4 = lineTMP.p2.z + horTrans + pos2;
            }

            // Outline order: top start, top end, bottom end, bottom start, closed into a quad in
            // the XZ plane.
            polyTMP.Points.Add(new Vector3(0, 0, pos3));
            polyTMP.Points.Add(new Vector3(dist2, 0, pos4));
            polyTMP.Points.Add(new Vector3(dist2, 0, lineTMP.p2.z + horTrans + downFixed));
            polyTMP.Points.Add(new Vector3(0, 0, lineTMP.p1.z + horTrans + downFixed));

            polyTMP.Closed = true;

            // The quad is swept along y by the filling depth, then centered on y so the panel
            // straddles the line.
            solidPanel.Sweep(polyTMP, new Vector3(0, solidFilling.Depth, 0), 5, 5, 5);
            Line3 tmpH = new Line3(fLine);
            if (tmpH.p1.z < tmpH.p2.z)
                tmpH.p1.z = tmpH.p2.z;
            else
                tmpH.p2.z = tmpH.p1.z;

            // The panel start lies along the line at the filling's x shift plus the start offset
            // and base offset; top-planar mode uses a leveled copy of the line.
            Vector3 translate = props.PlaneType == PathPlaneType.FollowTerrainTopPlanar ? tmpH.CreateCollinearPoint(
                 solidFilling.GetTranslation(AxisType.X) + offs + segment.Pole.BaseOffset) :
                 fLine.CreateCollinearPoint(
                 solidFilling.GetTranslation(AxisType.X) + offs + segment.Pole.BaseOffset);

            // z is cleared because the outline already carries absolute heights.
            translate.z = 0;

            // The panel is centered on y, then turned about its first outline point to the segment
            // angle, then moved to its start point.
            solidPanel.Translate(0, -solidFilling.Depth / 2, 0);
            solidPanel.Rotate(polyTMP.FirstPoint, Vector3.unitZ,
                -new Line2(segment.SegmentLine).Angle);
            solidPanel.Translate(translate);
            SolidCollList solidColl = new SolidCollList();
            solidColl.Add(solidPanel);

            // poleCorrected
            Vector3 vex = new Vector3();
            // Fastener shift: x from the filling's x offset and z from its y offset.
            vex.x = solidFilling.Offset.x;
            vex.y = 0;
            vex.z = solidFilling.Offset.y;

            // Rahmen, falls XZGerüst aktiv
            if (solidFilling.FrameLayout == FrameType.Frame)
            {
                // A framed panel gets a bottom and a top frame bar swept along the sweep path. The
                // top fastener shift grows by the top frame offset.
                Solid hFr = new Solid();

                Poly3 numBoxBase = new Poly3(segment.Filling.Profile.GetPoly3(true));

                hFr.Sweep(new Poly3(numBoxBase), swpPath, 3, 3, 3, 3);
                Solid hFr2 = new Solid(hFr);
                hFr.Translate(0, 0, solidFilling.FrameOffset.y + (numBoxBase.FlatWidth) / 2);
                hFr2.Translate(0, 0, solidFilling.Size.z - solidFilling.FrameOffset.z - solidFilling.FrameSize.x / 2);
                solidColl.Add(hFr);
                solidColl.Add(hFr2);
                vex.z += solidFilling.FrameOffset.z;
            }

            //Befestigung
            if (solidFilling.FastenerLayout != FastenerType.NoFastener || solidFilling.FrameLayout == FrameType.Default)
            {
                // Fasteners are built when a fastener layout is set, or for the default frame
                // layout. The line is extended by half a pole at the end when last in row.
                Line3 solidSegment = new Line3(fLine);
                if (segment.LastInRow) solidSegment.Extend(0, segment.Pole.Width / 2);
                // Width: on the last segment, the segment width less the pole width and base
                // offset; otherwise the segment width plus the base offset.
                Vector3 size = new Vector3(
                 (segment.IsLastSegment) ? (segment.Width - segment.Pole.Width - segment.Pole.BaseOffset) :
                 segment.Width + segment.Pole.BaseOffset
                 , solidFilling.Depth
                 , solidFilling.FillingHeight);
                solidColl.AddRange(BuildFastener(solidSegment, segment, size,
                    vex, solidFilling.GetFastenerSolid(solidSegment, poleS
                    + segment.Pole.BaseOffset * 2, segment.Pole.BaseOffset, true, false), true));
            }
            return solidColl;
        }

        /// <summary>
        /// Baut eine Befestigung in das Gitter
        /// </summary>
        /// <param name="line">Grundlinie</param>
        /// <param name="segment">Geländersegment</param>
        /// <param name="size">Größe der berechneten Box</param>
        /// <param name="translation">Verschiebung</param>
        /// <param name="fastener">Die Befestigung</param>
        /// <param name="isHorizontal">Ist die Befestigung eine horizontale Befestigung nach oben? (Wird für Solidfüllung gebraucht)</param>
        /// <returns>Eine Solid-Collection</returns>
        private static SolidCollList BuildFastener(Line3 line, RailingSegment segment, Vector3 size, Vector3 translation, Solid fastener, bool isHorizontal = false)
        {
            // Places four fastener solids: a low and a high one near the line start, and a low and
            // a high one near the far end.
            RailingFilling filling = segment.Filling;
            SolidCollList solidColl = new SolidCollList();

            // Nothing is built for a solid filling whose fastener layout is horizontal when the
            // caller asks for the horizontal case.
            if (!(isHorizontal && filling.SolidFilling.FastenerLayout == FastenerType.Horizontal))
            {
                // Copy taken before the original is added, to serve as the far-end fastener.
                Solid tmpS = new Solid(fastener);

                solidColl.Add(fastener);

                fastener = new Solid(fastener);

                // Usable height inside the filling's top and bottom offsets.
                double height = size.z - filling.RealOffset.y - filling.RealOffset.z;

                // The upper fastener sits at four sixths of that height above the bottom offset.
                // Example: size 1.0 and offsets 0.1 each give 0.8 × 4 / 6 + 0.1 ≈ 0.633.
                fastener.Translate(0, 0, height / 6 * 4 + filling.RealOffset.y);
                solidColl.Add(fastener);

                // Extra width when the base is wider than the pole.
                double plusOffset = segment.Pole.Width < segment.Pole.BaseSize.x
                    ? segment.Pole.BaseSize.x - segment.Pole.Width : 0;

                // Far-end position: the line length less the fastener width, and less 1.5 pole
                // widths on the last segment or the extra width plus half a pole when last in row.
                // Example: length 2.0, fastener 0.05 and pole 0.06 on the last segment give 1.86.
                double value = line.Length - filling.FastenerWidth -
                          ((segment.IsLastSegment)
                          ? segment.Pole.Width + segment.Pole.Width / 2
                          : ((segment.LastInRow) ?
                          plusOffset + segment.Pole.Width / 2
                          : 0));


                Vector3 mpushX = (line.CreateCollinearPoint(value));

                // Only the horizontal offset from the line start is used, so the far fastener
                // keeps the start fastener's height.
                mpushX.x = mpushX.x - line.p1.x;
                mpushX.y = mpushX.y - line.p1.y;

                tmpS.Translate(mpushX.x, mpushX.y, 0);
                solidColl.Add(tmpS);

                fastener = new Solid(tmpS);

                fastener.Translate(0, 0, height / 6 * 4 + filling.RealOffset.y);
                solidColl.Add(fastener);
            }
            return solidColl;
        }

        #endregion

        #region Eigenschaften

        /// <summary>
        /// Gibt die 'RailingProperties' des Geländers an.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strRailingProps", AssignablePropertyType.InstanceType)]
        public BaseRailingProperties RailingProps
        {
            // Looked up by type in the property collection; the cast yields null when no railing
            // properties are present.
            get { return Properties.GetTypedObject(typeof(BaseRailingProperties)) as BaseRailingProperties; }
        }
        #endregion

        #region Überschriebene Methoden

        #region OnAppliedData & OnApplyingData
        //Relevante Änderungen durchführen.
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {

            BaseRailingProperties props = RailingProps;

            // The path is only moved when Distance really changed since OnApplyingData recorded
            // it.
            if (Math.Abs(lastDistance - props.Distance) > 0.00001)
            {
                // A two-point input is turned back into one edge, offset from the input line by
                // the new distance.
                if (props.InputPoly.PointCount == 2)
                {
                    Line3 newPath = new Line3(props.InputPoly.FirstPoint, props.InputPoly.LastPoint);
                    newPath = newPath.CreateParallel3D(-props.Distance);
                    props.Path[0].CopyValuesFrom(newPath);
                }
                else
                {
                    // Otherwise the path edges are joined into a polyline and moved by the change
                    // in distance. The sign follows the polyline's winding.
                    Poly3 pathPoly = new Poly3();
                    for (int i = 0; i < props.Path.Count; i++)
                    {
                        Line3 edge = props.Path[i];
                        if (i == 0)
                            pathPoly.Points.Add(edge.p1);
                        pathPoly.Points.Add(edge.p2);

                    }

                    // Example: lastDistance 0.10 and new Distance 0.15 give 0.05.
                    double delta = props.Distance - lastDistance;
                    pathPoly.MoveEdgesParallel(pathPoly.Winding == WindingRule.CounterClockwise ? -delta : delta);
                    props.Path.Clear();
                    props.Path.AddRange(pathPoly.GetEdges());
                }
            }
            // Runs before the base so the default segment exists for the rebuild.
            props.CreateDefaultSegment();
            base.OnAppliedData(eventArgs);
        }

        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            BaseRailingProperties props = RailingProps;

            foreach (Object o in cancelEventArgs.DataObjects)
            {
                // Only incoming railing properties are checked; other data objects pass through.
                BaseRailingProperties data = (o as BaseRailingProperties);

                if (data != null)
                {
                    // A change of distance, segment use, segment-length mode, segment length or
                    // averaging changes the segment layout, so a full rebuild is requested.
                    if ((Math.Abs(data.Distance - RailingProps.Distance) > 0.00001)
                        || data.WithSegments != RailingProps.WithSegments ||
                        data.UseNextLargestSegSize != RailingProps.UseNextLargestSegSize
                        || (Math.Abs(data.SegmentLength - props.SegmentLength) > 0.00001)
                        || (data.AverageSegmentLength != props.AverageSegmentLength))
                    {
                        rebuildAll = true;
                    }
                    // When the incoming properties drop the user-changed state, every incoming
                    // segment drops it too, so segments are laid out again.
                    if (!data.UserChanged && RailingProps.UserChanged)
                    {
                        foreach (var sgList in data.Segments)
                        {
                            foreach (var sg in sgList)
                                sg.UserChanged = false;
                        }
                    }
                }
            }
            // Recorded before the base call; OnAppliedData compares it with the new Distance.
            lastDistance = RailingProps.Distance;

            base.OnApplyingData(cancelEventArgs);
        }

        #endregion

        #region SceneNodes

        /// <summary>
        /// Gibt das Visualisierungsobjekt zurück bzw. erstellt ein neues
        /// Visualisierungsobjekt
        /// </summary>
        public override ISceneNode GetVisualizationObject()
        {
            // The scene tree is built once and reused until ConstructSolidGeometry disposes it.
            if (visualizationObject == null)
            {
                visualizationObject = SceneManager.CreateGroupNode();
                visualizationObject.GUID = ObjectGuid;

                IsHighlighted = false;

                BaseRailingProperties props = RailingProps;
                // In 3D-object mode each segment is a stretched copy of one loaded model. An
                // optional final model closes the railing.
                if (props.UseSegmentObject3D)
                {
                    visualizationObject.Selectable = true;

                    string tmpAssetName = IOManager.IORegistry[CyFileType.Object3D].
                       DefaultPaths.GetAbsolutePath(props.ObjFile);
                    string tmpAssetFinalName = IOManager.IORegistry[CyFileType.Object3D].
                          DefaultPaths.GetAbsolutePath(props.FinalFile);
                    ISceneNode baseVisu = SceneManager.LoadSceneNode(tmpAssetName);
                    baseVisu.Selectable = true;
                    // Centering the model lets it be scaled and moved by its own extents.
                    baseVisu.HardCenterObject();

                    // Models fill the height below the handrail; their width starts as the pole
                    // width.
                    double tmpHeight = props.Height - (props.WithHandrail ? props.DefaultSegment.Handrail.Height : 0);
                    double tmpWidth = props.DefaultSegment.Pole.Width;


                    ISceneNode finalVisu = null;
                    // If the final model exists, it is scaled evenly to the filling height, and
                    // its new width replaces the pole width.
                    if (File.Exists(tmpAssetFinalName))
                    {
                        finalVisu = SceneManager.LoadSceneNode(tmpAssetFinalName);
                        finalVisu.Selectable = true;
                        finalVisu.HardCenterObject();
                        Vector3 exte = finalVisu.GetWorldExtends();
                        // Example: a model 0.5 tall and a filling height of 1.0 give a factor of
                        // 2.0 in every axis.
                        double factor = tmpHeight / exte.z;
                        finalVisu.TransformControl.ScaleBy(factor, factor, factor);
                        tmpWidth = finalVisu.GetWorldExtends().x;
                    }

                    // One model copy per consecutive pair of points in each segmented path.
                    for (int i = 0; i < props.SegmentedPath.Count; i++)
                    {
                        Poly3 pp = props.SegmentedPath[i];
                        for (int j = 0; j < pp.Points.Count - 1; j++)
                        {
                            ISceneNode tmp = baseVisu.Clone(false, false);
                            Vector3 p1 = pp.Points[j];
                            Vector3 p2 = pp.Points[j + 1];
                            Line2 ln2p = new Line2(new Vector2(p1), new Vector2(p2));
                            double angle = ln2p.Angle;
                            ln2p.Rotate(ln2p.p1, angle);


                            Vector3 ext = tmp.GetWorldExtends();

                            // Only on the last piece of the last path is the final model placed,
                            // half its width before the end and raised by half its height.
                            if (finalVisu != null && i == props.SegmentedPath.Count - 1
                                && j == pp.Points.Count - 2)
                            {
                                Line3 ln3p = new Line3(pp.Points[j], pp.Points[j + 1]);
                                Vector3 ext2 = finalVisu.GetWorldExtends();

                                finalVisu.TransformControl.MoveTo(ln3p.CreateCollinearPoint(
                                ln3p.Length - ext2.x / 2));
                                finalVisu.TransformControl.MoveBy(0, 0, ext2.z / 2);

                                visualizationObject.AddChild(finalVisu);
                            }

                            // The copy is stretched to the piece's 2D length plus half the model
                            // width, and to the filling height.
                            tmp.TransformControl.ScaleBy((ln2p.Length + tmpWidth / 2) / ext.x, 1, tmpHeight / ext.z);

                            ext = tmp.GetWorldExtends();
                            // The copy is moved after scaling, then turned about the piece start
                            // to follow its direction.
                            tmp.TransformControl.MoveTo(p1.x + ext.x / 2, p1.y, p1.z + ext.z / 2);
                            tmp.TransformControl.Rotate(p1, Vector3.unitZ, -angle);

                            visualizationObject.AddChild(tmp);
                        }
                    }

                    // In 3D-object mode the segments have no solids, so the railing solids hold
                    // only the handrail.
                    if (RailingProps.WithHandrail)
                    {
                        foreach (Solid sol in solids)
                        {
                            visualizationObject.AddChild(sol.VisualizationObject((MaterialList)visualizationMaterials));
                        }
                    }
                }
                else
                {
                    // Otherwise each segment gets its own group node of its solids.
                    foreach (var segList in props.Segments)
                    {
                        foreach (RailingSegment segment in segList)
                        {

                            // The group's GUID is stored on the segment, so a picked group can be
                            // matched back to its segment.
                            IGroupNode solidGroup = SceneManager.CreateGroupNode();
                            foreach (Solid solid in segment.Solids)
                            {
                                ((ISceneNode)solidGroup).AddChild(solid.VisualizationObject((MaterialList)visualizationMaterials));
                            }
                            // The group's GUID becomes the segment's Guid.
                            segment.Guid = ((ISceneNode)solidGroup).GUID;
                            if (segment == RailingProps.CurrentSegment && IsHighlighted)
                            {
                                highLightNode = solidGroup;
                            }
                            visualizationObject.AddChild((ISceneNode)solidGroup);

                            #region laden und einfügen von stäben
                            {

                                //Node/Stäbe/Sonstiges => auch Pfosten aus cyg laden
                                #region vertikale_Pfoste/stäbe
                                ISceneNode stab = null;
                                // Object-file bars come from the vertical grid for horizontal
                                // fillings and from the horizontal grid for vertical ones; grid
                                // fillings get none here.
                                RailingBarGrid vert = (segment.Filling.FillingType == FillingType.Horizontal) ?
                                    segment.Filling.VerticalGrid : ((segment.Filling.FillingType == FillingType.Vertical)) ?
                                    segment.Filling.HorizontalGrid : null;

                                RailingBarGrid vBase = (segment.Filling.FillingType == FillingType.Horizontal) ?
                                    props.DefaultSegment.Filling.VerticalGrid :
                                    ((segment.Filling.FillingType == FillingType.Vertical)) ?
                                    props.DefaultSegment.Filling.HorizontalGrid : null;

                                if (vert != null && vert.ProfileType == ProfileType.FromObjectFile)
                                {
                                    // The shared default node is used when the segment was changed
                                    // by the user, or when its file and node size match the
                                    // default's.
                                    if (vBase != null && vBase.ObjectFile != null)
                                        if (segment.UserChanged || // Alle Stäbe benutzerdefiniert,Aber das übergebene Material steht
                                            // auf Default Material. Also muss...

                                        (vert.ObjectFile.ToLower().Equals(vBase.ObjectFile.ToLower()) &&
                                        vert.NodeSize.NearEqual(vBase.NodeSize)))
                                        {

                                            // The default node is loaded once, when its file
                                            // exists, and then reused.
                                            if (vBase.ObjectNode == null && File.Exists(vBase.ObjectFile))
                                                vBase.ObjectNode =
                                                    (SceneNode)SceneManager.LoadSceneNode(vBase.ObjectFile);
                                            stab = vBase.ObjectNode;
                                        }
                                    if (stab != null)
                                        stab.HardCenterObject();

                                    // LoadStabs gets the shared node, or null when none applies.
                                    foreach (ISceneNode node in
                                        segment.LoadStabs(false, stab, props.PlaneType, segment.SegmentLine.p1.z, props.WithHandrail, false))
                                        visualizationObject.AddChild(node);
                                }
                                #endregion

                                #region Polass

                                // The same pole decision as in BuildSegmentSolids, so the loaded
                                // poles match the built ones.
                                bool leftPole, rightPole;
                                leftPole = segment.PlacePole(props.PoleOptions, props.Path.Count, true, props.PoleOffset > 0.00001);
                                rightPole = segment.PlacePole(props.PoleOptions, props.Path.Count, false, props.PoleOffset > 0.00001);

                                // Only poles from object files are loaded here; other poles are
                                // already among the segment solids.
                                if ((props.PoleOptions.HasFlag(PoleSettings.WithPoles)||rightPole|leftPole) && segment.Pole.ProfileType == ProfileType.FromObjectFile)
                                {
                                    ISceneNode poleNode = null;
                                    //Pole + Pole-Base  - laden
                                    if (leftPole)
                                    {
                                        // The default segment's pole file is used unless the
                                        // segment was changed by the user to a different file,
                                        // compared case-insensitively.
                                        if (!segment.UserChanged ||
                                           (segment.Pole.ObjectFile.ToLower().Equals(props.DefaultSegment.Pole.ObjectFile.ToLower())))
                                        {
                                            poleNode = props.DefaultSegment.Pole.LoadPoleNode(segment.SegmentLine, false);

                                        }
                                        else
                                        {
                                            poleNode = segment.Pole.LoadPoleNode(segment.SegmentLine, false);

                                        }
                                        if (poleNode != null)
                                            visualizationObject.AddChild(poleNode);
                                    }
                                    // The last segment also gets its closing pole.
                                    if (segment.IsLastSegment)
                                    {
                                        poleNode = segment.Pole.LoadPoleNode(segment.SegmentLine, true);
                                        if (poleNode != null)
                                            visualizationObject.AddChild(poleNode);
                                    }
                                }
                                #endregion
                            }
                            #endregion
                        }
                    }
                    // The handrail is the last solid, because ConstructSolids adds it after all
                    // segment solids.
                    if (RailingProps.WithHandrail && solids.Count > 0)
                        visualizationObject.AddChild(
                            solids[solids.Count - 1].VisualizationObject((MaterialList)visualizationMaterials));
                    visualizationObject.Selectable = true;

                }
                // The base class finishes the node, for example with materials.
                UpdateVisualizationObject();
            }

            return visualizationObject;
        }

        protected override void UpdateSceneNode(ISceneNode sceneNode,
                                                Transform3DList texTransformList)
        {
            // Scene updates use the same material logic as the preview.
            UpdatePreviewAndSceneNode(sceneNode, visualizationMaterials,
                                               texTransformList);
        }

        /// <summary>
        /// Übernimmt die neue Grundlinie nach einer Umformung und baut das Geländer neu auf.
        /// </summary>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);
            // Only polyline reshapes are taken over.
            Poly3 newPoly = reshapeData.newGeo as Poly3;
            if (newPoly == null)
                return;

            BaseRailingProperties props = RailingProps;
            Poly3 oldPoly = (Poly3)reshapeData.oldGeo;
            Poly3 pathPoly = new Poly3(newPoly);
            // The offset side depends on the old polyline: +Distance when it had more than two
            // points and was clockwise, otherwise −Distance.
            double offset = oldPoly.PointCount > 2 && oldPoly.Winding == WindingRule.Clockwise ? props.Distance : -props.Distance;
            // Fewer than two points cannot form a path, so the path is kept as it was.
            if (pathPoly.PointCount < 2)
                return;

            // A two-point line is offset as one edge, like in OnAppliedData.
            if (pathPoly.PointCount == 2)
            {
                Line3 parallel = new Line3(pathPoly.FirstPoint, pathPoly.LastPoint);
                parallel = parallel.CreateParallel3D(-props.Distance);
                pathPoly.FirstPoint.CopyValuesFrom(parallel.p1);
                pathPoly.LastPoint.CopyValuesFrom(parallel.p2);
            }
            else
            {
                // Longer polylines have all edges moved by the offset.
                pathPoly.MoveEdgesParallel(offset);
            }

            // The path is rebuilt as one edge per consecutive point pair.
            props.Path.Clear();
            for (int i = 0; i < pathPoly.Points.Count - 1; i++)
                props.Path.Add(new Line3(pathPoly.Points[i], pathPoly.Points[i + 1]));

            // The input polyline keeps the new, unshifted shape.
            props.InputPoly.CopyValuesFrom(newPoly);
            // The whole railing is rebuilt with new segments, and the flag is cleared afterwards.
            rebuildAll = true;
            ConstructSolidGeometry();
            rebuildAll = false;
        }

        /// <summary>
        /// Setzt die Materialien und Texturtransformationen eines Knotens und seiner Kinder.
        /// Markierte Kindknoten erhalten das transparente Material des Folgesegments.
        /// </summary>
        public static void UpdatePreviewAndSceneNode(ISceneNode sceneNode, MaterialList visualizationMaterials, Transform3DList texTransformList)
        {
            // The shared transparent material is set to half transparency on every call, before
            // anything else.
            BaseRailingProperties.nextSegTranspMat.Transparency = 0.5;
            if (sceneNode == null)
                return;

            for (int i = 0; i < sceneNode.ChildCount; i++)
            {
                ISceneNode child = sceneNode.GetChild(i);
                // A child whose Tag is true is a next-segment part and gets the transparent
                // material.
                if (child.Tag is bool && (bool)child.Tag)
                    child.Material = BaseRailingProperties.nextSegTranspMat;
            }

            // Nodes that already use the transparent material keep it. Others copy the material
            // and texture transform at their SolidMaterialIndex, when the index is in range.
            if (sceneNode.Material != null && !sceneNode.Material.Equals(BaseRailingProperties.nextSegTranspMat))
            {
                int matIndex = sceneNode.SolidMaterialIndex;
                if (matIndex >= 0 && matIndex < visualizationMaterials.Count)
                    sceneNode.Material.CopyFrom(visualizationMaterials[matIndex], false);
                if (texTransformList != null && matIndex >= 0 && matIndex < texTransformList.Count)
                    sceneNode.TextureTransform.CopyValuesFrom(texTransformList[matIndex]);
            }

            // The same rules are applied down the whole tree.
            for (int i = 0; i < sceneNode.ChildCount; i++)
                UpdatePreviewAndSceneNode(sceneNode.GetChild(i), visualizationMaterials, texTransformList);
        }

        #endregion

        #region HighLightNode

        public override ISceneNode HighLightNode
        {
            set
            {
                // A picked node with a grandparent, on a segmented railing not in 3D-object mode,
                // highlights its parent: the segment's group node.
                if (value.Parent != null && value.Parent.Parent != null &&
                    RailingProps.WithSegments && !RailingProps.UseSegmentObject3D)
                {
                    base.HighLightNode = value.Parent;
                }
                else
                {
                    // Otherwise the highlight is cleared, including the Highlighted flag on three
                    // levels of children.
                    base.HighLightNode = null;
                    for (int i = 0; i < visualizationObject.ChildCount; i++)
                    {
                        var ch = visualizationObject.GetChild(i);
                        ch.Highlighted = false;
                        for (int g = 0; g < ch.ChildCount; g ++)
                        {
                            ch.GetChild(g).Highlighted = false;
                            for (int k = 0; k < ch.GetChild(g).ChildCount; k++)
                            {
                                ch.GetChild(g).GetChild(k).Highlighted = false;
                            }
                        }

                    }
                }
                
            }
            get
            {
                return base.HighLightNode;
            }
        }
        #endregion

        #endregion

        /// <summary>
        /// Gibt an ob ein Rebuild durchgeführt werden soll.
        /// </summary>
        public bool RebuildAll
        {
            // Lets callers force or cancel a full rebuild before ConstructSolidGeometry.
            get { return rebuildAll; }
            set { rebuildAll = value; }
        }
        #region SaveRailing
        public static void SaveRailing(string file, RailingSegment railing, Image previewImage, bool saveAs, bool saveNodes, BaseRailingProperties props, MaterialList visuMats)
        {
            // Uses the first writer registered for the custom railing file type; without one
            // nothing is saved.
            IORegister iOReg = IOManager.IORegistry[AECManager.CustomRailingFileTypeID];

            if (iOReg == null || iOReg.Writers == null || iOReg.Writers.Count == 0) return;

            RailingWriter writer = iOReg.Writers[0] as RailingWriter;
            // A save dialog is needed when no file name is given.
            bool setFile = String.IsNullOrEmpty(file);

            // The dialog is also needed when the writer does not support the file's extension, or
            // the folder is not writable.
            if (writer != null)
            {
                // gegebene Datei löschbar
                if (!writer.SupportedFileTypes.IncludesExtension(Path.GetExtension(file)))
                    setFile = true;
                else if (!IOManager.IsDirWriteable(file, true))
                    setFile = true;
            }
            // dies wird auch gemacht, wenn gegebene Datei nicht existiert, etc.
            if (saveAs || setFile)
            {
                // The dialog opens in the first default path, or in the registry's default path
                // when none is listed.
                CySaveFileDialog sfd = new CySaveFileDialog(AECManager.CustomRailingFileTypeID, iOReg.Writers);
                if (iOReg.DefaultPaths.Count > 0)
                    sfd.InitialFolder = new FileSystemFolder(iOReg.DefaultPaths[0].Path);
                else
                    sfd.InitialFolder = new FileSystemFolder(iOReg.DefaultPaths.GetDefaultPath());
                // Cancelling the dialog saves nothing.
                if (System.Windows.Forms.DialogResult.OK == sfd.ShowDialog(Application.MDIWindow))
                {
                    writer = sfd.ChosenWriter as RailingWriter;

                    file = sfd.ChosenFile;
                }
                else return;
            }
            else
            {
                // With a given file, a folder that is not writable ends the save without a
                // message.
                if (!IOManager.IsDirWriteable(file, true))
                    return;
            }
            // A failed write shows a warning; a missing writer skips the write.
            if (writer != null && !writer.Write(railing, previewImage, file, saveNodes, props, visuMats))
            {
                MessageBox.Show(Application.MDIWindow,
                                ResourceHelper.GetString("msgConstructionWriteFailure"),
                                ResourceHelper.GetString("strPlugInName"),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

        }
        #endregion

        #region Insert3D/2D
        /// <summary>
        /// 2D-Präsentation erzeugen
        /// </summary>
        /// <param name="viewMan">Die ViewMan, in die die 2D-Präsentation
        /// rendern soll.</param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // The base 2D drawing is done after the drawing priority is set.
            this.DrawingPriority = 100;
            base.Insert2DRep(viewMan);
            BaseRailingProperties props = (BaseRailingProperties)RailingProps;

            // The fence draws the same (Fence2.Insert2DRep) with BehaviorFlags7 (7: Visible | Selectable | Snapable).
            viewMan.InsertPoly3(this, props.InputPoly, props.LineProps, HatchFillProperties.Empty,
                    V2DObjectBehaviorFlags.Selectable |
                    V2DObjectBehaviorFlags.Visible |
                    V2DObjectBehaviorFlags.Snapable);

            // In 3D-object mode without a handrail, the 3D models are also projected into the 2D
            // view as a mesh.
            if (!props.WithHandrail && RailingProps.UseSegmentObject3D)
            {
                V2DMeshObject mesh = new V2DMeshObject(GetVisualizationObject(),
                    visualizationObject.GetWorldPosition(), viewMan.Transform.Inverse(), props.LineProps,
                    V2DObjectBehaviorFlags.Selectable |
                   V2DObjectBehaviorFlags.Visible |
                   V2DObjectBehaviorFlags.Snapable,
                   viewMan.RepresentationFlags);
                viewMan.InsertV2DObject(this, mesh);
            }
        }
        #endregion

        /// <summary>
        /// Diese Methode wird aufgerufen, wenn mit der Maus
        /// bei aktivem Measure-Tool auf dem Geländer geklickt wird. Öffnet Längenänderung.
        /// </summary>
        /// <param name="measurePos">Die durch mouseOver ermittelte MeasurePosition.</param>
        public override void OnMeasure3DClicked(MeasurePosition measurePos)
        {
            // A click on a segment opens the property dialog for that segment only. The segment is
            // marked as user-changed when the dialog returns OK.
            if (measurePos == MeasurePosition.OnSegment)
            {
                try
                {
                    // OnlyCurrentSegment also makes the preview show the current segment.
                    RailingProps.OnlyCurrentSegment = true;
                    if (base.ShowDialog() == DialogResult.OK)
                    {
                        RailingProps.CurrentSegment.UserChanged = true;
                    }
                }
                finally
                {
                    // The flag is reset even if the dialog throws.
                    RailingProps.OnlyCurrentSegment = false;
                }
            }
            else if (RailingProps.EditLength(measurePos))
            {
                ((RailingSegment)RailingProps.CurrentSegment).Width = RailingProps.CurrentSegment.SegmentLine.Length;

                // After a length edit (EditLength returned true), the railing is taken out of the
                // views, rebuilt, and put back, so the views show the new geometry.
                this.Document.ViewManRemove(this);
                this.ConstructSolidGeometry();
                this.Document.ViewManInsert(this);
            }
        }

        /// <summary>
        /// Wird nach einfügen neuer Geschosse aufgerufen
        /// </summary>
        /// <param name="story">story</param>
        public override void AfterNewStoryInserted(BStory story)
        {
            // A new story can change the working plane height, so the geometry is rebuilt before
            // the base handles the story.
            ConstructSolidGeometry();
            base.AfterNewStoryInserted(story);
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // The path data follows the move. DistanceToLevel also takes the vertical part, so the
            // height check in ConstructSolids finds no difference.
            base.Move(translation, createUndoEntry);
            MoveCorrespondingObjects(translation, true);
        }

        /// <summary>
        /// Moves the path, the segment points and the input polyline. DistanceToLevel only changes
        /// when ifheigth is true.
        /// </summary>
        private void MoveCorrespondingObjects(Vector3 translation, bool ifheigth)
        {
            BaseRailingProperties props = RailingProps;
            props.Path.Translate(translation);
            // Example: a move of +0.3 in z raises DistanceToLevel by 0.3.
            if (ifheigth)
                props.DistanceToLevel += translation.z;

            foreach (Poly3 p in props.SegmentedPath)
                p.Translate(translation);

            props.InputPoly.Translate(translation);
        }

        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            // The path data is transformed before the base transform; DistanceToLevel is left
            // unchanged.
            RailingProps.InputPoly.Transform(matrix);
            RailingProps.Path.Transform(matrix);
            foreach (Poly3 p in RailingProps.SegmentedPath)
                p.Transform(matrix);
            base.Transform(matrix, createUndoEntry);
        }
        #region ICustomTaskProvider-Member

        public bool AddCustomTasks(CustomTaskList customTasks)
        {
            // Without a list no task is offered.
            if (customTasks == null)
                return false;

            // Editing a segment is only offered while a segment node is highlighted; true reports
            // that a task was added.
            if (IsHighlighted && HighLightNode != null)
            {
                customTasks.Add(new CustomTask(Resources.Strings.strEditSegment, new
                    EventHandler(OnEditShortLength), Shortcut.None));
                return true;
            }
            return false;
        }

        private void OnEditShortLength(Object sender, EventArgs e)
        {
            // Opens the railing's property dialog.
            ShowDialog();
        }

        #endregion

        #region IReshapeable-Member

        public bool IsModifiableBy(ReshapeModifications modification)
        {
            // Only moving is offered as a reshape; every other reshape kind is refused.
            if (Torvolio.PrilaZo.FlagSet.AnyFlagsSet(modification, ReshapeModifications.Movable |
                                         ReshapeModifications.Moving))
                return true;

            return false;
        }

        public bool AlwaysReshape3D
        {
            get
            {
                return false;
            }
        }

       
        public IGeo3D GeometricData
        {
            get
            {
                // A copy is returned so reshape tools do not edit the stored input polyline.
                return new Poly3(RailingProps.InputPoly);
            }
        }

        public Plane ReshapePlane
        {
            get
            {
                Poly3 baseLine = RailingProps.InputPoly;
                // A line of fewer than three points has no single plane, so no reshape plane is
                // given.
                if (baseLine.PointCount < 3)
                    return null;
                return baseLine.GetPolygonPlane();
            }
        }

        public bool IsReshapeableNumeric
        {
            get
            {
                return false;
            }
        }
        public AllowedReshapeViews AllowedViews
        {
            get
            {
                // Reshaping is limited to the top view.
                return AllowedReshapeViews.Top;
            }
        }
        public bool ResizeAtOnce
        {
            get { return false; }
        }
        #endregion       
       
        public override void AfterGroupDissolved()
        {
            // Half the group's translation z, less the group foil's plane point z, is added to
            // DistanceToLevel, so the railing keeps its height outside the group.
            parentGroup.Transformation.ExtractTranslate();
            RailingProps.DistanceToLevel += parentGroup.Transformation.ExtractTranslate().z - parentGroup.Foil.WorkingPlane.PlanePoint.z;
            // Every segment's grids are reset to their default object files, unless they use
            // object-file profiles.
            foreach (var segSeq in RailingProps.Segments)
            {
                foreach (RailingSegment segment in segSeq)
                {
                    // Grids that do not load from a file fall back to their default file.
                    if (segment.Filling.HorizontalGrid.ProfileType != ProfileType.FromObjectFile)
                        segment.Filling.HorizontalGrid.ObjectFile = segment.Filling.HorizontalGrid.DefaultObjectFile;
                    if (segment.Filling.VerticalGrid.ProfileType != ProfileType.FromObjectFile)
                        segment.Filling.VerticalGrid.ObjectFile = segment.Filling.VerticalGrid.DefaultObjectFile;


                    //Stab laden
                    RailingBarGrid vert = (segment.Filling.FillingType == FillingType.Horizontal) ?
                        segment.Filling.VerticalGrid : segment.Filling.HorizontalGrid;


                    if (vert != null && vert.ProfileType == ProfileType.FromObjectFile && !File.Exists(vert.ObjectFile))
                        vert.ObjectFile = vert.ObjectFile;

                    // When the 3D-object file is missing, leading "objects" parts are removed
                    // (checked case-insensitively) while the name is at least 10 characters long.
                    // Example: "ObjectsObjectsRail" becomes "ObjectsRail" and then "Rail". A
                    // remaining leading "objects" gets a two-character prefix.
                    if (RailingProps.UseSegmentObject3D && !File.Exists(RailingProps.ObjFile))
                    {
                        while (RailingProps.ObjFile.ToLower().StartsWith("objects"))
                        {
                            if (RailingProps.ObjFile.Length < 10)
                                break;
                            RailingProps.ObjFile = RailingProps.ObjFile.Remove(0, "objects".Length);
                        }

                        if (RailingProps.ObjFile.ToLower().StartsWith("objects"))
                            RailingProps.ObjFile = RailingProps.ObjFile.Insert(0, "\\*");
                    }
                }
            }
            base.AfterGroupDissolved();
        }
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // The path data is turned about the same center and axis as the element.
            base.Rotate(center, axis, angle, createUndoEntry);
            BaseRailingProperties props = RailingProps;
            props.InputPoly.Rotate(center, axis, angle);
            foreach (Line3 l in props.Path)
                l.Rotate(center, axis, angle);
            foreach (Poly3 p in RailingProps.SegmentedPath)
                p.Rotate(center, axis, angle);
        }
    }
    #endregion
}
