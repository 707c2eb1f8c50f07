/*
 * Draws a preview on top of the standard rubber-line cursor, showing what ToolMoveEdges would make
 * of the elements it hit. For each hit it asks the tool for the original and the moved outline and
 * draws the moved one edge by edge with XOR drawing.
 */
using System;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Cursor of ToolMoveEdges: shows the picked elements with their hit edges or points moved
	/// by the current offset, and the pick line from its end point.
	/// </summary>
	public class ExtendPsiDetailCursor : CursorStandard
	{
		public ExtendPsiDetailCursor(Tool tool, Vector3 basePoint, double folderHeight)
			: base(tool, CursorType.RubberLine)
		{
			cursorCrossWireAlways = true;
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw(graphics, viewMap, point);
			try
			{
				ToolMoveEdges moveTool = Tool as ToolMoveEdges;
				ViewMap2D viewMap2D = viewMap as ViewMap2D;
				ViewMan2D viewMan2D = viewMap.ViewMan as ViewMan2D;
				if (moveTool == null || viewMap2D == null || viewMan2D == null || moveTool.HittedObjects == null)
					return;
				foreach (ToolMoveEdges.HittedEdge hit in moveTool.HittedObjects)
				{
					Poly3 orig = null;
					Poly3 moved = null;
					// A hit the tool cannot transform is left out of the preview.
					if (!moveTool.TryTransform(hit, ref orig, ref moved))
						continue;
					int count = moved.Points.Count;
					// A boundary is an open line, so 3 points give 2 segments; other outlines are
					// closed, so 3 points give 3, the last one back to the first.
					int edges = hit.Obj is Boundarys.BoundaryElement ? count - 1 : count;
					for (int i = 0; i < edges; i++)
					{
						// World coordinates go first to the view manager's coordinates, then to
						// device pixels.
						Point p1 = viewMap2D.ViewManCtoDC(new Vector2(viewMan2D.WCtoViewManC(moved.Points[i])));
						Point p2 = viewMap2D.ViewManCtoDC(new Vector2(viewMan2D.WCtoViewManC(moved.Points[(i + 1) % count])));
						using (GdiXorDrawing gxor = new GdiXorDrawing(graphics, lineWidth, lineColor))
						{
							gxor.DrawLine(p1, p2);
						}
					}
				}
			}
			catch (Exception ex)
			{
				// A failure is logged with its stack trace instead of leaving Draw.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}
	}
}
