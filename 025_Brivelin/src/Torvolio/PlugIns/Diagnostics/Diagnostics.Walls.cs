using System;
using System.Collections.Generic;

using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Diagnostics
{
	/// <summary>
	/// The plug-in's wall checks, used by its test dialog: walls whose direction lies only slightly
	/// off the x or y axis (not exactly on it, at most the tolerance off, in radians) are found and turned onto the axis about their start point.
	/// </summary>
	public partial class Diagnostics
	{
		/// <summary>The walls of the foil that are slightly turned against the axes.</summary>
		public static List<BaseWall> CollectWalls(BFoilAEC foil, double angleTolerance)
		{
			List<BaseWall> walls = new List<BaseWall>();
			if (foil == null)
				return walls;
			foreach (IBaseObject obj in foil.BaseObjectList)
			{
				BaseWall wall = obj as BaseWall;
				if (wall != null && IsSlightlyTurned(AxisDeviation(wall.CenterLine), angleTolerance))
					walls.Add(wall);
			}
			return walls;
		}

		/// <summary>The same walls as CollectWalls, as a selection.</summary>
		public static SelectionList GetSlightlyTurnedWalls(BFoilAEC foil, double angleTolerance)
		{
			SelectionList selection = new SelectionList();
			foreach (BaseWall wall in CollectWalls(foil, angleTolerance))
				selection.Add(new Selection(wall));
			return selection;
		}

		/// <summary>
		/// Turns the given walls, or with null the slightly turned walls of the active foil, onto
		/// the nearest axis.
		/// </summary>
		public static int AdjustSlightlyTurnedWalls(double angleTolerance, List<BaseWall> walls)
		{
			if (walls == null)
				walls = CollectWalls(Application.ActiveFoil as BFoilAEC, angleTolerance);
			return ModifyWalls(angleTolerance, walls);
		}

		/// <summary>
		/// Turns each still slightly turned wall about its start point onto the nearest axis, its
		/// length kept, as one reshape the user can undo. Returns the number of walls turned.
		/// </summary>
		public static int ModifyWalls(double angleTolerance, List<BaseWall> walls)
		{
			int count = 0;
			foreach (BaseWall wall in walls)
			{
				Line3 line = wall.CenterLine;
				double deviation = AxisDeviation(line);
				if (!IsSlightlyTurned(deviation, angleTolerance))
					continue;

				double dx = line.p2.x - line.p1.x;
				double dy = line.p2.y - line.p1.y;
				double angle = Math.Atan2(dy, dx) - deviation;
				double length = Math.Sqrt(dx * dx + dy * dy);
				Vector3 p2 = new Vector3(line.p1.x + length * Math.Cos(angle), line.p1.y + length * Math.Sin(angle), line.p2.z);
				wall.Document.ReshapeObject(wall, new BaseObjectEventDataReshaped(new Line3(line.p1, line.p2), new Line3(line.p1, p2)));
				count++;
			}
			return count;
		}

		/// <summary>The signed angle from the nearest axis direction to the line's direction in the xy plane.</summary>
		private static double AxisDeviation(Line3 line)
		{
			double angle = Math.Atan2(line.p2.y - line.p1.y, line.p2.x - line.p1.x);
			double quarter = Math.PI / 2.0;
			return angle - Math.Round(angle / quarter) * quarter;
		}

		private static bool IsSlightlyTurned(double deviation, double angleTolerance)
		{
			double abs = Math.Abs(deviation);
			return abs > 1e-9 && abs <= angleTolerance;
		}
	}
}
