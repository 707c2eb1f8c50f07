/*
 * Constrains a cursor point so that roof-mounted elements land on roof crease surfaces. The
 * constructor caches the global-coordinate surfaces of each BaseRoof found directly inside a BFoil
 * of the document group, and nothing else in the class refreshes that cache. On each
 * ConstrainPoint call, PickRoofCrease casts a view ray against the cached polygons and takes the
 * nearest hit. IdentifyRoofCrease compares the result with the previous crease and raises the
 * entering and leaving events. For roof windows with a nonzero height position, the point is then
 * snapped onto a horizontal line across the picked surface.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyRoof;

namespace Torvolio.CaltaRa.Elements.Roof;

public class RoofElementToolConstraint : ToolConstraint
{
	public delegate void EnteringRoofCreaseHandler();

	public delegate void LeavingRoofCreaseHandler(RoofCrease lastInsertionRoofCrease);

	private readonly Tool ownerTool;

	private BConstructionalElement currentElement;

	private bool validPosition;

	private RoofCrease insertionRoofCrease;

	/// <summary>
	/// Starts pointing down and is overwritten with the inverted plane normal of each picked crease
	/// surface. It keeps its last value when nothing is picked.
	/// </summary>
	private readonly Vector3 refNormal = new Vector3(Vector3.negativeUnitZ);

	/// <summary>
	/// A single reused instance holding a closed, counterclockwise copy of the last picked crease
	/// surface, with its Tag set to the source surface. The public property always returns this
	/// same object.
	/// </summary>
	private readonly Poly3 insertionSurface = new Poly3();

	/// <summary>
	/// Null unless the current element is a roof window with a nonzero height position on a crease
	/// and the surface meets its height plane.
	/// </summary>
	private Line3 constraintLine;

	/// <summary>
	/// Keyed by roof ObjectGuid. When a guid repeats, the first entry is kept, because the failing
	/// Add is swallowed.
	/// </summary>
	private Dictionary<Guid, Poly3List> roofSurfaces;

	public RoofCrease InsertionRoofCrease => insertionRoofCrease;

	public Poly3 InsertionRoofCreaseSurface => insertionSurface;

	public bool ValidPosition => validPosition;

	public event EnteringRoofCreaseHandler EnteringRoofCrease;

	public event LeavingRoofCreaseHandler LeavingRoofCrease;

	public RoofElementToolConstraint(Tool tool)
		: this(tool, null)
	{
	}

	public RoofElementToolConstraint(Tool tool, BConstructionalElement element)
	{
		ownerTool = tool;
		currentElement = element;
		insertionRoofCrease = null;
		CollectRoofSurfaces();
	}

	/// <summary>
	/// Returns whether crease identification moved the point, not whether the crease changed.
	/// Cursor updates on a RoofElementTool are suppressed for the duration and restored in the
	/// finally block even if a step throws.
	/// </summary>
	public override bool ConstrainPoint(Tool tool, ref Vector3 point)
	{
		RoofElementTool roofElementTool = tool as RoofElementTool;
		IRoofElement roofElement = null;
		bool result = false;
		bool result2 = false;
		if (roofElementTool != null)
		{
			// With a RoofElementTool, the element is re-read from its cursoring object on every
			// call. Other tools fall back to the constructor's element and give up when there is
			// none.
			currentElement = roofElementTool.CursoringObject;
			roofElementTool.suppressCursorUpdates = true;
		}
		else if (currentElement == null)
		{
			return false;
		}
		try
		{
			roofElement = currentElement as IRoofElement;
			Vector3 other = new Vector3(point);
			result = IdentifyRoofCrease(point);
			// IdentifyRoofCrease can change the point in place, either through the picked
			// surface's height or through the tool's fixed target point, so comparing against the
			// copy detects that.
			result2 = !point.NearEqual(other);
			if (result)
			{
				roofElement?.SetParentRoofCrease(insertionRoofCrease);
				UpdateConstraintLine();
			}
			if (result2)
			{
				double num;
				if (roofElementTool != null)
				{
					num = roofElementTool.GetElementWidth();
				}
				else
				{
					// With no tool width and no roof element, a width of 1.0 is assumed.
					num = (roofElement != null) ? roofElement.Width : 1.0;
				}
				double num2;
				if (constraintLine != null)
				{
					point = constraintLine.PerpendicularPoint(point);
					num2 = constraintLine.Length;
					// An element wider than the whole line cannot fit, so its x and y are parked
					// at the line's midpoint and the position is marked invalid. Z stays from the
					// perpendicular projection.
					if (num > num2)
					{
						Vector3 vector = constraintLine.CreateCollinearPointEx(0.5);
						point.x = vector.x;
						point.y = vector.y;
						validPosition = false;
					}
					else
					{
						// The lambda range keeps half the width on each side. For example, width
						// 1.0 on a line of length 4.0 gives num3 = 0.125 and num4 = 0.875, so a
						// projection at lambda 0.05 is pulled to lambda 0.125.
						double num3 = 0.5 * num / num2;
						double num4 = 1.0 - num3;
						double lambda = 0.0;
						constraintLine.OnLineSegment(point, 1E-05, ref lambda);
						if (lambda < num3 || lambda > num4)
						{
							Vector3 vector2 = null;
							if (lambda < num3)
							{
								vector2 = constraintLine.CreateCollinearPointEx(num3);
							}
							if (lambda > num4)
							{
								vector2 = constraintLine.CreateCollinearPointEx(num4);
							}
							if (vector2 == null)
							{
								vector2 = new Vector3(point);
							}
							point.CopyValuesFrom(vector2);
						}
					}
				}
				else if (currentElement is BaseRoofWindow baseRoofWindow && baseRoofWindow.RoofWindowProps.HeightPosition != 0)
				{
					// A roof window with a height position but no constraint line, off a crease or
					// with no plane intersection, cannot be placed.
					validPosition = false;
				}
			}
		}
		finally
		{
			if (roofElementTool != null)
			{
				roofElementTool.suppressCursorUpdates = false;
			}
		}
		// Runs only when the crease changed. The element takes the picked surface's normal and
		// rebuilds its geometry before all views redraw.
		if (result)
		{
			if (roofElement != null)
			{
				roofElement.RefNormal.CopyValuesFrom(refNormal);
				roofElement.OnParentChanged();
			}
			currentElement?.ConstructSolidGeometry();
			tool.UpdateAllViews(ViewUpdateReason.Drawing);
		}
		return result2;
	}

	public bool IdentifyRoofCrease(Vector3 point)
	{
		if (ownerTool == null)
		{
			return false;
		}
		bool result = false;
		RoofCrease roofCrease = insertionRoofCrease;
		// Reset to true on every call, so the later checks in ConstrainPoint can only lower it.
		validPosition = true;
		insertionRoofCrease = PickRoofCrease(point);
		if (roofCrease == null && insertionRoofCrease != null)
		{
			OnEnteringRoofCrease();
			result = true;
		}
		else if (roofCrease != null && insertionRoofCrease == null)
		{
			OnLeavingRoofCrease(roofCrease);
			result = true;
		}
		else if (roofCrease != null && insertionRoofCrease != null && !ReferenceEquals(roofCrease, insertionRoofCrease))
		{
			OnLeavingRoofCrease(roofCrease);
			OnEnteringRoofCrease();
			result = true;
		}
		else if (insertionRoofCrease != null)
		{
			UpdateTransparency(insertionRoofCrease, insertionRoofCrease.ParentSection);
		}
		// Applied after picking, so the pick still uses the cursor position while the returned
		// point is forced to the fixed target.
		if (ownerTool is RoofElementTool roofElementTool && roofElementTool.FixedTargetPoint != null)
		{
			point.CopyValuesFrom(roofElementTool.FixedTargetPoint);
		}
		return result;
	}

	private void OnEnteringRoofCrease()
	{
		// Reached only with a non-null crease, so the transparency call below can read its
		// ParentSection.
		if (currentElement is AECElement aECElement && insertionRoofCrease != null && insertionRoofCrease.ParentSection != null)
		{
			aECElement.SetInsertionParent(insertionRoofCrease.ParentSection.ParentObject as AECRoofElement);
		}
		UpdateTransparency(insertionRoofCrease, insertionRoofCrease.ParentSection);
		if (this.EnteringRoofCrease != null)
		{
			this.EnteringRoofCrease();
		}
	}

	private void OnLeavingRoofCrease(RoofCrease crease)
	{
		if (currentElement is AECElement aECElement)
		{
			// Passing null to UpdateTransparency below hands a null section to SetTransparent.
			aECElement.SetInsertionParent(null);
		}
		UpdateTransparency(crease, null);
		if (this.LeavingRoofCrease != null)
		{
			this.LeavingRoofCrease(crease);
		}
	}

	private void CollectRoofSurfaces()
	{
		if (roofSurfaces == null)
		{
			roofSurfaces = new Dictionary<Guid, Poly3List>();
		}
		else
		{
			roofSurfaces.Clear();
		}
		if (ownerTool == null || ownerTool.Document == null)
		{
			return;
		}
		foreach (IBaseObject baseObject in ownerTool.Document.DocumentGroup.BaseObjectList)
		{
			if (!(baseObject is BFoil bFoil))
			{
				continue;
			}
			foreach (IBaseObject baseObject2 in bFoil.BaseObjectList)
			{
				if (!(baseObject2 is BaseRoof baseRoof))
				{
					continue;
				}
				Poly3List surfaces = baseRoof.GetSurfaces(RoofStyleBaseProperties.RoofSurfaceFlags.GlobalCoordinates);
				try
				{
					if (surfaces != null)
					{
						roofSurfaces.Add(baseRoof.ObjectGuid, surfaces);
					}
				}
				catch
				{
				}
			}
		}
	}

	/// <summary>
	/// In a 2D view the ray is built from the model point, and in a 3D view from the current pixel
	/// point. Each polygon hit inside its boundary stores its plane in its own Tag, and the hit
	/// stores the polygon, so AdjustPointHeight can read both. The smallest LambdaA wins, and point
	/// z ends at that plane's height. Only a CyRoofSurface with a crease yields a result; otherwise
	/// null is returned even though z may already have changed.
	/// </summary>
	public RoofCrease PickRoofCrease(Vector3 point)
	{
		if (ownerTool == null)
		{
			return null;
		}
		if (!(ownerTool.CurrentViewMap is ViewMapGeo viewMapGeo))
		{
			return null;
		}
		Ray ray = null;
		if (viewMapGeo is ViewMap2D)
		{
			ray = viewMapGeo.GetViewRay(point);
		}
		else if (viewMapGeo is ViewMap3D)
		{
			ray = viewMapGeo.GetViewRay(ownerTool.CurrentPixPoint);
		}
		if (ray == null)
		{
			return null;
		}
		IntersectionResultList intersectionResultList = new IntersectionResultList();
		foreach (KeyValuePair<Guid, Poly3List> item in roofSurfaces)
		{
			foreach (Poly3 item2 in item.Value)
			{
				Plane polygonPlane = item2.GetPolygonPlane();
				IntersectionResult intersectionResult = polygonPlane.Intersection(ray);
				if (intersectionResult.IsIntersecting && item2.IsPointInside(intersectionResult.Intersection3, true, true))
				{
					item2.Tag = polygonPlane;
					intersectionResult.Tag = item2;
					intersectionResultList.Add(intersectionResult);
				}
			}
		}
		if (intersectionResultList.Count == 0)
		{
			return null;
		}
		Poly3 poly = null;
		if (intersectionResultList.Count == 1)
		{
			AdjustPointHeight(point, intersectionResultList[0]);
			poly = (Poly3)intersectionResultList[0].Tag;
		}
		else
		{
			double lambdaA = intersectionResultList[0].LambdaA;
			AdjustPointHeight(point, intersectionResultList[0]);
			poly = (Poly3)intersectionResultList[0].Tag;
			for (int i = 1; i < intersectionResultList.Count; i++)
			{
				if (intersectionResultList[i].LambdaA < lambdaA)
				{
					lambdaA = intersectionResultList[i].LambdaA;
					AdjustPointHeight(point, intersectionResultList[i]);
					poly = (Poly3)intersectionResultList[i].Tag;
				}
			}
		}
		if (poly is CyRoofSurface { Crease: not null } cyRoofSurface)
		{
			Plane polygonPlane2 = cyRoofSurface.GetPolygonPlane();
			refNormal.CopyValuesFrom(polygonPlane2.Normal.Inverted());
			insertionSurface.CopyValuesFrom(cyRoofSurface);
			insertionSurface.Winding = WindingRule.CounterClockwise;
			insertionSurface.Closed = true;
			insertionSurface.Tag = cyRoofSurface;
			return cyRoofSurface.Crease.CreaseDataReference as RoofCrease;
		}
		return null;
	}

	/// <summary>
	/// Intersects the surface plane with a horizontal plane at the window's element height. The
	/// height is taken from the window's foil working-plane z, or the tool's foil when the window
	/// has none.
	/// </summary>
	private void UpdateConstraintLine()
	{
		if (currentElement is BaseRoofWindow baseRoofWindow && insertionRoofCrease != null && insertionSurface != null && insertionSurface.PointCount > 2 && baseRoofWindow.RoofWindowProps.HeightPosition != 0)
		{
			double z = ((!(baseRoofWindow.Foil != null)) ? ownerTool.Foil.WorkingPlane.PlanePoint.z : baseRoofWindow.Foil.WorkingPlane.PlanePoint.z);
			double num = baseRoofWindow.RoofWindowProps.ElementHeight(z);
			Plane plane = new Plane(Vector3.unitZ, num);
			Plane polygonPlane = insertionSurface.GetPolygonPlane();
			polygonPlane.Normal.Invert();
			IntersectionResult intersectionResult = polygonPlane.Intersection(plane);
			if (intersectionResult.IsIntersecting)
			{
				Line2 line = new Line2(intersectionResult.IntersectionLine);
				// Each end of the line is lengthened by 100 before clipping against the surface's
				// 2D polygon. The first clipped segment supplies x and y, while z comes from the
				// unclipped intersection line.
				line.Extend(100.0, 100.0);
				Line2List line2List = new Poly2(insertionSurface, AxisType.Y).CreateClippedLines(line, true);
				if (line2List.Count > 0)
				{
					constraintLine = new Line3(intersectionResult.IntersectionLine);
					constraintLine.p1.x = line2List[0].p1.x;
					constraintLine.p1.y = line2List[0].p1.y;
					constraintLine.p2.x = line2List[0].p2.x;
					constraintLine.p2.y = line2List[0].p2.y;
					return;
				}
			}
		}
		constraintLine = null;
	}

	private static void AdjustPointHeight(Vector3 localPoint, IntersectionResult item)
	{
		if (item.Tag is Poly3 poly && poly.Tag is Plane plane)
		{
			localPoint.z = plane.GetZHeightAt(localPoint.x, localPoint.y);
		}
	}

	/// <summary>
	/// Asks the roof element that owns the previous crease's section to set transparency for the
	/// new section, which is null when leaving.
	/// </summary>
	private static void UpdateTransparency(RoofCrease lastInsertionRoofCrease, RoofSection newInsertionParentSection)
	{
		if (lastInsertionRoofCrease != null && lastInsertionRoofCrease.ParentSection != null && lastInsertionRoofCrease.ParentSection.ParentObject is AECRoofElement aECRoofElement)
		{
			aECRoofElement.SetTransparent(newInsertionParentSection);
		}
	}
}
