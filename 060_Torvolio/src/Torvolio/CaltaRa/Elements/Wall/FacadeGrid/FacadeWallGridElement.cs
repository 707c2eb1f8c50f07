/*
 * Represents a planar facade grid whose outline is swept by the facade thickness into one slab
 * solid. Rows and columns of FacadeWallRowElement and FacadeWallColumnElement members are built on
 * that slab. The visualization builds one scene node per normal field and clones an existing node
 * when a congruent field was already built. It then rebuilds every row and column solid.
 * SetProfiles loads the horizontal and vertical profile files once and hands them, together with
 * the property switches, to every row and column. Inserting the grid or loading it hides each
 * referenced FacadeWall, and removing it shows them again. A static helper merges wall side faces
 * into outer contours with their holes, ready to serve as facade outlines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Controls;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Grids;
using Torvolio.CyMath;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.IO;
using Torvolio.CyNcStruct;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.Surfaces;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Elements.Wall;
using System.IO;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// The facade grid element; its properties are found through FacadeProps, and its rows and
    /// columns are cast to the facade row and column types in SetProfiles.
    /// </summary>
    [Serializable]
    public class FacadeWallGridElement : BaseGridElement
    {
        /// <summary>
        /// Horizontal and vertical profiles loaded by SetProfiles; they stay at their previous
        /// values, initially null, when no profile loader is registered.
        /// </summary>
        private Profile2 profileH;
        private Profile2 profileV;

        /// <summary>
        /// Unlike the copy and serialization constructors, this one builds the slab solid
        /// immediately.
        /// </summary>
        public FacadeWallGridElement(Document doc, Poly3ExList contours, BasePropertiesCollList propsList, List<Guid> parentGuids, Plane plane)
            : base(doc, contours, propsList, parentGuids, plane)
        {
            ConstructSolidGeometry();
        }

        public FacadeWallGridElement(BaseGridElement source)
            : base(source)
        {
        }

        protected FacadeWallGridElement(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// A null destination throws and self-copy is skipped. No base copy is made here; only the
        /// private helper runs, and its body is empty.
        /// </summary>
        public override void CopyValuesTo(BaseGridElement destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            CopyValuesToBaseGridElement(destination);
        }

        private void CopyValuesToBaseGridElement(BaseGridElement destination)
        {

        }

        /// <summary>
        /// Reverses the direction so the source's own CopyValuesTo override decides what is copied.
        /// </summary>
        public override void CopyValuesFrom(BaseGridElement source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            source.CopyValuesTo(this);
        }

        /// <summary>
        /// An empty list returns an empty result at once. Otherwise, each side face is flattened
        /// into the plane's local 2D space. The outer contours are unified, lifted back into world
        /// space with their holes, and returned.
        /// </summary>
        internal static Poly3ExList GetFacadeSurfaceFromWalls(List<WallSideData> wallSideDataList, Plane plane)
        {
            if (wallSideDataList.Count == 0)
                return new Poly3ExList();
            // Maps world points into the plane's local frame, where Z is dropped to work in 2D.
            Matrix4 originalCoord = plane.CreateInverseMatrix();

            var wallPolyEx = new Poly3Ex();
            var cPolyList = new Poly2List();
            var poly2Ex = new Poly2Ex();
            var poly2ExList = new Poly2ExList();

            foreach (WallSideData wallSideData in wallSideDataList)
            {
                var wallPolyList = wallSideData.Wall.GetWallSideFacePolys(wallSideData.WallSideIndex, wallSideData.LayerIndex, wallSideData.Front);

                foreach (var item in new Poly3ExList(wallPolyList))
                {
                    var transformedPoly = new Poly3Ex(item);
                    transformedPoly.Transform(originalCoord);
                    if (transformedPoly.ContourCount > 0)
                    {
                        poly2Ex = new Poly2Ex();
                        foreach (var contour in transformedPoly.Contours)
                        {
                            // Projects along Z, which is valid only because the contour was first
                            // transformed into plane-local coordinates.
                            var pol = new Poly2(contour, AxisType.Z);
                            poly2Ex.Contours.Add(pol);
                        }
                    }
                    poly2ExList.Add(poly2Ex);
                }
            }
            var polyList = new Poly2List();

            if (poly2ExList.Count > 0)
            {
                foreach (var polyEx in poly2ExList)
                {
                    for (int i = 0; i < polyEx.Contours.Count; i++)
                    {
                        // By convention the first contour of each face is its outline and any
                        // further contours are its openings.
                        if (i == 0)
                        {
                            cPolyList.Add(polyEx[i]);
                        }
                        else
                        {
                            polyList.Add(polyEx[i]);
                        }
                    }
                }

                // Cleans redundant points from the outlines; with a single outline this loop body
                // does not run.
                for (int i = 1; i < cPolyList.Count; i++)
                {
                    foreach (var poly in cPolyList)
                    {
                        poly.RemoveUnnecessaryPoints();
                    }
                }
            }
            var cPoly3ex = new Poly3ExList();

            for (int e = 0; e < cPolyList.Count; e++)
            {
                // The list is unified again on every pass and the bound is re-read, so merges
                // shrink the loop. For example, three outlines of which two overlap become two
                // after the first pass, and e runs only over 0 and 1.
                cPolyList = Poly2Clipper.UnifyPolygons(cPolyList);
                var poly3ex = new Poly3Ex();
                var p = cPolyList[e];
                var poly3 = new Poly3();

                foreach (var point in p.Points)
                {
                    // Outlines are rebuilt at z = 0 in plane space, then sent back to world space
                    // by the inverse of originalCoord.
                    poly3.Points.Add(new Vector3(point.x, point.y, 0));
                }

                poly3.RemoveUnnecessaryPoints();
                poly3.Transform(originalCoord.Inverse());
                poly3ex.Contours.Add(poly3);
                cPoly3ex.Add(poly3ex);
            }

            // Openings get the same lift back to world space, collected into one temporary polygon
            // before being distributed.
            foreach (var contourPoly2 in polyList)
            {
                var poly3 = new Poly3();

                foreach (var point in contourPoly2.Points)
                {
                    poly3.Points.Add(new Vector3(point.x, point.y, 0));
                }

                poly3.RemoveUnnecessaryPoints();
                poly3.Transform(originalCoord.Inverse());
                wallPolyEx.Contours.Add(poly3);
            }

            if (wallPolyEx.Contours.Count > 0)
            {
                foreach (var poly in wallPolyEx.Contours)
                {
                    // Each opening is attached to every outline whose first contour contains at
                    // least one of its vertices. The break stops after the first such vertex for
                    // that outline.
                    foreach (var polyEx in cPoly3ex)
                    {
                        foreach (var vec in poly.Points)
                        {
                            if (polyEx[0].IsPointInside(vec, false, false))
                            {
                                polyEx.Contours.Add(poly);
                                break;
                            }
                        }
                    }
                }
            }

            return cPoly3ex;
        }

        /// <summary>
        /// Rebuilds field and column visuals only when the node has fewer children than expected,
        /// then returns the node.
        /// </summary>
        public override ISceneNode GetVisualizationObject()
        {
            var node = base.GetVisualizationObject();
            var newFields = new List<GridFieldNode>();
            // Checked after the base call; if no visualization object existed,
            // UpdateVisualizationObject runs at the end.
            var isNull = visualizationObject == null;
            // The expected count is 2 plus Rows.Count × Columns.Count when the texture file
            // exists. For example, 3 rows and 4 columns with a texture give 14; without a texture
            // it is just 2.
            if (node.ChildCount < 2 + (string.IsNullOrEmpty(FacadeProps.Texture) || !System.IO.File.Exists(FacadeProps.Texture) ? 0 : Rows.Count * Columns.Count))
            {
                var props = FacadeProps;
                var polyList = new Poly3ExList();

                // Refreshes visualizationMaterials, which newly created field nodes index by
                // MaterialId further down.
                foreach (IAECMaterial material in props.Materials)
                {
                    ((AECMaterial)material).UpdateVisuMaterials(visualizationMaterials);
                }

                if (props != null)
                {
                    if (node.ChildCount > 0)
                    {
                        // The first child receives the first facade material.
                        var scheme = node.GetChild(0);
                        scheme.Material = (props.Materials[0].VisuMaterial);
                    }

                    // The child at index 0, or at Rows.Count × Columns.Count when a texture
                    // exists, is hidden if present.
                    if (node.ChildCount > ((string.IsNullOrEmpty(FacadeProps.Texture) || !System.IO.File.Exists(FacadeProps.Texture)) ? 0 : (Rows.Count * Columns.Count)))
                    {
                        var tube = node.GetChild((string.IsNullOrEmpty(FacadeProps.Texture) || !System.IO.File.Exists(FacadeProps.Texture) ? 0 : (Rows.Count * Columns.Count)));
                        tube.Visible = (false);
                    }

                    for (int i = 0; i < Rows.Count; i++)
                    {
                        // Each row's solid is rebuilt before its visualization is created, so the
                        // visual reflects current profiles.
                        this.Rows[(int)i].ConstructSolidGeometry();
                        var row = this.Rows[(int)i].CreateVisualizationObject();
                        row.Name = ("Row " + i);

                        var _row = this.Rows[(int)i].Fields;
                        var row2 = (FacadeWallRowElement)this.Rows[(int)i];

                        for (int j = 0; j < _row.GridFields.Count; j++)
                        {
                            // Every field of a facade row is cast to FacadeWallField, and only
                            // fields in the Normal state get a node.
                            var _row1 = (FacadeWallField)(BaseGridField)_row.GridFields[(int)j];
                            if (_row1.State == FieldState.Normal)
                            {
                                var fieldPoly = new Poly3Ex(_row1.MainSurface);
                                // Shifting back by half the thickness and then centering on the
                                // origin makes congruent fields comparable. The removed center is
                                // kept to place the node again.
                                fieldPoly.Translate(new Vector3(0, 0, -props.Thickness / 2));
                                var translation = fieldPoly[0].GetCenter();
                                fieldPoly.Translate(-translation);
                                fieldPoly[0].Closed = true;
                                var foundField = FindSameSurfaceVisualizationObject(newFields, _row1);
                                ISceneNode fieldNode;
                                if (foundField != null)
                                {
                                    // A clone of a matching node has its transform reset and takes
                                    // the field's material from the facade properties.
                                    fieldNode = (ISceneNode)foundField.SceneNode.Clone();
                                    fieldNode.TransformControl.Reset();
                                    fieldNode.Material = (props.Materials[_row1.MaterialId].VisuMaterial);
                                }
                                else
                                {
                                    // A new node takes its material from visualizationMaterials
                                    // and is recorded so later congruent fields can reuse it.
                                    fieldNode = CreateFieldNode(fieldPoly);
                                    fieldNode.Material = (visualizationMaterials[_row1.MaterialId]);
                                    newFields.Add(new GridFieldNode(_row1, fieldNode));
                                }
                                // Moves the centered node back to the field's center, then applies
                                // the grid's transformation.
                                fieldNode.TransformControl.MoveTo(translation.x, translation.y, translation.z);
                                fieldNode.LocalTransform.Transform(this.transformation.Matrix);
                                _row1.VisuObject = (fieldNode);

                                polyList.Add(fieldPoly);
                                node.AddChild(fieldNode);
                            }
                        }
                    }
                }

                var list = this.Parent as IPartsListProvider;
                if (list != null)
                {
                    // Lets a parent that keeps a parts list rebuild it after the fields have
                    // changed.
                    list.CreatePartsList();
                }

                node.WeldMaterials();
                // Welding and baking happen once, after all field nodes are attached.
                node.ApplyTransformToGeometry();

                var i1 = 0;
                foreach (var item in this.Columns)
                {
                    // Each column receives the facade's profile files, the vertical-profile switch
                    // and profileV before rebuilding, because its ConstructSolidGeometry reads
                    // exactly these.
                    var column = item as BaseGridColumnElement;
                    column.Props.ProfileFileH = (props.ProfileFileH);
                    column.Props.ProfileFileV = (props.ProfileFileV);
                    column.Props.CreateProfiles = (props.UseVerticalProfiles);
                    column.ProfileV = (profileV);
                    column.ConstructSolidGeometry();
                    var col = column.CreateVisualizationObject();
                    col.Name = ("Column " + i1++);
                }
            }

            if (isNull)
                this.UpdateVisualizationObject();

            return node;
        }

        /// <summary>
        /// Returns the first FacadeWallGridProperties in objectProps; LINQ First throws
        /// InvalidOperationException when there is none.
        /// </summary>
        public FacadeWallGridProperties FacadeProps
        {
            get
            {
                return objectProps.OfType<FacadeWallGridProperties>().First();
            }
        }

        /// <summary>
        /// The same lookup as FacadeProps, with nulls filtered out, exposed as the base surface
        /// properties type.
        /// </summary>
        public override BaseSurfaceProperties Props
        {
            get
            {
                return objectProps.OfType<FacadeWallGridProperties>().Where(prop => prop != null).Cast<BaseSurfaceProperties>().First();
            }
        }

        /// <summary>
        /// Clears the old solids, then sweeps the first contour's first polygon by the facade
        /// thickness into a single slab.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            ClearSolidGeometry();

            var planeInverseMatrix = Contours[0].GetPolygonPlane().CreateInverseMatrix();

            var _windowSolid = new Solid();
            // This cleans the stored contour itself, not only the working copy made on the next
            // line.
            Contours[0][0].RemoveUnnecessaryPoints();
            var window = new Poly3(Contours[0][0]);
            window.Transform(planeInverseMatrix);
            var _flip = false;
            // Any point below y = -1e-05 in plane space triggers a flip. A half turn about Y
            // followed by one about X negates X and Y and keeps Z.
            if (window.GetPointMin(AxisType.Y).y < -1e-05)
            {
                _flip = true;
                window.Rotate(Vector3.zeroVector, Vector3.unitY, Math.PI);
                window.Rotate(Vector3.zeroVector, Vector3.unitX, Math.PI);
            }
            // The slab extends from the contour plane along local +Z by the thickness.
            _windowSolid.Sweep(window, Vector3.unitZ * FacadeProps.Thickness, 0, 0, 0);
            // The transformation is rebuilt from scratch with the same flip as the polygon, so the
            // solid returns to the contour's world position. GetVisualizationObject also uses this
            // matrix for field nodes.
            this.transformation.Reset();
            if (_flip)
            {
                this.transformation.RotateX(Math.PI);
                this.transformation.RotateY(Math.PI);
            }
            this.transformation.Transform(planeInverseMatrix.Inverse());
            _windowSolid.Transform(this.transformation.Matrix);
            this.solids.Add(_windowSolid);
        }

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            base.Insert2DRep(viewMan);
        }

        public override void Rebuild(bool updateOnly)
        {
            // Geometry is always rebuilt; profiles are reloaded only for a full rebuild, since
            // loading reads the profile files.
            base.Rebuild(updateOnly);

            ConstructSolidGeometry();
            if (!updateOnly)
            {
                SetProfiles();
            }
        }

        public override object CloneUndo()
        {
            return new FacadeWallGridElement(this);
        }

        public override object Clone()
        {
            return new FacadeWallGridElement(this);
        }

        public override bool IsMutableBy(Modifications modification)
        {
            // Only property assignment may modify this element.
            return (modification == Modifications.AssignProperties);
        }

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            // Rebuilds the cross grid from the current facade properties; the base handler is not
            // called.
            FacadeProps.BuildCrossGrid();
        }

        public override void FinalizeRemove(bool sendEvents, BFoil foil)
        {
            // Referenced facade walls are shown again before the base removal runs.
            foreach (Guid cGuid in this.ReferencedGuids)
            {
                var cWall = this.Document.FindBaseObjectByGuid(cGuid) as FacadeWall;

                if (cWall != null)
                {
                    cWall.GetVisualizationObject().Visible = (true);
                }
            }

            base.FinalizeRemove(sendEvents, foil);
        }

        public override void FinalizeInsert(bool sendEvents)
        {
            base.FinalizeInsert(sendEvents);
            // After the base insert, the referenced facade walls are hidden while the grid takes
            // their place.
            foreach (Guid cGuid in this.ReferencedGuids)
            {
                var cWall = this.Document.FindBaseObjectByGuid(cGuid) as FacadeWall;

                if (cWall != null)
                {
                    cWall.GetVisualizationObject().Visible = (false);
                }
            }
        }

        /// <summary>
        /// Returns the first stored field with the same shape as the given field, ignoring
        /// position, or null.
        /// </summary>
        private GridFieldNode FindSameSurfaceVisualizationObject(List<GridFieldNode> fields, GridField field)
        {
            var compPoly = new Poly2Ex(field.MainSurface);
            compPoly.Translate(-compPoly[0].GetCenter());
            foreach (var item in fields)
            {
                // Cheap rejections come first: the first contours must have equal point counts and
                // the areas must differ by less than 1e-05. Only then are both shapes centered and
                // compared point by point.
                if (item.Field.MainSurface[0].PointCount != compPoly[0].PointCount)
                    continue;

                if (Math.Abs(item.Field.MainSurface.Area - compPoly.Area) >= 1e-05)
                    continue;

                var cPoly = new Poly2Ex(item.Field.MainSurface);
                cPoly.Translate(-cPoly[0].GetCenter());
                if (cPoly.NearEqual(compPoly))
                    return item;
            }

            return null;
        }

        /// <summary>
        /// Builds a closed slab for one field. The front face, back face and side quads come from
        /// the field polygon's first contour.
        /// </summary>
        private ISceneNode CreateFieldNode(Poly3Ex fieldPoly)
        {
            IGeometryNode fieldNode = SceneManager.CreateGeometryNode();
            ((ISceneNode)fieldNode).Name = ("Main");
            var fieldPoly2 = new Poly3Ex(fieldPoly);
            // Together with the -T/2 shift applied by the caller, the front face lands on the
            // field surface and the back face at +T. For example, with T = 0.1, the faces lie at
            // offsets 0 and 0.1.
            fieldPoly2.Translate(new Vector3(0, 0, FacadeProps.Thickness / 2));
            fieldNode.AddPolygon(fieldPoly2);

            var fieldPoly3 = new Poly3Ex(fieldPoly);
            fieldPoly3.Translate(new Vector3(0, 0, FacadeProps.Thickness + FacadeProps.Thickness / 2));

            var polyList3 = new Poly3List();

            for (int k = 0; k < fieldPoly2[0].Points.Count; k++)
            {
                // Wraps the last vertex back to index 0, so a four-point contour gives four side
                // quads.
                var nextIndex = k == fieldPoly2[0].Points.Count - 1 ? 0 : k + 1;
                var nPoly = new Poly3();
                nPoly.Points.Add(new Vector3(fieldPoly3[0].Points[k]));
                nPoly.Points.Add(new Vector3(fieldPoly3[0].Points[nextIndex]));
                nPoly.Points.Add(new Vector3(fieldPoly2[0].Points[nextIndex]));
                nPoly.Points.Add(new Vector3(fieldPoly2[0].Points[k]));
                polyList3.Add(nPoly);
            }

            // Reverses the back face's winding so it faces the opposite way from the front face.
            fieldPoly3.Revert();
            fieldNode.AddPolygon(fieldPoly3);
            fieldNode.AddPolygons(polyList3);

            ((ISceneNode)fieldNode).Selectable = (true);
            ((ISceneNode)fieldNode).RecalcTexcoords(TextureMode.Y);
            ((ISceneNode)fieldNode).ApplyTransformToGeometry();
            return fieldNode;
        }

        /// <summary>
        /// After loading, referenced facade walls are hidden again, as on insert.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            foreach (Guid cGuid in this.ReferencedGuids)
            {
                var cWall = this.Document.FindBaseObjectByGuid(cGuid) as FacadeWall;

                if (cWall != null)
                {
                    cWall.GetVisualizationObject().Visible = (false);
                }
            }
        }

        /// <summary>
        /// Sets the profiles.
        /// </summary>
        internal void SetProfiles()
        {
            // The dummy file name is only used to find the loader registered for the profile
            // extension.
            var props = FacadeProps;
            var loader = IOManager.IOCategories[AECCategoryType.Profiles].IORegister.FindLoaderByExtension("test.profile") as ProfileLoader;
            if (loader != null)
            {
                // Each profile file is loaded once and the same instance is shared by all rows or
                // all columns.
                profileH = loader.Load(FacadeProps.ProfileFileH) as Profile2;
                profileV = loader.Load(FacadeProps.ProfileFileV) as Profile2;
            }

            foreach (var item in this.Rows)
            {
                // Rows and columns are cast directly, so any other element type throws
                // InvalidCastException here.
                var row = (FacadeWallRowElement)item;

                row.ProfileH = profileH;
                // The facade row's UpdateFields override is empty, so this call does no work for
                // FacadeWallRowElement.
                row.UpdateFields();

                if (props != null)
                {
                    row.Props.ProfileFileH = (props.ProfileFileH);
                    row.Props.CreateProfiles = (props.UseHorizontalProfiles);
                }
            }

            foreach (var item in this.Columns)
            {
                var column = (FacadeWallColumnElement)item;
                column.ProfileV = (profileV);
                column.UpdateFields();

                if (props != null)
                {
                    column.Props.ProfileFileV = (props.ProfileFileV);
                    column.Props.CreateProfiles = (props.UseVerticalProfiles);
                }
            }
        }
    }
}
