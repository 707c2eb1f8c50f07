/*
 * Prepares a roof for rebuilding its purlin structure and builds purlin axes for each roof
 * section. Old node elements and beam areas are stripped from the surfaces, and crease frames and
 * surface lists are refreshed. Axes for the inferior, ordinary and ridge purlins of every crease
 * are then created in a section frame, clipped in plan against the surface polygons and split into
 * one axis per entered stretch, and lengthened at certain edge types. Further helpers trim axes
 * where they run into another purlin, drop overlapping duplicates, find an axis end near a point
 * and place saw cuts on the NC nodes tagged onto axis origins.
 */
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyMath;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyNcStruct.Lib3D;
using ab;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.GeoTools;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System;
using CyNcStruct = Torvolio.CyNcStruct;

namespace FenviVan.MelvaTix.IxreTia
{
	public partial class RoofStaticalStructure
	{
		/// <summary>
		/// Roof whose children every method here searches; set once by the constructor.
		/// </summary>
		protected AECRoofElement roof;

		protected BaseObjectCollList constuctAgainList;

		/// <summary>
		/// Removes the beam areas and node elements (rafters, purlins...) from the roof surfaces of the roof, so
		/// that the structure can be built anew.
		/// </summary>
		internal void RemoveNodeElementsFromRoofsurface(Torvolio.CyGUI.CyProgressDialog progress)
		{
			foreach (IBaseObject surfaceObject in roof.FindChildren(typeof(BaseRoofSurface), true))
			{
				Torvolio.CaltaRa.Elements.AECElement surface = (Torvolio.CaltaRa.Elements.AECElement)surfaceObject;
				foreach (IBaseObject child in surface.FindChildren(null, false))
				{
					// Only node elements and beam areas are removed; every other child of the
					// surface stays in place.
					if (child is FenviVan.MelvaTix.Elements.Beams.AECNcNodeElement || child is FenviVan.MelvaTix.Elements.Beams.BaseBeamArea)
					{
						surface.RemoveChildElement((Torvolio.CaltaRa.Elements.AECElement)child, false);
					}
				}
			}
		}

		/// <summary>
		/// Brings the frames, section planes and surface lists of all creases up to date, which the rafters are
		/// then laid on.
		/// </summary>
		internal void LocateEssentialSectionArea()
		{
			// Each crease refreshes its matrix first and then its surface lists.
			foreach (IBaseObject creaseObject in roof.FindChildren(typeof(BaseRoofCrease), true))
			{
				BaseRoofCrease crease = (BaseRoofCrease)creaseObject;
				crease.UpdateCreaseMatrix();
				crease.UpdateSurfaceLists();
			}
		}

		/// <summary>
		/// Localized labels shared by all instances; the first constructor to find one of them null
		/// loads it, and later instances reuse it.
		/// </summary>
		internal static string strJackrafter;

		internal static string strJackrafterDouble;

		internal static string strJackrafterValley;

		public RoofStaticalStructure(AECRoofElement roof)
		{
			this.roof = roof;
			if (strJackrafter == null)
			{
				strJackrafter = ResourceHelper.GetString("strJackrafter");
			}
			if (strJackrafterDouble == null)
			{
				strJackrafterDouble = ResourceHelper.GetString("strJackrafterDouble");
			}
			if (strJackrafterValley == null)
			{
				strJackrafterValley = ResourceHelper.GetString("strJackrafterValley");
			}
		}

		/// <summary>
		/// Builds the axis of an inferior or ordinary purlin: returns null for a crease of type
		/// Top; otherwise the purlin's own axis frame is combined with the section frame. The ray
		/// starts at that frame's origin, and its direction is the local x axis scaled to
		/// purLengthIn, turned without normalizing, so the length survives (a 6.0 reference edge
		/// gives a 6.0 long axis if the frame has no scale). The PurlinInfo tag keeps the prefix (1
		/// or 2 as passed by CreateSectionAxes), index, matrix, purlin and crease for later steps.
		/// </summary>
		private CyNcStruct.Lib3D.RayXYZ CreatePurlinAxis(Torvolio.CyMath.Matrix34 matrix, double purLengthIn, int prefix, int index, TemplatePurlin purlin, BaseRoofCrease tagCrease)
		{
			if (tagCrease.CreaseProperties.Data.Typ == eCreaseTyp.Top)
			{
				return null;
			}
			Torvolio.CyMath.Matrix34 matrix2 = Crease.GetPurAxisMatrix(purlin, tagCrease.CreaseProperties.Data) * matrix;
			ab.PurlinInfo tag = new ab.PurlinInfo(prefix, matrix2, purlin, tagCrease, index);
			return new CyNcStruct.Lib3D.RayXYZ(false, matrix2.Origin, matrix2.MultNormalNotNormalize(new Torvolio.CyMath.Vector3(purLengthIn, 0.0, 0.0)), tag);
		}

		/// <summary>
		/// Builds a ridge purlin axis along one ridge edge, working in a frame from the edge start
		/// to P2. The planes of the edge's parent and neighbour surface are moved into that frame
		/// and lowered by PlumbDis, and their meeting line gives the purlin's height. Returns null
		/// if the planes do not meet, and logs and returns null on any exception.
		/// </summary>
		private CyNcStruct.Lib3D.RayXYZ CreateRidgePurlinAxis(Torvolio.CyMath.Matrix34 mPend, CyRoofEdge edge, TemplatePurlin purlin, BaseRoofCrease ellipsedCrease)
		{
			try
			{
				Crease _privateCreaseAdapter = ellipsedCrease.CreaseProperties.Data;
				CyRoofEdgeInfo _privateEdgeInfoAdapter = edge.Info;
				CyRoofSurface _privateSurfaceAdapter = _privateEdgeInfoAdapter.ParentSurface;
				CyRoofSurface _privateNextSurfaceAdapter = _privateEdgeInfoAdapter.NeighbourSurface;
				Torvolio.CyMath.Matrix34 matrix = Torvolio.CyMath.Matrix34.FromTwoPoints(new Torvolio.CyMath.Vector3(edge), new Torvolio.CyMath.Vector3(edge.P2));
				Torvolio.CyMath.Matrix34 matrix2 = Torvolio.CyMath.Matrix34.Invert(matrix);
				Torvolio.CyMath.PlanePN planePN = new Torvolio.CyMath.PlanePN(_privateSurfaceAdapter.Points[0], _privateSurfaceAdapter.GetPolygonPlane().Normal, (Torvolio.CyMath.IGeo3D)null) * matrix2;
				Torvolio.CyMath.PlanePN planePN2 = new Torvolio.CyMath.PlanePN(_privateNextSurfaceAdapter.Points[0], _privateNextSurfaceAdapter.GetPolygonPlane().Normal, (Torvolio.CyMath.IGeo3D)null) * matrix2;
				planePN.InParallelDisplace(-purlin.PlumbDis);
				planePN2.InParallelDisplace(-purlin.PlumbDis);
				CyNcStruct.Lib3D.RayXYZ rayXYZ = CyNcStruct.Lib3D.RayXYZ.GetInterRay(planePN, planePN2);
				if (rayXYZ == null)
				{
					return null;
				}
				// Zero x puts the meeting line's origin in the cross-section through the edge
				// start.
				rayXYZ.Org.x = 0.0;
				Torvolio.CyMath.Vector3 vector = null;
				Torvolio.CyMath.Vector3 vector2 = null;
				CyNcStruct.Lib3D.RayXYZ rayXYZ2 = null;
				// For Axis alignment the origin is shifted by the lowered meeting point and then
				// back by the point where a plane through the local origin (first surface normal)
				// meets a plane at y = Size.x (neighbour normal).
				if (purlin.Alignment == ePurlinAlignment.Axis)
				{
					vector = matrix.MultNormalNotNormalize(rayXYZ.Org);
					Torvolio.CyMath.PlanePN clipPage = new Torvolio.CyMath.PlanePN(new Torvolio.CyMath.Vector3(), planePN.Normal);
					Torvolio.CyMath.PlanePN cuttedPage = new Torvolio.CyMath.PlanePN(new Torvolio.CyMath.Vector3(0.0, purlin.Size.x, 0.0), planePN2.Normal);
					CyNcStruct.Lib3D.RayXYZ rayXYZ4 = CyNcStruct.Lib3D.RayXYZ.GetInterRay(clipPage, cuttedPage);
					rayXYZ4.Org.x = 0.0;
					vector2 = new Torvolio.CyMath.Vector3(rayXYZ4.Org);
					// Flipped so the offset always points upward in edge-local z before it is
					// turned back to world coordinates.
					if (vector2.z < -0.0001)
					{
						vector2 *= -1.0;
					}
					vector2 = matrix.MultNormalNotNormalize(vector2);
					rayXYZ2 = new CyNcStruct.Lib3D.RayXYZ(false, new Torvolio.CyMath.Vector3(edge) - vector2 + vector, new Torvolio.CyMath.Vector3(edge.P2 - edge), null);
				}
				else
				{
					// Otherwise the lowered first-surface plane is cut with the plane y = 0.5 *
					// Size.x, and the axis starts at the plumb point of the edge start on that
					// line; vector2 is only the offset between the two.
					Torvolio.CyMath.PlanePN clipPage = new Torvolio.CyMath.PlanePN(0.0, 0.5 * purlin.Size.x, 0.0, 0.0, 1.0, 0.0);
					rayXYZ = CyNcStruct.Lib3D.RayXYZ.GetInterRay(planePN, clipPage);
					if (rayXYZ == null)
					{
						return null;
					}
					rayXYZ.Trans(matrix);
					Torvolio.CyMath.Vector3 vector3 = rayXYZ.GetPlumbPoint(new Torvolio.CyMath.Vector3(edge));
					if (vector3 == null)
					{
						return null;
					}
					rayXYZ2 = new CyNcStruct.Lib3D.RayXYZ(false, new Torvolio.CyMath.Vector3(edge) - (vector2 = new Torvolio.CyMath.Vector3(edge) - vector3), new Torvolio.CyMath.Vector3(edge.P2 - edge), null);
				}
				// Each end whose neighbouring edge has TypeID 6 or 7 is lengthened by 0.15: a 5.0
				// edge with such edges at both ends gives an axis starting 0.15 earlier with
				// length 5.3.
				double num = 0.15;
				double num2 = 0.0;
				double num3 = 0.0;
				CyRoofEdge prevEdge = edge.PrevEdge;
				CyRoofEdge nextEdge = edge.NextEdge;
				if (prevEdge != null && (prevEdge.Info.TypeID == 6 || prevEdge.Info.TypeID == 7))
				{
					num2 = num;
				}
				if (nextEdge != null && (nextEdge.Info.TypeID == 6 || nextEdge.Info.TypeID == 7))
				{
					num3 = num;
				}
				Torvolio.CyMath.Vector3 vector4 = Torvolio.CyMath.Vector3.Normalize(rayXYZ2.Dir);
				Torvolio.CyMath.Vector3 vector5 = vector4 * num2;
				Torvolio.CyMath.Vector3 vector6 = vector4 * num3;
				rayXYZ2.Org -= vector5;
				rayXYZ2.Dir += vector5;
				rayXYZ2.Dir += vector6;
				Torvolio.CyMath.Matrix34 cuttedPage2;
				Torvolio.CyMath.Matrix34 mAxis;
				// A tilted purlin adds RotationX(AngleX - π/2). cuttedPage2 lies a full Size.x off
				// the axis line and mAxis half of it, and both are lifted to the z of mPend's
				// origin.
				if (Torvolio.CyMath.Util.Abs(purlin.AngleX) > 1e-05)
				{
					cuttedPage2 = Torvolio.CyMath.Matrix34.Translation(0.0, 0.0 - purlin.Size.x, 0.0) * Torvolio.CyMath.Matrix34.RotationX(purlin.AngleX - 1.5707963267948966) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ2.Org, rayXYZ2.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, mPend.Origin.z);
					mAxis = Torvolio.CyMath.Matrix34.Translation(0.0, 0.0 - purlin.Size.x / 2.0, 0.0) * Torvolio.CyMath.Matrix34.RotationX(purlin.AngleX - 1.5707963267948966) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ2.Org, rayXYZ2.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, mPend.Origin.z);
				}
				else
				{
					cuttedPage2 = Torvolio.CyMath.Matrix34.Translation(0.0, 0.0 - purlin.Size.x, 0.0) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ2.Org, rayXYZ2.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, mPend.Origin.z);
					mAxis = Torvolio.CyMath.Matrix34.Translation(0.0, 0.0 - purlin.Size.x / 2.0, 0.0) * Torvolio.CyMath.Matrix34.FromTwoPoints(rayXYZ2.Org, rayXYZ2.End) * Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, mPend.Origin.z);
				}
				// Type 3 marks a ridge purlin; CreateSectionAxes reads this tag to switch between
				// cuttedPage2 and mAxis while clipping.
				ab.PurlinInfo tag2 = new ab.PurlinInfo(3, cuttedPage2, purlin, ellipsedCrease, mAxis);
				purlin.ParentCrease = (RoofCrease)_privateCreaseAdapter;
				tag2.IsInsideSurface = true;
				// The returned ray starts at the origin of cuttedPage2, not on the computed line.
				rayXYZ2.Org.CopyValuesFrom(cuttedPage2.Origin);
				rayXYZ2.Tag = tag2;
				return rayXYZ2;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return null;
			}
		}

		/// <summary>
		/// Tries the surfaces of the purlin's own crease first; only when the section has more than
		/// one crease are the others tried in turn, and the first crease giving at least two hits
		/// wins. A tag that is not a PurlinInfo throws, which is logged and reported as false.
		/// </summary>
		private bool FindSurfaceIntersections(CyNcStruct.Lib3D.RayXYZ ray1, BaseObjectCollList lineSurfaces, BaseObjectCollList ellipsedCreases, ref Torvolio.CyMath.Collections.Vector2List interPoint)
		{
			try
			{
				ab.PurlinInfo tag_IxreTiaPurlin = ray1.Tag as ab.PurlinInfo;
				if (FindSurfaceIntersections(ray1, lineSurfaces, ref interPoint, tag_IxreTiaPurlin.crease))
				{
					return true;
				}
				if (ellipsedCreases.Count > 1)
				{
					foreach (IBaseObject iBaseObject in ellipsedCreases)
					{
						BaseRoofCrease baseRoofCrease = (BaseRoofCrease)iBaseObject;
						if (!((object)tag_IxreTiaPurlin.crease).Equals(baseRoofCrease) && this.FindSurfaceIntersections(ray1, lineSurfaces, ref interPoint, baseRoofCrease))
						{
							return true;
						}
					}
				}
				return false;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Cuts the ray in plan (x and y only) with every edge of each surface whose parent is the
		/// given crease. interPoint is cleared first, so a failed try for one crease leaves nothing
		/// behind for the next. Returns true only for two or more hits, the smallest count that
		/// gives an entry and an exit.
		/// </summary>
		private bool FindSurfaceIntersections(CyNcStruct.Lib3D.RayXYZ ray1, BaseObjectCollList lineSurfaces, ref Torvolio.CyMath.Collections.Vector2List interPoint, BaseRoofCrease ellipsedCrease)
		{
			try
			{
				interPoint.Clear();
				CyNcStruct.Lib3D.RayXYZ rayXYZ = new CyNcStruct.Lib3D.RayXYZ(ray1.Org.x, ray1.Org.y, ray1.Dir.x, ray1.Dir.y);
				double _privateTolerAdapter = 0.0001;
				Torvolio.CyMath.Vector3 vector = new Torvolio.CyMath.Vector3();
				double num = 0.0;
				double z = 0.0;
				Torvolio.CyMath.Collections.Vector3List vector3List = new Torvolio.CyMath.Collections.Vector3List();
				IEnumerator enumerator = lineSurfaces.GetEnumerator();
				while (enumerator.MoveNext())
				{
					IBaseObject baseObject = (IBaseObject)enumerator.Current;
					BaseRoofSurface baseRoofSurface = (BaseRoofSurface)baseObject;
					CyRoofSurface _privateSurfaceAdapter = baseRoofSurface.RoofSurface;
					if (_privateSurfaceAdapter != null && ((object)baseRoofSurface.Parent).Equals(ellipsedCrease))
					{
						// Edge i runs to edge i + 1, and the last edge wraps to edge 0 so the
						// polygon is closed.
						for (int i = 0; i < _privateSurfaceAdapter.PointCount; i++)
						{
							CyRoofEdge cyRoofEdge = _privateSurfaceAdapter.GetEdge(i);
							int num2 = i + 1;
							if (num2 >= _privateSurfaceAdapter.PointCount)
							{
								num2 = 0;
							}
							CyRoofEdge edge = _privateSurfaceAdapter.GetEdge(num2);
							CyNcStruct.Lib3D.RayXYZ ray2 = new CyNcStruct.Lib3D.RayXYZ(((Torvolio.CyMath.Vector3)cyRoofEdge).x, ((Torvolio.CyMath.Vector3)cyRoofEdge).y, ((Torvolio.CyMath.Vector3)edge).x - ((Torvolio.CyMath.Vector3)cyRoofEdge).x, ((Torvolio.CyMath.Vector3)edge).y - ((Torvolio.CyMath.Vector3)cyRoofEdge).y);
							Torvolio.CyMath.Vector3 vector2 = (vector = CyNcStruct.Lib3D.RayXYZ.InterSectionTwoRays(ray2, rayXYZ, ref num));
							// The hit parameter is compared with the edge length, so it counts
							// along the edge; hits up to 0.0001 beyond either end are still
							// accepted, which keeps hits through a corner.
							if (vector2 != null && num > -_privateTolerAdapter && num < ray2.Dir.Length + _privateTolerAdapter)
							{
								// z carries the position along the purlin ray for the sort that
								// follows, and the tag records which edge was hit.
								z = CyNcStruct.Lib3D.RayXYZ.GetLambdaPlumb(rayXYZ, vector);
								vector.z = z;
								vector.Tag = cyRoofEdge;
								vector3List.Add(vector);
							}
						}
					}
				}
				AxisClipping.SortVerticalLineIntersections(ref vector3List);
				Torvolio.CyMath.Collections.IVector3Enumerator enumerator2 = vector3List.GetEnumerator();
				while (enumerator2.MoveNext())
				{
					Torvolio.CyMath.Vector3 vector3 = (Torvolio.CyMath.Vector3)enumerator2.Current;
					interPoint.Add(new Torvolio.CyMath.Vector2(vector3.x, vector3.y, vector3.Tag));
				}
				return interPoint.Count > 1;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Maps every point in place by the x/y part of mAxis, with row 3 as translation (called
		/// with the inverse section frame, so points end up in section coordinates), then
		/// shell-sorts them by x ascending. Gaps halve from count / 2: five points use gaps 2 and
		/// 1. ini is always 0 and end is count - 1, which is -1 for an empty list.
		/// </summary>
		private void SortIntersectionPoints(Torvolio.CyMath.Matrix34 mAxis, ref Torvolio.CyMath.Collections.Vector2List interPoint, out int ini, out int end)
		{
			ini = -1;
			end = -1;
			foreach (Torvolio.CyMath.Vector2 item in interPoint)
			{
				Torvolio.CyMath.Vector2 item2 = new Torvolio.CyMath.Vector2(item);
				item.x = item2.x * mAxis[0, 0] + item2.y * mAxis[1, 0] + mAxis[3, 0];
				item.y = item2.x * mAxis[0, 1] + item2.y * mAxis[1, 1] + mAxis[3, 1];
			}
			int count = interPoint.Count;
			int num = 0;
			int num2 = 0;
			int num3 = 0;
			object tag = null;
			Torvolio.CyMath.Vector2 vector = new Torvolio.CyMath.Vector2();
			for (num = count / 2; num > 0; num /= 2)
			{
				for (num3 = num; num3 < count; num3++)
				{
					for (num2 = num3 - num; num2 >= 0 && interPoint[num2].x > interPoint[num2 + num].x; num2 -= num)
					{
						// Tags are swapped separately from the coordinates so each edge stays with
						// its point.
						tag = interPoint[num2].Tag;
						vector.CopyValuesFrom(interPoint[num2]);
						interPoint[num2].CopyValuesFrom(interPoint[num2 + num]);
						interPoint[num2].Tag = interPoint[num2 + num].Tag;
						interPoint[num2 + num].CopyValuesFrom(vector);
						interPoint[num2 + num].Tag = tag;
					}
				}
			}
			ini = 0;
			end = count - 1;
		}

		/// <summary>
		/// Lengthens an axis by 0.1 when the edge has TypeID 6, 7, 8 or 9; any other type or a null
		/// edge leaves it unchanged. true extends the start (origin moves back and direction
		/// grows), false only the end: a 4.0 axis extended at both ends becomes 4.2.
		/// </summary>
		private void ExtendAxisAtEdge(bool SidePendiente, CyRoofEdge edge, CyNcStruct.Lib3D.RayXYZ axis)
		{
			if (edge == null)
			{
				return;
			}
			double num = 0.0;
			switch (edge.Info.TypeID)
			{
			case 9:
			case 8:
				num = 0.1;
				break;
			case 7:
			case 6:
				num = 0.1;
				break;
			case 5:
				break;
			case 4:
				break;
			}
			if (!(num > 0.0001))
			{
				return;
			}
			Torvolio.CyMath.Vector3 vector = Torvolio.CyMath.Vector3.Normalize(axis.Dir) * num;
			if (SidePendiente)
			{
				axis.Org -= vector;
				axis.Dir += vector;
			}
			else
			{
				axis.Dir += vector;
			}
		}

		/// <summary>
		/// Any failure on the way (null surface or crease, or a reference that is not a RoofCrease)
		/// yields null.
		/// </summary>
		private RoofSection GetParentSection(CyRoofSurface theSurface)
		{
			try
			{
				return (theSurface.Crease.CreaseDataReference as RoofCrease).ParentSection;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Shortens axes that run into another axis at similar height, cutting at the crossing and
		/// keeping the longer side. The ray being trimmed is changed in place, and the axis it now
		/// meets is recorded as its begin or end joint. Returns false after logging if anything
		/// throws.
		/// </summary>
		private bool TrimIntersectingAxes(CyNcStruct.Lib3D.RayXYZArray rays)
		{
			try
			{
				double num = 0.25;
				double num2 = 0.001;
				double val = 0.0;
				Torvolio.CyMath.Vector3 vector = null;
				foreach (CyNcStruct.Lib3D.RayXYZ ray in rays.Rays)
				{
					ab.PurlinInfo tag_IxreTiaPurlin = ray.Tag as ab.PurlinInfo;
					tag_IxreTiaPurlin.jointedAxisBegin = null;
					tag_IxreTiaPurlin.jointedAxisBegin = null;
					// Org.z is treated as the purlin top and Size.y as its height; pairs whose
					// height ranges do not overlap, allowing 0.001, are skipped.
					Torvolio.CyMath.Vector2 size = tag_IxreTiaPurlin.purlin.Size;
					double length = ray.Dir.Length;
					foreach (CyNcStruct.Lib3D.RayXYZ ray2 in rays.Rays)
					{
						if (((object)ray).Equals(ray2))
						{
							continue;
						}
						ab.PurlinInfo tag_IxreTiaPurlin2 = ray2.Tag as ab.PurlinInfo;
						Torvolio.CyMath.Vector2 size2 = tag_IxreTiaPurlin2.purlin.Size;
						if (ray2.Org.z - size2.y > ray.Org.z - num2)
						{
							continue;
						}
						if (ray2.Org.z + num2 < ray.Org.z - size.y)
						{
							continue;
						}
						if ((vector = CyNcStruct.Lib3D.RayXYZ.InterSectionTwoRays(ray, ray2, ref val)) == null)
						{
							continue;
						}
						// The crossing must lie within 0.25 beyond either end of both axes, and a
						// crossing within 0.01 of this axis's end is ignored.
						if (val < 0.0 - num || val > length + num)
						{
							continue;
						}
						double length2 = ray2.Dir.Length;
						double lambdaPlumb = CyNcStruct.Lib3D.RayXYZ.GetLambdaPlumb(ray2, vector);
						if ((lambdaPlumb < 0.0 - num || lambdaPlumb > length2 + num) || Math.Abs(val - length) < 0.01)
						{
							continue;
						}
						double num3 = val;
						double num4 = length - val;
						double num5 = num;
						Torvolio.CyMath.Vector3 vector2 = null;
						CyRoofEdge cyRoofEdge = null;
						tag_IxreTiaPurlinJointed tag_IxreTiaPurlinJointed = tag_IxreTiaPurlin.tag as tag_IxreTiaPurlinJointed;
						// Only axes clipped by CreateSectionAxes carry the begin and end edges
						// needed here.
						if (tag_IxreTiaPurlinJointed == null)
						{
							continue;
						}
						// The longer side stays. E.g. length 5.0 crossed at 0.2: the part from 0.2
						// to the end is kept (4.8), the begin edge is checked, and 0.2 would be
						// cut off.
						if (num4 > num3)
						{
							vector2 = ray.End - vector;
							cyRoofEdge = tag_IxreTiaPurlinJointed.mEdgeOnBegin;
						}
						else
						{
							vector2 = vector - ray.Org;
							cyRoofEdge = tag_IxreTiaPurlinJointed.mEdgeOnEnd;
						}
						double length4 = vector2.Length;
						if (length4 < 0.001)
						{
							continue;
						}
						double num6 = num5;
						double num7 = length - length4;
						if (cyRoofEdge != null)
						{
							// At an edge with TypeID 9, 8 or 6 no cut is allowed unless the other
							// purlin's section is the section across that edge, in which case any
							// cut is allowed; a failed lookup is logged and keeps the zero limit.
							// Other edges allow cuts up to 0.25.
							switch (cyRoofEdge.Info.TypeID)
							{
							case 9:
							case 8:
							case 6:
								num6 = 0.0;
								try
								{
									RoofSection roofSection = tag_IxreTiaPurlin2.purlin.ParentCrease.ParentSection;
									RoofSection roofSection2 = GetParentSection(cyRoofEdge.Info.NeighbourSurface);
									if (((object)roofSection).Equals(roofSection2))
									{
										num6 = 1E+99;
									}
								}
								catch (Exception ex)
								{
									Logging.Log(this, ex);
								}
								break;
							}
						}
						if (!(Math.Abs(num7) > num6))
						{
							if (num4 > num3)
							{
								ray.Org = new Torvolio.CyMath.Vector3(vector);
								ray.Dir = new Torvolio.CyMath.Vector3(vector2);
								tag_IxreTiaPurlin.jointedAxisBegin = ray2;
							}
							else
							{
								ray.Dir = vector - ray.Org;
								tag_IxreTiaPurlin.jointedAxisEnd = ray2;
							}
						}
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
		}

		/// <summary>
		/// Builds, clips and collects the purlin axes of one section. The frame sits at the
		/// reference edge start on the roof level, turned by the edge's plan angle. Returns false
		/// only for a reference edge shorter than 1e-8; otherwise true. Only axes that survive
		/// clipping are added to axes, and with no surfaces nothing is added.
		/// </summary>
		private bool CreateSectionAxes(BaseRoofSection laSeccion, ref CyNcStruct.Lib3D.RayXYZArray axes)
		{
			Torvolio.CyMath.Geo3D.Line3 referenceEdgeIn = laSeccion.SectionProperties.Data.ReferenceEdge;
			if (referenceEdgeIn.Length < 1.0E-08)
			{
				return false;
			}
			BaseObjectCollList baseObjectCollList = laSeccion.FindChildren(typeof(BaseRoofSurface), true, typeof(BaseDormerShape));
			Torvolio.CyMath.Matrix34 matrix = Torvolio.CyMath.Matrix34.RotationZ(-Torvolio.CyMath.Util.Atan2(referenceEdgeIn.p2.y - referenceEdgeIn.p1.y, referenceEdgeIn.p2.x - referenceEdgeIn.p1.x))
				* Torvolio.CyMath.Matrix34.Translation(referenceEdgeIn.p1.x, referenceEdgeIn.p1.y, roof.GetLevelZ());
			Torvolio.CyMath.Matrix34 cuttedPage = Torvolio.CyMath.Matrix34.Invert(matrix);
			Section sectionData = laSeccion.SectionProperties.Data;
			CyNcStruct.Lib3D.RayXYZArray rayXYZArray = new CyNcStruct.Lib3D.RayXYZArray();
			BaseObjectCollList creaseList = laSeccion.FindChildren(typeof(BaseRoofCrease), true, typeof(BaseDormerShape));

			for (int l = 0; l < creaseList.Count; l++)
			{
				BaseRoofCrease baseRoofCrease = creaseList[l] as BaseRoofCrease;
				// Every crease starts with an empty axis list, even verge creases and creases
				// without surfaces, which are then skipped.
				baseRoofCrease.PurlinAxes = new CyNcStruct.Lib3D.RayXYZArray();
				Crease crease = baseRoofCrease.CreaseProperties.Data;
				if (crease.IsVerge)
				{
					continue;
				}
				BaseObjectCollList baseObjectCollList2 = baseRoofCrease.FindChildren(typeof(BaseRoofSurface), false);
				if (baseObjectCollList2.Count < 1)
				{
					continue;
				}

				// Only the first crease in the list can get the inferior purlin, and only when it
				// is not skipped above.
				if (l == 0)
				{
					TemplatePurlin inferiorPurlin = sectionData.InferiorPurlin;
					if (inferiorPurlin != null && inferiorPurlin.ToCreate && inferiorPurlin.Size.x > 0.0001 && inferiorPurlin.Size.y > 0.0001)
					{
						CyNcStruct.Lib3D.RayXYZ rayXYZ = CreatePurlinAxis(matrix, referenceEdgeIn.Length, 1, 0, inferiorPurlin, baseRoofCrease);
						if (rayXYZ != null)
						{
							baseRoofCrease.PurlinAxes.Add(rayXYZ);
						}
					}
				}
				if (crease.Purlins != null)
				{
					// Purlins are only made when marked ToCreate and both cross-section sizes
					// exceed 0.0001.
					for (int k2 = 0; k2 < crease.Purlins.Count; k2++)
					{
						TemplatePurlin templatePurlin = crease.Purlins[k2];
						if (templatePurlin.ToCreate && templatePurlin.Size.x > 0.0001 && templatePurlin.Size.y > 0.0001)
						{
							CyNcStruct.Lib3D.RayXYZ rayXYZ2 = CreatePurlinAxis(matrix, referenceEdgeIn.Length, 2, k2, templatePurlin, baseRoofCrease);
							if (rayXYZ2 != null)
							{
								baseRoofCrease.PurlinAxes.Add(rayXYZ2);
							}
						}
					}
				}
				// Ridge purlins go on the last crease only, one axis for each active edge with
				// TypeID 2 of its surfaces.
				if (l == creaseList.Count - 1 && sectionData.RidgePurlin != null && sectionData.RidgePurlin.ToCreate && sectionData.RidgePurlin.Size.x > 0.0001 && sectionData.RidgePurlin.Size.y > 0.0001 && crease.CreaseReference is CyRoofCrease)
				{
					new TemplatePurlinRidge((RoofCrease)crease, Torvolio.CaltaRa.ResourceHelper.GetString("strRidgePurlin"), sectionData.RidgePurlin.PlumbDis, roof.MatRidgePurlin);
					foreach (IBaseObject item2 in baseObjectCollList2)
					{
						CyRoofSurface roofSurface = (item2 as BaseRoofSurface).RoofSurface;
						if (roofSurface == null)
						{
							continue;
						}
						for (int m3 = 0; m3 < roofSurface.EdgeCount; m3++)
						{
							CyRoofEdgeInfo edgeInfo = roofSurface.GetEdgeInfo(m3);
							if (edgeInfo != null && edgeInfo.IsActive && edgeInfo.TypeID == 2)
							{
								CyNcStruct.Lib3D.RayXYZ rayXYZ5 = CreateRidgePurlinAxis(matrix, roofSurface.GetEdge(m3), sectionData.RidgePurlin, baseRoofCrease);
								if (rayXYZ5 != null)
								{
									baseRoofCrease.PurlinAxes.Add(rayXYZ5);
								}
							}
						}
					}
				}
				rayXYZArray.AddRange(baseRoofCrease.PurlinAxes);
			}
			// Clipping needs surfaces; each axis is first lengthened by 10 at both ends so the
			// plan cut finds the surface edges past its ends.
			if (baseObjectCollList.Count > 0)
			{
				CyNcStruct.Lib3D.RayXYZArray rayXYZArray2 = new CyNcStruct.Lib3D.RayXYZArray();
				foreach (CyNcStruct.Lib3D.RayXYZ ray in rayXYZArray.Rays)
				{
					ab.PurlinInfo tag_IxreTiaPurlin = ray.Tag as ab.PurlinInfo;
					Torvolio.CyMath.Vector3 vector = Torvolio.CyMath.Vector3.Normalize(ray.Dir) * 10.0;
					CyNcStruct.Lib3D.RayXYZ ray2 = new CyNcStruct.Lib3D.RayXYZ(false, ray.Org - vector, ray.Dir + vector * 2.0, ray.Tag);
					Torvolio.CyMath.Collections.Vector2List interPoint = new Torvolio.CyMath.Collections.Vector2List();
					// A ridge axis is moved from its cut-face frame into its centre-axis frame for
					// clipping, and moved back once hits are found.
					if (tag_IxreTiaPurlin.typ == 3)
					{
						Torvolio.CyMath.Matrix34 cuttedPage2 = new Torvolio.CyMath.Matrix34(tag_IxreTiaPurlin.matrix);
						cuttedPage2.Invert();
						ray2.Trans(cuttedPage2);
						ray2.Trans(tag_IxreTiaPurlin.AxisMatrix);
					}
					if (ray2 == null)
					{
						ray2 = new CyNcStruct.Lib3D.RayXYZ(false, ray.Org - vector, ray.Dir + vector * 2.0, ray.Tag);
					}
					if (FindSurfaceIntersections(ray2, baseObjectCollList, creaseList, ref interPoint))
					{
						if (tag_IxreTiaPurlin.typ == 3)
						{
							Torvolio.CyMath.Matrix34 cuttedPage3 = new Torvolio.CyMath.Matrix34(tag_IxreTiaPurlin.AxisMatrix);
							cuttedPage3.Invert();
							ray2.Trans(cuttedPage3);
							ray2.Trans(tag_IxreTiaPurlin.matrix);
						}
						if (interPoint.Count > 1)
						{
							tag_IxreTiaPurlin.IsInsideSurface = true;
							// The first pair of sorted hits replaces the original ray's extent,
							// mapped back to world coordinates at the ray's z, and both edges are
							// kept in a joint tag for later trimming.
							this.SortIntersectionPoints(cuttedPage, ref interPoint, out var ini, out var end);
							if (ini < 0 || end < 0 || interPoint.Count <= 1)
							{
								continue;
							}
							Torvolio.CyRoof.CyRoofEdge cyRoofEdge = interPoint[ini].Tag as Torvolio.CyRoof.CyRoofEdge;
							Torvolio.CyRoof.CyRoofEdge cyRoofEdge2 = interPoint[ini + 1].Tag as Torvolio.CyRoof.CyRoofEdge;
							if (cyRoofEdge != null && cyRoofEdge2 != null)
							{
								Torvolio.CyMath.Vector3 vector2 = matrix.MultPoint(new Torvolio.CyMath.Vector3(interPoint[ini].x, interPoint[ini].y, ray2.Org.z));
								Torvolio.CyMath.Vector3 vector3 = matrix.MultPoint(new Torvolio.CyMath.Vector3(interPoint[ini + 1].x, interPoint[ini + 1].y, ray2.Org.z));
								ray.Org = vector2;
								ray.Dir = vector3 - vector2;
								tag_IxreTiaPurlin.tag = new tag_IxreTiaPurlinJointed(cyRoofEdge, cyRoofEdge2);
								this.ExtendAxisAtEdge(true, cyRoofEdge, ray);
								this.ExtendAxisAtEdge(false, cyRoofEdge2, ray);
								rayXYZArray2.Add(ray);
							}
							// Each further pair (2–3, 4–5, ...) becomes a new axis with a copied
							// tag and is also added to its crease's list; with five hits the pairs
							// 0–1 and 2–3 are used and hit 4 is dropped.
							for (int m4 = 2; m4 < interPoint.Count - 1; m4 += 2)
							{
								Torvolio.CyMath.Vector3 vector4 = matrix.MultPoint(new Torvolio.CyMath.Vector3(interPoint[m4].x, interPoint[m4].y, ray2.Org.z));
								Torvolio.CyMath.Vector3 vector5 = matrix.MultPoint(new Torvolio.CyMath.Vector3(interPoint[m4 + 1].x, interPoint[m4 + 1].y, ray2.Org.z));
								Torvolio.CyRoof.CyRoofEdge cyRoofEdge3 = interPoint[m4].Tag as Torvolio.CyRoof.CyRoofEdge;
								Torvolio.CyRoof.CyRoofEdge cyRoofEdge4 = interPoint[m4 + 1].Tag as Torvolio.CyRoof.CyRoofEdge;
								ab.PurlinInfo tag_IxreTiaPurlin2 = new ab.PurlinInfo(tag_IxreTiaPurlin);
								tag_IxreTiaPurlin2.tag = new tag_IxreTiaPurlinJointed(cyRoofEdge3, cyRoofEdge4);
								CyNcStruct.Lib3D.RayXYZ rayXYZ7 = new CyNcStruct.Lib3D.RayXYZ(true, vector4, vector5, tag_IxreTiaPurlin2);
								this.ExtendAxisAtEdge(true, cyRoofEdge3, rayXYZ7);
								this.ExtendAxisAtEdge(false, cyRoofEdge4, rayXYZ7);
								rayXYZArray2.Add(rayXYZ7);
								if (tag_IxreTiaPurlin.crease != null)
								{
									tag_IxreTiaPurlin.crease.PurlinAxes.Add(rayXYZ7);
								}
							}
						}
					}
				}
				axes.AddRange(rayXYZArray2);
			}
			return true;
		}

		/// <summary>
		/// For each pair of axes lying on one another within 0.001, the later one is removed and
		/// the earlier kept: with three such axes A, B and C, only A stays.
		/// </summary>
		private void RemoveOverlappingAxes(CyNcStruct.Lib3D.RayXYZArray axes)
		{
			double num = 0.0;
			CyNcStruct.Lib3D.RayXYZArray rayXYZArray = new CyNcStruct.Lib3D.RayXYZArray();
			for (int i = 0; i < axes.Rays.Count; i++)
			{
				CyNcStruct.Lib3D.RayXYZ ray = axes.Item(i);
				for (int j = i + 1; j < axes.Rays.Count; j++)
				{
					if (CyNcStruct.Lib3D.RayXYZ.LineAboutLine(ray, axes.Item(j), 0.001, ref num))
					{
						rayXYZArray.Add(axes.Item(j));
					}
				}
			}
			if (rayXYZArray.Count <= 0)
			{
				return;
			}
			foreach (CyNcStruct.Lib3D.RayXYZ ray2 in rayXYZArray.Rays)
			{
				axes.Rays.Remove(ray2);
			}
		}

		/// <summary>
		/// Puts a saw on the node tagged onto the ray origin, cutting in the XY plane of the given
		/// page of the axis node. Nothing happens if either origin has no node tag, and errors are
		/// only logged.
		/// </summary>
		private void PlaceSawOnPage(eRefPageTyp refPageType, CyNcStruct.Lib3D.RayXYZ ray, int indice, CyNcStruct.Lib3D.RayXYZ axis, ref bool marcado)
		{
			try
			{
				NcNode ncNode = ray.Org.Tag as NcNode;
				NcNode ncNode2 = axis.Org.Tag as NcNode;
				if (ncNode == null || ncNode2 == null)
				{
					return;
				}
				NcPage ncPage = new NcPage(ncNode2, refPageType, false);
				Torvolio.CyMath.PlanePN planeXY = ncPage.GetPlaneXY(0.0);
				Torvolio.CyMath.Vector3 point = null;
				// The point lies one ray length beyond the start for indice 0, otherwise beyond
				// the end.
				if (indice == 0)
				{
					point = ray.Org - ray.Dir;
				}
				else
				{
					point = ray.End + ray.Dir;
				}
				NcNode cncSaw = CncSaws.CNC_PlaceSaw(ncNode, point, planeXY, null, 0.0, false);
				if (cncSaw != null)
				{
					// marcado is only ever set to true, so a caller can collect results over
					// several calls.
					marcado = true;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Puts a saw on the ray's node in a vertical plane through the edge start, its normal at
		/// right angles to the edge in plan. Edges with no plan length are skipped, and errors are
		/// only logged.
		/// </summary>
		private void PlaceSawOnEdge(CyNcStruct.Lib3D.RayXYZ ray, int indice, CyRoofEdge edge, ref bool marcado)
		{
			try
			{
				NcNode ncNode = ray.Org.Tag as NcNode;
				if (ncNode == null)
				{
					return;
				}
				Torvolio.CyMath.Vector3 vector = Torvolio.CyMath.Vector3.Normalize(edge.P2 - edge);
				Torvolio.CyMath.Vector3 vector2 = new Torvolio.CyMath.Vector3(-vector.y, vector.x, 0.0);
				if (vector2.Length < 1E-05)
				{
					return;
				}
				Torvolio.CyMath.PlanePN planeIn = new Torvolio.CyMath.PlanePN((edge as Torvolio.CyMath.Vector3).Clone() as Torvolio.CyMath.Vector3, Torvolio.CyMath.Vector3.Normalize(vector2));
				Torvolio.CyMath.Vector3 point = null;
				if (indice == 0)
				{
					point = ray.Org - ray.Dir;
				}
				else
				{
					point = ray.End + ray.Dir;
				}
				// indice 1 checks cut index 0 and any other indice checks 1; if a client node
				// already has that cut, no saw is placed.
				int num = 1;
				if (indice == 1)
				{
					num = 0;
				}
				foreach (NcNode client in ncNode.Clients)
				{
					if (client.CNC_IsCutNode(num))
					{
						return;
					}
				}
				NcNode cncSaw = CncSaws.CNC_PlaceSaw(ncNode, point, planeIn, null, 0.0, false);
				if (cncSaw != null)
				{
					marcado = true;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Returns the first other axis whose height range overlaps the current one (0.001
		/// allowance) and whose start (typ 1), end (typ 2) or either end (any other typ) lies near
		/// pEnd in plan. dist is compared with the squared plan distance, so a reach of 0.01 needs
		/// dist 0.0001. Returns null if none matches.
		/// </summary>
		private CyNcStruct.Lib3D.RayXYZ FindAxisNearPoint(int typ, double dist, Torvolio.CyMath.Vector3 pEnd, CyNcStruct.Lib3D.RayXYZ currentRay, CyNcStruct.Lib3D.RayXYZArray rays)
		{
			double num = 0.001;
			Torvolio.CyMath.Vector3 vector = null;
			Torvolio.CyMath.Vector2 size = (currentRay.Tag as ab.PurlinInfo).purlin.Size;
			foreach (CyNcStruct.Lib3D.RayXYZ ray in rays.Rays)
			{
				if (((object)currentRay).Equals(ray))
				{
					continue;
				}
				Torvolio.CyMath.Vector2 size2 = (ray.Tag as ab.PurlinInfo).purlin.Size;
				if (ray.Org.z - size2.y > currentRay.Org.z - num)
				{
					continue;
				}
				if (ray.Org.z + num < currentRay.Org.z - size.y)
				{
					continue;
				}
				for (int i = 0; i < 2; i++)
				{
					if (i == 0 && typ == 2)
					{
						continue;
					}
					if (i == 1 && typ == 1)
					{
						continue;
					}
					if (i == 0)
					{
						vector = ray.Org;
					}
					if (i == 1)
					{
						vector = ray.End;
					}
					double num2 = pEnd.x - vector.x;
					double num3 = pEnd.y - vector.y;
					if (Math.Abs(num2 * num2 + num3 * num3) < dist)
					{
						return ray;
					}
				}
			}
			return null;
		}
	}
}
