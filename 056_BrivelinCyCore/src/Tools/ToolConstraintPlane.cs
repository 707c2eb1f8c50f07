using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// Keeps the tool's points in a plane: where the view ray through the point meets the plane,
	/// else (no view, ray parallel to the plane) the point's plumb foot on the plane.
	/// </summary>
	public class ToolConstraintPlane : ToolConstraint
	{
		private readonly Plane plane;

		public ToolConstraintPlane(Plane plane)
		{
			this.plane = plane;
		}

		public Plane Plane
		{
			get { return this.plane; }
		}

		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			if (this.plane == null || point == null)
			{
				return false;
			}

			Vector3 constrained = null;
			IViewMapGeo viewMap = tool != null ? tool.CurrentViewMap as IViewMapGeo : null;
			if (viewMap != null)
			{
				Ray ray = viewMap.GetViewRay(point);
				if (ray != null)
				{
					IntersectionResult hit = this.plane.Intersection(ray);
					if (hit.IsIntersecting)
					{
						constrained = hit.Intersection3;
					}
				}
			}

			if (constrained == null)
			{
				constrained = this.plane.ProjectPoint(point);
			}

			bool changed = !constrained.Equals(point);
			point = constrained;
			return changed;
		}
	}
}
