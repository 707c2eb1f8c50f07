using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CyCore.Sections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The view manager of a section view. Its view plane (z = 0 of the view manager coordinates)
	/// is the section plane: what lies in front of it (z &gt; 0, towards the viewer) is cut away.
	/// Lines and polygons are clipped at the plane (the *NoClip inserts draw without clipping);
	/// meshes are cut: the cut faces are outlined with <see cref="ClipLineProps"/> and filled with
	/// <see cref="ClipDefaultFillProps"/>, the edges behind the plane are drawn with the object's line.
	/// </summary>
	[Serializable]
	public class ViewManSection : ViewMan2D, IHideableView
	{
		private const double Epsilon = 1e-9;

		private SectionData sectionData;
		private bool hiddenLineRemoval = true;
		private bool isHidden;
		private LineProperties clipLineProps;
		private FillProperties clipDefaultFillProps;

		#region nested classes

		/// <summary>
		/// A mesh to be cut: its scene node, the frame its triangles are wanted in and how it is
		/// represented.
		/// </summary>
		public class MeshInfo
		{
			public readonly ISceneNode sceneNode;
			public readonly Matrix4 frame;
			public readonly Representation2D representation;

			public MeshInfo(ISceneNode sceneNode, Matrix4 frame, Representation2D representation)
			{
				this.sceneNode = sceneNode;
				this.frame = frame;
				this.representation = representation;
			}
		}

		/// <summary>
		/// The triangles of a mesh in the frame of its <see cref="MeshInfo"/>, with, per triangle,
		/// which of its edges are borders (sharp edges) of the mesh.
		/// </summary>
		public class TriangledObject
		{
			public readonly MeshInfo meshInfo;
			public readonly Triangle3List faceTris = new Triangle3List();
			public readonly List<bool[]> borderEdges = new List<bool[]>();
			/// <summary>The mean depth (z) of the triangles; the sort key of the list.</summary>
			public readonly double depth;

			public TriangledObject(MeshInfo meshInfo)
			{
				this.meshInfo = meshInfo;
				if (meshInfo.sceneNode != null)
				{
					AddNode(meshInfo.sceneNode);
				}
				double sum = 0.0;
				foreach (Triangle3 tri in this.faceTris)
				{
					sum += (tri.p1.z + tri.p2.z + tri.p3.z) / 3.0;
				}
				this.depth = this.faceTris.Count > 0 ? sum / this.faceTris.Count : 0.0;
			}

			private void AddNode(ISceneNode node)
			{
				IDisplayList displayList = node.Drawable ? node.DisplayList : null;
				if (displayList != null)
				{
					Matrix4 toFrame = new Matrix4(node.WorldTransform.Matrix);
					if (this.meshInfo.frame != null)
					{
						toFrame *= this.meshInfo.frame;
					}
					int faceCount = displayList.FaceCount;
					int i0 = 0, i1 = 0, i2 = 0;
					for (int face = 0; face < faceCount; face++)
					{
						displayList.GetFace(face, ref i0, ref i1, ref i2);
						Vector3 v0 = new Vector3();
						Vector3 v1 = new Vector3();
						Vector3 v2 = new Vector3();
						displayList.GetVertex(i0, v0);
						displayList.GetVertex(i1, v1);
						displayList.GetVertex(i2, v2);
						v0.Transform(toFrame);
						v1.Transform(toFrame);
						v2.Transform(toFrame);
						bool a, b, c;
						node.GetFaceBorderInfo(face, out a, out b, out c);
						this.faceTris.Add(new Triangle3(v0, v1, v2));
						this.borderEdges.Add(new bool[] { a, b, c });
					}
				}
				for (int i = 0; i < node.ChildCount; i++)
				{
					ISceneNode child = node.GetChild(i);
					if (child != null)
					{
						AddNode(child);
					}
				}
			}
		}

		/// <summary>
		/// Triangulated meshes ordered by their depth in the frame: farthest (lowest z) first.
		/// </summary>
		public class TriangledObjectList : IEnumerable
		{
			private readonly List<TriangledObject> items = new List<TriangledObject>();

			public int Count
			{
				get { return this.items.Count; }
			}

			public TriangledObject this[int index]
			{
				get { return this.items[index]; }
			}

			public TriangledObject Add(MeshInfo meshInfo)
			{
				TriangledObject triangledObject = new TriangledObject(meshInfo);
				int index = 0;
				while (index < this.items.Count && this.items[index].depth <= triangledObject.depth)
				{
					index++;
				}
				this.items.Insert(index, triangledObject);
				return triangledObject;
			}

			public IEnumerator GetEnumerator()
			{
				return this.items.GetEnumerator();
			}
		}

		#endregion

		#region constructors

		/// <param name="viewTrans">The matrix from view manager to world coordinates; its xy plane is the section plane.</param>
		public ViewManSection(Document doc, Matrix4 viewTrans, SectionData sectionData)
			: base(doc, viewTrans)
		{
			this.sectionData = sectionData;
			this.clipLineProps = new LineProperties();
			this.clipDefaultFillProps = new FillProperties();
		}

		public ViewManSection(ViewManSection source)
			: base(source)
		{
			this.sectionData = source.sectionData != null ? new SectionData(source.sectionData) : null;
			this.hiddenLineRemoval = source.hiddenLineRemoval;
			this.isHidden = source.isHidden;
			this.clipLineProps = source.clipLineProps;
			this.clipDefaultFillProps = source.clipDefaultFillProps;
		}

		protected ViewManSection(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.sectionData = (SectionData)info.GetValue("SectionData", typeof(SectionData));
			this.hiddenLineRemoval = info.GetBoolean("HiddenLineRemoval");
			this.isHidden = info.GetBoolean("IsHidden");
			this.clipLineProps = (LineProperties)info.GetValue("ClipLineProps", typeof(LineProperties));
			this.clipDefaultFillProps = (FillProperties)info.GetValue("ClipDefaultFillProps", typeof(FillProperties));
		}

		#endregion

		#region properties

		public SectionData SectionData
		{
			get { return this.sectionData; }
			set { this.sectionData = value; }
		}

		/// <summary>
		/// True when the edges of faces turned away from the viewer are left out.
		/// </summary>
		public bool HiddenLineRemoval
		{
			get { return this.hiddenLineRemoval; }
			set { this.hiddenLineRemoval = value; }
		}

		/// <summary>
		/// True while the section's view is hidden.
		/// </summary>
		public bool IsHidden
		{
			get { return this.isHidden; }
			set { this.isHidden = value; }
		}

		/// <summary>
		/// Set before a close that must close the section's view and not only hide it.
		/// </summary>
		[NonSerialized]
		private bool hardCloseView;

		public bool HardCloseView
		{
			get { return this.hardCloseView; }
			set { this.hardCloseView = value; }
		}

		/// <summary>
		/// The line the cut faces are outlined with.
		/// </summary>
		public LineProperties ClipLineProps
		{
			get { return this.clipLineProps; }
			set { this.clipLineProps = value; }
		}

		/// <summary>
		/// The fill of the cut faces of objects that bring no fill of their own.
		/// </summary>
		public FillProperties ClipDefaultFillProps
		{
			get { return this.clipDefaultFillProps; }
			set { this.clipDefaultFillProps = value; }
		}

		#endregion

		#region clipped inserts

		/// <summary>
		/// Inserts the part of the segment behind the section plane.
		/// </summary>
		public override void InsertLineSegment(BaseObject baseObject, Vector3 point1, Vector3 point2,
				LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			Vector3 p1 = WCtoViewManC(point1);
			Vector3 p2 = WCtoViewManC(point2);
			if (!ClipSegment(ref p1, ref p2))
			{
				return;
			}
			base.InsertLineSegment(baseObject, ViewManCtoWC(p1), ViewManCtoWC(p2), lineProps, objectBehaviorFlags, priority);
		}

		/// <summary>
		/// Inserts the part of the polygon behind the section plane.
		/// </summary>
		public override void InsertPoly3(BaseObject baseObject, Poly3 poly,
				LineProperties lineProps, FillProperties fillProps,
				V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			if (poly == null)
			{
				return;
			}
			List<Vector3> points = new List<Vector3>();
			foreach (Vector3 point in poly.Points)
			{
				points.Add(WCtoViewManC(point));
			}
			if (!poly.Closed)
			{
				for (int i = 0; i + 1 < points.Count; i++)
				{
					Vector3 p1 = new Vector3(points[i]);
					Vector3 p2 = new Vector3(points[i + 1]);
					if (ClipSegment(ref p1, ref p2))
					{
						base.InsertLineSegment(baseObject, ViewManCtoWC(p1), ViewManCtoWC(p2), lineProps, objectBehaviorFlags, priority);
					}
				}
				return;
			}
			List<Vector3> clipped = ClipPolygon(points);
			if (clipped.Count < 3)
			{
				return;
			}
			Poly3 result = new Poly3();
			result.Closed = true;
			foreach (Vector3 point in clipped)
			{
				result.Points.Add(ViewManCtoWC(point));
			}
			base.InsertPoly3(baseObject, result, lineProps, fillProps, objectBehaviorFlags, priority);
		}

		#endregion

		#region inserts without clipping

		public virtual void InsertLineSegmentNoClip(BaseObject baseObject, Vector3 point1, Vector3 point2,
				LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			base.InsertLineSegment(baseObject, point1, point2, lineProps, objectBehaviorFlags, priority);
		}

		public virtual void InsertLineSegmentNoClip(BaseObject baseObject, Vector3 point1, Vector3 point2,
				LineProperties lineProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			InsertLineSegmentNoClip(baseObject, point1, point2, lineProps, objectBehaviorFlags, baseObject.DrawingPriority);
		}

		public virtual void InsertPoly3NoClip(BaseObject baseObject, Poly3 poly,
				LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			base.InsertPoly3(baseObject, poly, lineProps, fillProps, objectBehaviorFlags, baseObject.DrawingPriority);
		}

		public virtual void InsertPoly3ExNoClip(BaseObject baseObject, Poly3Ex poly,
				LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			base.InsertPoly3Ex(baseObject, poly, lineProps, fillProps, objectBehaviorFlags, baseObject.DrawingPriority);
		}

		public virtual void InsertPoly2ExNoClip(BaseObject baseObject, Poly2Ex poly,
				LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			base.InsertPoly2Ex(baseObject, poly, lineProps, fillProps, objectBehaviorFlags, baseObject.DrawingPriority);
		}

		#endregion

		#region meshes

		/// <summary>
		/// Cuts the mesh of the scene node at the section plane: its cut faces are outlined with
		/// <see cref="ClipLineProps"/> and filled (with <paramref name="fillProps"/> or, when that
		/// is empty, <see cref="ClipDefaultFillProps"/>); its border edges behind the plane are
		/// drawn with <paramref name="lineProps"/>.
		/// </summary>
		public virtual void InsertMeshObject(BaseObject baseObject, ISceneNode sceneNode,
				LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			if (baseObject == null || sceneNode == null)
			{
				return;
			}
			int priority = baseObject.DrawingPriority;
			MeshInfo meshInfo = new MeshInfo(sceneNode, this.Transform.Inverse(), this.RepresentationFlags);
			TriangledObject triangles = new TriangledObject(meshInfo);

			List<Vector3[]> cutSegments = new List<Vector3[]>();
			for (int t = 0; t < triangles.faceTris.Count; t++)
			{
				Triangle3 tri = triangles.faceTris[t];
				bool[] borders = triangles.borderEdges[t];
				Vector3[] corners = new Vector3[] { tri.p1, tri.p2, tri.p3 };

				// the cut of the triangle with the section plane
				List<Vector3> cut = new List<Vector3>();
				for (int e = 0; e < 3; e++)
				{
					Vector3 a = corners[e];
					Vector3 b = corners[(e + 1) % 3];
					if ((a.z > Epsilon && b.z < -Epsilon) || (a.z < -Epsilon && b.z > Epsilon))
					{
						cut.Add(PointAtDepthZero(a, b));
					}
					else if (Math.Abs(a.z) <= Epsilon && !ContainsPoint(cut, a))
					{
						cut.Add(new Vector3(a));
					}
				}
				if (cut.Count == 2)
				{
					cutSegments.Add(new Vector3[] { cut[0], cut[1] });
				}

				// the edges behind the plane; with hidden lines removed only of faces turned to the viewer
				if (this.hiddenLineRemoval && FacesAway(tri))
				{
					continue;
				}
				for (int e = 0; e < 3; e++)
				{
					if (!borders[e])
					{
						continue;
					}
					Vector3 p1 = new Vector3(corners[e]);
					Vector3 p2 = new Vector3(corners[(e + 1) % 3]);
					if (ClipSegment(ref p1, ref p2))
					{
						base.InsertLineSegment(baseObject, ViewManCtoWC(p1), ViewManCtoWC(p2), lineProps, objectBehaviorFlags, priority);
					}
				}
			}

			InsertCutOutlines(baseObject, cutSegments, lineProps, fillProps, objectBehaviorFlags, priority);
		}

		/// <summary>
		/// Cuts the solid at the section plane like <see cref="InsertMeshObject"/>: the cut faces
		/// are outlined with <see cref="ClipLineProps"/> and filled (with <paramref name="fillProps"/>
		/// or, when that is empty, <see cref="ClipDefaultFillProps"/>); the edges of its faces behind
		/// the plane are drawn with <paramref name="lineProps"/>.
		/// </summary>
		public virtual void InsertSolid(BaseObject baseObject, Torvolio.CySolid.Solid solid,
				LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags)
		{
			if (baseObject == null || solid == null)
			{
				return;
			}
			int priority = baseObject.DrawingPriority;
			List<Vector3[]> cutSegments = new List<Vector3[]>();
			foreach (Poly3Ex face in solid.FacesPolys())
			{
				List<List<Vector3>> contours = new List<List<Vector3>>();
				foreach (Poly3 contour in face.Contours)
				{
					List<Vector3> points = new List<Vector3>();
					foreach (Vector3 point in contour.Points)
					{
						points.Add(WCtoViewManC(point));
					}
					if (points.Count > 1)
					{
						contours.Add(points);
					}
				}
				if (contours.Count == 0)
				{
					continue;
				}
				// the face normal (Newell) of the outer contour
				List<Vector3> outer = contours[0];
				double nx = 0.0, ny = 0.0, nz = 0.0;
				for (int i = 0; i < outer.Count; i++)
				{
					Vector3 a = outer[i];
					Vector3 b = outer[(i + 1) % outer.Count];
					nx += (a.y - b.y) * (a.z + b.z);
					ny += (a.z - b.z) * (a.x + b.x);
					nz += (a.x - b.x) * (a.y + b.y);
				}

				// the cut of the face with the section plane: the crossings of its contours, paired
				// along the cut line (a point on the plane counts as behind it)
				List<Vector3> crossings = new List<Vector3>();
				foreach (List<Vector3> points in contours)
				{
					for (int i = 0; i < points.Count; i++)
					{
						Vector3 a = points[i];
						Vector3 b = points[(i + 1) % points.Count];
						if ((a.z > Epsilon) != (b.z > Epsilon))
						{
							crossings.Add(PointAtDepthZero(a, b));
						}
					}
				}
				// the cut line runs along normal x (0, 0, 1)
				double dx = ny, dy = -nx;
				crossings.Sort((p, q) => (p.x * dx + p.y * dy).CompareTo(q.x * dx + q.y * dy));
				for (int i = 0; i + 1 < crossings.Count; i += 2)
				{
					if (!NearEqual(crossings[i], crossings[i + 1]))
					{
						cutSegments.Add(new Vector3[] { crossings[i], crossings[i + 1] });
					}
				}

				// the edges behind the plane; with hidden lines removed only of faces turned to the viewer
				if (this.hiddenLineRemoval && nz < 0.0)
				{
					continue;
				}
				foreach (List<Vector3> points in contours)
				{
					for (int i = 0; i < points.Count; i++)
					{
						Vector3 p1 = new Vector3(points[i]);
						Vector3 p2 = new Vector3(points[(i + 1) % points.Count]);
						if (ClipSegment(ref p1, ref p2))
						{
							base.InsertLineSegment(baseObject, ViewManCtoWC(p1), ViewManCtoWC(p2), lineProps, objectBehaviorFlags, priority);
						}
					}
				}
			}
			InsertCutOutlines(baseObject, cutSegments, lineProps, fillProps, objectBehaviorFlags, priority);
		}

		/// <summary>
		/// The cut faces: the segments joined to closed outlines, filled; open pieces as lines.
		/// </summary>
		private void InsertCutOutlines(BaseObject baseObject, List<Vector3[]> cutSegments,
				LineProperties lineProps, FillProperties fillProps, V2DObjectBehaviorFlags objectBehaviorFlags, int priority)
		{
			FillProperties cutFill = fillProps != null && !IsEmptyFill(fillProps) ? fillProps : this.clipDefaultFillProps;
			LineProperties cutLine = this.clipLineProps ?? lineProps;
			foreach (List<Vector3> outline in JoinSegments(cutSegments))
			{
				Poly2 poly2 = new Poly2();
				foreach (Vector3 point in outline)
				{
					poly2.Points.Add(new Vector2(point.x, point.y));
				}
				poly2.Closed = outline.Count > 2;
				if (poly2.Closed)
				{
					InsertPoly2(baseObject, poly2, cutLine, cutFill, objectBehaviorFlags, priority);
				}
				else
				{
					for (int i = 0; i + 1 < outline.Count; i++)
					{
						base.InsertLineSegment(baseObject, ViewManCtoWC(outline[i]), ViewManCtoWC(outline[i + 1]), cutLine, objectBehaviorFlags, priority);
					}
				}
			}
		}

		private static bool IsEmptyFill(FillProperties fillProps)
		{
			return object.ReferenceEquals(fillProps, FillProperties.Empty);
		}

		/// <summary>
		/// True for a triangle whose normal points away from the viewer (looking down -z).
		/// </summary>
		private static bool FacesAway(Triangle3 tri)
		{
			double nz = (tri.p2.x - tri.p1.x) * (tri.p3.y - tri.p1.y) - (tri.p2.y - tri.p1.y) * (tri.p3.x - tri.p1.x);
			return nz < 0.0;
		}

		private static bool ContainsPoint(List<Vector3> points, Vector3 point)
		{
			foreach (Vector3 p in points)
			{
				if (NearEqual(p, point))
				{
					return true;
				}
			}
			return false;
		}

		private static bool NearEqual(Vector3 a, Vector3 b)
		{
			return Math.Abs(a.x - b.x) < 1e-6 && Math.Abs(a.y - b.y) < 1e-6 && Math.Abs(a.z - b.z) < 1e-6;
		}

		/// <summary>
		/// Joins segments sharing end points into outlines (closed ones end where they start, the
		/// first point is not repeated).
		/// </summary>
		private static List<List<Vector3>> JoinSegments(List<Vector3[]> segments)
		{
			List<List<Vector3>> outlines = new List<List<Vector3>>();
			List<Vector3[]> rest = new List<Vector3[]>(segments);
			while (rest.Count > 0)
			{
				List<Vector3> outline = new List<Vector3>();
				outline.Add(rest[0][0]);
				outline.Add(rest[0][1]);
				rest.RemoveAt(0);
				bool extended = true;
				while (extended && !NearEqual(outline[0], outline[outline.Count - 1]))
				{
					extended = false;
					for (int i = 0; i < rest.Count; i++)
					{
						Vector3 last = outline[outline.Count - 1];
						if (NearEqual(rest[i][0], last))
						{
							outline.Add(rest[i][1]);
						}
						else if (NearEqual(rest[i][1], last))
						{
							outline.Add(rest[i][0]);
						}
						else
						{
							continue;
						}
						rest.RemoveAt(i);
						extended = true;
						break;
					}
				}
				if (outline.Count > 2 && NearEqual(outline[0], outline[outline.Count - 1]))
				{
					outline.RemoveAt(outline.Count - 1);
				}
				else if (outline.Count == 3 && NearEqual(outline[0], outline[2]))
				{
					outline.RemoveAt(2);
				}
				outlines.Add(outline);
			}
			return outlines;
		}

		#endregion

		#region clipping

		/// <summary>
		/// The point where the segment from a to b crosses z = 0.
		/// </summary>
		private static Vector3 PointAtDepthZero(Vector3 a, Vector3 b)
		{
			double t = a.z / (a.z - b.z);
			return new Vector3(a.x + (b.x - a.x) * t, a.y + (b.y - a.y) * t, 0.0);
		}

		/// <summary>
		/// Clips the segment (view manager coordinates) to z &lt;= 0; false when nothing is left.
		/// </summary>
		private static bool ClipSegment(ref Vector3 p1, ref Vector3 p2)
		{
			bool in1 = p1.z <= Epsilon;
			bool in2 = p2.z <= Epsilon;
			if (in1 && in2)
			{
				return true;
			}
			if (!in1 && !in2)
			{
				return false;
			}
			Vector3 cut = PointAtDepthZero(p1, p2);
			if (in1)
			{
				p2 = cut;
			}
			else
			{
				p1 = cut;
			}
			return true;
		}

		/// <summary>
		/// Clips the closed polygon (view manager coordinates) to z &lt;= 0 (Sutherland-Hodgman).
		/// </summary>
		private static List<Vector3> ClipPolygon(List<Vector3> points)
		{
			List<Vector3> result = new List<Vector3>();
			for (int i = 0; i < points.Count; i++)
			{
				Vector3 current = points[i];
				Vector3 next = points[(i + 1) % points.Count];
				bool currentIn = current.z <= Epsilon;
				bool nextIn = next.z <= Epsilon;
				if (currentIn)
				{
					result.Add(current);
				}
				if (currentIn != nextIn)
				{
					result.Add(PointAtDepthZero(current, next));
				}
			}
			return result;
		}

		#endregion

		#region serialization / cloning

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("SectionData", this.sectionData);
			info.AddValue("HiddenLineRemoval", this.hiddenLineRemoval);
			info.AddValue("IsHidden", this.isHidden);
			info.AddValue("ClipLineProps", this.clipLineProps);
			info.AddValue("ClipDefaultFillProps", this.clipDefaultFillProps);
		}

		public override object Clone()
		{
			ViewManSection dup = new ViewManSection(this);
			dup.viewManGuid = Guid.NewGuid();
			return dup;
		}

		#endregion
	}
}
