/*
 * Draws the rubber-band preview for ToolArrow. Once the tool has at least one point, each Draw
 * turns the start point and the mouse point into view-manager coordinates and builds the arrow
 * outline with BaseArrow.GetArrowPoly2D. It uses the tool's arrow properties, or defaults if there
 * are none. The outline is converted back to world coordinates, stored in Lines3D and painted by
 * the base cursor. Initialize forgets the remembered points.
 */
using System;
using System.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.PlugIns.Graphics2D.Arrows
{
	/// <summary>
	/// Arrow creation. Tool's cursor
	/// </summary>
	public class CursorArrow : Cursor
    {
        /// <summary>
        /// Last start and mouse points; when the tool has no StartPoint, these values from the
        /// previous call are reused.
        /// </summary>
        private Vector3 m_FirstPoint = null;
        private Vector3 m_CurrPoint = null;

		public CursorArrow(Tool tool) : base(tool)
		{
			this.Initialize();
		}

		public void Initialize()
		{
            this.m_FirstPoint = null;
            this.m_CurrPoint = null;
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
            if (this.Tool is ToolArrow tool)
            {
                if (tool.Count <= 0) return;
                if (viewMap is not ViewMap2D viewMap2D) return;

                BaseArrowProperties arrowProps = tool.Properties.GetTypedObject(typeof(BaseArrowProperties)) as BaseArrowProperties ?? new BaseArrowProperties(typeof(BaseArrow), 0);

                if (tool.StartPoint != null)
                {
                    this.m_FirstPoint = new Vector3(tool.StartPoint);
                    this.m_CurrPoint = new Vector3(point);
                }

                // Coincident points give the arrow no direction, so nothing is drawn.
                if (this.m_FirstPoint.NearEqual(this.m_CurrPoint)) return;

                Vector2 startPoint = viewMap2D.WorldCtoViewManC(this.m_FirstPoint);
                Vector2 endPoint = viewMap2D.WorldCtoViewManC(this.m_CurrPoint);

                Poly2 arrowPoly = BaseArrow.GetArrowPoly2D(arrowProps, startPoint, endPoint, null);

                this.Lines3D.Clear();
                this.Lines3DAddPoly(viewMap2D.ViewMan2D.ViewManCtoWC(new Torvolio.CyMath.Geo3D.Poly3(arrowPoly)));

                base.Draw(graphics, viewMap, new Vector3());
            }
		}
    }
}
