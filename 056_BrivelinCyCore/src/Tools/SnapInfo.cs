using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// The result of snapping the cursor in a view map: the places found (nearest first), the
	/// view map and the cursor point in view coordinates, and the scene nodes the snapping must
	/// not hit (the objects a tool is dragging).
	/// </summary>
	public class SnapInfo : List<SnapData>
	{
		private readonly ISceneNodeList ignoreObjects;

		public SnapInfo()
		{
			this.ignoreObjects = new SceneNodeList();
		}

		public IViewMap ViewMap { get; set; }

		/// <summary>
		/// The cursor point in the view map's 2D coordinates.
		/// </summary>
		public Vector2 Point2D { get; set; }

		public ISceneNodeList IgnoreObjects
		{
			get { return this.ignoreObjects; }
		}

		/// <summary>
		/// Whether the nearest place found lies on an object (not on a dynamic reference line or
		/// a plane).
		/// </summary>
		public bool SnappedOnObject
		{
			get
			{
				if (this.Count == 0)
					return false;
				SnapData.SnapType type = this[0].Type;
				return type != SnapData.SnapType.DynamicReferenceLine && type != SnapData.SnapType.Plane;
			}
		}

		public new int Add(SnapData snapData)
		{
			base.Add(snapData);
			return this.Count - 1;
		}
	}
}
