/*
 * Static helpers for section drawings: they mirror x coordinates about a vertical axis, build
 * small symbol polygons (a nail, a drill circle, a double arrow), add dimension primitives to a
 * SketchDynamic, and find polygons in a sketch by the Tag of their first point. Every MirroringHor
 * overload ends in the scalar version. That version reflects x about dPos when mirroring and
 * otherwise shifts it by dPos. The dimension helpers put their lines on the opposite side when
 * mirroring. Every method is static, and no state is kept between calls.
 */
namespace FenviVan.MelvaTix.IxreTia.SectionPair
{
	using System;
	using System.Windows.Forms;

	using Torvolio;
	using Torvolio.CyCore;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyGUI.Sketches;



	/// <summary>
	/// Mathemetische Routinen für die Schnittbilder
	/// </summary>
	public class PairMath
	{
		/// <summary>
		/// Koordinatenänderung an Spiegelachse
		/// </summary>
		/// <param name="mirroring">Spiegeln</param>
		/// <param name="dPos">PositionX</param>
		/// <param name="dValue">Wert in x</param>
		/// <returns>Wert</returns>
		public static double MirroringHor(bool mirroring, double dPos, double dValue)
		{
			// When mirroring, the value is reflected about dPos: dPos 10 and dValue 3 give 7.
			// Otherwise it is translated, giving 13.
			if (mirroring)
				return dPos - dValue;
			return dValue + dPos;
		}


		/// <summary>
		/// Verschiebung eines Poly2
		/// </summary>
		/// <param name="mirroring">Spiegeln</param>
		/// <param name="dPos">dPos.x</param>
		/// <param name="poly">Poly2</param>
		public static void MirroringHor(bool mirroring, double dPos, Poly2 poly)
		{
			// A null polygon is ignored. Points are rewritten in place, so the caller's polygon
			// changes.
			if (poly == null) 
				return;
				 
			// Only x is changed; y stays as it is.
			foreach (Vector2 p in poly.Points)
				p.x = MirroringHor(mirroring, dPos, p.x);
		}


		/// <summary>
		/// Verschiebung einer Poly2List
		/// </summary>
		/// <param name="mirroring">Spiegeln</param>
		/// <param name="dPos">dPos.x</param>
		/// <param name="polys">Poly2</param>
		public static void MirroringHor(bool mirroring, double dPos, Poly2List polys)
		{
			if (polys == null)
				return;
				 
			// Each polygon of the list is treated like the single-polygon overload.
			foreach (Poly2 poly in polys)
				foreach (Vector2 p in poly.Points)
					p.x = MirroringHor(mirroring, dPos, p.x);
		}


		public static void MirroringHor(bool mirroring, double dPos, Vector2 point)
		{
			if (point == null)
				return;


			point.x = MirroringHor(mirroring, dPos, point.x);
		}


		/// <summary>
		/// Verschiebung eines Line2
		/// </summary>
		/// <param name="mirroring">Spiegeln</param>
		/// <param name="dPos">dPos.x</param>
		/// <param name="line">Zu verschiebende Linie</param>
		public static void MirroringHor(bool mirroring, double dPos, Line2 line)
		{
			if (line == null)
				return;


			// Unlike the other overloads, a line is left untouched when not mirroring, so it gets
			// no shift by dPos.
			if (! mirroring) 
				return;


			// Both endpoints are reflected in place through the Vector2 overload.
			PairMath.MirroringHor(true, dPos, line.p1);
			PairMath.MirroringHor(true, dPos, line.p2);
		}




		/// <summary>
		/// Transformiert einen 2D-Vector an die Hauptachsen
		/// </summary>
		public static void TransformPoly3(Matrix34 M, Poly2 p)
		{
			// Each 2D point is lifted to a Vector3, transformed by M and copied back into the same
			// point, so the polygon is modified in place.
			foreach(Vector2 p2 in p.Points) 
			{
				Vector3 p3 =  M.MultPoint(new Vector3(p2));
				p2.CopyValuesFrom(new Vector2(p3));
			}
		}


		/// <summary>
		/// Erzeugt ein Nagel-Symbol
		/// </summary>
		public static Poly2 CreateDrillSideView(double length, double angle)
		{
			Poly2 poly = new Poly2();
			
			// dST is the length of the short strokes at the head and tip of the symbol.
			double dST = 0.05;

			// The shaft runs from the origin up to length. Each following pair goes out to a
			// stroke end and back to the shaft, so the whole symbol stays one continuous point
			// path.
			poly.Points.Add(new Vector2(0, 0));
			poly.Points.Add(new Vector2(0, length));

			poly.Points.Add(new Vector2(0 - dST, length + dST));
			poly.Points.Add(new Vector2(0, length));

			poly.Points.Add(new Vector2(0 + dST, length + dST));
			poly.Points.Add(new Vector2(0, length));

			poly.Points.Add(new Vector2(0, length + dST));
			poly.Points.Add(new Vector2(0, 0));
			

			// The same strokes are drawn at the base, ending with a short stub down to -dST.
			poly.Points.Add(new Vector2(0 - dST, 0 - dST));
			poly.Points.Add(new Vector2(0, 0));


			poly.Points.Add(new Vector2(0 + dST, 0 - dST));
			poly.Points.Add(new Vector2(0, 0));

			poly.Points.Add(new Vector2(0, -dST));

			
			poly.Closed = true;


			// The symbol is built along the y axis and only then rotated by angle as a whole.
			poly.Rotate(angle);

			return poly;
		}


		/// <summary>
		/// Drill symbol: a circle of the diameter around the origin (closed, 36 points); the caller
		/// moves it onto the drill point.
		/// </summary>
		public static Poly2List CreateDrillCircle(double diameter)
		{
			Poly2 circle = new Poly2();
			double radius = 0.5 * diameter;
			// The loop makes 36 points at 10° steps; for example, i = 9 gives angle π/2 and the
			// point (0, radius).
			for (int i = 0; i < 36; i++)
			{
				double angle = i * 2.0 * Math.PI / 36.0;
				circle.Points.Add(new Vector2(radius * Math.Cos(angle), radius * Math.Sin(angle)));
			}
			circle.Closed = true;
			Poly2List polys = new Poly2List();
			polys.Add(circle);
			return polys;
		}

		/// <summary>
		/// Erzeugt einen Doppelpfeil
		/// </summary>
		/// <param name="center">Center</param>
		public static Poly2 CreateDoubleArrow(Vector2 center)
		{
			// The default pitch of -π/2 gives a rotation of -(-90°) - 90° = 0 in the overload, so
			// the arrow stays vertical.
			return CreateDoubleArrow(center, -Math.PI / 2);
		}
		public static Poly2 CreateDoubleArrow(Vector2 center, double pitch)
		{
			Poly2 pp = new Poly2();
			
			// The outline has tips at ±1.25 in y, arrow heads 0.25 wide at ±0.50, and a shaft 0.10
			// to each side of center.
			pp.Points.Add(new Vector2(center.x, center.y - 1.25));
			
			
			pp.Points.Add(new Vector2(center.x - 0.25, center.y - 0.50));
			pp.Points.Add(new Vector2(center.x - 0.10, center.y - 0.50));
		
			pp.Points.Add(new Vector2(center.x - 0.10, center.y + 0.50));
			pp.Points.Add(new Vector2(center.x - 0.25, center.y + 0.50));
		

			pp.Points.Add(new Vector2(center.x, center.y + 1.25));


			pp.Points.Add(new Vector2(center.x + 0.25, center.y + 0.50));
			pp.Points.Add(new Vector2(center.x + 0.10, center.y + 0.50));

			pp.Points.Add(new Vector2(center.x + 0.10, center.y - 0.50));
			pp.Points.Add(new Vector2(center.x + 0.25, center.y - 0.50));
		
			pp.Closed = true;


			// pitch is in radians, and the rotation is about center.
			pp.Rotate(center, -pitch - Util.DegreesToRadians(90));

			return pp;
		}


		/// <summary>
		/// Erzeugt eine Detail-Ansicht
		/// </summary>
		public static void UpdateSketchDetail(SketchDynamic parentSketch,
			SketchDetails detail, Section sec, Vector2 center)
		{
			// The x of center is mirrored in place, so the caller's vector is changed before the
			// view is created at a fixed ratio of 0.75.
			center.x = PairMath.MirroringHor(sec.Mirroring, sec.MirrorPosition, center.x);

			
			double dRatio = 0.75;
			
			detail.CreateView(parentSketch, center, dRatio);
			
			detail.Invalidate();
		}


		/// <summary>
		/// Das Maß einer Linie zeichnen
		/// </summary>
		public static void DrawMeasureLength(SketchDynamic sketch,
			Line2 measureLine, double distance, bool mirroring, Control control)
		{
			// Hat das Bunded eine Länge > 0 ?
			if (measureLine.Length < 0.00001)
				return;

			// Die Maßzahl geben wir um einen Betraw vom Schnitbild weg?      
			if (! mirroring)
				// recht Seite (vorne)
				measureLine = measureLine.CreateParallel(-distance);
			else
				// links Seite (hinten)
				measureLine = measureLine.CreateParallel( distance);

			SketchMeasureLength dimLength = new SketchMeasureLength(sketch, measureLine, 0);     
    
    		// control may be null; the overload without a control passes null.
    		sketch.AddPrimitive(dimLength, control);
		}
		public static void DrawMeasureLength(SketchDynamic sketch,
			Line2 measureLine, double distance, bool mirroring)
		{
			DrawMeasureLength(sketch, measureLine, distance, mirroring, null);
		}


		/// <summary>
		/// Das Maß einer Höhe zeichnen
		/// </summary>
		public static void DrawMeasureHeight(SketchDynamic sketch,
			Vector2 measurePoint, double distance, bool mirroring, MoveDirection move, Control control)
		{
			// The height line is vertical, from y = 0 up to measurePoint.y, offset by distance: to
			// the left of the point normally and to the right when mirrored.
			Line2 measureLine;
			SketchMeasureHeight dimHeight;

			// Die Maßzahl geben wir um einen Betraw vom Schnitbild weg?      
			if (! mirroring)
			{
				// recht Seite (vorne)

				// Linie definieren
				measureLine = new Line2(
					new Vector2(measurePoint.x - distance, 0),
					new Vector2(measurePoint.x - distance, measurePoint.y));

				dimHeight = new SketchMeasureHeight(sketch, measureLine, move);
			}
			else
			{
				// links Seite (hinten)

				if (move == MoveDirection.down)
					move = MoveDirection.up;
				else
					move = MoveDirection.down;

				// Linie definieren
				measureLine = new Line2(
					new Vector2(measurePoint.x + distance, 0),
					new Vector2(measurePoint.x + distance, measurePoint.y));

				dimHeight = new SketchMeasureHeight(sketch, measureLine, move);
			}

			// Detailed is set in both branches.
			dimHeight.Detailed = true;

			sketch.AddPrimitive(dimHeight, control);
		}
		public static void DrawMeasureHeight(SketchDynamic sketch,
			Vector2 measurePoint, double distance, bool mirroring, MoveDirection move)
		{
			DrawMeasureHeight(sketch, measurePoint, distance, mirroring, move, null);
		}


		/// <summary>
		/// Das Maß von einem Winkel
		/// </summary>
		public static void DrawMeasureAngel(SketchDynamic sketch,
			double pitch, double rot, Vector2 position, Control control)
		{
			SketchMeasureAngle dimAngle = new SketchMeasureAngle(sketch, position, pitch);

			// rot is given in radians and stored in degrees, while pitch is passed on unchanged.
			dimAngle.Rotation = Util.RadiansToDegrees(rot);

			sketch.AddPrimitive(dimAngle, control);
		}
		public static void DrawMeasureAngel(SketchDynamic sketch,
			double pitch, double rot, Vector2 position)
		{
			DrawMeasureAngel(sketch, pitch, rot, position, null);
		}


		/// <summary>
		/// Das gesuchte Object finden
		/// </summary>
		public static Poly2 FindPolygonInSketchBase(SketchDynamic sketch, object objTyp)
		{
			// Any exception is reported through Globals.ShowError, and null is returned.
			try
			{
				SketchItemList pitems = sketch.GetPrimitives();

				for (int i = 0; i < pitems.Count; i++)
				{
					SketchPolygon polyitem;
					polyitem = (pitems[i].Element) as SketchPolygon;

					if (polyitem != null)
					{
						Poly2 poly = polyitem.Polygon;

						// The first polygon in primitive order whose first point's Tag Equals
						// objTyp is returned; a polygon with no points or a null tag is skipped.
						if (poly.Points.Count > 0
							&& poly.Points[0].Tag != null
							&& poly.Points[0].Tag.Equals(objTyp))
							return poly;
						
					}
				}

				return null;
			}
			catch (Exception ex)
			{
				Globals.ShowError(ex);
				return null;
			}
		}

		
		/// <summary>
		/// Das gesuchte Object finden
		/// </summary>
		public static Poly2 FindPolygonInSketch(SketchDynamic sketch, Torvolio.CaltaRa.Elements.Roof.TemplatePurlin pur)
		{
			return FindPolygonInSketchBase(sketch, pur);
		}
		public static Poly2 FindPolygonInSketch(SketchDynamic sketch, Crease crease)
		{
			return FindPolygonInSketchBase(sketch, crease);
		}
		public static Poly2 FindPolygonInSketch(SketchDynamic sketch, ProjectionEdge edge)
		{
			return FindPolygonInSketchBase(sketch, edge);
		}
		public static Poly2 FindPolygonInSketch(SketchDynamic sketch, Battens batt, int battenIndex)
		{
			try
			{
				// An index outside 0 to NumBricks + 2 is reset to 0.
				if (battenIndex < 0 || battenIndex > batt.NumBricks + 2)
					battenIndex = 0;

				SketchItemList pitems = sketch.GetPrimitives();

				for (int i = 0; i < pitems.Count; i++)
				{
					SketchPolygon polyitem;
					polyitem = (pitems[i].Element) as SketchPolygon;

					if (polyitem != null)
					{
						Poly2 poly = polyitem.Polygon;

						// On a match, the primitive battenIndex places after the matched one is
						// taken, so index 0 yields the matched polygon itself. An index past the
						// end of the list throws and ends in the catch below.
						if (poly.Points.Count > 0
							&& poly.Points[0].Tag as Battens == batt)
						{
							polyitem = pitems[i+battenIndex].Element as SketchPolygon;

							if (polyitem != null)
								return polyitem.Polygon;
						}
					}
				}

				return null;
			}
			catch (Exception ex)
			{
				Globals.ShowError(ex);
				return null;
			}
		}
		public static Poly2 FindPolygonInSketch(SketchDynamic sketch, TiePiece tiepiece)
		{
			return FindPolygonInSketchBase(sketch, tiepiece);
		}


		/// <summary>
		/// Widths up to 8.0 give a factor of 1. Wider ones scale linearly, so a width of 12 gives
		/// 1.5.
		/// </summary>
		public static double GetMeasureFaktor(double dWidth)
		{
			if (dWidth > 8.0)
				return dWidth / 8.0;

			return 1.0;
		}
	}
}
