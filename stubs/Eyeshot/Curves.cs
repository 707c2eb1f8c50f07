// Stand-in for Eyeshot's planar curve and text entities (devDept.Eyeshot.Entities) that a DXF file gives: lines,
// circles, arcs, ellipses, elliptical arcs, composite curves and the text box. They keep their geometry and know
// their bounds; a composite curve explodes into its pieces. Text has no font renderer: its box is measured with the
// system's font of its style name (GDI+).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using devDept.Geometry;

namespace devDept.Geometry
{
    /// <summary>A parameter range (angles in radians for arcs).</summary>
    public class Interval
    {
        public Interval(double min, double max) { Min = min; Max = max; }
        public double Min { get; private set; }
        public double Max { get; private set; }
    }
}

namespace devDept.Eyeshot.Entities
{
    public class Line : Entity
    {
        public Line(Point3D start, Point3D end) { StartPoint = start; EndPoint = end; }
        public Point3D StartPoint { get; private set; }
        public Point3D EndPoint { get; private set; }
        protected internal override IEnumerable<Point3D> Points { get { return new[] { StartPoint, EndPoint }; } }
        protected override void CloneGeometry() { StartPoint = (Point3D)StartPoint.Clone(); EndPoint = (Point3D)EndPoint.Clone(); }
    }

    /// <summary>Points of an elliptical curve in the XY plane around its centre, on the angle range, with the axis
    /// extremes that lie in the range (its bounds).</summary>
    static class EllipseBounds
    {
        internal static IEnumerable<Point3D> Of(Point3D c, double rx, double ry, double start, double end)
        {
            var angles = new List<double> { start, end };
            for (int k = -8; k <= 8; k++)
            {
                double a = k * Math.PI / 2;
                if (a > start && a < end)
                    angles.Add(a);
            }
            return angles.Select(a => new Point3D(c.X + rx * Math.Cos(a), c.Y + ry * Math.Sin(a), c.Z));
        }
    }

    public class Circle : Entity
    {
        public Circle(Point3D center, double radius) { Center = center; Radius = radius; }
        public Point3D Center { get; private set; }
        public double Radius { get; private set; }
        protected internal override IEnumerable<Point3D> Points { get { return EllipseBounds.Of(Center, Radius, Radius, 0, 2 * Math.PI); } }
        protected override void CloneGeometry() { Center = (Point3D)Center.Clone(); }
    }

    public class Arc : Entity
    {
        /// <summary>Counter-clockwise from <paramref name="startAngle"/> to <paramref name="endAngle"/> (radians).</summary>
        public Arc(Point3D center, double radius, double startAngle, double endAngle)
        {
            Center = center;
            Radius = radius;
            while (endAngle <= startAngle)
                endAngle += 2 * Math.PI;
            Domain = new Interval(startAngle, endAngle);
        }

        public Point3D Center { get; private set; }
        public double Radius { get; private set; }
        public Interval Domain { get; private set; }
        protected internal override IEnumerable<Point3D> Points { get { return EllipseBounds.Of(Center, Radius, Radius, Domain.Min, Domain.Max); } }
        protected override void CloneGeometry() { Center = (Point3D)Center.Clone(); }
    }

    /// <summary>An ellipse with its axes along X and Y.</summary>
    public class Ellipse : Entity
    {
        public Ellipse(Point3D center, double radiusX, double radiusY) { Center = center; RadiusX = radiusX; RadiusY = radiusY; }
        public Point3D Center { get; private set; }
        public double RadiusX { get; private set; }
        public double RadiusY { get; private set; }
        protected internal override IEnumerable<Point3D> Points { get { return EllipseBounds.Of(Center, RadiusX, RadiusY, 0, 2 * Math.PI); } }
        protected override void CloneGeometry() { Center = (Point3D)Center.Clone(); }
    }

    public class EllipticalArc : Entity
    {
        public EllipticalArc(Point3D center, double radiusX, double radiusY, double startAngle, double endAngle)
        {
            Center = center;
            RadiusX = radiusX;
            RadiusY = radiusY;
            while (endAngle <= startAngle)
                endAngle += 2 * Math.PI;
            Domain = new Interval(startAngle, endAngle);
        }

        public Point3D Center { get; private set; }
        public double RadiusX { get; private set; }
        public double RadiusY { get; private set; }
        public Interval Domain { get; private set; }
        protected internal override IEnumerable<Point3D> Points { get { return EllipseBounds.Of(Center, RadiusX, RadiusY, Domain.Min, Domain.Max); } }
        protected override void CloneGeometry() { Center = (Point3D)Center.Clone(); }
    }

    /// <summary>A chain of curves (lines and arcs) taken as one entity.</summary>
    public class CompositeCurve : Entity
    {
        public CompositeCurve(IEnumerable<Entity> curves) { CurveList = curves.ToList(); }
        public List<Entity> CurveList { get; private set; }
        protected internal override IEnumerable<Point3D> Points { get { return CurveList.SelectMany(c => c.Points); } }
        protected override void CloneGeometry() { CurveList = CurveList.Select(c => (Entity)c.Clone()).ToList(); }
    }

    public partial class Text
    {
        /// <summary>The name of the text's style (its font).</summary>
        public string StyleName { get; set; }

        /// <summary>The corners of the text's box, four a line (lower left, lower right, upper right, upper left),
        /// in the text's plane from its insertion point: the height is the text height, the width the one the style's
        /// font gives the string at that height.</summary>
        public Point3D[] Vertices
        {
            get
            {
                double width;
                using (var bitmap = new Bitmap(1, 1))
                using (var graphics = System.Drawing.Graphics.FromImage(bitmap))
                using (var font = new Font(string.IsNullOrEmpty(StyleName) ? FontFamily.GenericSansSerif.Name : StyleName, 100f, GraphicsUnit.Pixel))
                {
                    width = graphics.MeasureString(TextString ?? string.Empty, font, PointF.Empty, StringFormat.GenericTypographic).Width / 100.0 * Height;
                }
                Point3D o = InsertionPoint;
                return new[] { o, o + Plane.AxisX * width, o + Plane.AxisX * width + Plane.AxisY * Height, o + Plane.AxisY * Height };
            }
        }
    }
}
