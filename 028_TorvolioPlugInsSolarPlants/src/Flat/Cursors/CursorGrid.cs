/*
 * Draws the cursor of a grid tool. When the owning tool is a ToolSetGrid, it draws two arrows from
 * the tool's position along its X and Y directions; otherwise it draws a plain crosshair. Draw
 * serves 2D views and Draw3D serves 3D views, and both clear their line geometry on each call
 * before drawing again.
 */
using System.Drawing;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyVisu;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Tools;

namespace Torvolio.PlugIns.SolarPlants.Flat.Cursors
{
	#region Class CursorGrid

	public class CursorGrid : Cursor
	{
		#region public Konstruktoren

		public CursorGrid(Tool tool)
			: this(tool, false)
		{
		}

		/// <summary>
		/// Without show3D the draw flags are cleared, so Draw3D returns before it adds anything.
		/// </summary>
		public CursorGrid(Tool tool, bool show3D) : base(tool)
		{
			lineColor = System.Drawing.Color.Green;
			// biv is 2.0, so the line width is 2.
			lineWidth = (int)biv;

			if (show3D)
			{
				CreateDefaultCursor3D();
			}
			else
			{
				drawFlags = CursorDrawingFlags.Nothing;
			}
		}
		#endregion

		#region public Methoden
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			ToolSetGrid toolSetGrid = Tool as ToolSetGrid;

			if (toolSetGrid != null)
			{
				Lines3D.Clear();
				// The X arrow is twice as long as the Y arrow, with lengths 4 and 2 from biv = 2;
				// both are built around the reference plane normal.
				Line3 y = new Line3(toolSetGrid.Pos, toolSetGrid.DirX, (double)(biv * 2));
				this.Lines3DAddLines(base.CreateArrowLines(y, toolSetGrid.ReferencePlane.Normal));

				Line3 z = new Line3(toolSetGrid.Pos, toolSetGrid.DirY, (double)biv);
				this.Lines3DAddLines(base.CreateArrowLines(z, toolSetGrid.ReferencePlane.Normal));

				// The arrows start at the tool's position, so the base draw gets the zero vector
				// instead of the cursor point.
				base.Draw(graphics, viewMap, Vector3.zeroVector);
			}
			else
			{
			Point point2 = viewMap.WCtoDC(point);

			using (Cursor.GdiXorDrawing graphicsDeviceInterface = new Cursor.GdiXorDrawing(graphics, lineWidth, lineColor))
			{
				// Crosshair reaching 10 device units each way from the point after conversion to
				// device coordinates.
				Point a = new Point(point2.X, point2.Y - 10);
				Point a2 = new Point(point2.X, point2.Y + 10);
				graphicsDeviceInterface.DrawLine(a, a2);
				a.X = point2.X - 10;
				a.Y = point2.Y;
				a2.X = point2.X + 10;
				a2.Y = point2.Y;
				graphicsDeviceInterface.DrawLine(a, a2);
			}

			base.Draw(graphics, viewMap, point);
			}
		}
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			if (viewMap3D == null)
			{
				return;
			}

			if (visuObject == null)
			{
				return;
			}

			// Old 3D geometry is cleared before the flag check, so a cursor without Crosswire
			// shows nothing.
			visuObject.Lines3D.Clear();
			visuFaces.ClearGeometry();

			if (!FlagSet.AnyFlagsSet(drawFlags, CursorDrawingFlags.Crosswire))
			{
				return;
			}

			ToolSetGrid toolSetGrid = Tool as ToolSetGrid;
			if (toolSetGrid != null)
			{
				Line3List line3List = new Line3List(6);
				Line3 y = new Line3(toolSetGrid.Pos, toolSetGrid.DirX, (double)(biv * 2));
				line3List.AddRange(CreateArrowLines(y, toolSetGrid.ReferencePlane.Normal));
				Line3 z = new Line3(toolSetGrid.Pos, toolSetGrid.DirY, (double)biv);
				line3List.AddRange(CreateArrowLines(z, toolSetGrid.ReferencePlane.Normal));

				Color4 color = new Color4(System.Drawing.Color.Green);
				Color4 color2 = new Color4(System.Drawing.Color.Red);

				// With six lines, j runs from 0 to 2: indices 0 to 2 are drawn red and indices 3
				// to 5 green.
				for (int j = 0; j < line3List.Count / 2; j++)
				{
					DrawLine3D(line3List[j].p1, line3List[j].p2, color2, false, true, false, 3);
					DrawLine3D(line3List[j + 3].p1, line3List[j + 3].p2, color, false, true, false, 3);
				}
			}
			else
			{
				DrawCrosswire3D(point, null);
			}

			viewMap3D.AddVisuObject(visuObject);
		}
		#endregion

		#region Members
		private const double biv = 2.0;
		#endregion
	}
	#endregion
}
