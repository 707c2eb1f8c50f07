using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// The 2D view of a 3D mesh (a scene node and its children): the border (sharp) edges of its
	/// triangles, placed at the given position, brought into the view by the view matrix and
	/// flattened onto the view's xy plane. It draws, snaps and selects as the lines of a
	/// <see cref="V2DMultiLines"/>; a mesh without edges has no lines and draws nothing.
	/// </summary>
	[Serializable]
	public class V2DMeshObject : V2DObject
	{
		/// <summary>
		/// The lines of the mesh; null when the mesh has no edges.
		/// </summary>
		private V2DMultiLines meshLines;
		private LineProperties lineProperties;

		/// <param name="sceneNode">The mesh.</param>
		/// <param name="position">The world position the mesh is shown at (its own world position
		/// puts it where it stands).</param>
		/// <param name="viewMatrix">The matrix from world to view manager coordinates.</param>
		/// <param name="lineProperties">The line style of the edges.</param>
		/// <param name="behaviorFlags">The behaviour flags.</param>
		public V2DMeshObject(ISceneNode sceneNode, Vector3 position, Matrix4 viewMatrix,
			LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags)
			: this(sceneNode, position, viewMatrix, lineProperties, behaviorFlags, ViewMan2D.Representation2D.MeshObjectsExact)
		{
		}

		/// <param name="representation">How meshes are represented in the view: with
		/// <see cref="ViewMan2D.Representation2D.MeshObjectsContour"/> only the edges of faces turned
		/// to the viewer are kept.</param>
		public V2DMeshObject(ISceneNode sceneNode, Vector3 position, Matrix4 viewMatrix,
			LineProperties lineProperties, V2DObjectBehaviorFlags behaviorFlags, ViewMan2D.Representation2D representation)
			: base(behaviorFlags)
		{
			if (sceneNode == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("sceneNode");
			}

			this.lineProperties = lineProperties == null ? new LineProperties() : new LineProperties(lineProperties);

			// the mesh is moved from where it stands to the wanted position, then into the view
			Vector3 offset = position != null ? position - sceneNode.GetWorldPosition() : new Vector3();
			Matrix4 frame = Matrix4.Translation(offset);
			if (viewMatrix != null)
			{
				frame *= viewMatrix;
			}

			ViewManSection.TriangledObject triangles = new ViewManSection.TriangledObject(
				new ViewManSection.MeshInfo(sceneNode, frame, representation));
			bool contourOnly = (representation & ViewMan2D.Representation2D.MeshObjectsContour) != 0;
			Line2List lines = new Line2List();
			for (int t = 0; t < triangles.faceTris.Count; t++)
			{
				Triangle3 tri = triangles.faceTris[t];
				if (contourOnly && FacesAway(tri))
				{
					continue;
				}
				bool[] borders = triangles.borderEdges[t];
				Vector3[] corners = new Vector3[] { tri.p1, tri.p2, tri.p3 };
				for (int e = 0; e < 3; e++)
				{
					if (!borders[e])
					{
						continue;
					}
					Line2 line = new Line2(new Vector2(corners[e].x, corners[e].y),
						new Vector2(corners[(e + 1) % 3].x, corners[(e + 1) % 3].y));
					if (line.p1.NearEqual(line.p2) || ContainsLine(lines, line))
					{
						continue;
					}
					lines.Add(line);
				}
			}

			if (lines.Count > 0)
			{
				this.meshLines = new V2DMultiLines(lines, this.lineProperties, behaviorFlags);
			}
		}

		public V2DMeshObject(V2DMeshObject source)
			: base(source)
		{
			this.lineProperties = new LineProperties(source.lineProperties);
			this.meshLines = source.meshLines != null ? new V2DMultiLines(source.meshLines) : null;
		}

		protected V2DMeshObject(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.lineProperties = (LineProperties)info.GetValue("LineProperties", typeof(LineProperties));
			this.meshLines = (V2DMultiLines)info.GetValue("MeshLines", typeof(V2DMultiLines));
		}

		/// <summary>
		/// A triangle turned away from the viewer (who looks down the z axis).
		/// </summary>
		private static bool FacesAway(Triangle3 tri)
		{
			double nz = (tri.p2.x - tri.p1.x) * (tri.p3.y - tri.p1.y) - (tri.p2.y - tri.p1.y) * (tri.p3.x - tri.p1.x);
			return nz < 0.0;
		}

		/// <summary>
		/// Whether the list holds the line already, in either direction (an edge shared by two
		/// triangles is drawn once).
		/// </summary>
		private static bool ContainsLine(Line2List lines, Line2 line)
		{
			foreach (Line2 other in lines)
			{
				if ((other.p1.NearEqual(line.p1) && other.p2.NearEqual(line.p2)) ||
					(other.p1.NearEqual(line.p2) && other.p2.NearEqual(line.p1)))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// The lines of the mesh in view manager coordinates (empty for a mesh without edges).
		/// </summary>
		public Line2List MeshLines
		{
			get { return this.meshLines != null ? this.meshLines.Lines : new Line2List(); }
		}

		/// <summary>
		/// The line style of the edges.
		/// </summary>
		public override LineProperties LineProps
		{
			get { return this.lineProperties; }
			set { this.lineProperties = value; }
		}

		public override BaseObject Owner
		{
			get { return base.Owner; }
			set
			{
				base.Owner = value;
				if (this.meshLines != null)
				{
					this.meshLines.Owner = value;
				}
			}
		}

		public override object Clone()
		{
			return new V2DMeshObject(this);
		}

		public override V2DBoundingBox GetBoundingBox(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			return this.meshLines != null ? this.meshLines.GetBoundingBox(viewMan, viewMap) : new V2DBoundingBox();
		}

		public override V2DBoundingBox GetDrawingRect(ViewMan2D viewMan, ViewMap2D viewMap)
		{
			return this.meshLines != null ? this.meshLines.GetDrawingRect(viewMan, viewMap) : new V2DBoundingBox();
		}

		public override Line2List GetLines()
		{
			return this.meshLines != null ? this.meshLines.GetLines() : new Line2List();
		}

		/// <summary>
		/// The mesh lines as a multi line object of the view manager's document.
		/// </summary>
		public override BaseObject CreateBaseObject(ViewMan2D viewMan2D)
		{
			return this.meshLines != null ? this.meshLines.CreateBaseObject(viewMan2D) : null;
		}

		public override bool SnapToPoint(ViewMap2D viewMap, Vector2 point, Vector2 snapPoint, double distance)
		{
			return this.meshLines != null && this.meshLines.SnapToPoint(viewMap, point, snapPoint, distance);
		}

		public override bool SnapToLine(ViewMap2D viewMap, Vector2 point, Line2 snapLine, Vector2 snapPoint, double distance)
		{
			return this.meshLines != null && this.meshLines.SnapToLine(viewMap, point, snapLine, snapPoint, distance);
		}

		public override bool SelectByPoint(ViewMap2D viewMap, Vector2 point, ref double distance)
		{
			return this.meshLines != null && this.meshLines.SelectByPoint(viewMap, point, ref distance);
		}

		public override bool SelectByRect(ViewMap2D viewMap, BBox2 rect, ref double distance)
		{
			return this.meshLines != null && this.meshLines.SelectByRect(viewMap, rect, ref distance);
		}

		public override void Draw(ViewMap2D viewMap, System.Drawing.Graphics graphics, V2DObjectDrawingFlags drawingFlags)
		{
			if (this.meshLines != null)
			{
				this.meshLines.Draw(viewMap, graphics, drawingFlags);
			}
		}

		public override void DrawSelected(ViewMap2D viewMap, System.Drawing.Graphics graphics)
		{
			if (this.meshLines != null)
			{
				this.meshLines.DrawSelected(viewMap, graphics);
			}
		}

		public override void Transform(Matrix4 matrix)
		{
			if (this.meshLines != null)
			{
				this.meshLines.Transform(matrix);
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("LineProperties", this.lineProperties);
			info.AddValue("MeshLines", this.meshLines);
		}
	}
}
