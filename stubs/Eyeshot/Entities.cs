// Stand-in for devDept.Eyeshot.Entities (Eyeshot): entities keep their data, transform their vertices for real and
// know their bounding boxes; meshes and solids are vertex/triangle sets, boxes are built; no rendering.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using devDept.Eyeshot.Translators;
using devDept.Geometry;

namespace devDept.Eyeshot.Entities
{
    public enum colorMethodType { byLayer, byEntity, byParent }

    /// <summary>An entity whose faces can be hit (meshes).</summary>
    public interface IFace
    {
    }

    public class HitTriangle
    {
        public HitTriangle(Point3D point, double distance) { IntersectionPoint = point; Distance = distance; }
        public Point3D IntersectionPoint { get; private set; }
        public double Distance { get; private set; }
    }

    public abstract class Entity : ICloneable
    {
        public object EntityData { get; set; }
        public Color Color { get; set; }
        public colorMethodType ColorMethod { get; set; }
        public string LayerName { get; set; }
        public string MaterialName { get; set; }
        /// <summary>The IFC data an IFC reader attaches to the entity it made (null otherwise).</summary>
        public IfcProperties IfcProperties { get; set; }
        public bool Selected { get; set; }
        public bool Visible { get; set; } = true;

        /// <summary>The points that make the entity (transformed with it, spanning its box).</summary>
        protected internal virtual IEnumerable<Point3D> Points { get { return Enumerable.Empty<Point3D>(); } }

        public Point3D BoxMin { get { return Box(true); } }
        public Point3D BoxMax { get { return Box(false); } }
        public Vector3D BoxSize { get { return BoxMax - BoxMin; } }

        Point3D Box(bool min)
        {
            var pts = Points.ToList();
            if (pts.Count == 0)
                return new Point3D();
            Func<IEnumerable<double>, double> f = min ? (Func<IEnumerable<double>, double>)Enumerable.Min : Enumerable.Max;
            return new Point3D(f(pts.Select(p => p.X)), f(pts.Select(p => p.Y)), f(pts.Select(p => p.Z)));
        }

        /// <summary>Rebuilds the display data: nothing is displayed.</summary>
        public virtual void Regen(double chordalErr) { }

        public virtual void TransformBy(Transformation t)
        {
            foreach (Point3D p in Points)
                p.TransformBy(t);
        }

        public void Translate(double dx, double dy, double dz = 0)
        {
            var t = new Transformation();
            t.Translation(dx, dy, dz);
            TransformBy(t);
        }

        public virtual object Clone()
        {
            var e = (Entity)MemberwiseClone();
            e.CloneGeometry();
            return e;
        }

        protected virtual void CloneGeometry() { }
    }

    public class EntityList : List<Entity>
    {
        public EntityList() { }
        public EntityList(IEnumerable<Entity> items) : base(items) { }
        public void Regen() { foreach (Entity e in this) e.Regen(0.1); }
    }

    public class Triangle : Entity, IFace
    {
        public Point3D[] Vertices { get; private set; }

        public Triangle(Point3D p1, Point3D p2, Point3D p3)
        {
            Vertices = new[] { (Point3D)p1.Clone(), (Point3D)p2.Clone(), (Point3D)p3.Clone() };
        }

        protected internal override IEnumerable<Point3D> Points { get { return Vertices; } }
        protected override void CloneGeometry() { Vertices = Vertices.Select(p => (Point3D)p.Clone()).ToArray(); }
    }

    public class Mesh : Entity, IFace
    {
        public enum natureType { Plain, Smooth, RichPlain, RichSmooth, ColorPlain, ColorSmooth, MulticolorPlain, MulticolorSmooth }

        public Point3D[] Vertices { get; set; }
        public IndexTriangle[] Triangles { get; set; }
        public natureType Nature { get; set; }

        public Mesh(Point3D[] vertices, IndexTriangle[] triangles, natureType nature = natureType.Plain)
        {
            Vertices = vertices;
            Triangles = triangles;
            Nature = nature;
        }

        protected internal override IEnumerable<Point3D> Points { get { return Vertices; } }

        protected override void CloneGeometry()
        {
            Vertices = Vertices.Select(p => (Point3D)p.Clone()).ToArray();
            Triangles = Triangles.Select(t => new IndexTriangle(t.V1, t.V2, t.V3)).ToArray();
        }

        /// <summary>The distinct edges of the triangles.</summary>
        public IndexLine[] Edges
        {
            get
            {
                var seen = new HashSet<long>();
                var edges = new List<IndexLine>();
                foreach (var t in Triangles)
                    foreach (var e in new[] { new IndexLine(t.V1, t.V2), new IndexLine(t.V2, t.V3), new IndexLine(t.V3, t.V1) })
                        if (seen.Add(Math.Min(e.V1, e.V2) * 1000000007L + Math.Max(e.V1, e.V2)))
                            edges.Add(e);
                return edges.ToArray();
            }
        }

        public Solid ConvertToSolid()
        {
            return new Solid(Vertices.Select(p => (Point3D)p.Clone()).ToArray(), Triangles.Select(t => new IndexTriangle(t.V1, t.V2, t.V3)).ToArray());
        }

        internal static Point3D[] BoxVertices(double w, double h, double d)
        {
            return new[] { new Point3D(0, 0, 0), new Point3D(w, 0, 0), new Point3D(w, h, 0), new Point3D(0, h, 0),
                new Point3D(0, 0, d), new Point3D(w, 0, d), new Point3D(w, h, d), new Point3D(0, h, d) };
        }

        internal static IndexTriangle[] BoxTriangles()
        {
            int[] q = { 0, 3, 2, 1, 4, 5, 6, 7, 0, 1, 5, 4, 1, 2, 6, 5, 2, 3, 7, 6, 3, 0, 4, 7 };
            var list = new List<IndexTriangle>();
            for (int i = 0; i < q.Length; i += 4)
            {
                list.Add(new IndexTriangle(q[i], q[i + 1], q[i + 2]));
                list.Add(new IndexTriangle(q[i], q[i + 2], q[i + 3]));
            }
            return list.ToArray();
        }

        /// <summary>A box from the origin to (width, depth, height).</summary>
        public static Mesh CreateBox(double width, double depth, double height)
        {
            return new Mesh(BoxVertices(width, depth, height), BoxTriangles());
        }
    }

    /// <summary>A closed solid as its boundary triangles. Boolean operations need the modelling kernel, which the
    /// stand-in has not: they throw.</summary>
    public class Solid : Entity, IDisposable
    {
        public Point3D[] Vertices { get; private set; }
        public IndexTriangle[] Triangles { get; private set; }

        public Solid(Point3D[] vertices, IndexTriangle[] triangles)
        {
            Vertices = vertices;
            Triangles = triangles;
        }

        protected internal override IEnumerable<Point3D> Points { get { return Vertices; } }

        protected override void CloneGeometry()
        {
            Vertices = Vertices.Select(p => (Point3D)p.Clone()).ToArray();
        }

        public static Solid CreateBox(double width, double depth, double height)
        {
            return new Solid(Mesh.BoxVertices(width, depth, height), Mesh.BoxTriangles());
        }

        public static Solid[] Intersection(Solid a, Solid b, double tolerance)
        {
            throw new NotSupportedException("Solid booleans need the Eyeshot modelling kernel.");
        }

        public static Segment3D[] IntersectionLoops(Solid a, Solid b, double tolerance)
        {
            throw new NotSupportedException("Solid intersection loops need the Eyeshot modelling kernel.");
        }

        public void Dispose() { }
    }

    public class Block
    {
        public Block(string name)
        {
            Name = name;
            Entities = new EntityList();
        }

        public string Name { get; private set; }
        public EntityList Entities { get; private set; }
    }

    public class BlockKeyedCollection : System.Collections.ObjectModel.KeyedCollection<string, Block>
    {
        protected override string GetKeyForItem(Block item) { return item.Name; }

        public bool TryGetValue(string name, out Block block)
        {
            block = Contains(name) ? this[name] : null;
            return block != null;
        }
    }

    /// <summary>An insertion of a block, placed by its transformation.</summary>
    public class BlockReference : Entity
    {
        public BlockReference(double x, double y, double z, string blockName, double rotation)
        {
            BlockName = blockName;
            Transformation = new Transformation();
            Transformation.Rotation(rotation, Vector3D.AxisZ);
            var t = new Transformation();
            t.Translation(x, y, z);
            Transformation = t * Transformation;
        }

        public string BlockName { get; set; }
        public Transformation Transformation { get; set; }

        public override void TransformBy(Transformation t)
        {
            Transformation = t * Transformation;
        }

        protected override void CloneGeometry() { Transformation = (Transformation)Transformation.Clone(); }

        /// <summary>The reference's transformation (nested references are placed by their own, in the block's space).</summary>
        public Transformation GetFullTransformation(BlockKeyedCollection blocks)
        {
            return (Transformation)Transformation.Clone();
        }

        /// <summary>The triangles of the block's meshes (nested blocks included) that the segment crosses, nearest first.</summary>
        public IList<HitTriangle> FindClosestTriangle(Segment3D ray, BlockKeyedCollection blocks)
        {
            var hits = new List<HitTriangle>();
            Collect(this, Transformation, ray, blocks, hits, 0);
            return hits.OrderBy(h => h.Distance).ToList();
        }

        static void Collect(BlockReference bref, Transformation t, Segment3D ray, BlockKeyedCollection blocks, List<HitTriangle> hits, int depth)
        {
            Block block;
            if (depth > 32 || !blocks.TryGetValue(bref.BlockName, out block))
                return;
            foreach (Entity e in block.Entities)
            {
                var mesh = e as Mesh;
                var child = e as BlockReference;
                if (child != null)
                    Collect(child, t * child.Transformation, ray, blocks, hits, depth + 1);
                else if (mesh != null)
                    foreach (var tri in mesh.Triangles)
                    {
                        var p = new[] { mesh.Vertices[tri.V1], mesh.Vertices[tri.V2], mesh.Vertices[tri.V3] }
                            .Select(v => { var c = (Point3D)v.Clone(); c.TransformBy(t); return c; }).ToArray();
                        Point3D hit = RayTriangle(ray, p[0], p[1], p[2]);
                        if (hit != null)
                            hits.Add(new HitTriangle(hit, hit.DistanceTo(ray.P0)));
                    }
            }
        }

        static Point3D RayTriangle(Segment3D ray, Point3D a, Point3D b, Point3D c)
        {
            Vector3D d = ray.P1 - ray.P0, e1 = b - a, e2 = c - a;
            Vector3D h = Vector3D.Cross(d, e2);
            double det = Vector3D.Dot(e1, h);
            if (Math.Abs(det) < 1e-12)
                return null;
            Vector3D s = ray.P0 - a;
            double u = Vector3D.Dot(s, h) / det;
            if (u < 0 || u > 1)
                return null;
            Vector3D q = Vector3D.Cross(s, e1);
            double v = Vector3D.Dot(d, q) / det;
            if (v < 0 || u + v > 1)
                return null;
            double t = Vector3D.Dot(e2, q) / det;
            if (t < 0 || t > 1)
                return null;
            return ray.P0 + d * t;
        }
    }

    public partial class Text : Entity
    {
        public enum alignmentType { TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BaselineLeft, BaselineCenter, BaselineRight, BottomLeft, BottomCenter, BottomRight }

        public Text(Plane plane, Point3D insertionPoint, string textString, double height)
        {
            Plane = plane;
            InsertionPoint = (Point3D)insertionPoint.Clone();
            TextString = textString;
            Height = height;
        }

        public Plane Plane { get; private set; }
        public Point3D InsertionPoint { get; private set; }
        public string TextString { get; set; }
        public double Height { get; set; }
        public alignmentType Alignment { get; set; }

        protected internal override IEnumerable<Point3D> Points { get { return new[] { InsertionPoint }; } }
        protected override void CloneGeometry() { InsertionPoint = (Point3D)InsertionPoint.Clone(); }
    }

    /// <summary>A block attribute: a tagged text.</summary>
    public class Attribute : Text
    {
        public Attribute(Plane plane, Point3D insertionPoint, string tag, string value, double height)
            : base(plane, insertionPoint, value, height)
        {
            Tag = tag;
        }

        public string Tag { get; set; }
    }

    /// <summary>A polyline of points in 3D (given in a plane's 2D coordinates).</summary>
    public class LinearPath : Entity
    {
        public LinearPath(Plane plane, params Point2D[] points)
        {
            Vertices = points.Select(plane.PointAt).ToArray();
        }

        public Point3D[] Vertices { get; private set; }

        protected internal override IEnumerable<Point3D> Points { get { return Vertices; } }
        protected override void CloneGeometry() { Vertices = Vertices.Select(p => (Point3D)p.Clone()).ToArray(); }
    }

    /// <summary>A planar region bounded by a closed path.</summary>
    public class Region : Entity
    {
        readonly LinearPath contour;
        readonly Plane plane;

        public Region(LinearPath contour, Plane plane)
        {
            this.contour = contour;
            this.plane = plane;
        }

        protected internal override IEnumerable<Point3D> Points { get { return contour.Vertices; } }

        /// <summary>Extrudes the region along its plane's normal by <paramref name="amount"/>: the side faces and
        /// both caps (fan-triangulated from the first point, which suits the star-shaped arrows drawn with it).</summary>
        public Mesh ExtrudeAsMesh(double amount, double tolerance, Mesh.natureType nature)
        {
            var ring = contour.Vertices.ToList();
            if (ring.Count > 1 && ring[0].DistanceTo(ring[ring.Count - 1]) < tolerance)
                ring.RemoveAt(ring.Count - 1);
            int n = ring.Count;
            Vector3D off = plane.Normal * amount;
            var verts = ring.Select(p => (Point3D)p.Clone()).Concat(ring.Select(p => p + off)).ToArray();
            var tris = new List<IndexTriangle>();
            for (int i = 0; i < n; i++)
            {
                int j = (i + 1) % n;
                tris.Add(new IndexTriangle(i, j, n + j));
                tris.Add(new IndexTriangle(i, n + j, n + i));
            }
            for (int i = 1; i + 1 < n; i++)
            {
                tris.Add(new IndexTriangle(0, i + 1, i));
                tris.Add(new IndexTriangle(n, n + i, n + i + 1));
            }
            return new Mesh(verts, tris.ToArray(), nature);
        }
    }
}
