using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;


namespace Torvolio.CaltaRa.Model
{
	public class ToolConstraintChooseContour : ToolConstraint
	{

		/// <summary>
		/// Tracks which outline contour contains the point, projected to 2D. The first containing
		/// contour wins. It always returns false and never moves the point.
		/// </summary>
		public override bool ConstrainPoint(CyCore.Tools.Tool tool, ref CyMath.Vector3 point)
		{
			ToolChooseContour tc = tool as ToolChooseContour;
			if (point != null && tc != null && tc.OutlineContours != null)
			{	// Call only if tool and point arguments are correct
				int lastContour = tc.CurrentContour;
				Vector2 p = new Vector2(point);
				int newContour = -1;
				for (int i = 0; i < tc.OutlineContours.Count; i++)
				{
					if (tc.OutlineContours[i].IsPointInside(p, true, true))
					{	// Only if point is inside a closed contour the tool can perform
						newContour = i;
						break;
					}
				}
				if (lastContour != newContour)
				{
					tc.CurrentContour = newContour;
				}
			}
			return false;
		}

	}
}
