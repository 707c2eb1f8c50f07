/*
 * Holds a solid mesh element as an array of faces, each a list of indices into the coordinate
 * array of the owning detail's macro mesh. Faces arrive in one of two ways. SwitchSurfaces takes
 * them from the bound surfaces and splits non-planar polygons into triangle fans. The other way is
 * the sequence MakeTempFaceList, then AddTempSolidSurface, then CreateFaceArray. The face array is
 * serialized under "faces" and feeds node collection, edge drawing and boundary flagging, and it
 * is passed to the base-class helpers for cutting and visualisation. Most members read facesArr
 * directly, so they expect it to be set before they are called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Schema;
using System.Runtime.Serialization;

using Brivelin.CyGUI;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Elements;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Collections;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Instances;
using Brivelin.CyVisu.Colors;
using Brivelin.CyVisu.Primitives;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.CySolid;

using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Base;

namespace Brivelin.PlugIns.PsiTherm3D.Mesh
{
	[Serializable]
	internal class MacroSolid : MacroBaseEle, ISerializable
	{
		/// <summary>
		/// Exists only between MakeTempFaceList and CreateFaceArray; an AddTempSolidSurface call
		/// outside that window hits the catch and adds nothing.
		/// </summary>
		private BaseList<MacroSolidSurface> tmpfaceList;
		private MacroSolidSurface[] facesArr;

		public MacroSolid(ISuperElement3D anElement)
			: base(anElement) { }

		protected MacroSolid(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			try
			{
				// When "faces" is absent from the stream, GetValue throws and facesArr stays null;
				// GetFaces then returns an empty array.
				facesArr = (MacroSolidSurface[])info.GetValue("faces", typeof(MacroSolidSurface[]));
			}
			catch { }
		}

		internal MacroSolidSurface[] Faces
		{
			get { return facesArr; }
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// The key must match the one read in the deserializing constructor.
			info.AddValue("faces", facesArr);
		}

		/// <summary>
		/// get the new faces from the bound surfaces
		/// </summary>
		internal override bool SwitchSurfaces(out MacroSolid newSolid)
		{
			newSolid = null;
			// A null result means there is nothing to switch: the current faces are kept and the
			// call still succeeds.
			MacroSolidSurface[] faces = GetBoundSurfaces();
			if (faces == null) return true;
			// Four faces is the fewest that can close a solid (a tetrahedron), so fewer empties
			// the face array and reports failure.
			if (faces.Length < 4)
			{
				facesArr = new List<MacroSolidSurface>().ToArray();
				return false;
			}
			
			MacroMesh mesh = parent.ParentDetail.DataMacroMesh;
			List<int> badNonPlanarInd = new List<int>();
			int ind = 0;
			foreach (MacroSolidSurface srf in faces)
			{
				if (srf.indexList.Length > 3)
				{
					// Plane through the first three vertices; any later vertex more than 1e-06
					// away marks the face non-planar, and the break records each face at most
					// once.
					Plane p = new Plane(mesh.coords[srf.indexList[0]].coord, mesh.coords[srf.indexList[1]].coord, mesh.coords[srf.indexList[2]].coord);
					for (int i = 3; i < srf.indexList.Length; i++)
					{
						if (Math.Abs(p.GetDistanceToPoint(mesh.coords[srf.indexList[i]].coord)) > 1e-06)
						{
							badNonPlanarInd.Add(ind);
							break;
						}
					}
				}
				ind++;
			}
			if (badNonPlanarInd.Count > 0)
			{
				List<MacroSolidSurface> cloneList = new List<MacroSolidSurface>();
				for (int i=0; i < faces.Length; i++)
				{
					MacroSolidSurface srf = faces[i];
					if (badNonPlanarInd.Contains(i))
					{
						// Fan triangulation from vertex 0 keeps the winding: a pentagon
						// [a,b,c,d,e] becomes [a,b,c], [a,c,d], [a,d,e]. Planar faces are kept as
						// the same objects and in their original position.
						int[] arr = { srf.indexList[0], srf.indexList[1], srf.indexList[2] };
						cloneList.Add(new MacroSolidSurface(arr));
						for (int j = 3; j < srf.indexList.Length; j++)
						{
							arr = new int[] { srf.indexList[0], srf.indexList[j - 1], srf.indexList[j] };
							cloneList.Add(new MacroSolidSurface(arr));
						}
					}
					else
					{
						cloneList.Add(faces[i]);
					}
				}
				faces = cloneList.ToArray();
			}
			facesArr = faces;

			return true;
		}

		public override void CreateNodesFromFaces()
		{
			// Collects the distinct vertex indices in first-seen order; the Contains check makes
			// this quadratic in the index count.
			MacroSolidSurface[] srfArr = GetFaces();
			List<int> nodeList = new List<int>();
			foreach (MacroSolidSurface srf in srfArr)
			{
				foreach (int ind in srf.indexList)
				{
					if (!nodeList.Contains(ind))
					{
						nodeList.Add(ind);
					}
				}
			}
			nodes = nodeList.ToArray();
		}

		public void AddTempSolidSurface(int[] ind)
		{
			try
			{
				tmpfaceList.Add(new MacroSolidSurface(ind));
			}
			catch { }
		}

		public void MakeTempFaceList()
		{
			tmpfaceList = new BaseList<MacroSolidSurface>();
		}

		public void CreateFaceArray()
		{
			// Copies the temporary list into the array, then drops the list so a later
			// AddTempSolidSurface needs a new MakeTempFaceList.
			facesArr = new MacroSolidSurface[tmpfaceList.Count];
			for (int i = 0; i < facesArr.Length; i++)
			{
				facesArr[i] = tmpfaceList[i];
			}
			tmpfaceList.Clear();
			tmpfaceList = null;

		}

		public override void GetColorLines(ISceneNode childVisuObject, Color4 color)
		{
			PsiDetail3DElement detail = ((AECElement)parent).Parent as PsiDetail3DElement;
			MacroMesh mesh = detail.DataMacroMesh;
			List<ColoredLine3> createdCLList = new List<ColoredLine3>();
			foreach (MacroSolidSurface surfRef in facesArr)
			{
				int count = surfRef.indexList.Length;
				for (int i = 0; i < count; i++)
				{
					// Wraps to close the polygon: with four vertices the edges are 0-1, 1-2, 2-3
					// and 3-0.
					int j = (i + 1) % count;
					Vector3 vector3 = mesh.coords[surfRef.indexList[i]].coord;
					Vector3 vector32 = mesh.coords[surfRef.indexList[j]].coord;
					ColoredLine3 foundList = null;
					foreach (ColoredLine3 e in createdCLList)
					{
						if (MeshGenerator3D.F(e.Line.p1, vector32))
						{
							if (MeshGenerator3D.F(e.Line.p2, vector3))
							{
								foundList = e;
								break;
							}
						}
					}
					if (foundList == null)
					{
						CreateColoredLine(vector3, vector32, childVisuObject, color);
					}
				}
			}
		}

		public override void GetColorLinesOfBoundFaces(bool local, ISceneNode childVisuObject, Color4 color)
		{
			MacroMesh mesh = parent.ParentDetail.DataMacroMesh;
			foreach (MacroSolidSurface surfRef in facesArr)
			{
				// Only faces the mesh reports as surface-element faces are drawn, each edge
				// separately, including the closing edge.
				if (mesh.IsSurfaceElementFace(surfRef))
				{
					int count = surfRef.indexList.Length;
					for (int i = 0; i < count; i++)
					{
						int j = (i + 1) % count;
						Vector3 vert = mesh.coords[surfRef.indexList[i]].coord;
						Vector3 vert2 = mesh.coords[surfRef.indexList[j]].coord;
						CreateColoredLine(vert, vert2, childVisuObject, color);
					}
				}

			}
		}

		public override int SetBoundaryFaceInfos(Poly3ExList superEleFaces)
		{
			int cnt = 0;
			MacroMesh mesh = parent.ParentDetail.DataMacroMesh;
			bool isOnEdge = false;
			// A first pass finds out whether any face lies on the surface at all; if none does,
			// the matching pass is skipped and 0 is returned.
			foreach (MacroSolidSurface srfRef in facesArr)
			{
				if (mesh.IsSurfaceElementFace(srfRef))
				{
					isOnEdge = true;
					break;
				}
			}
			if (isOnEdge)
			{
				foreach (MacroSolidSurface srfRef in facesArr)
				{
					if (mesh.IsSurfaceElementFace(srfRef))
					{
						// The matching polygon is looked up through vertices 0 and 2 with a
						// tolerance of 1e-06, and the face is flagged only if its normals pass
						// validation.
						Poly3 polyForBC = IsEdgeOnPolyEx(mesh.coords[srfRef.indexList[0]].coord, mesh.coords[srfRef.indexList[2]].coord, superEleFaces, 1e-06);
						if (ValidateBoundNormals(polyForBC, srfRef, mesh))
						{
							// The flag is OR-ed in, so other bits in type are kept; calling this
							// again on an already flagged face counts it again.
							srfRef.type |= MacroSolidSurface.FLAG_BOUNDARY_OUTSIDE;
							AddToCloudList(mesh, srfRef, polyForBC);
							cnt++;
						}
					}
				}
			}
			return cnt;
		}

		public override void RemoveShortEdges(int typ, MeshSuperElement meshEle)
		{
			RemoveShortEdgesBase(typ, facesArr, meshEle);
		}

		public override bool IsOnBoundary
		{
			get 
			{
				// True as soon as any face carries the outside-boundary flag, which is only set by
				// SetBoundaryFaceInfos.
				foreach (MacroSolidSurface solidFace in facesArr)
				{
					if (FlagSet.AnyFlagsSet(solidFace.type, MacroSolidSurface.FLAG_BOUNDARY_OUTSIDE))
						return true;
				}
				return false;
			}
		}

		public override MacroSolidSurface[] GetFaces()
		{
			// A null face array is reported as an empty array rather than null.
			if (facesArr == null)
				return new List<MacroSolidSurface>().ToArray();
			return facesArr;
		}

		public override List<MacroSolidSurface> GetBoundarySurfaces()
		{
			// Any exception, for example a null face array or parent chain, yields an empty list
			// instead.
			try
			{
				List<MacroSolidSurface> boundaryList = new List<MacroSolidSurface>();
				MacroMesh mesh = parent.ParentDetail.DataMacroMesh;
				foreach (MacroSolidSurface facesRef in facesArr)
				{
					if (FlagSet.AnyFlagsSet(facesRef.type, MacroSolidSurface.FLAG_BOUNDARY_OUTSIDE))
						boundaryList.Add(facesRef);
				}
				return boundaryList;
			}
			catch { }
			return new List<MacroSolidSurface>();
		}

		public override List<Poly3> GetBoundaryFacePolys()
		{
			try
			{
				List<Poly3> boundaryList = new List<Poly3>();
				MacroMesh mesh = parent.ParentDetail.DataMacroMesh;
				foreach (MacroSolidSurface facesRef in facesArr)
				{
					if (FlagSet.AnyFlagsSet(facesRef.type, MacroSolidSurface.FLAG_BOUNDARY_OUTSIDE))
						boundaryList.Add(mesh.GetPoly(facesRef));
				}
				return boundaryList;
			}
			catch { }
			return new List<Poly3>();
		}

		public override Solid GetVisuSolid(ref Vector3 center)
		{
			return CreateVisuSolid(parent.ParentDetail.DataMacroMesh, facesArr, ref center);
		}

		public override void CutUpToTetraeder(MeshSuperElement meshEle, List<MacroBaseEle> cutUpList)
		{
			CutUpBaseTetraeder(meshEle, facesArr, cutUpList);
		}

		public override void CutUpToFEM(MeshSuperElement meshEle, List<MacroBaseEle> cutUpList, ref int cntTetraeder, ref int cntPrism8)
		{
			// Records the list size first, so that only the entries this call appends are added to
			// cntTetraeder; cntPrism8 is left unchanged.
			int alt = cutUpList.Count;
			CutUpBaseTetraeder(meshEle, facesArr, cutUpList);
			cntTetraeder += (cutUpList.Count - alt);
		}

	}
}
