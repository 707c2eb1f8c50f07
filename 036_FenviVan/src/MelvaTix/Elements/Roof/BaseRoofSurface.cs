/*
 * Holds one roof surface in a roof tree: a surface polygon that may have holes and sub-polygons
 * called rungs, plus a cached solid built from it. ConstructSolidGeometry turns the polygon into a
 * two-sided solid raised to the roof's level, or into a thin board for verge creases that have no
 * polygon; GetVisualizationObject wraps that solid for Insert3DRep. Insert2DRep draws the polygon,
 * or the faces of the verge solid, in top view. SplitAtHeight cuts the surface with a horizontal
 * plane into below and above pieces, unioning rung pieces. The chimney helpers build tagged
 * replacement holes, which GetReplacementHoles and RemoveReplacementHoles later find by their tag.
 */
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.FlatRoof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Windows.Forms;

namespace FenviVan.MelvaTix.Elements.Roof
{
	[Serializable]
	public class BaseRoofSurface : AECRoofSurface, IAECTreeElement, System.Runtime.Serialization.ISerializable, ICustomTaskProvider
	{
		/// <summary>
		/// Surface polygon in roof coordinates, without the level offset; ConstructSolidGeometry
		/// and GetRoofSurface add the parent roof's level Z. May be null for verge surfaces.
		/// </summary>
		protected CyRoofSurface mCyRoofSurface;

		/// <summary>
		/// Cached solid made by ConstructSolidGeometry, either from the polygon or the verge board;
		/// GetVisualizationObject and the verge branch of Insert2DRep read it.
		/// </summary>
		protected Solid mSolid;

		public RoofSurfaceProperties SurfaceProperties
		{
			get
			{
				return objectProps.GetTypedObject(typeof(RoofSurfaceProperties)) as RoofSurfaceProperties;
			}
		}

		public override CyRoofSurface RoofSurface
		{
			get
			{
				return mCyRoofSurface;
			}
			set
			{
				mCyRoofSurface = value;
			}
		}

		public override RoofSection ParentRoofSectionData
		{
			get
			{
				// Returns null when the surface has no BaseRoofSection ancestor.
				BaseRoofSection baseRoofSection = FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
				if (baseRoofSection != null)
				{
					return baseRoofSection.SectionProperties.Data;
				}
				return null;
			}
		}

		public BaseRoofCrease ParentCreaseElement
		{
			get
			{
				return FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
			}
		}

		public BaseRoofSection ParentSectionElement
		{
			get
			{
				return FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
			}
		}

		public override bool HideInGroup => true;

		public BaseRoofSurface(Document doc, RoofSurfaceProperties props, CyRoofSurface surPoly)
			: base(doc)
		{
			mCyRoofSurface = surPoly;
			base.Properties.Add((BaseProperties)props);
		}

		public BaseRoofSurface(BaseRoofSurface src)
			: base(src)
		{
			// The polygon is deep-copied through a default Matrix34, and its crease link is
			// cleared, so the copy does not share geometry or crease with the source.
			mCyRoofSurface = AECRoofSurface.SurfacePolyCloneFrom(src.mCyRoofSurface, new Matrix34());
			if (mCyRoofSurface != null)
			{
				mCyRoofSurface.Crease = null;
			}
			if (src.mSolid != null)
			{
				// The solid is cloned as well, so the copy can be drawn without calling
				// ConstructSolidGeometry again.
				mSolid = src.mSolid.Clone() as Solid;
			}
		}

		public BaseRoofSurface(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		public override object Clone()
		{
			// Clone gets a fresh Guid and so becomes a distinct object, while CloneUndo below
			// keeps the copy-constructor result without assigning a new Guid.
			return new BaseRoofSurface(this)
			{
				objectGuid = Guid.NewGuid()
			};
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
		}

		public override object CloneUndo()
		{
			return new BaseRoofSurface(this);
		}

		public bool AddCustomTasks(CustomTaskList customTasks)
		{
			return true;
		}

		public virtual void RebuildTree(AECElement sender, object data)
		{
		}

		public void Insert2DRepCreateSurface(ViewMan2D viewMan, LineProperties lineProps, HatchFillProperties fillProps)
		{
			try
			{
				// Draws nothing for a missing or degenerate outline; fewer than three points
				// cannot form an area.
				if (mCyRoofSurface == null)
				{
					return;
				}
				CyRoofSurface cyRoofSurface = mCyRoofSurface;
				if (cyRoofSurface.Points.Count < 3)
				{
					return;
				}
				viewMan.InsertPoly3Ex(this, new Poly3Ex(cyRoofSurface), lineProps, fillProps, V2DObjectBehaviorFlags.AddToTopView | V2DObjectBehaviorFlags.AddToSection);
				if (cyRoofSurface.Holes == null)
				{
					return;
				}
				// Only two kinds of hole are drawn: holes tagged with a roof window draw that
				// window's world-space opening polygon instead of the hole, and dormer holes draw
				// the hole itself. Any other hole, and any hole with fewer than three points, is
				// skipped.
				foreach (Poly3 hole in cyRoofSurface.Holes)
				{
					if (hole.Points.Count >= 3)
					{
						CyRoofSurface cyRoofSurface2 = hole as CyRoofSurface;
						BaseRoofWindow baseRoofWindow = (cyRoofSurface2 != null) ? (cyRoofSurface2.Tag as BaseRoofWindow) : null;
						if (baseRoofWindow != null)
						{
							Poly3 openingPoly = baseRoofWindow.GetOpeningPoly3(BaseOpening.OpeningContourType.World);
							if (openingPoly != null && openingPoly.Points.Count > 2)
							{
								viewMan.InsertPoly3Ex(this, new Poly3Ex(openingPoly), lineProps, fillProps, V2DObjectBehaviorFlags.AddToTopView | V2DObjectBehaviorFlags.AddToSection);
							}
						}
						else if (cyRoofSurface2 != null && cyRoofSurface2.IsFromDormer)
						{
							viewMan.InsertPoly3Ex(this, new Poly3Ex(hole), lineProps, fillProps, V2DObjectBehaviorFlags.AddToTopView | V2DObjectBehaviorFlags.AddToSection);
						}
					}
				}
			}
			catch
			{
				// Any failure is logged and drawing stops, which leaves whatever was already
				// inserted in the view.
				Logging.Log(null, "BaseRoofSurface.Insert2DRepCreateSurface", LoggingType.Error);
			}
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Surfaces outside a BaseRoofShapeEx are not drawn in 2D at all.
			if (!(FindParent(typeof(BaseRoofShapeEx)) is BaseRoofShapeEx))
			{
				return;
			}
			if (viewMan != null)
			{
				if (viewMan is ViewManTopView)
				{
					if (mCyRoofSurface != null)
					{
						Insert2DRepCreateSurface(viewMan, new LineProperties(), new HatchFillProperties());
					}
					else if (FindParent(typeof(BaseRoofCrease)) is BaseRoofCrease baseRoofCrease && baseRoofCrease.CreaseProperties.Data.IsVerge && mSolid != null)
					{
						var array = mSolid.FacesPolys();
						foreach (Poly3Ex poly3Ex in array)
						{
							if (poly3Ex.Contours.Count >= 1)
							{
								viewMan.InsertPoly3Ex(this, poly3Ex, new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.Default);
							}
						}
					}
				}
				if (viewMan is ViewManSection)
				{
					// Section views get no geometry from here; an insert event is fired instead.
					AECEvents.FireOnInsertBaseObject(this, new AECEventArgs(viewMan, eAECEventArgsDescription.eInsertedRep2D));
				}
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
			try
			{
				BaseRoofShapeEx baseRoofShapeEx = FindParent(typeof(BaseRoofShapeEx)) as BaseRoofShapeEx;
				FlatRoofElement flatRoofElement = FindParent(typeof(FlatRoofElement)) as FlatRoofElement;
				// Needs either a roof-shape or a flat-roof ancestor; without one nothing is
				// inserted.
				if (baseRoofShapeEx == null && flatRoofElement == null)
				{
					return;
				}
				ISceneNode visualizationObject = GetVisualizationObject();
				if (visualizationObject != null)
				{
					// The scene node's selection state follows this element each time it is
					// inserted.
					visualizationObject.Selected = objectSelected;
					viewMan.InsertVisualizationObject(this, visualizationObject);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Insert3DRep", ex.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Returns a Poly3Ex of a cloned outline that keeps only dormer holes; holes that are not
		/// CyRoofSurface and non-dormer holes are dropped. The source is not changed, and null
		/// input gives null.
		/// </summary>
		internal static Poly3Ex CreatePoly3ExWithDormerHoles(CyRoofSurface surface)
		{
			if (surface != null)
			{
				Poly3Ex poly3Ex = new Poly3Ex(surface.Clone() as Poly3);
				if (surface.Holes != null)
				{
					foreach (Poly3 hole in surface.Holes)
					{
						CyRoofSurface cyRoofSurface = hole as CyRoofSurface;
						if (cyRoofSurface == null)
						{
							continue;
						}
						if (cyRoofSurface.IsFromDormer)
						{
							poly3Ex.AddHole(hole.Clone() as Poly3);
						}
					}
				}
				return poly3Ex;
			}
			return null;
		}

		/// <summary>
		/// Splits one polygon with the plane z = height. The line where the surface plane meets
		/// that horizontal plane is intersected first; every vertex is projected onto it to find
		/// the span it covers and the surface's Z range. Returns false if the planes do not meet,
		/// the span is degenerate, or an exception occurs.
		/// </summary>
		private static bool SplitSurfaceAtHeight(double height, BaseRoofSurface owner, CyRoofSurface surface, Poly3ExList below, Poly3ExList above)
		{
			try
			{
				Plane polygonPlane = surface.GetPolygonPlane();
				PlanePN planeP = new PlanePN(new Vector3(0.0, 0.0, height), new Vector3(0.0, 0.0, 1.0));
				RayXYZ interRay = RayXYZ.GetInterRay(new PlanePN(surface.Points[0], polygonPlane.Normal), planeP);
				if (interRay == null)
				{
					return false;
				}
				double minLambda = 1E+99;
				double maxLambda = -1E+99;
				double minZ = 1E+99;
				double maxZ = -1E+99;
				double lambda = 0.0;
				Vector3 vector = Vector3.Normalize(interRay.Dir);
				foreach (Vector3 point in surface.Points)
				{
					// lambda is a vertex's position along the intersection line. minLambda and
					// maxLambda give the span the cutting rectangles must cover.
					lambda = RayXYZ.GetLambdaPlumb(interRay, point);
					if (lambda < minLambda)
					{
						minLambda = lambda;
					}
					if (lambda > maxLambda)
					{
						maxLambda = lambda;
					}
					minZ = Util.Min(minZ, point.z);
					maxZ = Util.Max(maxZ, point.z);
				}
				double minArea = 0.0001;
				// Surfaces entirely at or below the cut go to below whole, with their dormer
				// holes. A tolerance of 1e-5 lets vertices lying just above still count as below.
				// Pieces with area under minArea are dropped silently, yet the method still
				// reports success.
				if (maxZ < height + 1E-05)
				{
					Poly3Ex poly3Ex = CreatePoly3ExWithDormerHoles(surface);
					if (poly3Ex != null && poly3Ex.Contours.Count > 0 && poly3Ex.Contours[0].PointCount > 2 && poly3Ex.Contours[0].Area > minArea)
					{
						poly3Ex.Tag = owner;
						below.Add(poly3Ex);
					}
					return true;
				}
				// The strict test means a surface touching the plane only from above was already
				// caught by the branch before.
				if (minZ > height)
				{
					Poly3Ex poly3Ex2 = CreatePoly3ExWithDormerHoles(surface);
					if (poly3Ex2 != null && poly3Ex2.Contours.Count > 0 && poly3Ex2.Contours[0].PointCount > 2 && poly3Ex2.Contours[0].Area > minArea)
					{
						poly3Ex2.Tag = owner;
						above.Add(poly3Ex2);
					}
					return true;
				}
				// The surface crosses the plane, but its vertices project to almost one point on
				// the line, so no band can be built.
				if (maxLambda - minLambda < 1E-05)
				{
					return false;
				}
				// The span is widened by 10 at each end so the cutting rectangle overhangs the
				// surface. For example, lambdas from 2 to 8 become -8 to 18, a band 26 long.
				minLambda -= 10.0;
				maxLambda += 10.0;
				Vector2 bandStart = new Vector2(interRay.Org + vector * minLambda);
				Vector2 bandEnd = new Vector2(interRay.Org + vector * maxLambda);
				// Horizontal offset of 200 perpendicular to the intersection line, which has no Z
				// component because it lies in the horizontal plane. Each rectangle reaches 200 to
				// one side of the line.
				Vector2 scr = new Vector2(0.0 - vector.y, vector.x) * -200.0;
				Poly2 poly = new Poly2();
				poly.AddPoint(bandStart);
				poly.AddPoint(bandEnd);
				poly.AddPoint(bandEnd + scr);
				poly.AddPoint(bandStart + scr);
				// AddClippedPolys subtracts the rectangle, so below receives the part of the
				// surface on the side away from this first rectangle, and above the part away from
				// the second.
				AddClippedPolys(below, owner, surface, poly);
				poly = new Poly2();
				poly.AddPoint(bandEnd);
				poly.AddPoint(bandStart);
				poly.AddPoint(bandEnd - scr);
				poly.AddPoint(bandStart - scr);
				AddClippedPolys(above, owner, surface, poly);
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// True if the point lies on any edge, including the closing edge from the last point back
		/// to the first.
		/// </summary>
		private static bool IsPointOnContour(Vector2 point, Poly2 poly)
		{
			for (int i = 0; i < poly.Points.Count; i++)
			{
				if (i == poly.Points.Count - 1)
				{
					if (point.OnLineSegment(poly.Points[i], poly.Points[0]))
					{
						return true;
					}
				}
				else if (point.OnLineSegment(poly.Points[i], poly.Points[i + 1]))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Both polygons are projected with Util.AxisType.Front. A hole counts as contained only if
		/// none of its vertices touches the outer contour and at least one vertex lies inside it.
		/// Holes that touch the boundary, and any exception, give false.
		/// </summary>
		private static bool ContainsHole(Poly3 outer, Poly3 hole)
		{
			try
			{
				Poly2 poly = new Poly2(outer, Util.AxisType.Front);
				Poly2 poly2 = new Poly2(hole, Util.AxisType.Front);
				var points = poly2.Points;
				foreach (Vector2 pscr in points)
				{
					if (IsPointOnContour(pscr, poly))
					{
						return false;
					}
				}
				var points2 = poly2.Points;
				foreach (Vector2 pt in points2)
				{
					if (poly.IsPointInside(pt))
					{
						return true;
					}
				}
				return false;
			}
			catch
			{
				return false;
			}
		}

		private static void AddClippedPolys(Poly3ExList target, BaseRoofSurface owner, CyRoofSurface surface, Poly2 clipPoly)
		{
			Poly3List poly3List = new Poly3List();
			if (surface.Holes != null)
			{
				// All surface holes are unioned once, so overlapping openings become one hole
				// before they are subtracted and reattached.
				poly3List = Poly3W.Union(surface.Holes);
			}
			double minArea = 0.0001;
			Poly3List poly3List2 = new Poly3List();
			poly3List2.Add(new Poly3(clipPoly));
			// Null from the difference means nothing usable remains, so target is left unchanged.
			Poly3List poly3List3 = Poly3W.Difference(surface, poly3List2);
			if (poly3List3 == null)
			{
				return;
			}
			foreach (Poly3 item in poly3List3)
			{
				if (item.PointCount < 3 || item.Area < minArea)
				{
					continue;
				}
				// Holes are cut from each remaining piece. If that difference fails with null, the
				// piece is kept uncut rather than lost.
				Poly3List poly3List4 = Poly3W.Difference(item, poly3List);
				if (poly3List4 == null)
				{
					poly3List4 = new Poly3List();
					poly3List4.Add(item);
				}
				foreach (Poly3 item2 in poly3List4)
				{
					item2.RemoveDuplicates();
					item2.RemoveUnnecessaryPoints();
					if (item2.PointCount >= 3 && !(item2.Area < minArea))
					{
						Poly3Ex poly3Ex = new Poly3Ex(new Poly3(item2));
						poly3Ex.Tag = owner;
						// Each unioned hole that passes the size check and lies inside this piece,
						// by ContainsHole, is also attached as a hole contour of the Poly3Ex.
						foreach (Poly3 item3 in poly3List)
						{
							item3.RemoveDuplicates();
							item3.RemoveUnnecessaryPoints();
							if (item3.PointCount >= 3 && !(item3.Area < minArea) && ContainsHole(item2, item3))
							{
								poly3Ex.AddHole(item3);
							}
						}
						target.Add(poly3Ex);
					}
				}
			}
		}

		/// <summary>
		/// The out lists are created before any check, so callers always receive lists, which stay
		/// empty when the method returns false early or throws.
		/// </summary>
		internal bool SplitAtHeight(double height, out Poly3ExList below, out Poly3ExList above)
		{
			below = new Poly3ExList();
			above = new Poly3ExList();
			try
			{
				if (mCyRoofSurface == null)
				{
					return false;
				}
				// Without rungs the main polygon is split directly. Otherwise every rung is split
				// on its own, and the pieces are merged by UnionPolys.
				if (mCyRoofSurface.Rungs == null)
				{
					return SplitSurfaceAtHeight(height, this, mCyRoofSurface, below, above);
				}
				Poly3ExList poly3ExList = new Poly3ExList();
				Poly3ExList poly3ExList2 = new Poly3ExList();
				bool result = true;
				foreach (Poly3 rung in mCyRoofSurface.Rungs)
				{
					CyRoofSurface roofSurface = (CyRoofSurface)rung;
					if (!SplitSurfaceAtHeight(height, this, roofSurface, poly3ExList, poly3ExList2))
					{
						// A failing rung makes the result false, but the pieces from the other
						// rungs are still unioned and returned.
						result = false;
					}
				}
				below = UnionPolys(this, poly3ExList);
				above = UnionPolys(this, poly3ExList2);
				return result;
			}
			catch
			{
				return false;
			}
		}

		private static Poly3ExList UnionPolys(BaseRoofSurface owner, Poly3ExList polys)
		{
			try
			{
				Poly3ExList poly3ExList = new Poly3ExList();
				Poly3List poly3List = new Poly3List();
				Poly3List poly3List2 = new Poly3List();
				foreach (Poly3Ex item in polys)
				{
					// Outer contours and hole contours are gathered into separate lists after a
					// Front-axis projection, so each list can be unioned on its own.
					poly3List.Add(new Poly3(new Poly2(item.Contours[0], Util.AxisType.Front)));
					for (int i = 1; i < item.Contours.Count; i++)
					{
						poly3List2.Add(new Poly3(new Poly2(item.Contours[i], Util.AxisType.Front)));
					}
				}
				Poly3List poly3List3 = Poly3W.Union(poly3List);
				Poly3List poly3List4 = Poly3W.Union(poly3List2);
				foreach (Poly3 item2 in poly3List3)
				{
					Poly3Ex poly3Ex = new Poly3Ex(item2);
					poly3Ex.Tag = owner;
					// Every unioned hole is attached to every unioned outline, with no containment
					// test here.
					if (poly3List4 != null && poly3List4.Count > 0)
					{
						foreach (Poly3 item3 in poly3List4)
						{
							poly3Ex.AddHole(item3);
						}
					}
					poly3ExList.Add(poly3Ex);
				}
				return poly3ExList;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				// On error an empty list is returned, so SplitAtHeight reports success but yields
				// no pieces on that side.
				return new Poly3ExList();
			}
		}

		public override void ConstructSolidGeometry()
		{
			try
			{
				if (visualizationObject != null)
				{
					// The old scene node is released first, so GetVisualizationObject builds a new
					// one from the new solid.
					DisposeVisualizationObject(false);
				}
				ClearSolidGeometry();
				// Level Z from the roof ancestor, or 0 when there is none; the solid is lifted by
				// it at the end.
				double levelZ = 0.0;
				AECRoofElement aECRoofElement = FindParent(typeof(AECRoofElement)) as AECRoofElement;
				if (aECRoofElement != null)
				{
					levelZ = aECRoofElement.GetLevelZ();
				}
				if (mCyRoofSurface != null)
				{
					CyRoofSurface cyRoofSurface = mCyRoofSurface;
					Poly3List faces = new Poly3List();
					int num2 = -1;
					Solid solid = new Solid();
					// Each polygon is added once as given and once with reversed vertex order, so
					// the solid has faces on both sides. When rungs exist they replace the main
					// polygon entirely.
					if (cyRoofSurface.Rungs == null)
					{
						AECRoofElement.AddFacePoly(faces, cyRoofSurface);
						Poly3 poly = new Poly3(cyRoofSurface);
						poly.Points.Reverse();
						AECRoofElement.AddFacePoly(faces, poly);
					}
					else
					{
						foreach (Poly3 rung in cyRoofSurface.Rungs)
						{
							CyRoofSurface cyRoofSurface2 = (CyRoofSurface)rung;
							AECRoofElement.AddFacePoly(faces, cyRoofSurface2);
							Poly3 poly2 = new Poly3(cyRoofSurface2);
							poly2.Points.Reverse();
							AECRoofElement.AddFacePoly(faces, poly2);
						}
					}
					solid.Construct(faces, num2);
					solid.Tag = null;
					solid.TextureMatrixInverted = null;
					// Translates into level coordinates, matching the offset GetRoofSurface
					// applies.
					solid.Translate(0.0, 0.0, levelZ);
					mSolid = solid;
					return;
				}
				// Only verge creases get a solid when there is no polygon: a board as long as the
				// section's reference edge.
				if (FindParent(typeof(BaseRoofCrease)) is BaseRoofCrease baseRoofCrease2 && baseRoofCrease2.CreaseProperties.Data.IsVerge)
				{
					BaseRoofSection baseRoofSection = baseRoofCrease2.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
					if (baseRoofSection != null)
					{
						double length = baseRoofSection.SectionProperties.Data.ReferenceEdge.Length;
						if (!(length <= 1E-08))
						{
							FenviVan.MelvaTix.IxreTia.Crease data = baseRoofCrease2.CreaseProperties.Data;
							Matrix34 matrix = data.GetMatrix();
							Solid solid2 = new Solid();
							// Board of reference-edge length × 0.3 × 0.03, raised by the crease
							// overhang and then placed by the crease matrix if there is one.
							solid2.Box(new Vector3(length, 0.3, 0.03));
							solid2.Translate(0.0, 0.0, data.Overhang);
							if (matrix != null)
							{
								solid2.Transform(new Matrix4(matrix));
							}
							// Boards with almost no surface area are not kept. Also skipped is a
							// reference edge of length at most 1e-8.
							if (Math.Abs(solid2.Area()) > 1E-05)
							{
								solid2.Translate(0.0, 0.0, levelZ);
								mSolid = solid2;
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		public override ISceneNode GetVisualizationObject()
		{
			// The group node is built only once for the current solid. It is locked against
			// disposal and stays until ConstructSolidGeometry releases it.
			if (visualizationObject == null && mSolid != null)
			{
				IGroupNode groupNode = SceneManager.CreateGroupNode();
				groupNode.GUID = ObjectGuid;
				ISceneNode sceneNode = mSolid.VisualizationObject(base.VisualizationMaterials);
				if (sceneNode.Material != null)
				{
					// The solid's material is forced to white, untextured and opaque, whatever the
					// materials supplied.
					sceneNode.Material.BaseColor = new Color4(1.0, 1.0, 1.0);
					sceneNode.Material.BaseTexture = null;
					sceneNode.Material.Transparency = 0.0;
				}
				groupNode.AddChild(sceneNode);
				visualizationObject = groupNode;
				groupNode.Selectable = true;
				groupNode.LockDispose = true;
			}
			if (visualizationObject != null)
			{
				// Set on every call, including for a node that was built earlier.
				visualizationObject.Transparent = true;
			}
			return visualizationObject;
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			try
			{
				if (args == null)
				{
					return null;
				}
				args.PageDialog.Text = ResourceHelper.GetString("strRoofSurface");
				IList result = AddDialogPages(args);
				// The dialog events are configured after the pages exist; their timing is set here
				// rather than left to the defaults.
				args.PageDialog.DataEventHandling = PageEventHandlingType.FromPrepare;
				args.PageDialog.DefaultsEventHandling = PageEventHandlingType.Timer;
				args.PageDialog.PreviewEventHandling = PageEventHandlingType.FromData;
				return result;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "PreparePageDialog", ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		public static BaseObjectCollList CreateRaftersToCopy(BaseRoofSurface src, BaseRoofSurface des, bool cutRafters)
		{
			return FenviVan.MelvaTix.IxreTia.RoofStaticalStructure.CreateRaftersToCopy(src, des, cutRafters);
		}

		public override bool IsMutableBy(Modifications modification)
		{
			// Refuses every modification kind.
			return false;
		}

		internal Poly3List GetReplacementHoles()
		{
			Poly3List poly3List = new Poly3List();
			if (RoofSurface.Holes == null)
			{
				return poly3List;
			}
			foreach (Poly3 hole in RoofSurface.Holes)
			{
				// Every hole must be a CyRoofSurface, or the cast throws. Holes whose Tag is a
				// chimney replacement tag or a roof window are returned; the list is new, and its
				// items are the original hole objects.
				CyRoofSurface cyRoofSurface = (CyRoofSurface)hole;
				if (cyRoofSurface.Tag is FenviVan.MelvaTix.IxreTia.ChimneyReplacementTag)
				{
					poly3List.Add(cyRoofSurface);
				}
				else if (cyRoofSurface.Tag is BaseRoofWindow)
				{
					poly3List.Add(cyRoofSurface);
				}
			}
			return poly3List;
		}

		internal void RemoveReplacementHoles()
		{
			try
			{
				if (RoofSurface == null || RoofSurface.Holes == null)
				{
					return;
				}
				// Iterates the separate list from GetReplacementHoles, so removing from Holes does
				// not change the collection being enumerated.
				foreach (Poly3 item in GetReplacementHoles())
				{
					RoofSurface.Holes.Remove(item);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		internal static Poly2 GetChimneyOutline(BaseChimney chimney)
		{
			// Rectangle centred on the chimney origin, then placed by its transformation. For
			// example, width 0.6 and depth 0.4 give corners at (±0.3, ±0.2) before transforming.
			double halfWidth = chimney.Width / 2.0;
			double halfDepth = chimney.Depth / 2.0;
			Poly2 poly = new Poly2();
			poly.Points.Add(new Vector2(0.0 - halfWidth, 0.0 - halfDepth));
			poly.Points.Add(new Vector2(halfWidth, 0.0 - halfDepth));
			poly.Points.Add(new Vector2(halfWidth, halfDepth));
			poly.Points.Add(new Vector2(0.0 - halfWidth, halfDepth));
			poly.Transform(chimney.Transformation.Matrix);
			return poly;
		}

		internal CyRoofSurface CreateChimneyHole(Poly3 outline, BaseChimney chimney)
		{
			try
			{
				// Needs a crease ancestor; without one the access throws, the error is logged and
				// null is returned.
				Matrix34 matrix = ParentCreaseElement.CreaseProperties.Data.GetMatrix();
				Vector3 origin = matrix.Origin;
				Vector3 dir = matrix.MultNormalNotNormalize(Vector3.unitZ);
				Poly3 poly = new Poly3();
				var points = outline.Points;
				foreach (Vector3 p in points)
				{
					// Each outline point is passed, with the crease origin and the crease matrix's
					// transformed Z axis, to Vector3.PiercingVertialWidthPlane to get the hole's
					// vertex.
					poly.Points.Add(Vector3.PiercingVertialWidthPlane(p, origin, dir));
				}
				CyRoofSurface cyRoofSurface = new CyRoofSurface();
				// The tag lets GetReplacementHoles recognise this hole and ties it to its chimney
				// and crease.
				cyRoofSurface.Tag = new FenviVan.MelvaTix.IxreTia.ChimneyReplacementTag { chimney = chimney, crease = ParentCreaseElement };
				RoofCrease.ReplacementHoleAddEdges(poly, cyRoofSurface);
				return cyRoofSurface;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		internal CyRoofSurface CreateChimneyReplacementHole(Poly2 outline, BaseChimney chimney)
		{
			try
			{
				Line3 referenceEdge = ParentSectionElement.SectionProperties.Data.ReferenceEdge;
				// The outline is brought into the reference edge's local frame by the inverse
				// matrix, boxed there, and the enlarged box is sent back by the forward matrix.
				Matrix34 matrix = Matrix34.FromTwoPoints(referenceEdge.p1, referenceEdge.p2);
				Matrix34 matrix2 = Matrix34.FromTwoPointsInvers(referenceEdge.p1, referenceEdge.p2);
				Poly3 poly = new Poly3();
				var points = outline.Points;
				foreach (Vector2 vector in points)
				{
					poly.Points.Add(matrix2.MultPoint(vector.x, vector.y, 0.0));
				}
				BBox3 bBox = poly.GetBBox();
				FenviVan.MelvaTix.IxreTia.Crease data = ParentCreaseElement.CreaseProperties.Data;
				double pitch = data.Pitch;
				TimberReplacementProperties timberReplacementProperties2 = null;
				// Uses the last rafter-type replacement setting on the chimney. If there is none,
				// a default one is created and added to the chimney, so this call changes the
				// chimney.
				foreach (BaseProperties item in chimney.Properties)
				{
					if (item is TimberReplacementProperties timberReplacementProperties && timberReplacementProperties.Type == eReplacementTypes.Rafter)
					{
						timberReplacementProperties2 = timberReplacementProperties;
					}
				}
				if (timberReplacementProperties2 == null)
				{
					timberReplacementProperties2 = new TimberReplacementProperties(typeof(BaseChimney), eReplacementTypes.Rafter, 0);
					chimney.Properties.Add(timberReplacementProperties2);
				}
				double sideDistance = 0.05;
				double trimmerJoistDistance = 0.05;
				double trimmerWidth = data.Rafter.Width;
				double trimmerHeight = data.Rafter.Height;
				if (timberReplacementProperties2.Type == eReplacementTypes.TiePiece && data.TiePieces.Count > 0)
				{
					trimmerWidth = data.TiePieces[0].Width;
					trimmerHeight = data.TiePieces[0].Height;
				}
				if (timberReplacementProperties2 != null)
				{
					sideDistance = timberReplacementProperties2.PackedPieceDistanceSides;
					trimmerJoistDistance = timberReplacementProperties2.TrimmerJoistDistance;
					trimmerWidth = timberReplacementProperties2.TrimmerJoistWidth;
					if (!timberReplacementProperties2.TrimmerJoistRafterHeight)
					{
						trimmerHeight = timberReplacementProperties2.TrimmerJoistHeight;
					}
				}
				// The hole grows beyond the chimney box to leave room for trimmers. The min-Y side
				// also allows for the trimmer height tilted by the pitch. For example, distance
				// 0.05, width 0.08, height 0.2, with cos(pitch) 0.866 and sin(pitch) 0.5, gives
				// 0.119 on the max-Y side and 0.219 on the min-Y side.
				double maxYMargin = trimmerJoistDistance + trimmerWidth * Util.Cos(pitch);
				double minYMargin = trimmerJoistDistance + trimmerHeight * Util.Sin(pitch) + trimmerWidth * Util.Cos(pitch);
				// Both sides along the reference edge get the packed-piece side distance.
				double leftMargin = sideDistance;
				double rightMargin = sideDistance;
				Poly3 poly2 = new Poly3();
				poly2.Points.Add(new Vector3(bBox.min.x - leftMargin, bBox.min.y - minYMargin, 0.0));
				poly2.Points.Add(new Vector3(bBox.max.x + rightMargin, bBox.min.y - minYMargin, 0.0));
				poly2.Points.Add(new Vector3(bBox.max.x + rightMargin, bBox.max.y + maxYMargin, 0.0));
				poly2.Points.Add(new Vector3(bBox.min.x - leftMargin, bBox.max.y + maxYMargin, 0.0));
				poly2.Transform(new Matrix4(matrix));
				return CreateChimneyHole(poly2, chimney);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		public CyRoofSurface GetRoofSurface()
		{
			return GetRoofSurface(null);
		}

		/// <summary>
		/// Returns a tagged deep copy, never the stored polygon. Under a roof element, the copy is
		/// lifted by the level Z, combined with mat as translation times mat; otherwise only mat,
		/// or a default Matrix34, is applied. Returns null if there is no polygon.
		/// </summary>
		public CyRoofSurface GetRoofSurface(Matrix34 mat)
		{
			CyRoofSurface cyRoofSurface = null;
			if (mCyRoofSurface == null)
			{
				return null;
			}
			AECRoofElement aECRoofElement = FindParent(typeof(AECRoofElement)) as AECRoofElement;
			if (aECRoofElement != null)
			{
				Matrix34 matrix = Matrix34.Translation(0.0, 0.0, aECRoofElement.GetLevelZ());
				if (mat != null)
				{
					matrix *= mat;
				}
				cyRoofSurface = AECRoofSurface.SurfacePolyCloneFrom(mCyRoofSurface, matrix);
				cyRoofSurface.Tag = this;
				return cyRoofSurface;
			}
			if (mat != null)
			{
				cyRoofSurface = AECRoofSurface.SurfacePolyCloneFrom(mCyRoofSurface, mat);
			}
			else
			{
				cyRoofSurface = AECRoofSurface.SurfacePolyCloneFrom(mCyRoofSurface, new Matrix34());
			}
			cyRoofSurface.Tag = this;
			return cyRoofSurface;
		}
	}
}
