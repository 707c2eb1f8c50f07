/*
 * Builds a face, vertex and edge topology over polygons whose corners index into a MacroMesh's
 * node list, then judges whether a set of surfaces forms a valid closed body or splits it into
 * separate bodies. Faces are added first with AddSurface or AddFace, which map each mesh node to
 * one shared Vertex. BuildTopology then pairs opposite sides of different faces into Edge objects,
 * flags folded edges and fills the vertex neighbour lists. HasDefects and the edge checks read
 * that state, so they must run after BuildTopology; IsInvalid and SplitIntoBodies chain these
 * steps.
 */
using System;
using System.Collections.Generic;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.BridaRen.Lib3D;
using Brivelin.PrilaZo.Collections;
using Brivelin.PlugIns.PsiTherm3D.Mesh;

namespace MeshTopology {
	class SurfaceTopology {
		/// <summary>
		/// Index is the vertex's position in vertices, NodeIndex is its mesh node, and Neighbours
		/// holds the local indices of the vertices that follow it in some face.
		/// </summary>
		public class Vertex {
			public int Index;
			public int NodeIndex;
			public bool HasFoldedEdge;
			public List<int> Neighbours=new List<int>();
			public Vertex(int index, int nodeIndex) {
				this.Index=index;
				this.NodeIndex=nodeIndex;
			}
		}

		/// <summary>
		/// StartNode and EndNode are mesh node indices, not local vertex indices, ordered as First
		/// walks them; Second walks the same side in the opposite direction.
		/// </summary>
		public class Edge {
			public int StartNode;
			public int EndNode;
			public Face First;
			public Face Second;
			public bool IsFolded;
			public Edge(int startNode, int endNode, Face first, Face second) {
				this.StartNode=startNode;
				this.EndNode=endNode;
				this.First=first;
				this.Second=second;
			}
		}

		/// <summary>
		/// Edges[i] is the side from VertexIndices[i] to the next corner, wrapping to corner 0, and
		/// stays null until BuildTopology pairs it.
		/// </summary>
		public class Face {
			public int[] VertexIndices;
			public Edge[] Edges;
			public Brivelin.CyMath.Plane FacePlane;
			public MacroSolidSurface Surface;
			public Face(int vertexCount) {
				this.VertexIndices=new int[vertexCount];
				this.Edges=new Edge[vertexCount];
				for(int i=0; i<vertexCount; i++) {
					this.Edges[i]=null;
				}
			}
		}

		/// <summary>
		/// Set by BuildTopology when any edge is folded; HasDefects() then also requires every face
		/// side to be paired.
		/// </summary>
		internal bool hasFoldedEdges;
		internal bool withEdges;
		internal MacroMesh mesh;
		internal List<Vertex> vertices=new List<Vertex>();
		internal List<Face> faces=new List<Face>();
		internal List<Edge> edges=new List<Edge>();
		public SurfaceTopology(MacroMesh mesh, bool withEdges) {
			this.withEdges=withEdges;
			this.mesh=mesh;
		}

		/// <summary>
		/// Scans linearly; the Add methods call this before creating a vertex, so each mesh node
		/// gets at most one vertex.
		/// </summary>
		private Vertex FindVertex(int nodeIndex) {
			foreach(Vertex current in this.vertices) {
				Vertex vertex=current;
				if(vertex.NodeIndex==nodeIndex) {
					return vertex;
				}
			}
			return null;
		}

		/// <summary>
		/// Computes the face normal by Newell's method from corner pairs. For the square (0,0,0),
		/// (1,0,0), (1,1,0), (0,1,0), only the z sum is non-zero at 2, which gives normal (0,0,1)
		/// and dw = 0 from the first corner.
		/// </summary>
		private Brivelin.CyMath.Plane ComputePlane(Face face) {
			int num=face.VertexIndices.Length;
			double num2=0.0;
			double num3=0.0;
			double num4=0.0;
			double num5=0.0;
			double num6=0.0;
			double num7=0.0;
			for(int i=0; i<num; i++) {
				int num8=i+1;
				if(num8>=num) {
					num8=0;
				}
				Vector3 coord=((List<MeshNode>)this.mesh.coords)[this.vertices[face.VertexIndices[i]].NodeIndex].coord;
				Vector3 coord2=((List<MeshNode>)this.mesh.coords)[this.vertices[face.VertexIndices[num8]].NodeIndex].coord;
				num7+=(coord.y-coord2.y)*(coord.z+coord2.z);
				num6+=(coord.z-coord2.z)*(coord.x+coord2.x);
				num5+=(coord.x-coord2.x)*(coord.y+coord2.y);
				num4+=coord.x;
				num3+=coord.y;
				num2+=coord.z;
			}
			double num9=Util.Sqrt(num7*num7+num6*num6+num5*num5);
			// A near-zero normal, as from collinear or coincident corners, yields null instead of
			// a plane.
			if(num9<1E-08) {
				return null;
			}
			Vector3 vector=new Vector3(num7/num9, num6/num9, num5/num9);
			double dw=vector.DotProduct(((List<MeshNode>)this.mesh.coords)[this.vertices[face.VertexIndices[0]].NodeIndex].coord);
			return new Brivelin.CyMath.Plane(vector, dw);
		}

		public void AddSurface(MacroSolidSurface surface) {
			Face face=new Face(surface.indexList.Length);
			face.Surface=surface;
			if(this.withEdges) {
				face.FacePlane=surface.GetPolygonPlane(this.mesh);
				// With edges enabled, a surface without a polygon plane is dropped entirely,
				// adding neither a face nor vertices.
				if(face.FacePlane==null) {
					return;
				}
			}
			int num=0;
			int[] indexList=surface.indexList;
			for(int i=0; i<indexList.Length; i++) {
				int index = indexList[i];
				Vertex vertex=this.FindVertex(index);
				if(vertex==null) {
					vertex=new Vertex(this.vertices.Count, index);
					this.vertices.Add(vertex);
				}
				face.VertexIndices[num]=vertex.Index;
				num++;
			}
			this.faces.Add(face);
		}

		/// <summary>
		/// Rebuilds another topology's face here. Its source-local indices go through the source's
		/// vertices to mesh nodes, then to this topology's vertices. ComputePlane runs on the
		/// source because the face's indices refer to the source's vertex list. The face is added
		/// even if that plane comes back null.
		/// </summary>
		public void AddFace(SurfaceTopology source, Face sourceFace) {
			Face face=new Face(sourceFace.VertexIndices.Length);
			face.Surface=sourceFace.Surface;
			if(this.withEdges) {
				if(sourceFace.FacePlane==null) {
					face.FacePlane=source.ComputePlane(sourceFace);
				}
				else {
					face.FacePlane=new Brivelin.CyMath.Plane(sourceFace.FacePlane);
				}
			}
			int num=0;
			int[] vertexIndices = sourceFace.VertexIndices;
			for(int i=0; i<vertexIndices.Length; i++) {
				int index = vertexIndices[i];
				int index2=source.vertices[index].NodeIndex;
				Vertex vertex=this.FindVertex(index2);
				if(vertex==null) {
					vertex=new Vertex(this.vertices.Count, index2);
					this.vertices.Add(vertex);
				}
				face.VertexIndices[num]=vertex.Index;
				num++;
			}
			this.faces.Add(face);
		}

		/// <summary>
		/// Shell sort with a gap that halves each pass, ordering faces by corner count with the
		/// largest first. For example, counts [3, 4] have gap 1, and since 3 &gt;= 4 fails they are
		/// swapped to [4, 3]. Equal counts stop the inner loop, so they are never swapped.
		/// </summary>
		public void SortFacesBySize() {
			int count = this.faces.Count;
			for(int num=count/2; num>0; num/=2) {
				for(int i=num; i<count; i++) {
					for(int num2=i-num; num2>=0; num2-=num) {
						if(this.faces[num2].VertexIndices.Length>=this.faces[num2+num].VertexIndices.Length) {
							break;
						}
						int num3=num2+num;
						Face value=this.faces[num2];
						this.faces[num2]=this.faces[num3];
						this.faces[num3]=value;
					}
				}
			}
		}

		/// <summary>
		/// Rebuilds the neighbour lists from scratch and, with edges enabled, the edge list. A face
		/// side already holding an edge is not paired again.
		/// </summary>
		public void BuildTopology() {
			using(List<Vertex>.Enumerator enumerator=this.vertices.GetEnumerator()) {
				while(enumerator.MoveNext()) {
					Vertex vertex=enumerator.Current;
					vertex.Neighbours.Clear();
				}
			}
			if(this.withEdges) {
				this.edges=new List<Edge>();
				foreach(Face current in this.faces) {
					for(int i=0; i<current.VertexIndices.Length; i++) {
						int num=(i+1)%current.VertexIndices.Length;
						// Skips slots filled earlier, including those filled from the partner side
						// of an earlier pairing in this loop.
						if(current.Edges[i]==null) {
							int index=this.vertices[current.VertexIndices[i]].NodeIndex;
							int index2=this.vertices[current.VertexIndices[num]].NodeIndex;
							foreach(Face current2 in this.faces) {
								if(current.Edges[i]!=null) {
									break;
								}
								if(!current2.Equals(current)) {
									for(int j=0; j<current2.VertexIndices.Length; j++) {
										if(current2.Edges[j]==null) {
											int num2=(j+1)%current2.VertexIndices.Length;
											int index3=this.vertices[current2.VertexIndices[j]].NodeIndex;
											int index4=this.vertices[current2.VertexIndices[num2]].NodeIndex;
											// A side pairs only with a side running the opposite
											// way: face A's 5→7 matches face B's 7→5, but not
											// another 5→7. The first such face in list order wins.
											if(index==index4&&index2==index3) {
												Edge edge=new Edge(index, index2, current, current2);
												this.edges.Add(edge);
												current.Edges[i]=edge;
												current2.Edges[j]=edge;
												// Steps from the edge start within the second face's
												// plane, perpendicular to the edge. If that point
												// lies more than 1E-05 from the first face's plane,
												// the two faces are not coplanar and the edge is
												// marked folded, whichever side of the plane the
												// point lies on.
												Vector3 coord=((List<MeshNode>)this.mesh.coords)[index].coord;
												Vector3 vec=((List<MeshNode>)this.mesh.coords)[index2].coord-coord;
												Vector3 v=Vector3.CrossProduct(vec, current2.FacePlane.Normal);
												Vector3 coord2=coord+v;
												if(Math.Abs(current.FacePlane.GetDistance(coord2))>1E-05) {
													edge.IsFolded=true;
													this.hasFoldedEdges=true;
												}
												break;
											}
										}
									}
								}
							}
						}
					}
				}
				foreach(Face current3 in this.faces) {
					// Adds each corner's successor once; HasFoldedEdge is checked only when that
					// successor is first added.
					for(int k=0; k<current3.VertexIndices.Length; k++) {
						int num3=(k+1)%current3.VertexIndices.Length;
						Vertex vertex=this.vertices[current3.VertexIndices[k]];
						if(!vertex.Neighbours.Contains(current3.VertexIndices[num3])) {
							vertex.Neighbours.Add(current3.VertexIndices[num3]);
							if(current3.Edges[k]!=null&&current3.Edges[k].IsFolded) {
								vertex.HasFoldedEdge=true;
							}
						}
					}
				}
				return;
			}
			// Without edges, only the neighbour lists are filled, and hasFoldedEdges stays false.
			foreach(Face current4 in this.faces) {
				for(int l=0; l<current4.VertexIndices.Length; l++) {
					int num4=(l+1)%current4.VertexIndices.Length;
					Vertex vertex=this.vertices[current4.VertexIndices[l]];
					if(!vertex.Neighbours.Contains(current4.VertexIndices[num4])) {
						vertex.Neighbours.Add(current4.VertexIndices[num4]);
					}
				}
			}
		}

		/// <summary>
		/// Returns the first node in list order for which MeshGenerator3D.F accepts the position
		/// and the node's coordinate, or null.
		/// </summary>
		private static MeshNode FindNode(Vector3 position, BaseList<MeshNode> nodes) {
			using(List<MeshNode>.Enumerator enumerator=((List<MeshNode>)nodes).GetEnumerator()) {
				while(enumerator.MoveNext()) {
					MeshNode current=enumerator.Current;
					if(MeshGenerator3D.F(position, current.coord)) {
						return current;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Without edges, only vertices with fewer than 3 neighbours count as invalid. With edges,
		/// any unpaired face side also counts, as does any edge crossing the interior of a face it
		/// does not bound.
		/// </summary>
		public static bool IsInvalid(MacroMesh mesh, List<MacroSolidSurface> surfaces, bool withEdges) {
			if(!withEdges) {
				SurfaceTopology topology=new SurfaceTopology(mesh, false);
				foreach(MacroSolidSurface current in surfaces) {
					topology.AddSurface(current);
				}
				topology.BuildTopology();
				if(topology.HasDefects()) {
					return true;
				}
			}
			else {
				SurfaceTopology topology2=new SurfaceTopology(mesh, true);
				foreach(MacroSolidSurface current2 in surfaces) {
					topology2.AddSurface(current2);
				}
				topology2.BuildTopology();
				if(topology2.HasDefects(true)) {
					return true;
				}
				if(topology2.HasEdgeCrossingFace()) {
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Returns true at the first edge whose segment meets the interior of a face with a plane
		/// that neither of its two faces owns.
		/// </summary>
		public bool HasEdgeCrossingFace() {
			using(List<Edge>.Enumerator enumerator=this.edges.GetEnumerator()) {
				while(enumerator.MoveNext()) {
					Edge current=enumerator.Current;
					RayXYZ rayXYZ=new RayXYZ(true, ((List<MeshNode>)this.mesh.coords)[current.StartNode].coord, ((List<MeshNode>)this.mesh.coords)[current.EndNode].coord);
					using(List<Face>.Enumerator enumerator2=this.faces.GetEnumerator()) {
						while(enumerator2.MoveNext()) {
							Face current2=enumerator2.Current;
							if(current2.FacePlane!=null) {
								if(current2.Equals(current.First) || current2.Equals(current.Second)) {
									continue;
								}
								// Places the plane through the face's first corner, so the test
								// uses the face's actual position with its stored normal.
								Brivelin.CyMath.PlanePN planePN=new Brivelin.CyMath.PlanePN(((List<MeshNode>)this.mesh.coords)[this.vertices[current2.VertexIndices[0]].NodeIndex].coord, current2.FacePlane.Normal);
								Vector3 v=rayXYZ.InterSection(planePN);
								if(v!=null) {
									double lambdaInterSection=rayXYZ.GetLambdaInterSection(planePN);
									// Keeps intersections whose ray parameter lies between the
									// edge's start and its direction length, with 1e-4 slack on
									// both ends.
									if(-0.0001<lambdaInterSection && lambdaInterSection<rayXYZ.Dir.Length+0.0001) {
										// Maps the face into a frame where it lies in the xy
										// plane, so the point and the corners can be compared in
										// 2D by dropping z.
										Matrix34 matrix = planePN.CreateInverseMatrix();
										Poly3 poly3=new Poly3();
										int[] vertexIndices = current2.VertexIndices;
										for(int i=0; i<vertexIndices.Length; i++) {
											int index = vertexIndices[i];
											int index2=this.vertices[index].NodeIndex;
											Vector3 aVector3=matrix.MultPoint(((List<MeshNode>)this.mesh.coords)[index2].coord);
											poly3.Points.Add(aVector3);
										}
										Poly2 poly4=new Poly2(poly3);
										Vector3 v2=matrix.MultPoint(v);
										Vector2 v3=new Vector2(v2.x, v2.y);
										bool flag=false;
										// A point within 1e-4 of any face side counts as touching
										// rather than crossing, so it is not reported.
										for(int j=0; j<poly4.Points.Count; j++) {
											int num=(j+1)%poly4.Points.Count;
											if(Vector2.IsPointOnLine(v3, poly4.Points[j], poly4.Points[num], 0.0001)) {
												flag=true;
												break;
											}
										}
										if(!flag) {
											poly4.RemoveDuplicates();
											poly4.RemoveUnnecessaryPoints();
											// A polygon with fewer than 3 points left after
											// cleanup has no interior and is skipped.
											if(poly4.Points.Count>=3) {
												if(poly4.IsPointInside(v3, true, false)) {
													return true;
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			return false;
		}

		public bool HasEdgePiercingFace() {
			using(List<Edge>.Enumerator enumerator=this.edges.GetEnumerator()) {
				while(enumerator.MoveNext()) {
					Edge edge=enumerator.Current;
					Line3 aLine=new Line3(((List<MeshNode>)this.mesh.coords)[edge.StartNode].coord, ((List<MeshNode>)this.mesh.coords)[edge.EndNode].coord);
					using(List<Face>.Enumerator enumerator2=this.faces.GetEnumerator()) {
						while(enumerator2.MoveNext()) {
							Face face=enumerator2.Current;
							if(face.Equals(edge.First) || face.Equals(edge.Second)) {
								double num=face.FacePlane.GetDistance(aLine.p1);
								double num2=face.FacePlane.GetDistance(aLine.p2);
							}
						}
					}
				}
			}
			using(List<Edge>.Enumerator enumerator3=this.edges.GetEnumerator()) {
				while(enumerator3.MoveNext()) {
					Edge edge2=enumerator3.Current;
					new Line3(((List<MeshNode>)this.mesh.coords)[edge2.StartNode].coord, ((List<MeshNode>)this.mesh.coords)[edge2.EndNode].coord);
					using(List<Face>.Enumerator enumerator4=this.faces.GetEnumerator()) {
						while(enumerator4.MoveNext()) {
							Face current = enumerator4.Current;
							Poly3 poly = new Poly3();
							int[] vertexIndices = current.VertexIndices;
							for(int i=0; i<vertexIndices.Length; i++) {
								int index = vertexIndices[i];
								int index2=this.vertices[index].NodeIndex;
								Vector3 vector=((List<MeshNode>)this.mesh.coords)[index2].coord.Clone() as Vector3;
								poly.Points.Add(vector);
							}
							Brivelin.CyMath.Plane gPlane = poly.GetPolygonPlane();
							MacroBaseEle.U(current.FacePlane, gPlane);
						}
					}
				}
			}
			// Returns true at the first edge that passes through the inside of a face it does not
			// bound, with 1e-5 tolerances.
			using(List<Edge>.Enumerator enumerator5=this.edges.GetEnumerator()) {
				while(enumerator5.MoveNext()) {
					Edge edge3=enumerator5.Current;
					Line3 aLine2=new Line3(((List<MeshNode>)this.mesh.coords)[edge3.StartNode].coord, ((List<MeshNode>)this.mesh.coords)[edge3.EndNode].coord);
					foreach(Face face2 in this.faces) {
						if(face2.FacePlane!=null) {
							if(!face2.Equals(edge3.First) && !face2.Equals(edge3.Second)) {
								double num3=face2.FacePlane.GetDistance(aLine2.p1);
								double num4=face2.FacePlane.GetDistance(aLine2.p2);
								// An edge lying in the face's plane is skipped.
								if(Math.Abs(num3)<1E-05 && Math.Abs(num4)<1E-05) {
									continue;
								}
								// Equal signed distances mean the edge is parallel to the plane
								// and off it, so it cannot cross.
								if(Math.Abs(num3-num4)>=1E-05) {
									IntersectionResult intersectionResult=aLine2.Intersection(face2.FacePlane);
									if(intersectionResult.IsIntersecting) {
										if(aLine2.OnLineSegment(intersectionResult.Intersection3, 1E-05)) {
											Brivelin.CyMath.Matrix4 contaningMatrix = face2.FacePlane.CreateInverseMatrix();
											Poly3 poly2=new Poly3();
											int[] vertexIndices2 = face2.VertexIndices;
											for(int i=0; i<vertexIndices2.Length; i++) {
												int index3 = vertexIndices2[i];
												int index4=this.vertices[index3].NodeIndex;
												Vector3 item=((List<MeshNode>)this.mesh.coords)[index4].coord.Clone() as Vector3;
												poly2.Points.Add(item);
											}
											bool flag=false;
											foreach(Vector3 point in poly2.Points) {
												// The face is skipped if MeshGenerator3D.F accepts
												// any of its corners together with the intersection
												// point.
												if(MeshGenerator3D.F(point, intersectionResult.Intersection3)) {
													flag=true;
													break;
												}
											}
											if(!flag) {
												poly2.Transform(contaningMatrix);
												Poly2 poly3=new Poly2(poly2);
												poly3.RemoveDuplicates();
												poly3.RemoveUnnecessaryPoints();
												if(poly3.Points.Count>=3) {
													Vector3 v=intersectionResult.Intersection3.Transformed(contaningMatrix);
													Vector2 v2=new Vector2(v.x, v.y);
													// The point must not satisfy IsPointOfPoly with
													// tolerance 1e-7, and must fall inside the polygon,
													// before a piercing is reported.
													if(!poly3.IsPointOfPoly(v2, 1E-07)) {
														if(poly3.IsPointInside(v2, true, false)) {
															return true;
														}
													}
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
			return false;
		}

		/// <summary>
		/// A vertex with fewer than 3 distinct successors is a defect: a cube corner gets 3, while
		/// a corner of a lone quad gets 1. requireClosedEdges additionally rejects any unpaired
		/// face side.
		/// </summary>
		public bool HasDefects(bool requireClosedEdges) {
			using(List<Vertex>.Enumerator enumerator=this.vertices.GetEnumerator()) {
				while(enumerator.MoveNext()) {
					Vertex vertex=enumerator.Current;
					if(vertex.Neighbours.Count<3) {
						return true;
					}
				}
			}
			if(requireClosedEdges) {
				foreach(Face current in this.faces) {
					for(int i=0; i<current.Edges.Length; i++) {
						if(current.Edges[i]==null) {
							return true;
						}
					}
				}
			}
			return false;
		}
		public bool HasDefects() {
			// Side closure is enforced only once BuildTopology has found a folded edge.
			return this.HasDefects(this.hasFoldedEdges);
		}

		/// <summary>
		/// Collects the face across each paired side, skipping faces already in exclude; it does
		/// not dedupe within one call.
		/// </summary>
		private List<Face> GetNeighbourFaces(Face face, List<Face> exclude) {
			List<Face> list=new List<Face>();
			Edge[] faceEdges = face.Edges;
			for(int i=0; i<faceEdges.Length; i++) {
				Edge edge=faceEdges[i];
				if(edge!=null) {
					if(face.Equals(edge.First)) {
						if(!exclude.Contains(edge.Second)) {
							list.Add(edge.Second);
						}
					}
					else if(!exclude.Contains(edge.First)) {
						list.Add(edge.First);
					}
				}
			}
			return list;
		}

		/// <summary>
		/// Expands ring by ring across paired sides, using the growing list both as the result and
		/// as the set of faces already seen. It stops when a ring adds nothing, or after as many
		/// rounds as there are faces.
		/// </summary>
		private List<Face> CollectConnectedFaces(Face start) {
			List<Face> list=new List<Face>();
			List<Face> list2=this.GetNeighbourFaces(start, list);
			list.AddRange(list2);
			list.Add(start);
			int num=0;
			while(num<this.faces.Count) {
				List<Face> list3=new List<Face>();
				using(List<Face>.Enumerator enumerator=list2.GetEnumerator()) {
					while(enumerator.MoveNext()) {
						Face face = enumerator.Current;
						List<Face> list4=this.GetNeighbourFaces(face, list);
						list.AddRange(list4);
						list3.AddRange(list4);
					}
				}
				if(list3.Count<1) {
					break;
				}
				list2=list3;
				num++;
			}
			return list;
		}

		/// <summary>
		/// Returns null for fewer than 4 faces, and an empty list when the faces reached from the
		/// first one number as many as all faces. Otherwise each group of more than 3 faces becomes
		/// its own topology and is kept only if it has no defects. For example, 12 faces forming
		/// two separate cubes give two groups of 6. Groups or leftovers of 3 faces or fewer are
		/// dropped.
		/// </summary>
		public List<SurfaceTopology> SplitIntoBodies() {
			if(this.faces.Count<4) {
				return null;
			}
			List<SurfaceTopology> list=new List<SurfaceTopology>();
			List<Face> list2=new List<Face>(this.faces);
			Face start=list2[0];
			int num=0;
			do {
				List<Face> list3=this.CollectConnectedFaces(start);
				if(list3.Count==this.faces.Count) {
					return new List<SurfaceTopology>();
				}
				if(list3.Count>3 && list3.Count<this.faces.Count) {
					SurfaceTopology topology=new SurfaceTopology(this.mesh, true);
					using(List<Face>.Enumerator enumerator=list3.GetEnumerator()) {
						while(enumerator.MoveNext()) {
							Face face=enumerator.Current;
							topology.AddFace(this, face);
						}
					}
					topology.BuildTopology();
					if(!topology.HasDefects()) {
						list.Add(topology);
					}
				}
				using(List<Face>.Enumerator enumerator2=list3.GetEnumerator()) {
					while(enumerator2.MoveNext()) {
						Face face2=enumerator2.Current;
						list2.Remove(face2);
					}
				}
				// At most 3 remaining faces cannot form a body, so the search ends there.
				if(list2.Count>3) {
					start=list2[0];
				}
				else {
					start=null;
				}
				num++;
			} while(start!=null && num<this.faces.Count);
			return list;
		}
	}
}
