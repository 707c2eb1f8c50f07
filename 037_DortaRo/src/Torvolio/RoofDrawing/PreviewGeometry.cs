/*
 * Static helpers that build and place the geometry for the roof preview. Some shift or mirror x
 * coordinates in place, some build fixed symbol polygons (a marked line, an arrow, a double
 * arrow), and some add length, height and angle measures to a View2DPreviewCrtl. Others look up
 * the drawn polygon of a roof element by matching the Tag of the view's BasePoly objects. The
 * class holds no state, so each call depends only on its arguments and the view passed in.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.PlugIns.RoofConsEx.RoofProfile.Preview;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.DortaRo.V2D;

namespace Torvolio.RoofDrawing
{
	internal class PreviewGeometry
	{
		#region Static Public Methods
		/// <summary>
		/// Mirrors values for local horizontal axis Y
		/// </summary>
		/// <param name="mirroring"> Mirror is activated </param>
		/// <param name="dPos"> Position of Y-Axis </param>
		/// <param name="dValue"> Position </param>
		/// <returns> Mirrored Position value </returns>
		public static double MirroringHor(bool mirroring, double dPos, double dValue)
		{
			// Without mirroring, the value is offset by dPos; with mirroring, it is reflected
			// about dPos. For example, dPos 10 and value 3 give 13 unmirrored and 7 mirrored.
			if(!mirroring){
				return dValue + dPos;
			}else{
				return dPos - dValue;
			}
		}

		/// <summary>
		/// Mirrors x-Values of Poly2
		/// </summary>
		public static void MirroringHor(bool mirroring, double dPos, Poly2 poly){
			if(poly == null){
				return;
			}

			// Points are changed in place, so every holder of this polygon sees the new x values;
			// y is left as it is.
			foreach (Vector2 p in poly.Points)
			{
				p.x = MirroringHor(mirroring, dPos, p.x);
			}
		}

		/// <summary>
		/// Mirrors x-Values of Poly2
		/// </summary>
		public static void MirroringHor(bool mirroring, double dPos, Poly2List polys){
			if(polys == null){
				return;
			}

			// Each polygon in the list is handled in the same way, changing x in place; a null
			// polygon inside the list is not checked.
			foreach (Poly2 poly in polys)
			{
				foreach (Vector2 p in poly.Points)
				{
					p.x = MirroringHor(mirroring, dPos, p.x);
				}
			}
		}

		/// <summary>
		/// Mirrors x-Value of Vector2
		/// </summary>
		public static void MirroringHor(bool mirroring, double dPos, Vector2 point){
			if(point == null){
				return;
			}

			point.x = MirroringHor(mirroring, dPos, point.x);
		}

		/// <summary>
		/// Mirrors two x-Values of a Line2
		/// </summary>
		public static void MirroringHor(bool mirroring, double dPos, Line2 line){
			if(line == null){
				return;
			}

			// Unlike the other overloads, nothing is shifted by dPos when mirroring is false, so
			// the line keeps its coordinates.
			if(!mirroring){
				return;	// kein Spiegeln erforderlich
			}

			MirroringHor(true, dPos, line.p1);
			MirroringHor(true, dPos, line.p2);
		}

		/// <summary>
		/// Transforms only the x-y values of the Polygon
		/// </summary>
		public static void TransformPoly3(Matrix34 M, Poly2 p){
			Poly2 retVal = new Poly2();
			Vector3 temp;
			// Each point is raised to a Vector3, multiplied by M, and its x and y are copied back
			// into the same Vector2 object, so the polygon is changed in place.
			foreach (Vector2 v in p.Points) {
				temp = M.MultPoint(new Vector3(v));
				v.CopyValuesFrom(new Vector2(temp));
			}
		}

		/// <summary>
		/// Liniensignet für Sparrenkonstruktion erstellen
		/// </summary>
		public static Poly2 CreateDrillSideView(double length, double angle){
			// Builds a straight line from (0,0) to (0,length) with small marks of size 0.05 at
			// both ends. Each end goes out to a mark and back to the end point, so the closed
			// polygon retraces itself instead of enclosing an area. The shape is then rotated by
			// angle.
			Poly2 poly = new Poly2();
			double size = 0.05;

			poly.Points.Add(new Vector2(0.0, 0.0));
			poly.Points.Add(new Vector2(0.0, length));

			poly.Points.Add(new Vector2(-size, length + size));
			poly.Points.Add(new Vector2(0.0, length));

			poly.Points.Add(new Vector2(size, length + size));
			poly.Points.Add(new Vector2(0.0, length));

			poly.Points.Add(new Vector2(0.0, length + size));

			poly.Points.Add(new Vector2(0.0, 0.0));

			poly.Points.Add(new Vector2(-size, -size));
			poly.Points.Add(new Vector2(0.0, 0.0));

			poly.Points.Add(new Vector2(size, -size));
			poly.Points.Add(new Vector2(0.0, 0.0));

			poly.Points.Add(new Vector2(0.0, -size));

			poly.Closed = true;

			// rotation
			poly.Rotate(angle);

			return poly;
		}

		/// <summary>
		/// Returns an arrow by the dimension
		/// </summary>
		public static Poly2 CreateArrow(Vector2 center, double rotation, double distance, double size){
			try{
				double length = size;
				// The tip is at the origin, the head reaches back to 0.375*size, and the shaft is
				// 0.375*size wide and ends at x = size. For example, with size 2 the head is 0.75
				// deep and the shaft runs from y -0.375 to 0.375.
				double lengthB = 0.375 * size;

				Poly2 retVal = new Poly2();

				retVal.Points.Add(new Vector2(0.0, 0.0));
				retVal.Points.Add(new Vector2(lengthB, lengthB));
				retVal.Points.Add(new Vector2(lengthB, 0.5*lengthB));
				retVal.Points.Add(new Vector2(length, 0.5*lengthB));
				retVal.Points.Add(new Vector2(length, -0.5*lengthB));
				retVal.Points.Add(new Vector2(lengthB, -0.5*lengthB));
				retVal.Points.Add(new Vector2(lengthB, -lengthB));
				retVal.Closed = true;

				// Combines a shift of distance along x, a z rotation built from the cosine and
				// sine of -rotation, and a shift to center.
				Matrix4 mat = Matrix4.Translation(distance, 0.0, 0.0) * Matrix4.RotationZ(Math.Cos(-rotation), Math.Sin(-rotation)) * Matrix4.Translation(center.x, center.y, 0.0);

				retVal.Transform(mat);

				return retVal;
			}catch{
				return new Poly2();
			}
		}

		/// <summary>
		/// Gets a new instance of a Double-Arrow
		/// </summary>
		/// <param name="center">Center of arrow</param>
		/// <returns>Double-Arrow</returns>
		public static Poly2 CreateDoubleArrow(Vector2 center)
		{
			// The default rotation is -π/2.
			return CreateDoubleArrow(center, -Math.PI/2);
		}

		/// <summary>
		/// Gets a new instance of a Double-Arrow
		/// </summary>
		/// <param name="center">Center of arrow</param>
		/// <param name="rotation">Rotation</param>
		/// <returns>Double-Arrow</returns>
		public static Poly2 CreateDoubleArrow(Vector2 center, double rotation)
		{
			Poly2 result = new Poly2();

			// Fixed size, independent of any scale: tips at y ±1.25, heads 0.5 wide starting at
			// ±0.5, and a shaft 0.2 wide.
			result.Points.Add(new Vector2(0, -1.25));
			result.Points.Add(new Vector2(-.25,-.5));
			result.Points.Add(new Vector2(-.1,-.5));
			result.Points.Add(new Vector2(-.1,0.5));
			result.Points.Add(new Vector2(-.25,0.5));
			result.Points.Add(new Vector2(0,1.25));
			result.Points.Add(new Vector2(0.25,0.5));
			result.Points.Add(new Vector2(0.1,0.5));
			result.Points.Add(new Vector2(0.1,-0.5));
			result.Points.Add(new Vector2(0.25,-0.5));

			result.Closed = true;

			Matrix4 mat = Matrix4.RotationZ(Math.Cos(-rotation), Math.Sin(-rotation)) * Matrix4.Translation(center.x, center.y, 0);

			result.Transform(mat);

			return result;
		}

		public static void DrawMeasureLength(View2DPreviewCrtl preView, Line2 measureLine, double distance, bool mirroring, System.Windows.Forms.Control control)
		{
			// Lines shorter than 10E-6 (1e-5) add no measure.
			if(measureLine.Length < 10E-6){
				return;
			}

			// The side of the offset follows mirroring: -distance unmirrored, +distance mirrored.
			if(!mirroring){
				measureLine = measureLine.CreateParallel(-distance);
			}else{
				measureLine = measureLine.CreateParallel(distance);
			}
			
			preView.AddMeasure(measureLine, distance, control);
		}
		public static void DrawMeasureLength(View2DPreviewCrtl preView, Line2 measureLine, double distance, bool mirroring)
		{
			DrawMeasureLength(preView, measureLine, distance, mirroring, null);
		}

		public static void DrawMeasureHeight(View2DPreviewCrtl preview, Vector2 measurePoint, double moveX, bool toTop, bool mirroring, eMoveDirection move)
		{
			DrawMeasureHeight(preview, measurePoint, moveX, toTop, mirroring, move, null);
		}
		public static void DrawMeasureHeight(View2DPreviewCrtl preview, Vector2 measurePoint, double moveX, bool toTop, bool mirroring, eMoveDirection move, System.Windows.Forms.Control control)
		{
			// The height is the size of moveX, made negative when the measure points down.
			double dHeight = Math.Abs(moveX);
			if(!toTop)
				dHeight = -dHeight;

			moveX = Math.Abs(moveX);
			Line2 measureHeight;

			// Unmirrored, the end point moves left by |moveX|, or right when move is Right, and by
			// dHeight in y. For example, moveX -2, toTop false and Right end at (x+2, y-2).
			// Mirrored, the end moves right by |moveX| at the same y and the direction is swapped.
			if(!mirroring){
				if(move == eMoveDirection.Right)
					moveX = -moveX;

				measureHeight = new Line2(new Vector2(measurePoint.x, measurePoint.y), new Vector2(measurePoint.x - moveX, measurePoint.y + dHeight));
			}else{
				if(move == eMoveDirection.Left) 
				{
					move = eMoveDirection.Right;
				}else{
					move = eMoveDirection.Left;
				}

				measureHeight = new Line2(new Vector2(measurePoint.x, measurePoint.y), new Vector2(measurePoint.x + moveX, measurePoint.y));
			}
			// The side flag is true for every direction except Left, after the mirrored swap.
			preview.AddMeasureHeight(measureHeight, !(move == eMoveDirection.Left), measurePoint.y, control);
		}
		public static void DrawMeasureAngle(View2DPreviewCrtl sketch, double pitch, bool mirrow, Vector2 position, System.Windows.Forms.Control control)
		{
			sketch.AddMeasureAngle(pitch, position, mirrow, control);
		}
		public static void DrawMeasureAngle(View2DPreviewCrtl sketch, double pitch, bool mirrow, Vector2 position)
		{
			DrawMeasureAngle(sketch, pitch, mirrow, position, null);
		}

		public static Poly2 FindPolygonInPreviewBase(View2DPreviewCrtl sketch, object objTyp)
		{
			try
			{
				// Returns the polygon of the first BasePoly, in list order, whose Tag equals
				// objTyp. The view's ViewMan is cast to ViewMan2D for the conversion, and the tag
				// is copied onto the result.
				foreach (BaseObject bobj in sketch.BaseObjectList)
				{
					if (bobj is BasePoly)
						if (bobj.Tag != null && bobj.Tag.Equals(objTyp))
						{
							Poly2 poly = (bobj as BasePoly).GetPoly2D(sketch.ViewMan as ViewMan2D);
							poly.Tag = bobj.Tag;

							return poly;
						}
				}

				return null;
			}
			catch (Exception ex)
			{
				// Any exception is logged with its stack trace, and null is returned as for no
				// match.
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		public static Poly2 FindPolygonInPreview(View2DPreviewCrtl sketch, TemplatePurlin pur)
		{
			return FindPolygonInPreviewBase(sketch, pur);
		}

		public static Poly2 FindPolygonInPreview(View2DPreviewCrtl sketch, Crease crease)
		{
			return FindPolygonInPreviewBase(sketch, crease);
		}

		public static Poly2 FindPolygonInPreview(View2DPreviewCrtl sketch, ProjectionEdge edge)
		{
			return FindPolygonInPreviewBase(sketch, edge);
		}

		public static Poly2 FindPolygonInPreview(View2DPreviewCrtl sketch, Battens batt, int battenIndex)
		{
			try
			{
				// Indices below 0 or above NumBricks+2 fall back to the first batten polygon.
				if (battenIndex < 0 || battenIndex > (batt.NumBricks + 2))
					battenIndex = 0;

				int curBatten = 0;

				// BasePolys tagged with this batt are counted in list order, and the one at
				// battenIndex is returned. For example, index 2 gives the third tagged polygon. If
				// that polygon is null or empty, the count has already passed it, so null is
				// returned.
				foreach (BaseObject bobj in sketch.BaseObjectList)
				{
					if (bobj is BasePoly)
						if (bobj.Tag as Battens == batt)
						{
							if (battenIndex == curBatten)
							{
								Poly2 poly = (bobj as BasePoly).GetPoly2D(sketch.ViewMan as ViewMan2D);

								if (poly != null && poly.Points.Count > 0)
									return poly;
							}
							curBatten++;
						}
				}

				return null;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		public static Poly2 FindPolygonInPreview(View2DPreviewCrtl sketch, TiePiece tiepiece)
		{
			return FindPolygonInPreviewBase(sketch, tiepiece);
		}

		public static double GetMeasureFaktor(double dWidth)
		{
			// Widths up to 8 use a factor of 1; wider ones scale in proportion, so 12 gives 1.5.
			if(dWidth > 8.0)
				return dWidth / 8.0;
			else
				return 1;
		}
		#endregion
		#region Static Private Methods
		#endregion
	}
}
