/*
 * Draws the outline of a cross-section polygon over the standard cursor while a cross-section tool
 * is active. The polygon comes from the tool and is moved to the cursor point plus the tool's
 * toggle offset. It is then converted to device coordinates edge by edge and drawn with
 * GdiXorDrawing. It is drawn only in the 2D view manager the tool started in; elsewhere just the
 * base cursor appears.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;


namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Summary of CursorCrossSection.
	/// </summary>
	public class CursorCrossSection : CursorStandard
	{
		public CursorCrossSection(Tool tool, CursorType cursorType):base(tool, cursorType)
		{
			cursorCrossWireAlways = true;
		}

		#region Draw

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			base.Draw(graphics, viewMap, point);

			try
			{

				// Cross section tool?
				IToolCrossSection ctToolCrossSection = Tool as IToolCrossSection;
				if (ctToolCrossSection == null)
					return;

				// View man correct?
				if (viewMap.ViewMan != Tool.StartViewMap.ViewMan)
					return;

				// ViewMap and ViewMan 2d?
				ViewMap2D viewMap2D = viewMap as ViewMap2D;
				if (viewMap2D == null)
					return;
				if (!(viewMap.ViewMan is ViewMan2D))
					return;
				
				// Point...
				double x = point.x + Tool.ToggleOffset.x;
				double y = point.y + Tool.ToggleOffset.y;

				// Get poly in ViewMan coordinates...
				Poly2 poly = new Poly2(ctToolCrossSection.GetCrossSectionPoly());
				poly.Translate(x, y);
			

				for (int i = 0; i < poly.Points.Count; i++)
				{
					Point pt1DC = viewMap2D.ViewManCtoDC(poly.Points[i]);
					// The modulo closes the outline: with four points, i = 3 pairs point 3 with
					// point 0.
					Point pt2DC = viewMap2D.ViewManCtoDC(poly.Points[(i + 1) % poly.Points.Count]);

					using (GdiXorDrawing gxor = new GdiXorDrawing(graphics, lineWidth, lineColor))
					{
						gxor.DrawLine(pt1DC, pt2DC);
					}
				}
			}
			catch(Exception ex)
			{
				// Errors from the preview are logged and swallowed, so the base cursor already
				// drawn stays.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}
		#endregion
	}
}
