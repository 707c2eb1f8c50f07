/*
 * Shows a live preview of an outer wall while its path is entered with the outer wall tool. Update
 * turns the tool's entered points and the current point into path segments, lets the 3D view map
 * add points along them to build DrawPoly, and sweeps the wall's cross-section along that polyline
 * to get face polygons. Draw renders each segment as a wireframe box in 2D, checks whether the
 * start point lies within one wall width of an existing outer wall, draws dimension lines and
 * writes the current side length back to the tool. Draw3D shows the DrawPoly and faces from the
 * most recent Update.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Torvolio.PlugIns.Terrain.PathConstruction
{
	public class OuterWallCursor : CursorPolygon
	{
		/// <summary>
		/// Reads OuterWallProperties from the property list and keeps its face outline as a 2D
		/// cross-section; a face is created first when the properties have none, so an outline
		/// exists before any sweep.
		/// </summary>
		public OuterWallCursor(Tool tool, BasePropertiesCollList propsList)
			: base(tool, true)
		{
			_paths = new List<Line3>();
			_measureFont = new Font("Arial", 10.0F);
			var outerWallProps = (propsList.GetTypedObject(typeof(OuterWallProperties)) as OuterWallProperties);
			if (outerWallProps.Face == null)
			{
				outerWallProps.CreateFace(true);
			}
			_outerWallOriginPoly = outerWallProps?.Face.GetPoly2(true);
		}

		/// <summary>
		/// Returns the live list itself, which Update clears and refills on each call that gets
		/// past its guards.
		/// </summary>
		public List<Line3> Paths
		{
			get { return _paths; }
		}

		/// <summary>
		/// The tool's polyline followed by the points the 3D view map produces for each segment,
		/// cleaned of duplicates and redundant points; set only by Update and cloned by Draw3D.
		/// </summary>
		internal Poly3 DrawPoly { get; private set; }

		internal ISceneNode VisuObject => visuObject;

		/// <summary>
		/// Faces are reset before the guards, so an early return leaves an empty face list while
		/// _paths and DrawPoly keep their previous values.
		/// </summary>
		public void Update(ViewMap3D viewMap3D)
		{
			_outerWallFaces = null;
			_outerWallFaces = new Poly3ExList();
			var outerWallTool = tool as OuterWallTool;
			if (outerWallTool == null) return;
			// Nothing is built without points or while the cursor still sits on the first point,
			// where the first segment would have zero length.
			if (outerWallTool.Poly == null || outerWallTool.Poly.PointCount == 0 || outerWallTool.Poly.Points[0].NearEqual(outerWallTool.CurrentPoint)) return;
			_paths.Clear();
			var wallFaces = new Poly3(outerWallTool.Poly);
			DrawPoly = new Poly3(outerWallTool.Poly);
			// One segment per entered point: point i to i+1, and the last point to CurrentPoint,
			// so points A and B with cursor C give the paths A–B and B–C.
			for (int i = 0; i < outerWallTool.Poly.Points.Count; i++)
			{
				if (i < outerWallTool.Poly.Points.Count - 1)
				{
					_paths.Add(new Line3(outerWallTool.Poly.Points[i], outerWallTool.Poly.Points[i + 1]));
				}
				else
				{
					_paths.Add(new Line3(outerWallTool.Poly.Points[i], outerWallTool.CurrentPoint));
				}
			}


			foreach (var p in _paths)
			{
				// Each result replaces wallFaces; only its points are kept, appended to DrawPoly
				// after the tool's own points.
				wallFaces = ViewMap3D.CreateSegments(viewMap3D, p, outerWallTool.Document, 0.5, null, true, new SceneNodeList {outerWallTool.VisuObject }, true, false, true);
				DrawPoly.Points.AddRange(wallFaces.Points);
			}
			// Edges and side planes below come from the cleaned polyline, so repeated or collinear
			// points do not yield zero-length edges or degenerate planes.
			DrawPoly.RemoveDuplicates();
			DrawPoly.RemoveUnnecessaryPoints();
			var sideFaces = new BaseList<Plane>();
			var lines = DrawPoly.GetEdges();
			// One plane per edge, through both edge ends and the end of a copy offset by 0.2 whose
			// heights are set back to the edge's, so the third point differs from the edge only in
			// plan.
			for (int i = 0; i < lines.Count; i++)
			{
				var edge = lines[i];
				var edgeUp = edge.CreateParallel3D(0.2);
				edgeUp.p1.z = edge.p1.z;
				edgeUp.p2.z = edge.p2.z;
				sideFaces.Add(new Plane(edge.p1, edge.p2, edgeUp.p2));
			}
			for (int i = 0; i < _paths.Count; i++)
			{
				// Stops at the last point pair DrawPoly can supply, so fewer passes run than there
				// are paths when cleaning removed points.
				if (DrawPoly.PointCount < i + 2) break;
				var sp = new Poly3();
				sp.Points.Add(new Vector3(DrawPoly.Points[i]));
				sp.Points.Add(new Vector3(DrawPoly.Points[i + 1]));
				var sln = new Solid {IgnoreIntegrity = true};
				// The cross-section is read from the tool's current properties on each pass rather
				// than from the outline kept at construction.
				var outerWallOrigin = new Poly2(((OuterWallProperties)((OuterWallTool)tool).Properties.GetTypedObject(typeof(OuterWallProperties)))
						.Face.GetPoly2(true));

				// Sweeps the cross-section along the whole DrawPoly, bounded by the side planes,
				// then raises it by half the wall height, e.g. height 2.5 lifts it by 1.25.
				sln.Sweep(outerWallOrigin, DrawPoly, sideFaces, 0, 0, 0, 0);
				sln.Translate(0, 0, outerWallTool.OuterWallProps.Height / 2.0);
				
				if (i > 0)
				{
					var last = new Line3(sp.Points[0], sp.Points[1]);
					if (last.Length > 0)
					{
						last.Extend(1, 0);
						sp = new Poly3();
						sp.Points.Add(last.p2);
						sp.Points.Add(last.p1);
						var lastSln = new Solid();
						lastSln.Sweep(new Poly3(_outerWallOriginPoly), sp, 0, 0, 0, 0);
						sp = new Poly3();
						sp.Points.Add(new Vector3(_paths[i - 1].p1));
						sp.Points.Add(new Vector3(_paths[i - 1].p2));
						last.p1.CopyValuesFrom(sp.FirstPoint);
						last.p2.CopyValuesFrom(sp.LastPoint);

						// If the previous segment has zero length, the joint handling below is
						// skipped.
						if (last.Length >= 0.00001)
						{
							var xy = last.Length;
							last.Extend(0, 1);
							sp = new Poly3();
							sp.Points.Add(last.p1);
							sp.Points.Add(last.p2);
							var sln2 = new Solid();
							SolidCollList plns = new SolidCollList();
							plns.Add(lastSln);
							plns.Add(sln2);
							lastSln.Intersection(new Solid(sln2));
						}
					}
				}

			// The body spans the whole path, so its faces are added once, with the first segment.
			if (i == 0)
				_outerWallFaces.AddRange(sln.FacesPolys());
            }
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			OuterWallTool outerWallTool = this.Tool as OuterWallTool;
			if (outerWallTool == null) return;
			ViewMap2D viewMap2D = viewMap as ViewMap2D;
			if (outerWallTool.Poly.PointCount <= 0) return;

			// Each side sits half the width from the segment, so the drawn box is exactly Width
			// wide; Width 0.3 gives 0.15 on each side.
			double outerWallOffset = outerWallTool.OuterWallProps.Width / 2.0;
			// The box floor follows the cursor's height.
			double wallFaceFloorLevel = point.z;
			double wallFaceHeight = outerWallTool.OuterWallProps.Height;


			// Allow changing current vector during input, it is easiest to change it here
			if (outerWallTool.StartPoint != null)
			{
				_p1 = new Vector3(outerWallTool.StartPoint);
				_p2 = new Vector3(point);
			}
			// Stops when the start point and the cursor coincide.
			if (_p1.NearEqual(_p2)) return;
			Vector2 p12d = null;
			Vector2 p13d = null;
			Vector2 p22d = null;
			Vector2 p23d = null;

			base.Lines3D.Clear();
			for (int i = 0; i < outerWallTool.Poly.Points.Count; i++)
			{
				Vector2 v1 = new Vector2(outerWallTool.Poly.Points[i]);
				Vector2 v2 = new Vector2(i < outerWallTool.Poly.Points.Count - 1 ? outerWallTool.Poly.Points[i + 1] : outerWallTool.CurrentPoint);
				// Left and Right shift the segment by half the width to opposite sides, so the
				// entered line becomes one face of the wall; Axis keeps it as the centre line.
				switch (outerWallTool.Mode)
				{
					case OuterWallTool.InputMode.Left:
						Vector2 leftPerp = v2.Subtracted(v1).Normalized().PerpendicularedRight();
						v1.AddToPoint(outerWallOffset, leftPerp);
						v2.AddToPoint(outerWallOffset, leftPerp);
						break;
					case OuterWallTool.InputMode.Right:
						Vector2 rightPerp = v2.Subtracted(v1).Normalized().Perpendiculared();
						v1.AddToPoint(outerWallOffset, rightPerp);
						v2.AddToPoint(outerWallOffset, rightPerp);
						break;
					case OuterWallTool.InputMode.Axis:
						break;
				}
				// _p1 and _p2 take the shifted plan coordinates and keep their heights.
				_p1.x = v1.x;
				_p1.y = v1.y;
				_p2.x = v2.x;
				_p2.y = v2.y;


				Vector2 diff = v2.SubtractNormalized(v1);
				Vector2 perpVector = diff.Perpendiculared();
				Vector2 perpVectorRight = diff.PerpendicularedRight();
				// p12d and p22d lie on one side of the segment, p13d and p23d on the other; the
				// digit after p is 1 at the start point and 2 at the end.
				p12d = v1.AddedToPoint(outerWallOffset, perpVector);
				p13d = v1.AddedToPoint(outerWallOffset, perpVectorRight);
				p22d = v2.AddedToPoint(outerWallOffset, perpVector);
				p23d = v2.AddedToPoint(outerWallOffset, perpVectorRight);

				Poly3 poly = new Poly3();

				// Six quads per segment: start cap, the p13d–p23d side, end cap, the p12d–p22d
				// side, bottom and top, forming a closed wireframe box.
				poly.Points.Add(new Vector3(p13d.x, p13d.y, wallFaceFloorLevel));
				poly.Points.Add(new Vector3(p13d.x, p13d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p12d.x, p12d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p12d.x, p12d.y, wallFaceFloorLevel));
				this.Lines3DAddPoly(poly);

				poly = new Poly3();
				poly.Points.Add(new Vector3(p23d.x, p23d.y, wallFaceFloorLevel));
				poly.Points.Add(new Vector3(p23d.x, p23d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p13d.x, p13d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p13d.x, p13d.y, wallFaceFloorLevel));
				this.Lines3DAddPoly(poly);

				poly = new Poly3();
				poly.Points.Add(new Vector3(p22d.x, p22d.y, wallFaceFloorLevel));
				poly.Points.Add(new Vector3(p22d.x, p22d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p23d.x, p23d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p23d.x, p23d.y, wallFaceFloorLevel));
				this.Lines3DAddPoly(poly);

				poly = new Poly3();
				poly.Points.Add(new Vector3(p12d.x, p12d.y, wallFaceFloorLevel));
				poly.Points.Add(new Vector3(p12d.x, p12d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p22d.x, p22d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p22d.x, p22d.y, wallFaceFloorLevel));
				this.Lines3DAddPoly(poly);

				poly = new Poly3();
				poly.Points.Add(new Vector3(p13d.x, p13d.y, wallFaceFloorLevel));
				poly.Points.Add(new Vector3(p12d.x, p12d.y, wallFaceFloorLevel));
				poly.Points.Add(new Vector3(p22d.x, p22d.y, wallFaceFloorLevel));
				poly.Points.Add(new Vector3(p23d.x, p23d.y, wallFaceFloorLevel));

				this.Lines3DAddPoly(poly);

				poly = new Poly3();
				poly.Points.Add(new Vector3(p13d.x, p13d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p23d.x, p23d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p22d.x, p22d.y, wallFaceFloorLevel + wallFaceHeight));
				poly.Points.Add(new Vector3(p12d.x, p12d.y, wallFaceFloorLevel + wallFaceHeight));
				this.Lines3DAddPoly(poly);
			}

			// The lines collected for all segments are drawn in one call.
			this.DrawLines3D(graphics, viewMap, tool.ToggleOffset);

			// Check for overlapping walls
			Line2 innerLine = new Line2(p13d, p23d);
			// After the loop the corner points hold the last segment only, so both side lines and
			// the dimensions below refer to the segment being entered.
			Line2 outerLine = new Line2(p12d, p22d);
			double d = double.MaxValue;
			bool isOverlappingWall = false;
			// Only walls on the tool's foil are checked; AffectedWall starts as the first of them
			// and is cleared below if no overlap is found.
			var outerWalls = outerWallTool.Document.FindBaseObjectsByType<OuterWall>(false, outerWallTool.Foil);
			if (outerWalls.Count > 0)
			{
				outerWallTool.AffectedWall = outerWalls[0];
				foreach (OuterWall t in outerWalls)
				{
					if (isOverlappingWall) break;
					Poly2 poly = t.GetPoly2D(viewMap2D?.ViewMan2D);
					if (poly == null) continue;
					poly.RemoveUnnecessaryPoints();
					poly.RemoveDuplicates();
					var edges = poly.GetEdges();

					foreach (Line2 line2 in edges)
					{
						Vector2 p = new Vector2(outerWallTool.StartPoint);
						// Zero-length edges are skipped, as they give no meaningful distance.
						if (Util.Abs(line2.Length) < 0.00001) continue;
						var dp = p.GetDistanceTo(line2);
						// An overlap is a start point closer to an edge than the full wall width
						// plus a small tolerance; with width 0.3, a distance of 0.25 counts and
						// 0.31 does not.
						if (dp < outerWallTool.OuterWallProps.Width + 0.00001)
						{
							d = dp;
							outerWallTool.AffectedWall = t;
							isOverlappingWall = true;
							break;
						}
						if (isOverlappingWall)
						{
							break;
						}
					}
					isOverlappingWall = d < outerWallTool.OuterWallProps.Width + 0.00001;
				}
			}
			if (!isOverlappingWall)
			{
				outerWallTool.AffectedWall = null;
			}

			var dPen = new Pen(Color.DarkViolet);
			// The outer dimension is drawn only when its length differs from the inner one, so a
			// segment with equal sides gets a single dimension.
			if (outerLine.Length > 0.00001 && Util.Abs(outerLine.Length - innerLine.Length) > 0.00001)
			{
				Line3 outerEdge = new Line3(outerLine);
				// Fifteen pixels converted to world units keep a constant gap on screen, e.g. 0.02
				// units per pixel gives 0.3; the negative sign places it opposite the inner
				// dimension.
				outerEdge = outerEdge.CreateParallel(-viewMap2D.GetDistancePerPixel()*15);
				dPen.Width = 2;
				Point p1 = ((IViewMap) viewMap).WCtoDC(outerEdge.p1);
				Point p2 = ((IViewMap) viewMap).WCtoDC(outerEdge.p2);
				graphics.DrawLine(dPen, p1, p2);
				base.DrawArrows2D(viewMap2D, graphics, outerEdge, Brushes.DarkViolet, 12, true, true);
				DrawMeasureText(viewMap2D, graphics, outerEdge, _measureFont, Brushes.DarkViolet, false, true);
			}
			if (innerLine.Length > 0.00001)
			{
				Line3 innerEdge = new Line3(innerLine.CreateParallel(viewMap2D.GetDistancePerPixel()*15));
				Point p1 = ((IViewMap) viewMap).WCtoDC(innerEdge.p1);
				Point p2 = ((IViewMap) viewMap).WCtoDC(innerEdge.p2);
				graphics.DrawLine(dPen, p1, p2);
				base.DrawArrows2D(viewMap2D, graphics, innerEdge, Brushes.DarkViolet, 12, true, false);
				DrawMeasureText(viewMap2D, graphics, innerEdge, _measureFont, Brushes.DarkViolet, false, false);
			}
			dPen.Dispose();

			// The side length handed to the tool is that of the side under the cursor, otherwise
			// the plain current distance, rounded to six decimals.
			if (outerLine.Contains(new Vector2(point)))
			{
				outerWallTool.CurrentWallSideLength = outerLine.Length;
			}
			else if (innerLine.Contains(new Vector2(point)))
			{
				outerWallTool.CurrentWallSideLength = innerLine.Length;
			}
			else
			{
				outerWallTool.CurrentWallSideLength = outerWallTool.CurrentDistance;
            }
			outerWallTool.CurrentWallSideLength = Util.Round(outerWallTool.CurrentWallSideLength,6);
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			var viewMap3D = viewMap as ViewMap3D;
			if (viewMap3D == null) return;

			if (visuObject == null)
				return;

			// The previous preview is cleared before the crosswire flag check, so without that
			// flag nothing of it remains.
			visuObject.Lines3D.Clear();
			visuObject.Lines3D.Clear();
			visuObject.RemoveChildren();
			visuFaces.ClearGeometry();
			visuFaces.RemoveChildren();

			if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.Crosswire))
				return;

			this.DrawCrosswire3D(point, null);

			OuterWallTool outerWallTool = this.tool as OuterWallTool;
			// Uses the same guard as Update: at least one point and a cursor away from the first
			// point.
			if (outerWallTool != null && outerWallTool.Poly.PointCount > 0 && !outerWallTool.Poly.Points[0].NearEqual(point))
			{
				Poly3 poly = (Poly3)DrawPoly.Clone();
				// The cursor becomes the closing point unless it already is the last one.
				if (!poly.LastPoint.NearEqual(point)) poly.Points.Add(point);

				Vector3 polyNormal = null;
				if (poly.PointCount >= 3)
				{
					Plane polyPlane = poly.GetPolygonPlane();
					if (polyPlane != null)
					{
						polyNormal = polyPlane.Normal;
						// The normal is flipped when it points along the camera direction so the
						// polygon faces the viewer; with fewer than three points or no plane,
						// unitZ is used.
						if (viewMap3D.Camera.Direction.DotProduct(polyNormal) > 0)
							polyNormal.Invert();
					}
				}
				poly.RemoveDuplicates();
				base.DrawPolygon3D(poly, polyNormal ?? Vector3.unitZ);
			}

			// Wall faces are shown translucent green.
			visuFaces.Material.Transparency = 0.6;
			visuFaces.Material.BaseColor = new Torvolio.CyVisu.Color4(Color.Green);

			if (_outerWallFaces != null)
			{
				Lines3DAddPolys(_outerWallFaces);
				visuFaces.AddPolygons(_outerWallFaces);
			}

			// visuFaces is attached on every call, even when there are no faces.
			visuObject.AddChild(visuFaces);
			viewMap3D.AddVisuObject(visuObject);

		}

		/// <summary>
		/// Moves l1's start point onto its intersection with l2 when Intersection2 is set; l1's end
		/// and l2 stay as they are.
		/// </summary>
		private void TrimToIntersection(Line2 l1, Line2 l2)
		{
			var result = l1.Intersection(l2);
			if (result.Intersection2 != null)
			{
				l1.p1.CopyValuesFrom(result.Intersection2);
			}
		}

		// Line segments of the input path
		List<Line3> _paths = null;

		/// <summary>
		/// Cross-section outline taken from the properties at construction; Update sweeps it along
		/// the joint at each segment after the first.
		/// </summary>
		Poly2 _outerWallOriginPoly;
		// A list of polys that display the outer wall faces
		Poly3ExList _outerWallFaces = null;

		Font _measureFont;
		/// <summary>
		/// Preview start and end; Draw sets them from StartPoint and the cursor, then overwrites
		/// their plan coordinates per segment.
		/// </summary>
		Vector3 _p1;
		Vector3 _p2;
	}
}
