using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Cursors
{
	/// <summary>
	/// Cursor of a tool that chooses a plane: a cross wire in 2D views; in 3D views a cross wire at
	/// the cursor point and the face the tool snapped on, filled half transparent.
	/// </summary>
	public class CursorChoosePlane : CursorStandard
	{
		public CursorChoosePlane(Tool tool)
			: base(tool, CursorStandard.CursorType.CrossWire)
		{
			this.CreateDefaultCursor3D();
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			if (viewMap3D == null || this.visuObject == null)
			{
				return;
			}

			this.visuObject.Lines3D.Clear();
			this.DrawCrosswire3D(point, null);
			this.DrawSnapObjectPlane3D();
			viewMap3D.AddVisuObject(this.visuObject);
		}

		/// <summary>
		/// Fills the faces node with the triangles of the face of the tool's first snap (nothing
		/// without a snapped face).
		/// </summary>
		protected virtual void DrawSnapObjectPlane3D()
		{
			this.visuObject.RemoveChildren();
			this.visuFaces.ClearGeometry();
			SnapInfo snapInfo = this.tool != null ? this.tool.SnapInfo : null;
			if (snapInfo == null || snapInfo.Count == 0)
			{
				return;
			}

			Triangle3List triangles = snapInfo[0].GetSnapTriangles3D();
			if (triangles == null)
			{
				return;
			}

			foreach (Triangle3 triangle in triangles)
			{
				this.visuFaces.AddVertex(triangle.p1, new Vector2(triangle.p1.x, triangle.p1.y));
				this.visuFaces.AddVertex(triangle.p2, new Vector2(triangle.p2.x, triangle.p2.y));
				this.visuFaces.AddVertex(triangle.p3, new Vector2(triangle.p3.x, triangle.p3.y));
				this.visuFaces.AddFace();
			}

			this.visuObject.AddChild(this.visuFaces);
		}

		/// <summary>
		/// Outlines a square around the point in the plane of the tool's first snap (the XY plane
		/// without one), as large as the cross wire.
		/// </summary>
		protected void DrawRectangle3D(Vector3 point)
		{
			if (point == null)
			{
				return;
			}

			SnapInfo snapInfo = this.tool != null ? this.tool.SnapInfo : null;
			Plane plane = snapInfo != null && snapInfo.Count > 0 ? snapInfo[0].SnapPlane : null;
			Vector3 normal = plane != null ? new Vector3(plane.Normal) : new Vector3(0, 0, 1);
			normal.Normalize();
			Vector3 u = normal.CrossProduct(Util.NearZero(normal.z - 1) || Util.NearZero(normal.z + 1) ? new Vector3(1, 0, 0) : new Vector3(0, 0, 1));
			u.Normalize();
			Vector3 v = normal.CrossProduct(u);
			v.Normalize();
			const double half = 0.1;
			Poly3 poly = new Poly3();
			poly.Points.Add(point + (u + v) * half);
			poly.Points.Add(point + (v - u) * half);
			poly.Points.Add(point - (u + v) * half);
			poly.Points.Add(point + (u - v) * half);
			poly.Points.Add(point + (u + v) * half);
			this.DrawPolygon3D(poly, null);
		}
	}
}
