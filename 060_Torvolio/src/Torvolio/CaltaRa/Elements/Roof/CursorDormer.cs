/*
 * A dormer placement cursor that turns the face polygons of the active dormer tool into a
 * wireframe outline and a 3D geometry node. UpdateCursor rebuilds both from scratch on each call.
 * Each face goes into the node twice, once in point order and once reversed, with texture
 * coordinates from a per-face matrix built by GetFaceMatrix. Faces with no usable normal are left
 * out of the node but still appear as lines. Draw3D adds the cursor's visual object to a 3D view
 * when one exists, and Clear3D removes it and drops the reference.
 */
using System;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Roof
{
	public class CursorDormer : Torvolio.CyCore.Cursors.Cursor
	{
		/// <summary>
		/// Fixed for the life of the cursor, so every geometry node rebuilt by UpdateCursor carries
		/// the same GUID.
		/// </summary>
		private Guid cursorNodeId;

		public CursorDormer(Tool Tool)
			: base(Tool)
		{
			cursorNodeId = Guid.NewGuid();
		}

		public void UpdateCursor()
		{
			base.Lines3D.Clear();
			visuObject = null;
			DormerToolBase dormerToolBase = Tool as DormerToolBase;
			if (dormerToolBase != null && dormerToolBase.CursorFaces != null)
			{
				foreach (Poly3 cursorFace in dormerToolBase.CursorFaces)
				{
					Lines3DAddPoly(cursorFace.Clone() as Poly3);
					// The closing segment from the last point back to the first is added as a
					// separate line. Each face needs at least one point for this index to be
					// valid.
					Lines3DAddLine(new Line3(cursorFace.Points[cursorFace.Points.Count - 1], cursorFace.Points[0]));
				}
				IGeometryNode geometryNode = SceneManager.CreateGeometryNode();
				geometryNode.GUID = cursorNodeId;
				foreach (Poly3 cursorFace2 in dormerToolBase.CursorFaces)
				{
					Matrix34 matrix = GetFaceMatrix(cursorFace2);
					if (matrix == null)
					{
						continue;
					}
					foreach (Vector3 point in cursorFace2.Points)
					{
						Vector2 uv = matrix.MultPointUV(point);
						geometryNode.AddVertex(point.x, point.y, point.z, uv.x, uv.y);
					}
					geometryNode.AddFace();
					// The same points in reverse order give a second face with the opposite
					// winding, so both sides of the face are present in the node.
					for (int index = cursorFace2.Points.Count - 1; index >= 0; index--)
					{
						Vector3 backPoint = cursorFace2.Points[index];
						Vector2 backUv = matrix.MultPointUV(backPoint);
						geometryNode.AddVertex(backPoint.x, backPoint.y, backPoint.z, backUv.x, backUv.y);
					}
					geometryNode.AddFace();
				}
				Cursor3D = geometryNode;
			}
		}

		/// <summary>
		/// Outline lines built by UpdateCursor are drawn with the origin as point; the cursor point
		/// is passed on only when no lines exist.
		/// </summary>
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			if (base.Lines3D.Count > 0)
			{
				base.Draw(graphics, viewMap, new Vector3());
			}
			else
			{
				base.Draw(graphics, viewMap, point);
			}
		}

		/// <summary>
		/// Finds a normal from three consecutive points and builds a rotation from its heading and
		/// tilt, used to turn points into UV coordinates. Returns null when no normal is found or
		/// when any step throws.
		/// </summary>
		private Matrix34 GetFaceMatrix(Poly3 plane)
		{
			try
			{
				Vector3 normal = null;
				int count = plane.Points.Count;
				// Tries the point triples (i, i+1, i+2) in turn and stops at the first usable
				// normal. With fewer than three points the loop does not run and null is returned.
				for (int i = 0; i < count - 2; i++)
				{
					if (normal != null)
					{
						break;
					}
					int next = i + 2;
					if (next >= plane.Points.Count)
					{
						next = 0;
					}
					Vector3 p0 = plane.Points[i];
					Vector3 p1 = plane.Points[i + 1];
					Vector3 p2 = plane.Points[next];
					Vector3 edge1 = new Vector3(p1.x - p0.x, p1.y - p0.y, p1.z - p0.z);
					Vector3 edge2 = new Vector3(p2.x - p1.x, p2.y - p1.y, p2.z - p1.z);
					normal = Vector3.Normalize(Vector3.CrossProduct(edge1, edge2));
					// A normal shorter than 1E-08 counts as missing, and the next triple is tried.
					if (normal.Length < 1E-08)
					{
						normal = null;
					}
				}
				if (normal == null)
				{
					return null;
				}
				Vector3 direction = new Vector3(normal);
				Matrix34 matrix = new Matrix34();
				// lengthXY is the horizontal part of the normal. E.g. normal (0, 0.6, 0.8) gives
				// lengthXY 0.6, length 1, sinX -0.6, cosX 0.8 and sinZ 0, and the Z rotation gets
				// cosine 0.6/0.6 = 1.
				double lengthXY = Math.Sqrt(direction.x * direction.x + direction.y * direction.y);
				if (lengthXY > 1E-08)
				{
					double length = Math.Sqrt(lengthXY * lengthXY + direction.z * direction.z);
					double sinX = (0.0 - lengthXY) / length;
					double cosX = direction.z / length;
					double sinZ = (0.0 - direction.x) / lengthXY;
					Matrix34 rotation = Matrix34.RotationZ(direction.y / lengthXY, sinZ);
					matrix *= rotation;
					rotation = Matrix34.RotationX(cosX, sinX);
					matrix *= rotation;
				}
				else
				{
					// A vertical normal: no heading exists, so the matrix is identity or a single
					// 180° flip about X. The flip is made when the sign tests on the plumb
					// parameter and on z find the normal pointing down.
					Vector3 up = new Vector3(0.0, 0.0, 1.0);
					double lambdaPlumb = Vector3.GetLambdaPlumb(new Vector3(), up, normal);
					int flips = 1;
					if (lambdaPlumb < 0.0)
					{
						flips++;
					}
					if (direction.z < 0.0)
					{
						flips++;
					}
					if (flips > 1)
					{
						Matrix34 flip = Matrix34.RotationX(-1.0, 0.0);
						matrix *= flip;
					}
				}
				return matrix;
			}
			catch
			{
				return null;
			}
		}

		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			// Nothing is drawn until a visual object exists, and the object is added only to 3D
			// view maps.
			if (visuObject == null)
			{
				return;
			}
			DormerToolBase.SetSnapKoords(Tool, ref point);
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			if (viewMap3D != null)
			{
				viewMap3D.AddVisuObject(visuObject);
			}
		}

		public override void Clear3D(IViewMapGeo viewMap)
		{
			// The object is removed only from a 3D view and then dropped, so a later Draw3D draws
			// nothing until a new object is set.
			if (visuObject != null && viewMap is ViewMap3D viewMap3D)
			{
				viewMap3D.RemoveVisuObject(visuObject, false);
				visuObject = null;
			}
		}
	}
}
