/*
 * Draws the plane-choosing cursor for the multi wall plane tool in the 3D view: a crosswire plus
 * the triangles of the snapped surface. DrawSnapObjectPlane3D rebuilds the face geometry from the
 * tool's snap information on each call. Draw3D adds the visual object to the view, then redraws
 * the faces when the tool is a MultiWallPlaneTool.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Public;

	internal class MultiWallPlaneCursor : CursorChoosePlane
	{
		public MultiWallPlaneCursor(CyCore.Tools.Tool tool)
			: base(tool)
		{
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			if (viewMap3D == null) return;
			if (visuObject == null) return;

			visuObject.Lines3D.Clear();
			DrawCrosswire3D(point, null);
			DrawSnapObjectPlane3D();
			viewMap3D.AddVisuObject(visuObject);

			MultiWallPlaneTool planeTool = tool as MultiWallPlaneTool;
			if (planeTool == null) return;

			visuObject.RemoveChildren();
			visuFaces.ClearGeometry();
			SnapInfo snapInfo = tool != null ? tool.SnapInfo : null;
			if (snapInfo != null && snapInfo.Count > 0)
			{
				for (int snapIndex = 0; snapIndex < snapInfo.Count; snapIndex++)
				{
					if (snapInfo[snapIndex].SnapObject3D != null && snapInfo[snapIndex].SnapObject3DTriangleID >= 0)
					{
						// Faces are redrawn only while the tool has no chosen snap plane or that
						// plane equals the first snap entry's plane.
						if (planeTool.snapPlane == null || planeTool.snapPlane == snapInfo[0].SnapPlane)
						{
							DrawSnapObjectPlane3D();
						}
					}
				}
			}
		}

		protected override void DrawSnapObjectPlane3D()
		{
			// Old faces are cleared first, so nothing is shown when no snap entry qualifies.
			visuObject.RemoveChildren();
			visuFaces.ClearGeometry();
			SnapInfo snapInfo = tool != null ? tool.SnapInfo : null;
			if (snapInfo != null && snapInfo.Count > 0)
			{
				// Only the first entry with a 3D object, a triangle index of zero or more and a
				// triangle list is drawn, since the method returns after it; the extra 2D value of
				// each vertex is its X and Y.
				for (int snapIndex = 0; snapIndex < snapInfo.Count; snapIndex++)
				{
					if (snapInfo[snapIndex].SnapObject3D != null && snapInfo[snapIndex].SnapObject3DTriangleID >= 0)
					{
						Triangle3List triangles = snapInfo[snapIndex].GetSnapTriangles3D();
						if (triangles != null)
						{
							foreach (Triangle3 triangle in triangles)
							{
								visuFaces.AddVertex(triangle.p1, new Vector2(triangle.p1.x, triangle.p1.y));
								visuFaces.AddVertex(triangle.p2, new Vector2(triangle.p2.x, triangle.p2.y));
								visuFaces.AddVertex(triangle.p3, new Vector2(triangle.p3.x, triangle.p3.y));
								visuFaces.AddFace();
							}
							visuObject.AddChild(visuFaces);
							return;
						}
					}
				}
			}
		}

		public void Refresh(Vector3 point)
		{
			base.DrawRectangle3D(point);
		}
	}
}
