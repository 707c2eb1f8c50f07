using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// Helpers for objects shown by a 3D scene node.
	/// </summary>
	public static class MeshObjectHelper
	{
		/// <summary>
		/// The outline of the node in a 2D view: the rectangle round its world bounding box, in the
		/// view manager's coordinates; null without a node.
		/// </summary>
		public static Poly2 GetPoly2DFromVisuObject(ViewMan2D viewMan, ISceneNode node)
		{
			if (viewMan == null || node == null)
				return null;
			Vector3 min = node.WorldBounds.BoxMin;
			Vector3 max = node.WorldBounds.BoxMax;
			BBox2 box = new BBox2();
			for (int i = 0; i < 8; i++)
			{
				Vector3 corner = new Vector3((i & 1) == 0 ? min.x : max.x, (i & 2) == 0 ? min.y : max.y, (i & 4) == 0 ? min.z : max.z);
				box.AddPoint(new Vector2(viewMan.WCtoViewManC(corner)));
			}
			return box.CreatePolygon();
		}
	}
}
