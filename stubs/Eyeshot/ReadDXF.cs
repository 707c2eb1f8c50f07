// Stand-in for Eyeshot's DXF reader (devDept.Eyeshot.Translators): reads a plain ASCII DXF file: the units of its
// header ($INSUNITS), its layers (name, colour, off or frozen) and the entities of its ENTITIES section that a 2D
// drawing is made of: LINE, CIRCLE, ARC, ELLIPSE, TEXT and LWPOLYLINE (a composite curve where it has bulges). Other
// entities (blocks and their references, hatches, dimensions...) are not read. A binary file (DWG, binary DXF) is
// not read: the reader throws, naming the file.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using devDept.Eyeshot.Entities;
using devDept.Geometry;

namespace devDept.Eyeshot.Translators
{
    public class ReadDXF : ReadFileAsync
    {
        readonly List<Layer> layers = new List<Layer>();
        linearUnitsType units = linearUnitsType.Unitless;

        public ReadDXF(string fileName) : base(fileName) { }

        /// <summary>One DXF object: its group codes and values in file order.</summary>
        class Record
        {
            public string Type;
            public readonly List<KeyValuePair<int, string>> Groups = new List<KeyValuePair<int, string>>();

            public string Str(int code, string fallback)
            {
                foreach (var g in Groups)
                    if (g.Key == code)
                        return g.Value;
                return fallback;
            }

            public double Num(int code, double fallback)
            {
                string s = Str(code, null);
                return s == null ? fallback : double.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture);
            }

            public Point3D Point(int xCode) { return new Point3D(Num(xCode, 0), Num(xCode + 10, 0), Num(xCode + 20, 0)); }
        }

        protected override void Read()
        {
            string[] lines = File.ReadAllLines(FileName);
            if (lines.Length < 2 || lines[0].Trim() != "0" || lines[1].Trim() != "SECTION")
                throw new NotSupportedException("The file '" + Path.GetFileName(FileName) + "' cannot be read: it is no ASCII DXF file.");

            var records = new List<Record>();
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                int code = int.Parse(lines[i].Trim(), CultureInfo.InvariantCulture);
                string value = lines[i + 1].Trim();
                if (code == 0)
                    records.Add(new Record { Type = value });
                else if (records.Count > 0)
                    records[records.Count - 1].Groups.Add(new KeyValuePair<int, string>(code, value));
            }

            var entities = new List<Entity>();
            string section = null;
            foreach (Record r in records)
            {
                if (r.Type == "SECTION")
                {
                    // the header variables are groups of the header's own section record
                    section = r.Str(2, null);
                    if (section == "HEADER")
                        ReadHeader(r);
                }
                else if (section == "TABLES" && r.Type == "LAYER")
                    ReadLayer(r);
                else if (section == "ENTITIES")
                {
                    Entity e = ReadEntity(r);
                    if (e == null)
                        continue;
                    e.LayerName = r.Str(8, "0");
                    // Only the colour index is read. A true colour (group 420) is ignored, and
                    // index 0, which DXF uses for by block, falls to grey in AciColor.
                    e.Color = AciColor((int)r.Num(62, 256), e.LayerName);
                    e.ColorMethod = colorMethodType.byEntity;
                    entities.Add(e);
                }
            }
            Entities = entities.ToArray();
        }

        void ReadHeader(Record r)
        {
            // each variable: "9 $NAME" followed by its value group
            for (int i = 0; i < r.Groups.Count; i++)
            {
                if (r.Groups[i].Key == 9 && r.Groups[i].Value == "$INSUNITS" && i + 1 < r.Groups.Count)
                {
                    switch (int.Parse(r.Groups[i + 1].Value, CultureInfo.InvariantCulture))
                    {
                        case 1: units = linearUnitsType.Inches; break;
                        case 2: units = linearUnitsType.Feet; break;
                        case 4: units = linearUnitsType.Millimeters; break;
                        case 5: units = linearUnitsType.Centimeters; break;
                        case 6: units = linearUnitsType.Meters; break;
                        default: units = linearUnitsType.Unitless; break;
                    }
                }
            }
        }

        void ReadLayer(Record r)
        {
            int color = (int)r.Num(62, 7);
            bool frozen = ((int)r.Num(70, 0) & 1) != 0;
            var layer = new Layer(r.Str(2, "0")) { Visible = color >= 0 && !frozen };
            layer.Color = AciColor(Math.Abs(color), null);
            layers.Add(layer);
        }

        Entity ReadEntity(Record r)
        {
            const double deg = Math.PI / 180.0;
            switch (r.Type)
            {
                case "LINE":
                    return new Line(r.Point(10), r.Point(11));
                case "CIRCLE":
                    return new Circle(r.Point(10), r.Num(40, 0));
                case "ARC":
                    return new Arc(r.Point(10), r.Num(40, 0), r.Num(50, 0) * deg, r.Num(51, 360) * deg);
                case "ELLIPSE":
                {
                    // Only the length of the major axis (group 11) is used, not its direction, and
                    // no extrusion is read. A rotated ellipse therefore comes in aligned with the
                    // X axis, whereas a full DXF reader keeps the rotation.
                    Point3D major = r.Point(11);
                    double rx = Math.Sqrt(major.X * major.X + major.Y * major.Y + major.Z * major.Z);
                    double ry = rx * r.Num(40, 1);
                    double start = r.Num(41, 0), end = r.Num(42, 2 * Math.PI);
                    if (Math.Abs(end - start - 2 * Math.PI) < 1e-9)
                        return new Ellipse(r.Point(10), rx, ry);
                    return new EllipticalArc(r.Point(10), rx, ry, start, end);
                }
                case "TEXT":
                {
                    double angle = r.Num(50, 0) * deg;
                    // The insertion point (10) is always used. The alignment point (11) and the
                    // justification groups 72 and 73 are not read, so text that DXF places by its
                    // second point lands at its first.
                    var plane = new Plane(r.Point(10), new Vector3D(Math.Cos(angle), Math.Sin(angle), 0), new Vector3D(-Math.Sin(angle), Math.Cos(angle), 0));
                    return new Text(plane, r.Point(10), r.Str(1, string.Empty), r.Num(40, 1)) { StyleName = r.Str(7, "Standard") };
                }
                case "LWPOLYLINE":
                    return ReadPolyline(r);
                default:
                    return null;
            }
        }

        /// <summary>The vertices (10/20) with their bulges (42, after the vertex it belongs to); closed with flag 1 of
        /// group 70. Without bulges a linear path, else a composite curve of lines and arcs.</summary>
        static Entity ReadPolyline(Record r)
        {
            var points = new List<Point3D>();
            var bulges = new List<double>();
            // The widths (groups 40, 41 and 43) and the extrusion direction of an LWPOLYLINE are
            // not read, so a wide polyline comes in as a thin curve.
            double elevation = r.Num(38, 0);
            foreach (var g in r.Groups)
            {
                double v = g.Key == 10 || g.Key == 20 || g.Key == 42 ? double.Parse(g.Value, NumberStyles.Float, CultureInfo.InvariantCulture) : 0;
                if (g.Key == 10) { points.Add(new Point3D(v, 0, elevation)); bulges.Add(0); }
                else if (g.Key == 20 && points.Count > 0) points[points.Count - 1].Y = v;
                else if (g.Key == 42 && bulges.Count > 0) bulges[bulges.Count - 1] = v;
            }
            if (points.Count < 2)
                return null;
            bool closed = ((int)r.Num(70, 0) & 1) != 0;
            int segments = closed ? points.Count : points.Count - 1;
            if (bulges.All(b => b == 0))
            {
                var path = points.Select(p => new Point2D(p.X, p.Y)).ToList();
                if (closed)
                    path.Add(new Point2D(points[0].X, points[0].Y));
                var plane = new Plane(new Point3D(0, 0, elevation), Vector3D.AxisX, Vector3D.AxisY);
                return new LinearPath(plane, path.ToArray());
            }
            var curves = new List<Entity>();
            for (int i = 0; i < segments; i++)
            {
                Point3D a = points[i], b = points[(i + 1) % points.Count];
                double bulge = bulges[i];
                if (bulge == 0)
                {
                    curves.Add(new Line((Point3D)a.Clone(), (Point3D)b.Clone()));
                    continue;
                }
                // bulge = tan(sweep / 4), positive counter-clockwise from a to b
                double sweep = 4 * Math.Atan(bulge);
                double chord = a.DistanceTo(b);
                double radius = chord / (2 * Math.Sin(Math.Abs(sweep) / 2));
                double mx = (a.X + b.X) / 2, my = (a.Y + b.Y) / 2;
                double h = radius * Math.Cos(sweep / 2) * Math.Sign(bulge);
                double nx = -(b.Y - a.Y) / chord, ny = (b.X - a.X) / chord;
                var center = new Point3D(mx + nx * h, my + ny * h, elevation);
                double angleA = Math.Atan2(a.Y - center.Y, a.X - center.X), angleB = Math.Atan2(b.Y - center.Y, b.X - center.X);
                curves.Add(bulge > 0 ? new Arc(center, radius, angleA, angleB) : new Arc(center, radius, angleB, angleA));
            }
            return new CompositeCurve(curves);
        }

        /// <summary>The nine standard colours of the AutoCAD colour index (256: by layer); others are grey.</summary>
        Color AciColor(int index, string layerName)
        {
            if (index == 256 && layerName != null)
            {
                Layer layer = layers.FirstOrDefault(l => string.Equals(l.Name, layerName, StringComparison.OrdinalIgnoreCase));
                return layer != null ? layer.Color : Color.White;
            }
            switch (index)
            {
                case 1: return Color.FromArgb(255, 0, 0);
                case 2: return Color.FromArgb(255, 255, 0);
                case 3: return Color.FromArgb(0, 255, 0);
                case 4: return Color.FromArgb(0, 255, 255);
                case 5: return Color.FromArgb(0, 0, 255);
                case 6: return Color.FromArgb(255, 0, 255);
                case 7: return Color.FromArgb(255, 255, 255);
                case 8: return Color.FromArgb(128, 128, 128);
                case 9: return Color.FromArgb(192, 192, 192);
                default: return Color.FromArgb(128, 128, 128);
            }
        }

        /// <summary>Puts the entities into the model, with the file's layers that the model has not yet, and sets the
        /// model's units to the file's.</summary>
        public override void AddTo(Control.Design design, string layerName)
        {
            foreach (Layer layer in layers)
                if (!design.Layers.Contains(layer.Name))
                    design.Layers.Add(layer);
            design.CurrentBlock.Units = units;
            base.AddTo(design, layerName);
        }
    }
}
