namespace A
{
    using MelviZa.Dxf.Forms;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.V2D;
    using Torvolio.CyGUI.Drawing;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.PrilaZo;
    using devDept.Eyeshot;
    using devDept.Eyeshot.Control;
    using devDept.Eyeshot.Entities;
    using devDept.Eyeshot.Translators;
    using devDept.Geometry;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;

    /// <summary>
    /// Contains a MELVIZA _dxf drawing file
    /// </summary>
    internal partial class DxfDrawing
    {
        /// <summary> The list of _dxf draw objects </summary>
        public V2DObjectList dxfDrawObjects = new V2DObjectList();

        /// <summary> Names of the visible layers </summary>
        private List<string> layerNames = new List<string>();

        /// <summary> Workspace holding the imported entities </summary>
        private Design design;

        /// <summary> Reader of the _dxf file </summary>
        private ReadFileAsync reader;

        /// <summary> File name of the _dxf file </summary>
        private string dxfFileName;

        /// <summary> View the drawing belongs to </summary>
        private IView view;

        /// <summary> 2d display </summary>
        private ViewMan2D viewMan;

        /// <summary> Scale applied to all coordinates </summary>
        private double scale = 1.0;

        /// <summary> Scale passed in, before the unit factor is applied </summary>
        private readonly double baseScale = 1.0;

        /// <summary>
        /// Stores the number of drawaing object types
        /// </summary>
        public Dictionary<Type, int> entityTypeCounts = new Dictionary<Type, int>();

        /// <summary> Constructor </summary>
        public DxfDrawing(IView _view, double _scale, Design _design, string _dxfFilename)
        {
            view = _view;
            this.scale = _scale;
            baseScale = _scale;
            design = _design;
            dxfFileName = _dxfFilename;
            try
            {
                // The view map lookup may throw; without a 2D view manager the drawing still loads
                // with viewMan left null.
                viewMan = _view != null ? _view.ViewMap.ViewMan as ViewMan2D : null;
            }
            catch
            {
                viewMan = null;
            }
        }

        /// <summary>
        /// Clears the dxf file
        /// </summary>
        public void Clear()
        {
            dxfDrawObjects.Clear();
        }

        /// <summary>
        /// Sets the _dxf file
        /// </summary>
        public void Load(bool flag = false)
        {
            try
            {
                entityTypeCounts.Clear();
                // Layer names are read before the workspace is cleared, so they come from the
                // design as it was passed in (the layers the import dialog left checked), not
                // from the new file.
                layerNames = GetLayerNames(design);

                // do we need to load design for dxf file?
                if (!string.IsNullOrEmpty(dxfFileName))
                {
                    // Constructs the reader object.
                    reader = LX.L(dxfFileName);

                    // Reads the file until completion.
                    reader.DoWork();

                    // The workspace is emptied before the file's entities are added so earlier
                    // content is not converted again.
                    design.Clear();

                    // Adds the entities to the workspace.
                    reader.AddTo(design);

                    // Exploded parts are appended while the originals stay; an original composite
                    // curve is only counted for the import protocol (see L), so nothing is drawn twice.
                    Entity[] explodedEntities = design.Entities.Explode(false, false);
                    design.Entities.AddRange(explodedEntities);
                }

                // get scaling from workspace
                scale = baseScale * GetUnitScale(design);

                dxfDrawObjects.Clear();

                // Brivelin Drawing Objects
                for (int index = 0; index < design.Entities.Count(); index++)
                {
                    Entity eyeshotEntity = design.Entities[index];
                    dxfDrawObjects.AddRange(ConvertEntity(eyeshotEntity, flag));
                }
            }
            catch
            {
                // On any failure the drawing ends up empty rather than half filled.
                Clear();
            }
        }

        /// <summary>
        /// Gets the dxf unit conversion imperial / metric
        /// </summary>
        public static double GetUnitScale(Design design)
        {
            // Units not listed fall back to 1.0 and are treated as metres.
            switch (design.CurrentBlock.Units)
            {
                case linearUnitsType.Meters:
                    return 1.0;
                case linearUnitsType.Centimeters:
                    return 0.01;
                case linearUnitsType.Millimeters:
                    return 0.001;
                case linearUnitsType.Inches:
                    // 1 inch = 0.0254 m; the trailing digits come from floating point
                    // representation.
                    return 0.025400000000000002;
                case linearUnitsType.Feet:
                    return 0.3048;
                default:
                    return 1.0;
            }
        }

        /// <summary>
        /// List of visible Layers in the dxf file
        /// </summary>
        public static List<string> GetLayerNames(Design design)
        {
            List<string> names = new List<string>();
            foreach (devDept.Eyeshot.Layer item in (System.Collections.ObjectModel.Collection<devDept.Eyeshot.Layer>)design.Layers)
            {
                if (item.Visible)
                {
                    string name;
                    name = item.Name;

                    // if empty name field
                    if (string.IsNullOrEmpty(name))
                    {
                        // Layers without a name cannot be referred to by name, so they are left
                        // out.
                        continue;
                    }

                    // skip names already listed
                    if (names.Contains(name))
                    {
                        continue;
                    }

                    names.Add(name);
                }
            }

            return names;
        }

        /// <summary>
        /// Is the layer name one of the visible layer names?
        /// </summary>
        private bool IsLayerName(string name)
        {
            return layerNames.Contains(name);
        }

        /// <summary>
        /// Stores the dxf file object types
        /// </summary>
        private void CountEntityType(Entity entity)
        {
            Type type = entity.GetType();
            if (!entityTypeCounts.ContainsKey(type))
            {
                entityTypeCounts.Add(type, 1);
                return;
            }

            entityTypeCounts[type] += 1;
        }

        /// <summary>
        /// Converts an Eyeshot _dxf text to a Brivelin V2D text
        /// </summary>
        private void AddText(Text eyeshotText)
        {
            try
            {
                // Color
                Color color = GetEntityColor(eyeshotText);

                // Database.Position
                Vector2 position = new Vector2(eyeshotText.InsertionPoint.X, eyeshotText.InsertionPoint.Y) * scale;

                // Database.Text
                string textString = eyeshotText.TextString;

                // Multiple text objects can use the same text "style"
                // So that we can use the "style" as a label for each of
                // them, we need to create a unique font, one for each
                // of these _dxf text objects.
                int vertexCount = eyeshotText.Vertices.Length;
                // Vertices come in groups of four per text line; the last group's first two
                // corners give the baseline origin and direction of the final line.
                Vector2 origin = new Vector2(eyeshotText.Vertices[vertexCount - 4].X, eyeshotText.Vertices[vertexCount - 4].Y) * scale;
                Vector2 direction = new Vector2(eyeshotText.Vertices[vertexCount - 3].X, eyeshotText.Vertices[vertexCount - 3].Y) * scale - origin;
                // A baseline shorter than 0.00001 has no usable angle for Atan2, so degenerate
                // text boxes are dropped instead of drawn.
                if (direction.Length < 0.00001)
                {
                    // skip empty rectangles
                    return;
                }

                double angle = Math.Atan2(direction.y, direction.x);
                Matrix34 toWorld = Matrix34.RotationZ(0.0 - angle) * Matrix34.Translation(origin.x, origin.y, 0.0);
                // Maps scaled world points into a frame with the origin at the baseline start and
                // the baseline along +x, so the bounding box below is axis aligned; toWorld is
                // used to map the anchor back.
                Matrix34 matrix = Matrix34.Translation(0.0 - origin.x, 0.0 - origin.y, 0.0) * Matrix34.RotationZ(angle);

                // Rotate first 2 vertices lower_left, lower_right
                matrix.MultPoint(new Vector3(eyeshotText.Vertices[3].X, eyeshotText.Vertices[3].Y) * scale);
                matrix.MultPoint(new Vector3(eyeshotText.Vertices[2].X, eyeshotText.Vertices[2].Y) * scale);

                // Rotate rest of the vertices, top_left, top_right
                Vector3 topLeft = matrix.MultPoint(new Vector3(eyeshotText.Vertices[0].X, eyeshotText.Vertices[0].Y) * scale);
                // Bounds start at the extreme doubles so the first vertex always replaces them;
                // Vertices is never empty here because indexing above would already have thrown.
                Vector3 lowerBound = new Vector3(double.MaxValue, double.MaxValue);
                Vector3 upperBound = new Vector3(double.MinValue, double.MinValue);
                foreach (Point3D vertex in eyeshotText.Vertices)
                {
                    Vector3 localVertex = matrix.MultPoint(new Vector3(vertex.X, vertex.Y) * scale);
                    lowerBound.x = Math.Min(lowerBound.x, localVertex.x);
                    lowerBound.y = Math.Min(lowerBound.y, localVertex.y);
                    upperBound.x = Math.Max(upperBound.x, localVertex.x);
                    upperBound.y = Math.Max(upperBound.y, localVertex.y);
                }

                // draw text
                Font font = new Font(eyeshotText.StyleName, 1f, FontStyle.Regular);

                // The multiple vertices (typically four)
                // are not aligned with the position, however
                // these alignments can be offset. To handle this
                // we measure the bounding box. For a single liner
                // the total height is the same as the extents height.
                int lineCount = eyeshotText.Vertices.Length / 4;
                double height = upperBound.y - lowerBound.y;
                double width = upperBound.x - lowerBound.x;
                // The margin is ten percent of one line's height, e.g. height 2.0 over 2 lines
                // gives 0.1, so multi-line text does not get an oversized gap.
                double margin = height * (0.1 / (double)lineCount);
                height += margin;
                width *= 1.1;

                // The anchor is the left edge at the vertical middle of the local box, matching
                // Left and Middle alignment, rotated back to world space by toWorld.
                V2DText v2DText = new V2DText(new Vector2(toWorld.MultPoint(new Vector3(lowerBound.x, 0.5 * (lowerBound.y + upperBound.y)))), textString, font, height, width, doAlignText: true, angle, color, lineCount, HAlignment.Left, VAlignment.Middle, (V2DObjectBehaviorFlags)4, 10);
                ((V2DObject)v2DText).Visible = true;
                dxfDrawObjects.Add(v2DText);
            }
            catch (Exception ex)
            {
                // Any failure skips only this text object, so one bad entity does not abort the
                // whole import.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Converts an Eyeshot _dxf circle to a Brivelin V2D circle
        /// </summary>
        private void AddCircle(devDept.Eyeshot.Entities.Circle circle)
        {
            try
            {
                LineProperties lineProperties = new LineProperties();
                lineProperties.LineColor = GetEntityColor(circle);
                Vector2 center = new Vector2(circle.Center.X, circle.Center.Y) * scale;
                double radius = circle.Radius * scale;
                Poly2 poly = new Poly2();
                int numberSegments = 24;
                // 360 / 24 degrees is 15 degrees, about 0.2618 radians per segment.
                double step = 360.0 / numberSegments * Math.PI / 180.0;
                // The loop runs to numberSegments inclusive, so the last point repeats the first
                // at 2 pi; with Closed set as well, the start point appears twice.
                for (int i = 0; i <= numberSegments; i++)
                {
                    double angle = (double)i * step;
                    poly.AddPoint(new Vector2(center.x + radius * Math.Cos(angle), center.y + radius * Math.Sin(angle)));
                }

                poly.Closed = true;

                V2DObject value = new V2DArc(poly, FillProperties.Empty, lineProperties, (V2DObjectBehaviorFlags)7);
                dxfDrawObjects.Add(value);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Converts an Eyeshot _dxf ellipse to a Brivelin V2D ellipse
        /// </summary>
        private void AddEllipse(Ellipse ellipse)
        {
            try
            {
                LineProperties lineProperties = new LineProperties();
                lineProperties.LineColor = GetEntityColor(ellipse);
                Vector2 center = new Vector2(ellipse.Center.X, ellipse.Center.Y) * scale;
                double radiusX = ellipse.RadiusX * scale;
                double radiusY = ellipse.RadiusY * scale;
                Poly2 poly = new Poly2();
                int numberSegments = 24;
                double step = 360.0 / numberSegments * Math.PI / 180.0;
                for (int i = 0; i <= numberSegments; i++)
                {
                    double angle = (double)i * step;
                    // The ellipse is sampled on its local axes only, so any rotation of its major
                    // axis is not applied.
                    poly.AddPoint(new Vector2(center.x + radiusX * Math.Cos(angle), center.y + radiusY * Math.Sin(angle)));
                }

                poly.Closed = true;

                V2DObject value = new V2DArc(poly, FillProperties.Empty, lineProperties, (V2DObjectBehaviorFlags)7);
                dxfDrawObjects.Add(value);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Converts an Eyeshot _dxf arc to a Brivelin V2D arc
        /// </summary>
        private void AddArc(devDept.Eyeshot.Entities.Arc arc)
        {
            try
            {
                Vector2 center = new Vector2(arc.Center.X, arc.Center.Y) * scale;
                double radius = arc.Radius * scale;
                double min = arc.Domain.Min;
                double sweep = arc.Domain.Max - min;
                // The divisor is about 7.5 degrees in radians; e.g. a half turn of pi gives 24
                // segments, and at least 3 are kept so tiny arcs still bend.
                int segmentCount = Math.Max(3, (int)Math.Round(Math.Abs(sweep) / 0.1308996938995747, 0));
                double step = sweep / (double)segmentCount;
                Poly2 poly = new Poly2();
                // Inclusive bound so the final point lands exactly on Domain.Max.
                for (int i = 0; i <= segmentCount; i++)
                {
                    double angle = min + (double)i * step;
                    poly.AddPoint(new Vector2(center.x + radius * Math.Cos(angle), center.y + radius * Math.Sin(angle)));
                }

                poly.Closed = false;

                LineProperties lineProperties = new LineProperties();
                lineProperties.LineColor = GetEntityColor(arc);
                V2DArc v2DArc = new V2DArc(poly, FillProperties.Empty, lineProperties, (V2DObjectBehaviorFlags)7);
                dxfDrawObjects.Add(v2DArc);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Converts an Eyeshot _dxf elliptical arc to a Brivelin V2D arc
        /// </summary>
        private void AddEllipticalArc(EllipticalArc ellipticalArc)
        {
            try
            {
                Vector2 center = new Vector2(ellipticalArc.Center.X, ellipticalArc.Center.Y) * scale;
                double radiusX = ellipticalArc.RadiusX * scale;
                double radiusY = ellipticalArc.RadiusY * scale;
                double min = ellipticalArc.Domain.Min;
                double max = ellipticalArc.Domain.Max;
                double sweep = max - min;
                int segmentCount = Math.Max(3, (int)Math.Round(Math.Abs(sweep) / 0.1308996938995747, 0));
                double step = sweep / (double)segmentCount;
                Poly2 poly = new Poly2();
                for (int i = 0; i <= segmentCount; i++)
                {
                    double angle = min + (double)i * step;
                    poly.AddPoint(new Vector2(center.x + radiusX * Math.Cos(angle), center.y + radiusY * Math.Sin(angle)));
                }

                poly.Closed = false;

                LineProperties lineProperties = new LineProperties();
                lineProperties.LineColor = GetEntityColor(ellipticalArc);
                V2DObject value = new V2DArc(poly, FillProperties.Empty, lineProperties, (V2DObjectBehaviorFlags)7);
                dxfDrawObjects.Add(value);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Converts an Eyeshot _dxf line to a Brivelin V2D line
        /// </summary>
        private void AddLine(Line line, V2DObjectList list)
        {
            try
            {
                Point3D startPoint = line.StartPoint;
                Point3D endPoint = line.EndPoint;
                Line2 lineGeo = new Line2(startPoint.X * scale, startPoint.Y * scale, endPoint.X * scale, endPoint.Y * scale);
                // A zero-length line becomes a point marker so it stays visible instead of
                // creating a degenerate line.
                if (lineGeo.Length < 0.00001)
                {
                    MarkerProperties markerProperties = new MarkerProperties();
                    markerProperties.MarkerColor = GetEntityColor(line);
                    V2DObject value = new V2DPoint(new Vector2(startPoint.X, startPoint.Y) * scale, markerProperties, (V2DObjectBehaviorFlags)7);
                    dxfDrawObjects.Add(value);
                    return;
                }

                LineProperties lineProperties = new LineProperties();
                lineProperties.LineColor = GetEntityColor(line);
                V2DObject value2 = new V2DLine(lineGeo, lineProperties, (V2DObjectBehaviorFlags)7);
                dxfDrawObjects.Add(value2);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Converts an Eyeshot _dxf linear path to a Brivelin V2D polygon
        /// </summary>
        private void AddLinearPath(LinearPath path, V2DObjectList list)
        {
            try
            {
                LineProperties lineProperties = new LineProperties();
                lineProperties.LineColor = GetEntityColor(path);
                Poly2 poly = new Poly2();

                for (int i = 0; i < path.Vertices.Length; i++)
                {
                    Point3D point3D = path.Vertices[i];
                    poly.AddPoint(new Vector2(point3D.X, point3D.Y) * scale);
                }

                int lastIndex = poly.Points.Count - 1;
                if (lastIndex > 0)
                {
                    // The path is closed only when its ends coincide within 0.00001; this is
                    // checked before duplicates are removed so the repeated end point is still
                    // there.
                    poly.Closed = poly.Points[0].GetDistanceTo(poly.Points[lastIndex]) < 0.00001;
                }

                poly.RemoveDuplicates();
                // Paths with fewer than three distinct points, such as two-point polylines, are
                // dropped and not drawn at all.
                if (poly.PointCount < 3)
                {
                    return;
                }

                V2DObject value = new V2DPolygon(poly, FillProperties.Empty, lineProperties, (V2DObjectBehaviorFlags)7);
                dxfDrawObjects.Add(value);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Handles an Eyeshot _dxf composite curve: only its type is recorded,
        /// no drawing object is created.
        /// </summary>
        private void AddCompositeCurve(CompositeCurve curve, V2DObjectList list)
        {
            try
            {
                CountEntityType(curve);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Gets the priority color of the Entity
        /// </summary>
        public static Color GetEntityColor(Entity entity)
        {
            Color color = entity.Color;
            // Near-white colours would vanish on a light background, so basic curves and text turn
            // black and other entities semi-transparent grey.
            if (color.R > 200 && color.G > 200 && color.B > 200)
            {
                if (entity is Line || entity is devDept.Eyeshot.Entities.Circle || entity is devDept.Eyeshot.Entities.Arc || entity is Ellipse || entity is EllipticalArc || entity is Text)
                {
                    return Color.FromArgb(255, Color.Black);
                }

                return Color.FromArgb(155, Color.Gray);
            }

            return entity.Color;
        }
    }
}
