/*
 * Draws the 3D preview for the section-view tool in a 3D view. Draw3D reads the tool's progress:
 * with one point placed it previews the line from start to target, and with two points it also
 * measures how far the current point lies from that line. LocalDrawSectionViewLine works in the
 * tool's reference-plane coordinates and draws the result back in world space. The result is
 * triangle markers at both ends, the line itself, a blue outline around it and, for a nonzero
 * depth, a second offset outline joined to the first. The nested Cursor class supplies the unit
 * triangle used for the markers.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

using Brivelin.CyCore;
using Brivelin.CyCore.Tools;

using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo3D;

using Brivelin.CyPlugIn;

using Brivelin.CyVisu;

using Brivelin.PlugIns.PsiTherm3D.Sections2D;

using DortaRo.Common.Tools;

namespace Brivelin.PlugIns.PsiTherm3D.Views
{
	public class SectionViewCursor3D : Cursor3dUniversal 
	{
		SectionViewCursor3D.Cursor cursor=new Cursor();


		public SectionViewCursor3D(Tool tool) : base(tool)
		{

		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw(graphics, viewMap, point);   
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw3D(viewMap, point);

			if (!(viewMap is ViewMap3D))
				return;

			if (visuObject == null)
				return;

			SectionViewTool3D tool = Tool as SectionViewTool3D;
			if (tool == null)
				return;


			if (tool.Count == 1)
			{
				double pixel = tool.GetWorldSnapRadiusOnPlane(tool.Referenceplane);
				LocalDrawSectionViewLine(tool, viewMap, tool.StartPoint, tool.TargetPoint, pixel, 0);



			}
			else if (tool.Count == 2)
			{
				double pixel = tool.GetWorldSnapRadiusOnPlane(tool.Referenceplane);
				// World-space normal of the reference plane, used to find the in-plane direction
				// perpendicular to the section line.
				Vector3 z = tool.ReferenceplaneMatrix.MultNormal(new Vector3(0, 0, 1));

				var P1 = tool.Poly.Points[0];
				var P2 = tool.Poly.Points[1];
				double l = P1.GetDistanceTo(P2);
				if (l > 0.0001)
				{
					// With P1=(0,0,0), P2=(2,0,0) and z=(0,0,1): u=(1,0,0) and v=(0,1,0), so a
					// current point (1,0.3,0) gives width 0.3 as the depth of the section box.
					var u = (P2 - P1) / l;
					var v = Vector3.CrossProduct(z, u);
					PlanePN plane = new PlanePN(P1, v);
					var width = plane.DistanceToPoint(tool.CurrentPoint);

					LocalDrawSectionViewLine(tool, viewMap, P1, P2, pixel, width);

				}

			}

		}


		void LocalDrawSectionViewLine(SectionViewTool3D tool, IViewMapGeo viewMap, Vector3 p1, Vector3 p2, double pixel, double dh)
		{
			try
			{
				// Both points are mapped into the reference plane's local frame and flattened to
				// z=0; lines shorter than 0.1 there are not drawn.
				Vector3 P1 = tool.ReferenceplaneMatrixInvers.MultPoint(p1);
				Vector3 P2 = tool.ReferenceplaneMatrixInvers.MultPoint(p2);

				P1.z = P2.z = 0;
				Vector3 u = P2 - P1;
				if (u.Length < 0.1)
					return;

				float width = 2;




				// Marker size follows the view scale but is capped: a pixel of 0.02 gives 0.1, and
				// a pixel of 0.2 gives 0.5.
				double width2 = Math.Min(5 * pixel, 0.5);

				////// cursor startpoint
				Matrix34 m = Matrix34.FromTwoPoints(P1, P2);
				// The product scales the unit triangle to width2, shifts it by half its width,
				// orients it along P1→P2, moves it to P1 and maps it back to world space.
				Matrix34 cross = Matrix34.Scaling(width2, width2, width2) * Matrix34.Translation(-width2 * 0.5, 0, 0) * m * Matrix34.Translation(P1.x, P1.y, P1.z) * tool.ReferenceplaneMatrix;
				base.Add3DLines(cursor.Lines1(cross), width, false, true, System.Drawing.Color.Black);

				if (u.Length > 0.1 * width2)
				{
					cross = Matrix34.Scaling(width2, width2, width2) * Matrix34.Translation(-width2 * 0.5, 0, 0) * m * Matrix34.Translation(P2.x, P2.y, P2.z) * tool.ReferenceplaneMatrix;
					base.Add3DLines(cursor.Lines1(cross), width, false, true, System.Drawing.Color.Black);
				}



				Vector3 wp1 = tool.ReferenceplaneMatrix.MultPoint(P1);
				Vector3 wp2 = tool.ReferenceplaneMatrix.MultPoint(P2);


				// The line is lengthened by half a marker at each end, so it reaches past the
				// markers.
				Vector3 v = Vector3.Normalize(wp2 - wp1) * (0.5) * width2;



				Add3DLine(wp1 - v, wp2 + v, 2, new Brivelin.CyVisu.Color4(System.Drawing.Color.Black));



				// The rectangle spans, in the frame of sm, x from -width2/2 to length2-width2/2
				// and ±length2/2 on the other axis; for a length of 2 and width2 of 0.1, x runs
				// from -0.05 to 2.05.
				double length2 = u.Length + width2;

				Matrix34 sm = m * Matrix34.Translation(P1.x, P1.y, P1.z) * tool.ReferenceplaneMatrix;
				double z = 0;
				Poly3 poly1 = new Poly3();
				{
					int i1 = poly1.Points.Add(sm.MultPoint(-0.5 * width2, z, -0.5 * length2));
					int i2 = poly1.Points.Add(sm.MultPoint(-0.5 * width2 + length2, z, -0.5 * length2));
					int i3 = poly1.Points.Add(sm.MultPoint(-0.5 * width2 + length2, z, 0.5 * length2));
					int i4 = poly1.Points.Add(sm.MultPoint(-0.5 * width2, z, 0.5 * length2));
					// The first corner is repeated to close the outline.
					int i5 = poly1.Points.Add(sm.MultPoint(-0.5 * width2, z, -0.5 * length2));

					LocalDrawPolygon3D(poly1, new Color4(Color.Blue), 2, true, true, true);
				}

				// A depth above 0.001 adds a copy of the rectangle offset by dh, plus edges
				// joining corresponding corners, the repeated closing corner included.
				if (Math.Abs(dh) > 0.001)
				{
					z = dh;

					Poly3 poly = new Poly3();

					int i1 = poly.Points.Add(sm.MultPoint(-0.5 * width2, z, -0.5 * length2));
					int i2 = poly.Points.Add(sm.MultPoint(-0.5 * width2 + length2, z, -0.5 * length2));
					int i3 = poly.Points.Add(sm.MultPoint(-0.5 * width2 + length2, z, 0.5 * length2));
					int i4 = poly.Points.Add(sm.MultPoint(-0.5 * width2, z, 0.5 * length2));
					int i5 = poly.Points.Add(sm.MultPoint(-0.5 * width2, z, -0.5 * length2));

					var color = new Color4(Color.Blue);

					LocalDrawPolygon3D(poly, color, width, true, true, false);

					for (int i = 0; i < poly1.Points.Count; i++)
					{
						Add3DLine(poly1.Points[i], poly.Points[i], width, color);
					}
				}


			}
			catch
			{

			}

		}


		/// <summary>
		/// Marker geometry: a triangle on a base of R=1 at y=0.1 with its apex 0.5 higher, at (0.5,
		/// 0.6, 0).
		/// </summary>
		internal class Cursor
		{

			List<Vector3> cur3 = new List<Vector3>();

			double R = 1;
			double tooth_height = 0.5;

			public Cursor()
			{
				Init();
			}

			void Init()
			{
				R = 1;
				tooth_height = 0.5;
				double r = R;
				double h = tooth_height;

				double a = 0;

				double z = 0;
				double y = 0.1;
				cur3.Add(new Vector3(
						a,
						y,
						z));

				cur3.Add(new Vector3(
							a + r,
							y,
							z));

				cur3.Add(new Vector3(
						a + 0.5 * r,
						y + h,
						z));

			}

			static Line3[] Lines(Matrix34 T, List<Vector3> cur)
			{
				Line3[] lines = new Line3[cur.Count];

				for (int i = 0; i < cur.Count; i++)
				{
					// The index wraps modulo the point count, so three points give three segments
					// that close the triangle.
					lines[i] = new Line3(T.MultPoint(cur[i]), T.MultPoint(cur[(i + 1) % cur.Count]));
				}

				return lines;
			}

			public Line3[] Lines1(Matrix34 T)
			{
				return Lines(T, cur3);
			}


			public Poly3 GetPoly3(Matrix34 T)
			{
				Poly3 poly = new Poly3();

				poly.Closed = true;
				for (int i = 0; i < cur3.Count; i++)
				{
					int  j = poly.Points.Add(T.MultPoint(cur3[i]));


				}

				// The first point is appended again after Closed is set, so the polygon has four
				// points.
				poly.Points.Add(T.MultPoint(cur3[0]));

				return poly;

			}


			public Line3List GetLines(Matrix34 M, double scale)
			{
				// A null matrix becomes a default Matrix34, and a scale of 1e-8 or below is
				// ignored rather than collapsing the lines.
				if (M == null)
					M = new Matrix34();

				if (scale > 1e-8)
					M = Matrix34.Scaling(scale, scale, scale) * M;

				Line3List linelist = new Line3List();

				Line3[] lines = Lines1(M);

				foreach (Line3 seg in lines)
				{
					int li = linelist.Add(seg);
				}

				return linelist;
			}



		}


	}
}
