/*
 * Draws the preview for ToolArrowAngled. With one placed point, it shows a straight arrow from
 * that point to the mouse. With two points, it shows an arrow from the first point through the
 * second to the mouse. The arrow properties come from the tool, or defaults are used. The polygon
 * is computed in view-manager coordinates and converted back to world coordinates into Lines3D,
 * which the base cursor draws. With no points placed, or with a non-2D view map, nothing is drawn.
 */
using System;
using System.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics2D;

using Torvolio.PlugIns.Graphics2D.Arrows;

namespace Torvolio.PlugIns.Graphics2D.Arrows
{
	/// <summary>
	/// Angled arrow curve creation. Tool cursor class
	/// </summary>
	internal class CursorArrowAngled : Cursor
    {
        private Vector3 m_FirstPoint = null;
        private Vector3 m_SecondPoint = null;

		public CursorArrowAngled(Tool tool) : base(tool)
		{
			this.Initialize();
		}

		public void Initialize()
		{
            this.m_FirstPoint = null;
            this.m_SecondPoint = null;
		}

		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			if (this.Tool is ToolArrowAngled tool)
			{
                if (tool.Count <= 0) return;
                if (viewMap is not ViewMap2D viewMap2D) return;

                BaseArrowProperties arrowProps = tool.Properties.GetTypedObject(typeof(BaseArrowProperties)) as BaseArrowProperties ?? new BaseArrowProperties(typeof(BaseArrow), 0);

                // Stays null when Count is above 2, in which case Lines3D keeps its previous
                // contents and the base still draws them.
                Poly2 arrowPoly = null;

                if (tool.Count == 1)
                {
                    this.m_FirstPoint = new Vector3(tool.Points[0]);
                    this.m_SecondPoint = new Vector3(point);

                    // A zero-length first leg has no direction, so this call returns without
                    // drawing.
                    if (this.m_FirstPoint.NearEqual(this.m_SecondPoint)) return;

                    Vector2 startPoint = viewMap2D.WorldCtoViewManC(this.m_FirstPoint);
                    Vector2 angledPoint = viewMap2D.WorldCtoViewManC(this.m_SecondPoint);

                    arrowPoly = BaseArrow.GetArrowPoly2D(arrowProps, startPoint, angledPoint, null);
                }
                if (tool.Count == 2)
                {
                    this.m_FirstPoint = new Vector3(tool.Points[0]);
                    this.m_SecondPoint = new Vector3(tool.Points[1]);

                    // Returns without drawing if either leg would have zero length, the placed one
                    // or the one to the mouse.
                    if (this.m_SecondPoint.NearEqual(this.m_FirstPoint) || this.m_SecondPoint.NearEqual(point)) return;

                    Vector2 startPoint = viewMap2D.WorldCtoViewManC(this.m_FirstPoint);
                    Vector2 angledPoint = viewMap2D.WorldCtoViewManC(this.m_SecondPoint);
                    Vector2 currPoint = viewMap2D.WorldCtoViewManC(point);

                    // Unlike the one-point case, which passes null, this passes the mouse position
                    // as the third point after the placed angle point.
                    arrowPoly = BaseArrow.GetArrowPoly2D(arrowProps, startPoint, angledPoint, currPoint);
                }
                if (arrowPoly != null)
                {
                    this.Lines3D.Clear();
                    this.Lines3DAddPoly(viewMap2D.ViewMan2D.ViewManCtoWC(new Torvolio.CyMath.Geo3D.Poly3(arrowPoly)));
                }

                base.Draw(graphics, viewMap, new Vector3());
            }
		}
    }
}
