/*
 * Draws the cursor for a tool that places a polygon area. In 2D it shows the tool's polygon and a
 * small plus sign, and in 3D a cross wire and a filled polygon. When the tool is an IPolyAreaTool,
 * both paths ask it for a new polygon at the cursor point on every call.
 */
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;

using FenviVan.MelvaTix.Elements.Roof;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
	/// <summary>
	/// Summary description for CursorPlantHole.
	/// </summary>
	public class CursorPlantHole: Cursor
	{
		#region Constructors
		public CursorPlantHole(Tool tool) : this(tool, false) {}

		/// <summary>
		/// Without show3D the draw flags are cleared, so Draw3D empties its visual object and
		/// returns before drawing.
		/// </summary>
		public CursorPlantHole(Tool tool, bool show3D) : base(tool)
		{
			if (show3D)
			{
				CreateDefaultCursor3D();
			}
			else
			{
				drawFlags = CursorDrawingFlags.None;
			}
		}
		#endregion

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			Point loc = viewMap.WCtoDC(point);

			// Draw polygon
			IPolyAreaTool polyAreaTool = Tool as IPolyAreaTool;
			if (polyAreaTool != null)
			{
				Lines3D.Clear();

				Poly3 polygon = polyAreaTool.CreatePolygon(point);
				if (polygon != null)
				{
					Lines3DAddPoly(polygon);
					
					base.Draw(graphics, viewMap, Vector3.zeroVector); 
				}
			}

			// Draw plus sign
			using (GdiXorDrawing dc = new GdiXorDrawing(graphics, lineWidth, lineColor)) 
			{
				// Each arm is 10 device pixels long; for loc (100, 50) the lines run (100,
				// 40)-(100, 60) and (90, 50)-(110, 50).
				Point point1 = new Point(loc.X, loc.Y - 10);
				Point point2 = new Point(loc.X, loc.Y + 10);
				dc.DrawLine(point1, point2);
				
				point1.X = loc.X - 10;
				point1.Y = loc.Y;
				point2.X = loc.X + 10;
				point2.Y = loc.Y;
				dc.DrawLine(point1, point2);
			}
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			if (viewMap3D == null)
				return;

			// draw visu object
			if (visuObject == null)
				return;

			// The old geometry is cleared before the flag check, so a cursor with the Cursor flag
			// unset keeps no old shape.
			visuObject.Lines3D.Clear();
			visuFaces.ClearGeometry();

			if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.Cursor))
				return;

			// Only the cross wire is drawn, without pick box and target.
			DrawCrosswire3D(point, null);

			// Draw polygon
			IPolyAreaTool polyAreaTool = Tool as IPolyAreaTool;
			if (polyAreaTool != null)
			{
				Poly3 polygon = polyAreaTool.CreatePolygon(point);
				if (polygon != null)
				{
					Vector3 polyNormal = null;
					// A plane needs at least three points. The normal is inverted when its dot
					// product with the camera direction is positive, so it faces the viewer. With
					// fewer points or no plane, unitZ is used.
					if (polygon.PointCount >= 3)
					{
						Plane polyPlane = polygon.GetPolygonPlane();
						if (polyPlane != null)
						{
							polyNormal = polyPlane.Normal;
							if (viewMap3D.Camera.Direction.DotProduct(polyNormal) > 0.0)
								polyNormal.Invert();
						}
					}
					
					DrawPolygon3D(polygon, polyNormal ?? Vector3.unitZ, null);
				}
			}

			viewMap3D.AddVisuObject(visuObject);
		}
	}
}
