/*
 * Extends the devDept Eyeshot Design view with picking helpers for IFC section parts. It finds the
 * top-level entity under the mouse, searches through block references for the mesh triangle at the
 * hit point, and from that triangle finds the coplanar mesh edge closest to the cursor ray.
 * Section parts and the thermal material table are recognized by keywords in block names and by
 * XML in an entity's CustomData description, parsed into IfcSectionalProperties or
 * IfcThermalMaterialList. The transformations dictionary is shared state: each mouse lookup clears
 * it, and the triangle search fills it with one accumulated transformation per block reference and
 * reads it back for the meshes inside. IfcFindEdge needs the TriangleUnderCursor that
 * IfcFindTriangleUnderCursor returns.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using A;
using MelviZa.Ifc.Helper;
using Torvolio.PrilaZo;
using devDept.Eyeshot;
using devDept.Eyeshot.Control;
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using System.Linq;

namespace MelviZa.Ifc
{
    /// <summary>
    /// Modellansicht mit angepasster Funktionalität
    /// zum Selektieren nur von IFC Schnitten.
    /// </summary>
    public class IfcModel : Design
    {
        /// <summary>
        /// Benutzerdefinierte Keywords
        /// </summary>
        public class CustomKeys
        {
            /// <summary>
            /// Substring looked for in block names by FindGlobalThermalMaterialsTable; a block
            /// reference whose name contains it anywhere is searched for the material table.
            /// </summary>
            public const string MaterialTable = "MaterialTable";

            /// <summary>
            /// Substring looked for in block names by CollectSectionData; only block references
            /// whose name contains it are entered when looking for section data.
            /// </summary>
            public const string Sectional = "Schnitt_";
        }

        /// <summary>
        /// berechnet das Triangle unter der Maus
        /// </summary>
        public class TriangleUnderCursor
        {
            private Triangle interTriangle;

            private Point3D interPoint;

            private Mesh parentMesh;

            /// <summary>
            /// Cache of the mesh edges coplanar with InterTriangle, filled by BorderUnderCursor on
            /// first use; an empty array counts as not yet computed.
            /// </summary>
            private IndexLine[] border;

            private IfcModel parentModel;

            /// <summary>
            /// Set only through SetTransformations; maps the mesh's own coordinates to model
            /// coordinates.
            /// </summary>
            private Transformation toGlobal;

            private Transformation toLocal;

            /// <summary>
            /// Das Dreieck das unter der Mausposition liegt
            /// </summary>
            public Triangle InterTriangle
            {
                get { return interTriangle; }
                set { interTriangle = value; }
            }

            /// <summary>
            /// Der Schnittpunkt
            /// </summary>
            public Point3D InterPoint
            {
                get { return interPoint; }
                set { interPoint = value; }
            }

            /// <summary>
            /// Das Mesh (Fläche) unter dem Cursor
            /// </summary>
            public Mesh ParentMesh
            {
                get { return parentMesh; }
                set { parentMesh = value; }
            }

            /// <summary>
            /// Der Rand des Mesh
            /// </summary>
            public IndexLine[] Border
            {
                get { return border; }
                set { border = value; }
            }

            /// <summary>
            /// Das 3D Modell
            /// </summary>
            public IfcModel ParentModel
            {
                get { return parentModel; }
                set { parentModel = value; }
            }

            /// <summary>
            /// Transformiert von Lokalen Koordinaten nach Global
            /// </summary>
            public Transformation ToGlobal
            {
                get { return toGlobal; }
                private set { toGlobal = value; }
            }

            /// <summary>
            /// Transformiert von Globalen Koordinaten nach Lokal
            /// </summary>
            public Transformation ToLocal
            {
                get { return toLocal; }
                private set { toLocal = value; }
            }

            /// <summary>
            /// Stores the mesh-to-model transformation as ToGlobal and its inverse as ToLocal. It
            /// must run before FindBorder or BorderUnderCursor, which both read ToLocal.
            /// </summary>
            public void SetTransformations(Transformation toGlobal)
            {
                ToGlobal = toGlobal.Clone() as Transformation;
                ToLocal = ToGlobal.Clone() as Transformation;
                ToLocal.Invert();
            }

            /// <summary>
            /// Findet den Rand des Mesh unter
            /// der Mausposition
            /// </summary>
            /// <returns></returns>
            private IndexLine[] FindBorder()
            {
                // An edge is kept only when both of its ends lie within 0.01 of the hit triangle's
                // plane, in the mesh's coordinate units; for example, ends at distances 0.004 and
                // 0.02 drop the edge.
                double tolerance = 0.01;
                var list = new List<IndexLine>();
                // The plane is built from InterTriangle and then moved with ToLocal, because the
                // vertices it is measured against are the mesh's raw vertices.
                Plane plane = new Plane(InterTriangle.Vertices[0], InterTriangle.Vertices[1], InterTriangle.Vertices[2]);
                plane.TransformBy(ToLocal);
                IndexLine[] edges = ParentMesh.Edges;
                foreach (IndexLine indexLine in edges)
                {
                    // The end distance is only computed once the start point already lies on the
                    // plane.
                    double startDistance = plane.DistanceTo(ParentMesh.Vertices[indexLine.V1]);
                    if (Math.Abs(startDistance) > tolerance)
                    {
                        continue;
                    }
                    double endDistance = plane.DistanceTo(ParentMesh.Vertices[indexLine.V2]);
                    if (Math.Abs(endDistance) <= tolerance)
                    {
                        list.Add(indexLine);
                    }
                }
                // Every edge of ParentMesh.Edges with both ends on the plane is kept, in that
                // array's order; the result may be empty.
                return list.ToArray();
            }

            /// <summary>
            /// Ermittelt den Rand der unter dem Rand der Fläche hervorgegangen ist und gibt
            /// ihn zurück oder null
            /// </summary>
            /// <param name="cursorRay">Der Focusstrahl</param>
            /// <param name="tol">Der maximale Abstand</param>
            /// <returns></returns>
            public Segment3D BorderUnderCursor(Segment3D cursorRay, double tol)
            {
                // Border is computed once and then cached; an empty result is computed again on
                // every call, because length 0 counts as missing.
                if (Border == null || Border.Length < 1)
                {
                    Border = FindBorder();
                }
                Segment3D result = null;
                // Both ray ends are moved into mesh coordinates so they can be compared with the
                // raw vertices of the border edges.
                Point3D point = cursorRay.P0.Clone() as Point3D;
                point.TransformBy(ToLocal);
                Point3D point2 = cursorRay.P1.Clone() as Point3D;
                point2.TransformBy(ToLocal);
                Segment3D segment3D = new Segment3D(point, point2);
                IndexLine[] border = Border;
                foreach (IndexLine indexLine in border)
                {
                    Point3D pt = ParentMesh.Vertices[indexLine.V1];
                    Point3D pt2 = ParentMesh.Vertices[indexLine.V2];
                    Segment3D segment3D2 = new Segment3D(pt, pt2);
                    // pt3 and pt4 are the closest points Intersection reports for the ray and the
                    // edge; their distance tells how near the cursor passes that edge.
                    if (Segment3D.Intersection(segment3D, segment3D2, extendEnds: true, out var pt3, out var pt4))
                    {
                        double d = pt3.DistanceTo(pt4);
                        if (d < tol)
                        {
                            result = segment3D2;
                            // Lowering tol to just below the best distance means a later edge wins
                            // only when it is closer by more than 0.000001. For example, with tol
                            // 0.5 and edges at 0.3, 0.2999995 and 0.1, the 0.3 edge is taken
                            // first, the second is skipped because it is not below 0.299999, and
                            // the result settles on 0.1.
                            tol = d - 0.000001;
                        }
                    }
                }
                // Null when no edge passes within tol; the returned segment is in mesh
                // coordinates, not model coordinates.
                return result;
            }
        }

        /// <summary>
        /// Houldet die IFC-Informationen
        /// eines Sektions-Bauteils
        /// </summary>
        public class SectionEntityHelper
        {
            /// <summary>
            /// The section block reference that was being searched when the data was found;
            /// CollectSectionData sets it before searching the block's children.
            /// </summary>
            private BlockReference block;

            /// <summary>
            /// The entity whose EntityData parsed as IfcSectionalProperties; this is the picked
            /// entity itself when that entity is not a block reference.
            /// </summary>
            private Entity sectionEntity;

            private IfcSectionalProperties properties;

            /// <summary>
            /// Der Block
            /// </summary>
            public BlockReference Block
            {
                get { return block; }
                set { block = value; }
            }

            /// <summary>
            /// Der IFCSchnitt
            /// </summary>
            public Entity SectionEntity
            {
                get { return sectionEntity; }
                set { sectionEntity = value; }
            }

            /// <summary>
            /// Der Datenblock
            /// </summary>
            public IfcSectionalProperties Properties
            {
                get { return properties; }
                set { properties = value; }
            }
        }

        private class ThermalMaterialEntry
        {
            private string typ;

            private string name;

            private double lamb;

            private System.Drawing.Color colo;

            public string Typ
            {
                get { return typ; }
                set { typ = value; }
            }

            public string Name
            {
                get { return name; }
                set { name = value; }
            }

            public double Lamb
            {
                get { return lamb; }
                set { lamb = value; }
            }

            public System.Drawing.Color Colo
            {
                get { return this.colo; }
                set { this.colo = value; }
            }
        }

        /// <summary>
        /// When true, OnMouseMove passes events on to the base view only while the cursor is over
        /// an entity that has section data.
        /// </summary>
        private bool selectOnlySectionElements;

        internal double unitFactor;

        private bool wholeEntitySelection = true;

        /// <summary>
        /// Accumulated model transformation for each block reference that FindTriangleAtPoint has
        /// visited, keyed by the reference entity. Meshes inside a block look up their parent's
        /// entry here.
        /// </summary>
        private Dictionary<Entity, Transformation> transformations = new Dictionary<Entity, Transformation>();

        /// <summary>
        /// true-> Es wird nur der IFC-Schnitt(Bauteil oder Block) ausgewählt
        /// </summary>
        /// <summary>
        /// Meters per model unit, as CalcUnitFactor found it (0 before).
        /// </summary>
        public double UnitConversionFactor
        {
            get { return unitFactor; }
        }

        public bool SelectOnlySectionElements
        {
            get { return selectOnlySectionElements; }
            set { selectOnlySectionElements = value; }
        }

        /// <summary>
        /// Reads the units of CurrentBlock and stores the factor that converts them to meters. Any
        /// exception is swallowed, and unitFactor keeps its previous value.
        /// </summary>
        public void CalcUnitFactor()
        {
            try
            {
                unitFactor = Utility.GetLinearUnitsConversionFactor(CurrentBlock.Units, linearUnitsType.Meters);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Schaltet die Selektierfilter
        /// An/Aus
        /// </summary>
        /// <param name="componentSelection">true, wenn Blöcke vorgegeben werden sollen</param>
        public void SetWholeEntitySelection(bool componentSelection)
        {
            wholeEntitySelection = componentSelection;
            // Only the false case touches the view, by setting the selection filter to None;
            // passing true stores the flag and leaves the current filter unchanged.
            if (!wholeEntitySelection)
            {
                base.SelectionFilterMode = selectionFilterType.None;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // In section-only mode, the base handling is skipped for moves over empty space or
            // over entities without section data. The lookup also clears the transformations
            // dictionary on every move.
            if (selectOnlySectionElements)
            {
                if (IfcGetSectionUnderMouseCursor(e) != null)
                {
                    base.OnMouseMove(e);
                }
            }
            else
            {
                base.OnMouseMove(e);
            }
        }

        /// <summary>
        /// Adds a Triangle for each index triangle of every Mesh reached directly or through nested
        /// block references, using the vertices as the mesh stores them. Block names missing from
        /// Blocks, and other entity types, add nothing.
        /// </summary>
        private void CollectTriangles(List<Triangle> triangleList, Entity entity, Transformation transformation)
        {
            if (entity is BlockReference)
            {
                if (base.Blocks.TryGetValue(((BlockReference)entity).BlockName, out var value))
                {
                    Transformation fullTransformation = ((BlockReference)entity).GetFullTransformation(base.Blocks);
                    foreach (Entity child in value.Entities)
                    {
                        CollectTriangles(triangleList, child, transformation);
                    }
                }
            }
            else if (entity is Mesh)
            {
                IndexTriangle[] triangles = ((Mesh)entity).Triangles;
                foreach (IndexTriangle indexTriangle in triangles)
                {
                    Point3D[] vertices = ((Mesh)entity).Vertices;
                    Triangle triangle = new Triangle(vertices[indexTriangle.V1], vertices[indexTriangle.V2], vertices[indexTriangle.V3]);
                    ((Entity)triangle).Regen(0.1);
                    triangleList.Add(triangle);
                }
            }
        }

        /// <summary>
        /// True when p, lying in the triangle's plane, falls inside the triangle a, b, c (edges
        /// included, with a tolerance of 0.0001 in barycentric terms).
        /// </summary>
        private static bool IsPointInTriangle(Point3D p, Point3D a, Point3D b, Point3D c)
        {
            // Barycentric test: v0 and v1 span the triangle from a, v2 runs from a to p, and u and
            // v are p's weights towards c and towards b. Example: a=(0,0,0), b=(0,1,0), c=(1,0,0),
            // p=(0.25,0.25,0) gives d00=d11=1, d01=0 and d20=d21=0.25, so u=v=0.25 and u+v=0.5,
            // which is inside. p=(1,1,0) gives u=v=1 and a sum of 2, which is outside.
            double v0x = c.X - a.X, v0y = c.Y - a.Y, v0z = c.Z - a.Z;
            double v1x = b.X - a.X, v1y = b.Y - a.Y, v1z = b.Z - a.Z;
            double v2x = p.X - a.X, v2y = p.Y - a.Y, v2z = p.Z - a.Z;
            // Only dot products are used, so in effect p is projected onto the plane; a point off
            // the plane can still pass, which is why FindTriangleAtPoint checks the plane distance
            // separately.
            double d00 = v0x * v0x + v0y * v0y + v0z * v0z;
            double d01 = v0x * v1x + v0y * v1y + v0z * v1z;
            double d11 = v1x * v1x + v1y * v1y + v1z * v1z;
            double d20 = v2x * v0x + v2y * v0y + v2z * v0z;
            double d21 = v2x * v1x + v2y * v1y + v2z * v1z;
            double denom = d00 * d11 - d01 * d01;
            // denom is the squared length of v0×v1, so it is zero exactly when the vertices are
            // collinear or coincide; such a degenerate triangle never contains a point.
            if (denom == 0.0)
            {
                return false;
            }
            double u = (d11 * d20 - d01 * d21) / denom;
            double v = (d00 * d21 - d01 * d20) / denom;
            return u >= -0.0001 && v >= -0.0001 && u + v <= 1.0001;
        }

        /// <summary>
        /// Walks block references depth first and returns the first mesh triangle whose plane
        /// passes within 0.0001 of the hit point and which contains the hit point.
        /// </summary>
        private TriangleUnderCursor FindTriangleAtPoint(Entity entity, Entity parent, ref Transformation transformation, Point3D point)
        {
            if (entity is BlockReference)
            {
                if (base.Blocks.TryGetValue(((BlockReference)entity).BlockName, out var value))
                {
                    Transformation fullTransformation = ((BlockReference)entity).GetFullTransformation(base.Blocks);
                    // The transformation is accumulated down the block path: the current value is
                    // saved, multiplied by this reference's full transformation, and a copy is
                    // recorded for the reference so that its child meshes can find it.
                    Transformation previous = transformation.Clone() as Transformation;
                    transformation *= fullTransformation;
                    // Dictionary.Add throws on a key already present, so the dictionary must be
                    // empty from earlier lookups before a search starts.
                    transformations.Add(entity, transformation.Clone() as Transformation);
                    foreach (Entity child in value.Entities)
                    {
                        // Children are searched depth first in definition order, and the first hit
                        // ends the whole search.
                        TriangleUnderCursor triangleUnderCursor = FindTriangleAtPoint(child, entity, ref transformation, point);
                        if (triangleUnderCursor != null)
                        {
                            return triangleUnderCursor;
                        }
                    }
                    // The saved value is restored only when no child matched, so a sibling
                    // reference is not searched with this block's matrix applied; after a match,
                    // the accumulated value stays in the caller's variable.
                    transformation = previous;
                }
            }
            else if (entity is Mesh)
            {
                IndexTriangle[] triangles = ((Mesh)entity).Triangles;
                foreach (IndexTriangle indexTriangle in triangles)
                {
                    // Any exception while testing one triangle skips only that triangle, for
                    // example a parent with no recorded transformation, where the dictionary
                    // indexer throws KeyNotFoundException.
                    try
                    {
                        // A mesh directly under a block uses that block's recorded transformation;
                        // with no parent, the transformation passed in is used.
                        Transformation current = ((parent == null) ? transformation : transformations[parent]);
                        Point3D[] vertices = ((Mesh)entity).Vertices;
                        Plane plane = new Plane(vertices[indexTriangle.V1], vertices[indexTriangle.V2], vertices[indexTriangle.V3]);
                        plane.TransformBy(current);
                        // The distance to the plane is measured in model coordinates; the point is
                        // then moved back into mesh coordinates so the containment test can use
                        // the raw vertices.
                        double distanceToPlane = Math.Abs(plane.DistanceTo(point));
                        Transformation inverse = current.Clone() as Transformation;
                        inverse.Invert();
                        Point3D localPoint = point.Clone() as Point3D;
                        localPoint.TransformBy(inverse);
                        if (distanceToPlane < 0.0001 && IsPointInTriangle(localPoint, vertices[indexTriangle.V1], vertices[indexTriangle.V2], vertices[indexTriangle.V3]))
                        {
                            Triangle triangle = new Triangle(vertices[indexTriangle.V1], vertices[indexTriangle.V2], vertices[indexTriangle.V3]);
                            // The reported triangle is moved into model coordinates, while
                            // ParentMesh stays in its own coordinates; SetTransformations records
                            // the mapping between the two.
                            triangle = ((Entity)triangle).Clone() as Triangle;
                            ((Entity)triangle).TransformBy(current);
                            ((Entity)triangle).Regen(0.1);
                            TriangleUnderCursor triangleUnderCursor = new TriangleUnderCursor
                            {
                                InterPoint = point,
                                InterTriangle = triangle,
                                ParentMesh = (Mesh)entity,
                                ParentModel = this
                            };
                            triangleUnderCursor.SetTransformations(current);
                            return triangleUnderCursor;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            // Null when nothing under this entity contains the point, which includes block names
            // missing from Blocks.
            return null;
        }

        private TriangleUnderCursor FindTriangleUnderMouse(Entity entity, MouseEventArgs e, ref Transformation transformation)
        {
            // Block references are hit-tested with a ray through the model; any other entity goes
            // through the view's own FindClosestTriangle at the screen location.
            if (entity is BlockReference)
            {
                BlockReference blockReference = (BlockReference)entity;
                Point3D point3D = base.ActiveViewport.ScreenToWorld(e.Location);
                if (point3D != null)
                {
                    // The ray starts at the unprojected mouse point and runs 1,000,000 units along
                    // the camera's view normal.
                    Point3D point3D2 = point3D + base.ActiveViewport.Camera.ViewNormal * 1000000.0;
                    Segment3D segment3D = new Segment3D(point3D, point3D2);
                    IList<HitTriangle> list = blockReference.FindClosestTriangle(segment3D, base.Blocks);
                    if (list.Count > 0)
                    {
                        // Only the first hit's intersection point is used; FindTriangleAtPoint
                        // then finds the containing triangle again with the block transformations
                        // applied, starting with no parent.
                        return FindTriangleAtPoint(entity, null, ref transformation, list[0].IntersectionPoint);
                    }
                }
                return null;
            }
            // For entities that are not block references, the entity is cast to IFace and then to
            // Mesh. An entity that is not an IFace, or not a Mesh once a triangle is found,
            // throws, and the catch returns null.
            Point3D interPoint = default(Point3D);
            int triangleIndex = 0;
            try
            {
                // Only a positive return counts as a hit; interPoint and triangleIndex are then
                // read from the ref arguments.
                if (base.FindClosestTriangle((IFace)entity, e.Location, ref interPoint, ref triangleIndex) > 0)
                {
                    Mesh mesh = entity as Mesh;
                    IndexTriangle[] triangles = mesh.Triangles;
                    IndexTriangle indexTriangle = triangles[triangleIndex];
                    Point3D[] vertices = ((Mesh)entity).Vertices;
                    Triangle triangle = new Triangle(vertices[indexTriangle.V1], vertices[indexTriangle.V2], vertices[indexTriangle.V3]);
                    ((Entity)triangle).Regen(0.1);
                    TriangleUnderCursor triangleUnderCursor = new TriangleUnderCursor
                    {
                        InterPoint = interPoint,
                        InterTriangle = triangle,
                        ParentMesh = mesh,
                        ParentModel = this
                    };
                    // Here the triangle stays in mesh coordinates, and the caller's
                    // transformation, a zero translation when called from
                    // IfcFindTriangleUnderCursor, is recorded.
                    triangleUnderCursor.SetTransformations(transformation);
                    return triangleUnderCursor;
                }
                return null;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Ermittelt das TriangleUnderCursor
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public TriangleUnderCursor IfcFindTriangleUnderCursor(MouseEventArgs e)
        {
            // Clearing first lets FindTriangleAtPoint add each block reference again without a
            // duplicate-key exception left over from the previous lookup.
            transformations.Clear();
            // -1 means no entity is under the cursor; only top-level Entities are indexed here.
            int entityUnderMouseCursor = GetEntityUnderMouseCursor(e.Location);
            if (entityUnderMouseCursor != -1)
            {
                Entity entity = base.Entities[entityUnderMouseCursor];
                Transformation transformation = new Transformation();
                // A zero translation leaves points unchanged, so the search starts with no offset
                // and accumulates block transformations onto it.
                transformation.Translation(0.0, 0.0, 0.0);
                return FindTriangleUnderMouse(entity, e, ref transformation);
            }
            return null;
        }

        /// <summary>
        /// Ermittelt das Entity unter dem Mauszeiger
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public Entity IfcGetEntityUnderMouseCursor(MouseEventArgs e)
        {
            // Clearing here as well means every mouse lookup leaves the dictionary empty until the
            // next triangle search.
            transformations.Clear();
            int entityUnderMouseCursor = GetEntityUnderMouseCursor(e.Location);
            if (entityUnderMouseCursor != -1)
            {
                return base.Entities[entityUnderMouseCursor];
            }
            return null;
        }

        /// <summary>
        /// Ermittelt das Section-To-Component Helferobjekt des Elements unter dem Mauszeiger
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        public SectionEntityHelper IfcGetSectionUnderMouseCursor(MouseEventArgs e)
        {
            Entity entity = IfcGetEntityUnderMouseCursor(e);
            if (entity != null)
            {
                // Null both for empty space and for an entity without section data; a new helper
                // is built on every call.
                SectionEntityHelper sectionEntityHelper = FindSectionData(entity);
                if (sectionEntityHelper != null)
                {
                    return sectionEntityHelper;
                }
            }
            return null;
        }

        /// <summary>
        /// Zeigt die Flächen unter dem Mauszeiger an
        /// </summary>
        /// <param name="e"></param>
        public void IfcShowFaceUnderMouse(MouseEventArgs e)
        {
            // Acts only in SelectVisibleByPick mode and otherwise leaves the filter alone; the
            // event location is not read.
            if (base.ActionMode == actionType.SelectVisibleByPick)
            {
                base.SelectionFilterMode = selectionFilterType.Face;
            }
        }

        /// <summary>
        /// Returns a list of all section elements in the drawing
        /// </summary>
        /// <returns></returns>
        public List<Entity> IfcGetSectionElements()
        {
            List<Entity> list = new List<Entity>();
            // Only top-level entities are listed; a block reference counts when section data is
            // found anywhere inside its section-named nesting, and the reference itself is listed
            // rather than the inner entity.
            foreach (Entity entity in base.Entities)
            {
                if (FindSectionData(entity) != null)
                {
                    list.Add(entity);
                }
            }
            return list;
        }

        /// <summary>
        /// Zeigt alle Component-Blöcke oder Flächen unter der Maus an
        /// </summary>
        /// <param name="e"></param>
        public void IfcShowComponentUnderMouse(MouseEventArgs e)
        {
            if (base.ActionMode != actionType.SelectVisibleByPick)
            {
                return;
            }
            // Tries the coarsest filter first: Block, then Entity if nothing is found at block
            // level, then Face if nothing is found at entity level either. The filter stays at the
            // first level that finds an item.
            base.SelectionFilterMode = selectionFilterType.Block;
            if (GetItemUnderMouseCursor(e.Location, true) == null)
            {
                base.SelectionFilterMode = selectionFilterType.Entity;
                if (GetItemUnderMouseCursor(e.Location, true) == null)
                {
                    base.SelectionFilterMode = selectionFilterType.Face;
                }
            }
        }

        /// <summary>
        /// Ermittelt die Kante, die unter dem Mauszeiger hervorgegangen
        /// ist
        /// </summary>
        /// <param name="tri"></param>
        /// <param name="e"></param>
        /// <param name="catchRadius">Der Kantenabfangbereich</param>
        /// <returns></returns>
        public Segment3D IfcFindEdge(TriangleUnderCursor tri, MouseEventArgs e, double catchRadius)
        {
            // The cursor ray is built the same way as in FindTriangleUnderMouse; catchRadius is
            // the largest distance allowed between the ray and an edge.
            try
            {
                Point3D point3D = ((base.ActiveViewport == null) ? null : base.ActiveViewport.ScreenToWorld(e.Location));
                if (point3D != null)
                {
                    Point3D p = point3D + base.ActiveViewport.Camera.ViewNormal * 1000000.0;
                    Segment3D cursorRay = new Segment3D(point3D, p);
                    return tri.BorderUnderCursor(cursorRay, catchRadius);
                }
                return null;
            }
            catch
            {
                // Null with no active viewport, when the mouse point cannot be unprojected, when
                // no edge lies within catchRadius, or on any exception, for example a null tri.
                return null;
            }
        }

        /// <summary>
        /// Liest die Ifc-Daten eines Section-Blocks.
        /// Gibt null zurück, wenn die Daten nicht ermittelt
        /// werden konnten.
        /// </summary>
        /// <param name="entityData"></param>
        /// <returns></returns>
        public static IfcSectionalProperties GetSectionalData(object entityData)
        {
            IfcSectionalProperties result;
            // The XML is read from the CustomData Description; any other data, a parse exception,
            // or a result of another type gives null.
            if (entityData is CustomData)
            {
                try
                {
                    result = IfcSectionalProperties.FromXmlString(((CustomData)entityData).Description);
                }
                catch
                {
                    result = null;
                }
            }
            else
            {
                result = null;
            }

            return result;
        }

        /// <summary>
        /// Liest die IfcDaten des Thermischen Materials
        /// </summary>
        /// <param name="entityData"></param>
        /// <returns></returns>
        public static IfcThermalMaterialList GetThermalMaterialData(object entityData)
        {
            IfcThermalMaterialList result;
            // Same pattern as GetSectionalData, parsing the Description as an
            // IfcThermalMaterialList instead.
            if (entityData is CustomData)
            {
                try
                {
                    result = IfcThermalMaterialList.FromXmlString(((CustomData)entityData).Description);
                }
                catch
                {
                    result = null;
                }
            }
            else
            {
                result = null;
            }

            return result;
        }

        /// <summary>
        /// Depth-first search for the first entity whose EntityData parses as
        /// IfcSectionalProperties. Block references are entered only when their name contains
        /// CustomKeys.Sectional, and a block reference's own EntityData is never checked.
        /// </summary>
        private bool CollectSectionData(Entity entity, SectionEntityHelper helper)
        {
            if (entity is BlockReference)
            {
                BlockReference blockReference = entity as BlockReference;
                if (blockReference.BlockName.IndexOf(IfcModel.CustomKeys.Sectional) > -1)
                {
                    if (base.Blocks.TryGetValue(blockReference.BlockName, out var value))
                    {
                        // Assigned before the children are searched, so a nested section block
                        // entered later overwrites it; after a failed search it stays set, and
                        // FindSectionData then drops the helper.
                        helper.Block = blockReference;
                        foreach (Entity child in value.Entities)
                        {
                            if (CollectSectionData(child, helper))
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            else if (entity != null)
            {
                // An entity that is not a block reference is judged only by its own EntityData.
                IfcSectionalProperties sectionalData = GetSectionalData(entity.EntityData);
                if (sectionalData != null)
                {
                    helper.Properties = sectionalData;
                    helper.SectionEntity = entity;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Findet die Daten des Schnittobjekts
        /// </summary>
        /// <param name="ent"></param>
        /// <returns></returns>
        public SectionEntityHelper FindSectionData(Entity ent)
        {
            // A new helper per call, so nothing carries over from an earlier search; it is
            // returned only when some entity yielded data.
            SectionEntityHelper sectionEntityHelper = new SectionEntityHelper();
            if (!CollectSectionData(ent, sectionEntityHelper))
            {
                return null;
            }
            return sectionEntityHelper;
        }

        /// <summary>
        /// Liest das KeyWord eintes IFC elementes aus der Drawing-Datei
        /// </summary>
        /// <param name="ifcEle"></param>
        /// <returns></returns>
        public static string GetIfcKeyword(Entity ifcEle)
        {
            // Empty string when the entity, its IfcProperties, or the identification entry under
            // key FX.L(281) is missing.
            if (ifcEle != null)
            {
                if (ifcEle.IfcProperties != null)
                {
                    if (ifcEle.IfcProperties.Identification.ContainsKey(FX.L(281)))
                    {
                        return ifcEle.IfcProperties.Identification[FX.L(281)];
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Findet die globale Tabelle der Wärmedämmstoffe
        /// </summary>
        /// <param name="ent"></param>
        public IfcThermalMaterialList FindGlobalThermalMaterialsTable(Entity ent)
        {
            // Same search shape as CollectSectionData, but keyed on CustomKeys.MaterialTable, and
            // the first match found depth first wins.
            if (ent is BlockReference)
            {
                BlockReference blockReference = ent as BlockReference;
                if (blockReference.BlockName.IndexOf(IfcModel.CustomKeys.MaterialTable) > -1)
                {
                    if (base.Blocks.TryGetValue(blockReference.BlockName, out var value))
                    {
                        foreach (Entity entity in value.Entities)
                        {
                            IfcThermalMaterialList ifcThermalMaterialList = FindGlobalThermalMaterialsTable(entity);
                            if (ifcThermalMaterialList != null)
                            {
                                return ifcThermalMaterialList;
                            }
                        }
                    }
                }
            }
            else if (ent != null)
            {
                IfcThermalMaterialList thermalMaterialData = GetThermalMaterialData(ent.EntityData);
                if (thermalMaterialData != null)
                {
                    // Stores the entity that carried the XML, not the enclosing block reference.
                    thermalMaterialData.PatentEntity = ent;
                    return thermalMaterialData;
                }
            }
            return null;
        }
    }
}
