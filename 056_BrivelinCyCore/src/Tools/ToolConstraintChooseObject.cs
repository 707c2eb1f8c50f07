using System;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The constraint of a tool that chooses an object (<see cref="IChooseObjectTool"/>): at each
	/// cursor point it looks for the object of the tool's detection kinds under the cursor and
	/// makes it the tool's current object (null when there is none). In a 3D view the point moves
	/// to where the object was hit.
	/// </summary>
	public class ToolConstraintChooseObject : ToolConstraint
	{
		public ToolConstraintChooseObject()
		{
		}

		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			IChooseObjectTool chooseTool = tool as IChooseObjectTool;
			if (chooseTool == null || point == null)
			{
				return false;
			}

			IViewMapGeo viewMap = tool.CurrentViewMap as IViewMapGeo;
			if (viewMap == null)
			{
				return false;
			}

			ObjectDetectionArgs args = chooseTool.DetectionArgs;
			args.UpdateHitRadius(viewMap);
			BaseObject found = viewMap.ObjectUnderCursor(tool.CurrentPixPoint, args) as BaseObject;
			chooseTool.CurrentObject = found;

			if (found == null || !(viewMap is ViewMap3D) || args.HitPosition.Equals(point))
			{
				return false;
			}

			point = new Vector3(args.HitPosition);
			return true;
		}
	}
}
