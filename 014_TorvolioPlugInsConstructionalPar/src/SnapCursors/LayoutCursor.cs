/*
 * Gives the layout cursor a snap hull only when its tool is a SupportToolOnePoint and the view is
 * a ViewMap2D; otherwise it returns null. The hull is the box around the 2D outline of the support
 * being placed, moved to the cursor point.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PlugIns.ConstructionalParts.Support;

namespace Torvolio.PlugIns.ConstructionalParts.SnapCursors
{
    internal class LayoutCursor : CursorStandard, ISnapableCursor
    {
		public LayoutCursor(Tool tool, CursorType cursorType)
			: base(tool, cursorType) { }

		public IGeo3D GetCursorHull(Vector3 point, ViewMapGeo viewMap)
		{
			var t = Tool as SupportToolOnePoint;
			if (t == null || !(viewMap is ViewMap2D))
			{
				return null;
			}

			// Only the bounding box of the outline is kept, so the hull is always a rectangle,
			// even for a round support outline.
			var bbox = new Poly2(t.CursoringSupport.GetPoly2D(viewMap.ViewMan as ViewMan2D)).GetBBox();
			bbox.Translate(new Vector2(point));
		    return new Poly3(bbox.CreatePolygon());

		}
    }
}
