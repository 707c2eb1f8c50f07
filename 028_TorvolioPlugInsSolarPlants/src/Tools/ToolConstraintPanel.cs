/*
 * Picks the panel polygon under the cursor for ToolRemovePanel. It casts the view ray through the
 * point against each panel's plane and stores the first hit in CurrentPoly. It always returns
 * false and leaves the point unchanged.
 */
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyGUI;
using Torvolio.CyVisu;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo;
using System.Collections.Generic;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa;
using System;
using Torvolio.CaltaRa.Elements.RoofPanels;

namespace Torvolio.PlugIns.SolarPlants.Tools
{
	public class ToolConstraintPanel : ToolConstraint
	{
		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			ToolRemovePanel toolRemove = tool as ToolRemovePanel;
			if (toolRemove == null)
			{
				return false;
			}
			// Cleared first, so a miss or a null point leaves no panel selected.
			toolRemove.CurrentPoly = null;
			
			if (point != (Vector3)null)
			{
				ViewMapGeo viewGeo = tool.CurrentViewMap as ViewMapGeo;
				if (viewGeo == null)
				{
					return false;
				}

				Ray viewRay = viewGeo.GetViewRay(point);
				if (viewRay == null)
				{
					return false;
				}
				foreach (KeyValuePair<Guid, Poly3List> kvp in toolRemove.Panels)
				{
					foreach (Poly3 poly in kvp.Value)
					{
						Plane pl = poly.GetPolygonPlane();
						if (pl == (Plane)null)
						{
							continue;
						}

						IntersectionResult intRes = pl.Intersection(viewRay);
						if (intRes.IsIntersecting && intRes.Intersection3 != (Vector3)null)
						{
							if (!poly.IsPointInside(intRes.Intersection3, true, true))
							{
								continue;
							}
							toolRemove.CurrentPoly = poly;
							break;
						}
						else
						{
							// When the ray misses the plane, as with a panel seen edge-on, a plane
							// along the view direction is cut with the panel plane, and the cursor
							// point is projected onto the cut line for the inside test.
							Plane plT = new Plane(viewRay.direction, pl.GetPointInPlane());
							IntersectionResult res = plT.Intersection(pl);
							if (res.IsIntersecting)
							{
								if (res.IntersectionLine != null)
								{
									Vector3 prj = res.IntersectionLine.Project(point);
									if (prj != (Vector3)null)
									{
										if (poly.IsPointInside(prj, true, true))
										{
											toolRemove.CurrentPoly = poly;
											break;
										}
									}
								}
							}
						}

					}
					// Stops at the first hit across all groups.
					if (toolRemove.CurrentPoly != null)
					{
						break;
					}
				}
			}
			return false;
		}
	}
}
