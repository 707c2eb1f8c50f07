/*
 * Builds a facade grid element laid over wall sides. The contours come from wall face polygons
 * that are flattened into the grid plane and merged into outlines with holes. The first contour is
 * swept into a slab of the facade thickness. The scene node gets one child node per visible field,
 * reusing nodes for identical field shapes, along with the row and column elements' own geometry.
 * DoProfileUpdate loads the horizontal and vertical profiles from the files named in
 * FacadeWallGridProperties and hands them to the row and column elements. Referenced FacadeWall
 * objects are hidden while this element is inserted or loaded, and shown again when it is removed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Export;
using Brivelin.CyCore.Grids;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Util;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyAEC.Elements.Profile;
using Brivelin.CyAEC.Elements.Pyramid;
using Brivelin.CySolid;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;
using Brivelin.CyVisu.Public;
using System.IO;
using Brivelin.CyAEC.Elements.Slab;
using Brivelin.CyAEC.Materials;
using Brivelin.CyAEC.Elements.Surfaces;
using Brivelin.CyAEC.Elements.Wall;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
    [Serializable]
    public class FacadeWallGridElement : BaseGridElement
    {
        /// <summary>
        /// Builds the solid at once, so the contour list must hold at least one contour that has at
        /// least one polygon.
        /// </summary>
        public FacadeWallGridElement(Document doc, Poly3ExList contours, BasePropertiesCollList propsList, List<Guid> parentGuids, Plane plane) : base(doc, contours, propsList, parentGuids, plane)
        {
            ConstructSolidGeometry();
        }

        public FacadeWallGridElement(BaseGridElement source) : base(source)
        {
        }

        protected FacadeWallGridElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        /// <summary>
        /// First throws InvalidOperationException when objectProps holds no
        /// FacadeWallGridProperties. Many members read this property several times per call.
        /// </summary>
        public FacadeWallGridProperties FacadeProps
        {
            get
            {
                return (objectProps.OfType<FacadeWallGridProperties>()).First();
            }
        }

        /// <summary>
        /// Returns the same first FacadeWallGridProperties entry, typed as BaseSurfaceProperties,
        /// and throws in the same way when there is none.
        /// </summary>
        public override BaseSurfaceProperties Props
        {
            get
            {
                return (from props in objectProps.OfType<FacadeWallGridProperties>() where props != null select props).Cast<BaseSurfaceProperties>().First();
            }
        }

        /// <summary>
        /// A null destination throws and copying onto itself does nothing.
        /// </summary>
        public override void CopyValuesTo(BaseGridElement destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }
            CopyOwnValuesTo(destination);
        }

        private void CopyOwnValuesTo(BaseGridElement destination)
        {
        }

        /// <summary>
        /// Delegates to the source's CopyValuesTo, so the source's override decides what is copied.
        /// </summary>
        public override void CopyValuesFrom(BaseGridElement source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            if (source == this)
            {
                return;
            }
            source.CopyValuesTo(this);
        }

        /// <summary>
        /// Flattens each wall side's face polygons into the 2D space of the given plane. The first
        /// contour of every face is taken as an outer outline and the remaining contours as holes.
        /// The outer outlines are passed through Poly2Clipper.UnifyPolygons, and each resulting
        /// outline is returned in world space as a Poly3Ex, with its holes attached. An empty wall
        /// side list gives an empty result.
        /// </summary>
        internal static Poly3ExList GetContoursFromWallSides(List<WallSideData> wallSides, Plane plane)
        {
            if (wallSides.Count == 0)
            {
                return new Poly3ExList();
            }
            // Maps world points into the plane's local frame; the Poly2 constructor below then
            // drops the Z axis.
            Matrix4 transform = plane.CreateInverseMatrix();
            Poly3Ex poly3Ex = new Poly3Ex();
            Poly2List poly2List = new Poly2List();
            Poly2Ex item = new Poly2Ex();
            Poly2ExList poly2ExList = new Poly2ExList();
            foreach (WallSideData wallSideData in wallSides)
            {
                Poly3ExList poly3ExList = wallSideData.Wall.GetWallSideFacePolys(wallSideData.WallSideIndex, wallSideData.LayerIndex, wallSideData.Front);
                // Iterates over a new list built from the wall's result, not over the returned
                // list itself.
                foreach (Poly3Ex poly3Ex2 in new Poly3ExList(poly3ExList))
                {
                    Poly3Ex poly3Ex3 = new Poly3Ex(poly3Ex2);
                    poly3Ex3.Transform(transform);
                    if (poly3Ex3.ContourCount > 0)
                    {
                        item = new Poly2Ex();
                        foreach (Poly3 poly in poly3Ex3.Contours)
                        {
                            Poly2 value = new Poly2(poly, AxisType.Z);
                            item.Contours.Add(value);
                        }
                    }
                    poly2ExList.Add(item);
                }
            }
            Poly2List poly2List2 = new Poly2List();
            if (poly2ExList.Count > 0)
            {
                foreach (Poly2Ex poly2Ex in poly2ExList)
                {
                    for (int i = 0; i < poly2Ex.Contours.Count; i++)
                    {
                        // Contour 0 of each face goes to the outer list; every later contour goes
                        // to the hole list.
                        if (i == 0)
                        {
                            poly2List.Add(poly2Ex[i]);
                        }
                        else
                        {
                            poly2List2.Add(poly2Ex[i]);
                        }
                    }
                }
                for (int j = 1; j < poly2List.Count; j++)
                {
                    foreach (Poly2 poly3 in poly2List)
                    {
                        poly3.RemoveUnnecessaryPoints();
                    }
                }
            }
            Poly3ExList poly3ExList2 = new Poly3ExList();
            for (int k = 0; k < poly2List.Count; k++)
            {
                // The list is replaced by the unified result on each pass, and the loop bound
                // reads the new Count, so k always indexes into the unified list.
                poly2List = Poly2Clipper.UnifyPolygons(poly2List);
                Poly3Ex poly3Ex4 = new Poly3Ex();
                Poly2 poly4 = poly2List[k];
                Poly3 poly5 = new Poly3();
                foreach (Vector2 vector in poly4.Points)
                {
                    // Each 2D point is lifted back with z = 0 and then moved into world space by
                    // the inverse of the plane transform.
                    poly5.Points.Add(new Vector3(vector.x, vector.y, 0.0));
                }
                poly5.RemoveUnnecessaryPoints();
                poly5.Transform(transform.Inverse());
                poly3Ex4.Contours.Add(poly5);
                poly3ExList2.Add(poly3Ex4);
            }
            foreach (Poly2 poly6 in poly2List2)
            {
                Poly3 poly7 = new Poly3();
                foreach (Vector2 vector2 in poly6.Points)
                {
                    poly7.Points.Add(new Vector3(vector2.x, vector2.y, 0.0));
                }
                poly7.RemoveUnnecessaryPoints();
                poly7.Transform(transform.Inverse());
                poly3Ex.Contours.Add(poly7);
            }
            // A hole joins each outline whose first contour contains any of the hole's points. The
            // break ends only the point loop, so a hole that overlaps several outlines is added to
            // each of them.
            if (poly3Ex.Contours.Count > 0)
            {
                foreach (Poly3 poly8 in poly3Ex.Contours)
                {
                    foreach (Poly3Ex poly3Ex5 in poly3ExList2)
                    {
                        foreach (Vector3 p in poly8.Points)
                        {
                            if (poly3Ex5[0].IsPointInside(p, false, false))
                            {
                                poly3Ex5.Contours.Add(poly8);
                                break;
                            }
                        }
                    }
                }
            }
            return poly3ExList2;
        }

        /// <summary>
        /// Rebuilds the child nodes only when the node has fewer children than 2 plus, if the
        /// texture file exists, rows × columns. For example, with an existing texture and 3 rows by
        /// 4 columns the threshold is 14; without a texture it is 2.
        /// </summary>
        public override ISceneNode GetVisualizationObject()
        {
            ISceneNode visualizationObject = base.GetVisualizationObject();
            List<GridFieldNode> list = new List<GridFieldNode>();
            // Read after the base call; when the field is still null, UpdateVisualizationObject
            // runs at the end of this method.
            bool updateNeeded = this.visualizationObject == null;
            if (visualizationObject.ChildCount < 2 + ((!string.IsNullOrEmpty(this.FacadeProps.Texture) && File.Exists(this.FacadeProps.Texture)) ? (this.Rows.Count * this.Columns.Count) : 0))
            {
                FacadeWallGridProperties facadeProps = this.FacadeProps;
                // Refreshes visualizationMaterials from the facade materials. Newly created field
                // nodes below take their material from that list by MaterialId.
                foreach (Brivelin.CyAEC.Materials.IAECMaterial iaecmaterial in facadeProps.Materials)
                {
                    ((AECMaterial)iaecmaterial).UpdateVisuMaterials(this.visualizationMaterials);
                }
                if (facadeProps != null)
                {
                    if (visualizationObject.ChildCount > 0)
                    {
                        // The first child, which is the base geometry, gets the first facade
                        // material.
                        visualizationObject.GetChild(0).Material = facadeProps.Materials[0].VisuMaterial;
                    }
                    if (visualizationObject.ChildCount > ((!string.IsNullOrEmpty(this.FacadeProps.Texture) && File.Exists(this.FacadeProps.Texture)) ? (this.Rows.Count * this.Columns.Count) : 0))
                    {
                        // Hides the child at the texture offset: child 0 without a texture, or
                        // child rows × columns with one.
                        visualizationObject.GetChild((!string.IsNullOrEmpty(this.FacadeProps.Texture) && File.Exists(this.FacadeProps.Texture)) ? (this.Rows.Count * this.Columns.Count) : 0).Visible = false;
                    }
                    for (int i = 0; i < this.Rows.Count; i++)
                    {
                        // Each row rebuilds its solid and its visualization node before its fields
                        // are added.
                        this.Rows[i].ConstructSolidGeometry();
                        this.Rows[i].CreateVisualizationObject().Name = "Row " + i;
                        GridRowBase fields = this.Rows[i].Fields;
                        for (int j = 0; j < fields.GridFields.Count; j++)
                        {
                            FacadeWallField facadeWallField = (FacadeWallField)fields.GridFields[j];
                            if (facadeWallField.State == FieldState.Visible)
                            {
                                Poly3Ex poly3Ex = new Poly3Ex(facadeWallField.MainSurface);
                                // The surface is moved back by half the thickness and then centred
                                // on the origin. Centring lets equal shapes share one node, and
                                // translation stores where to place the node again.
                                poly3Ex.Translate(new Vector3(0.0, 0.0, -facadeProps.Thickness / 2.0));
                                Vector3 translation = poly3Ex[0].GetCenter();
                                poly3Ex.Translate(-translation);
                                poly3Ex[0].Closed = true;
                                // A matching shape is cloned from an earlier node, with its
                                // transform reset and its material taken from
                                // facadeProps.Materials. A new shape gets a fresh node with its
                                // material from visualizationMaterials, and it is recorded for
                                // later matches.
                                GridFieldNode gridFieldNode = this.FindEqualFieldNode(list, facadeWallField);
                                ISceneNode sceneNode;
                                if (gridFieldNode != null)
                                {
                                    sceneNode = (ISceneNode)gridFieldNode.SceneNode.Clone();
                                    sceneNode.TransformControl.Reset();
                                    sceneNode.Material = facadeProps.Materials[facadeWallField.MaterialId].VisuMaterial;
                                }
                                else
                                {
                                    sceneNode = this.CreateFieldNode(poly3Ex);
                                    sceneNode.Material = this.visualizationMaterials[facadeWallField.MaterialId];
                                    list.Add(new GridFieldNode(facadeWallField, sceneNode));
                                }
                                // Moves the node back to the field's position and then applies the
                                // element's placement.
                                sceneNode.TransformControl.MoveTo(translation.x, translation.y, translation.z);
                                sceneNode.LocalTransform.Transform(this.transformation.Matrix);
                                facadeWallField.VisuObject = sceneNode;
                                visualizationObject.AddChild(sceneNode);
                            }
                        }
                    }
                }
                // A parent that supplies parts lists rebuilds its list after the field nodes
                // change.
                if (this.Parent is IPartsListProvider)
                {
                    ((IPartsListProvider)this.Parent).CreatePartsList();
                }
                visualizationObject.WeldMaterials();
                visualizationObject.ApplyTransformToGeometry();
                int columnIndex = 0;
                // Columns receive the profile file names, the vertical profile flag and profileV
                // before they rebuild. profileV stays null until DoProfileUpdate has loaded it,
                // and a null profile adds no profile solids.
                foreach (BaseGridColumnElement baseGridColumnElement in this.Columns)
                {
                    baseGridColumnElement.Props.ProfileFileH = facadeProps.ProfileFileH;
                    baseGridColumnElement.Props.ProfileFileV = facadeProps.ProfileFileV;
                    baseGridColumnElement.Props.CreateProfiles = facadeProps.UseVerticalProfiles;
                    baseGridColumnElement.ProfileV = this.profileV;
                    baseGridColumnElement.ConstructSolidGeometry();
                    baseGridColumnElement.CreateVisualizationObject().Name = "Column " + columnIndex++;
                }
            }
            if (updateNeeded)
            {
                this.UpdateVisualizationObject();
            }
            return visualizationObject;
        }

        /// <summary>
        /// The outer polygon of the first contour is cleaned in place and moved into its own plane.
        /// If any point there lies below Y = -1E-05, the polygon is rotated about Y and then X, and
        /// the same rotations are recorded in transformation, which returns the swept solid to its
        /// place. For example, a polygon with a minimum Y of -0.5 is flipped, while one whose
        /// minimum Y is 0 is not.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ClearSolidGeometry();
            Matrix4 matrix = Contours[0].GetPolygonPlane().CreateInverseMatrix();
            Solid solid = new Solid();
            Contours[0][0].RemoveUnnecessaryPoints();
            Poly3 poly = new Poly3(Contours[0][0]);
            poly.Transform(matrix);
            bool flipped = false;
            if (poly.GetPointMin(AxisType.Y).y < -1E-05)
            {
                flipped = true;
                poly.Rotate(Vector3.zeroVector, Vector3.unitY, 3.1415926535897931);
                poly.Rotate(Vector3.zeroVector, Vector3.unitX, 3.1415926535897931);
            }
            // Sweeps along local +Z by the facade thickness, so the slab runs from the contour
            // plane to thickness on one side.
            solid.Sweep(poly, Vector3.unitZ * FacadeProps.Thickness, 0, 0, 0);
            // Reset so that transformation holds only this build's placement.
            // GetVisualizationObject also applies this matrix to each field node.
            transformation.Reset();
            if (flipped)
            {
                transformation.RotateX(3.1415926535897931);
                transformation.RotateY(3.1415926535897931);
            }
            transformation.Transform(matrix.Inverse());
            solid.Transform(transformation.Matrix);
            solids.Add(solid);
        }

        public override void Insert2DRep(ViewMan2D viewMan)
        {
            base.Insert2DRep(viewMan);
        }

        /// <summary>
        /// Rebuilds the base grid and the slab each time; profiles are reloaded from their files
        /// only when updateOnly is false.
        /// </summary>
        public override void Rebuild(bool updateOnly)
        {
            base.Rebuild(updateOnly);
            this.ConstructSolidGeometry();
            if (updateOnly)
            {
                return;
            }
            this.DoProfileUpdate();
        }

        public override object CloneUndo()
        {
            return new FacadeWallGridElement(this);
        }

        public override object Clone()
        {
            return new FacadeWallGridElement(this);
        }

        /// <summary>
        /// Only geometry modifications are accepted for this element.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            return modification == Modifications.Geometry;
        }

        /// <summary>
        /// After new data is applied, the properties rebuild their cross grid.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            this.FacadeProps.BuildCrossGrid();
        }

        /// <summary>
        /// Shows each referenced FacadeWall again before the base removal. Guids that do not
        /// resolve to a FacadeWall are skipped.
        /// </summary>
        public override void FinalizeRemove(bool sendEvents, BFoil foil)
        {
            using (IEnumerator<Guid> enumerator = this.ReferencedGuids.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    Guid guid = enumerator.Current;
                    if (this.Document.FindBaseObjectByGuid(guid) is FacadeWall)
                    {
                        ((FacadeWall)this.Document.FindBaseObjectByGuid(guid)).GetVisualizationObject().Visible = true;
                    }
                }
            }
            base.FinalizeRemove(sendEvents, foil);
        }

        /// <summary>
        /// After the base insertion, hides each referenced FacadeWall, so only the facade grid is
        /// drawn in its place.
        /// </summary>
        public override void FinalizeInsert(bool sendEvents)
        {
            base.FinalizeInsert(sendEvents);
            using (IEnumerator<Guid> enumerator = this.ReferencedGuids.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    Guid guid = enumerator.Current;
                    if (this.Document.FindBaseObjectByGuid(guid) is FacadeWall)
                    {
                        (this.Document.FindBaseObjectByGuid(guid) as FacadeWall).GetVisualizationObject().Visible = false;
                    }
                }
            }
        }

        /// <summary>
        /// Compares cheaply first, by point count and by area within 1E-05, and only then calls
        /// NearEqual on both shapes centred on their first contour. Two 1×2 panels at different
        /// positions pass both checks; a 1×2 and a 2×1 panel pass the area check and are left to
        /// NearEqual.
        /// </summary>
        private GridFieldNode FindEqualFieldNode(List<GridFieldNode> nodes, GridField field)
        {
            Poly2Ex poly2Ex = new Poly2Ex(field.MainSurface);
            poly2Ex.Translate(-poly2Ex[0].GetCenter());
            using (List<GridFieldNode>.Enumerator enumerator = nodes.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    GridFieldNode current = enumerator.Current;
                    if (current.Field.MainSurface[0].PointCount == poly2Ex[0].PointCount && Math.Abs(current.Field.MainSurface.Area - poly2Ex.Area) < 1E-05)
                    {
                        Poly2Ex poly2Ex2 = new Poly2Ex(current.Field.MainSurface);
                        poly2Ex2.Translate(-poly2Ex2[0].GetCenter());
                        if (poly2Ex2.NearEqual(poly2Ex))
                        {
                            return current;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Builds a closed panel: a front face at +thickness/2, a back face at 1.5 × thickness, and
        /// one quad per edge of the outer contour, whose last edge wraps to point 0. Together with
        /// the caller's -thickness/2 shift, thickness 0.2 puts the faces at 0 and 0.2 from the
        /// field surface. Holes get no side quads.
        /// </summary>
        private ISceneNode CreateFieldNode(Poly3Ex surface)
        {
            IGeometryNode geometryNode = SceneManager.CreateGeometryNode();
            geometryNode.Name = "Main";
            Poly3Ex poly3Ex = new Poly3Ex(surface);
            poly3Ex.Translate(new Vector3(0.0, 0.0, FacadeProps.Thickness / 2.0));
            geometryNode.AddPolygon(poly3Ex);
            Poly3Ex poly3Ex2 = new Poly3Ex(surface);
            poly3Ex2.Translate(new Vector3(0.0, 0.0, FacadeProps.Thickness + FacadeProps.Thickness / 2.0));
            Poly3List poly3List = new Poly3List();
            for (int i = 0; i < poly3Ex[0].Points.Count; i++)
            {
                Poly3 poly = new Poly3();
                poly.Points.Add(new Vector3(poly3Ex2[0].Points[i]));
                poly.Points.Add(new Vector3(poly3Ex2[0].Points[(i == poly3Ex[0].Points.Count - 1) ? 0 : (i + 1)]));
                poly.Points.Add(new Vector3(poly3Ex[0].Points[(i == poly3Ex[0].Points.Count - 1) ? 0 : (i + 1)]));
                poly.Points.Add(new Vector3(poly3Ex[0].Points[i]));
                poly3List.Add(poly);
            }
            // Reverses the back face so it faces the other way from the front face.
            poly3Ex2.Revert();
            geometryNode.AddPolygon(poly3Ex2);
            geometryNode.AddPolygons(poly3List);
            geometryNode.Selectable = true;
            geometryNode.RecalcTexcoords(TextureMode.KeepRelativeToAxis);
            geometryNode.ApplyTransformToGeometry();
            return geometryNode;
        }

        /// <summary>
        /// Referenced FacadeWall objects are hidden after loading as well as after insertion.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            using (IEnumerator<Guid> enumerator = this.ReferencedGuids.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    Guid guid = enumerator.Current;
                    if (this.Document.FindBaseObjectByGuid(guid) is FacadeWall)
                    {
                        (this.Document.FindBaseObjectByGuid(guid) as FacadeWall).GetVisualizationObject().Visible = false;
                    }
                }
            }
        }

        /// <summary>
        /// Finds the profile loader from a sample file name with the .profile extension. Without a
        /// loader, the previously loaded profiles are kept. Rows and columns are cast to their
        /// facade types, so any other element type throws InvalidCastException.
        /// </summary>
        internal void DoProfileUpdate()
        {
            IOCategory iocategory = IOManager.IOCategories[AECCategoryType.Profiles];
            FacadeWallGridProperties facadeProps = this.FacadeProps;
            ProfileLoader profileLoader = iocategory.IORegister.FindLoaderByExtension("test.profile") as ProfileLoader;
            if (profileLoader != null)
            {
                this.profileH = (profileLoader.Load(this.FacadeProps.ProfileFileH) as Profile2);
                this.profileV = (profileLoader.Load(this.FacadeProps.ProfileFileV) as Profile2);
            }
            using (List<BaseGridRowElement>.Enumerator enumerator = this.Rows.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    FacadeWallRowElement facadeWallRowElement = (FacadeWallRowElement)enumerator.Current;
                    // Each row gets the horizontal profile before its fields update, and the
                    // profile settings are copied afterwards.
                    facadeWallRowElement.ProfileH = this.profileH;
                    facadeWallRowElement.UpdateFields();
                    if (facadeProps != null)
                    {
                        facadeWallRowElement.Props.ProfileFileH = facadeProps.ProfileFileH;
                        facadeWallRowElement.Props.CreateProfiles = facadeProps.UseHorizontalProfiles;
                    }
                }
            }
            using (List<BaseGridColumnElement>.Enumerator enumerator2 = this.Columns.GetEnumerator())
            {
                while (enumerator2.MoveNext())
                {
                    FacadeWallColumnElement facadeWallColumnElement = (FacadeWallColumnElement)enumerator2.Current;
                    facadeWallColumnElement.ProfileV = this.profileV;
                    facadeWallColumnElement.UpdateFields();
                    if (facadeProps != null)
                    {
                        facadeWallColumnElement.Props.ProfileFileV = facadeProps.ProfileFileV;
                        facadeWallColumnElement.Props.CreateProfiles = facadeProps.UseVerticalProfiles;
                    }
                }
            }
        }

        /// <summary>
        /// Set only by DoProfileUpdate and handed to the facade row elements there.
        /// </summary>
        private Profile2 profileH;

        /// <summary>
        /// Set only by DoProfileUpdate and handed to the columns there and in
        /// GetVisualizationObject.
        /// </summary>
        private Profile2 profileV;
    }
}
