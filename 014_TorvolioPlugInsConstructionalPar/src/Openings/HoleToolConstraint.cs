/*
 * Snaps the point a hole tool picks onto the wall or ceiling under the cursor. ConstrainPoint
 * hit-tests the current view for the one element type chosen at construction and hands the hit
 * element to the tool through IHoleTool.CurrentInsertionObject. It then moves the point. In a 3D
 * view the point goes where the view ray meets the ceiling's mid-thickness plane or the wall's
 * vertical center plane. In other views it fixes the ceiling height or projects onto the wall
 * center line. It returns false when nothing of that type is hit.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;


namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// The tool constraint for holes of type Wall or Ceiling.
	/// </summary>
	public class HoleToolConstraint: ToolConstraint
	{
		/// <summary>
		/// Decides which element type the hit test accepts; any value other than Wall or Ceiling
		/// adds no type and leaves the insertion object null.
		/// </summary>
		private readonly HoleType _holeType;
		private BConstructionalElement _insertionObject = null;
		public HoleToolConstraint(HoleType holeType)
		{
			_holeType = holeType;
		}
		public BConstructionalElement InsertionObject
		{
			get
			{
				return _insertionObject;
			}
		}
		public override bool ConstrainPoint(Tool tool, ref Vector3 point)
		{
			// Cleared on every call, so a miss or a view without geometry reports null instead of
			// the previous hit.
			_insertionObject = null;
			ObjectDetectionArgs args = new ObjectDetectionArgs();
			args.ActiveFoil = tool.Foil;
			// Leaves the cursor's own 3D node out of the hit test, so the cursor cannot pick
			// itself.
			args.IgnoreNode = tool.Cursor.Cursor3D;
			IViewMapGeo viewMap = tool.CurrentViewMap as IViewMapGeo;
			if (viewMap != null)
			{
				switch (_holeType)
				{
					case HoleType.Wall:
						args.IncludeTypes.Add(typeof(BaseWall));
						_insertionObject = viewMap.ObjectUnderCursor(tool.CurrentPixPoint, args) as BaseWall;
						break;
					case HoleType.Ceiling:
						args.IncludeTypes.Add(typeof(BaseCeiling));
						_insertionObject = viewMap.ObjectUnderCursor(tool.CurrentPixPoint, args) as BaseCeiling;
						break;
				}
			}
			//tell the tool the object that is under cursor 
			IHoleTool ht = tool as IHoleTool;

			if (ht != null)
			{
				// Set even when null, so the tool forgets an element the cursor has left.
				ht.CurrentInsertionObject = _insertionObject;
			}

			if (_insertionObject == null)
			{
				return false;
			}
			//measure coordinates from ceiling reference height
			BaseCeiling ceiling = _insertionObject as BaseCeiling;
			if (ceiling != null)
			{
				// Mid-thickness height: working plane z plus ceiling level plus half the
				// thickness, e.g. 0 + 2.80 + 0.5 * 0.20 = 2.90.
				double refHeight = tool.Foil.WorkingPlane.PlanePoint.z + ceiling.CeilingProps.Level + 0.5 * ceiling.Thickness;
				if (viewMap is ViewMap3D)
				{
					Plane ceilingPlane = new Poly3(ceiling.Contour, refHeight).GetPolygonPlane();
					Ray viewRay = (viewMap as ViewMap3D).GetViewRay(tool.CurrentPixPoint);
					IntersectionResult interRes = ceilingPlane.Intersection(viewRay);
					// If the ray does not meet the plane, the point stays as it was, yet true is
					// still returned.
					if (interRes.IsIntersecting)
					{
						point.CopyValuesFrom(interRes.Intersection3);
					}
				}
				else
				{
					point.z = refHeight;
				}
				return true;
			}
			//measure coordinates from wall center line
			BaseWall wall = _insertionObject as BaseWall;
			if (wall != null)
			{
				if (viewMap is ViewMap3D)
				{
					// Vertical plane through both center line ends and a third point raised by the
					// wall height above the first end.
					Plane wallPlane = new Plane(wall.CenterLine.p1, wall.CenterLine.p2, wall.CenterLine.p1 + new Vector3(0.0, 0.0, wall.Height));
					Ray viewRay = (viewMap as ViewMap3D).GetViewRay(tool.CurrentPixPoint);
					IntersectionResult interRes = wallPlane.Intersection(viewRay);
					if (interRes.IsIntersecting)
					{
						point.CopyValuesFrom(interRes.Intersection3);
					}
				}
				else
				{
					// Only x and y move to the center line's perpendicular foot; the height the
					// point had is kept.
					double retainedHeight = point.z;
					point.CopyValuesFrom(wall.CenterLine.PerpendicularPoint(point));
					point.z = retainedHeight;
				}
				return true;
			}
			//case no tool target object was found
			return false;
		}
	}
}
