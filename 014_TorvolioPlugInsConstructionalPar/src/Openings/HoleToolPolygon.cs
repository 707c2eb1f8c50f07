/*
 * Two interactive tools that cut a hole into a wall or ceiling: one from a freely clicked polygon,
 * one from a two-corner rectangle. Both push a HoleToolConstraint. That constraint snaps each
 * point onto the target element and reports the element back through CurrentInsertionObject. On
 * each transferred point the reported element is copied into _insertionObject, and the base tool
 * collects the point. When the shape completes, the user validates its size. A contour centered on
 * the origin is then built and handed with a reference position to
 * HoleToolUtil.CreateAndInsertHole. Afterwards the collected points are cleared and Finished is
 * returned.
 */
using System;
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
using System.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Collections;
using Application = Torvolio.CyCore.Application;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Tool for arbitrary shaped holes in walls or ceilings
	/// </summary>
	public class HoleToolPolygon : ToolPolygon, IHoleTool
	{
		private HoleType _holeType;
		private BasePropertiesCollList _propsList;
		/// <summary>
		/// Element the finished hole goes into; refreshed from _originalInsertionObj on every
		/// transferred point, so it holds the element under the cursor at the last accepted click.
		/// </summary>
		private BConstructionalElement _insertionObject;
		/// <summary>
		/// Written by the pushed constraint through CurrentInsertionObject on each constrained
		/// point; null while no matching element is under the cursor.
		/// </summary>
		private BConstructionalElement _originalInsertionObj;

		/// <summary>
		/// Val constructor
		/// </summary>
		public HoleToolPolygon(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode,
			HoleType holeType)
			: base(doc, foil, undoText, cursor, exclusiveMode, Torvolio.CyCore.Tools.ToolPolygon.PolyType.Contour)
		{
			// Points are not forced onto the working plane, so the height the constraint gives,
			// such as a spot on a vertical wall plane, is kept.
			restrictToWorkingPlane = false;
			_holeType = holeType;
			switch (holeType)
			{
				case HoleType.Wall:
					EnsureVisibiliy(Application.ActiveView, typeof(BaseWall));
					break;
				case HoleType.Ceiling:
					EnsureVisibiliy(Application.ActiveView, typeof(BaseCeiling));
					break;
			}

			// The pushed constraint is what sets CurrentInsertionObject as the cursor moves.
			ToolConstraintStack.Push(new HoleToolConstraint(holeType));

			// Properties are looked up by the hole type's integer value; an empty list gets one
			// default entry so the list passed on to the hole has at least one entry.
			_propsList = Application.BaseProps.FindBasePropertiesList(typeof(BaseHole), Convert.ToInt32(holeType));
			if (_propsList.Count == 0)
			{
				Logging.Log(this, "HoleToolPolygon", "No base properties registered!", LoggingType.Info);
				_propsList.Add(new Torvolio.CaltaRa.Elements.Openings.BaseHoleProperties(HoleType.Ceiling));
			}
			_insertionObject = null;
			_originalInsertionObj = null;
			if (cursor == null)
			{
				CreateDefaultCursor(true);
			}
		}
		/// <summary>
		/// override Properties from CyCore.Tools.Tool
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			get { return _propsList; }
		}
		/// <summary>
		/// closing the visualization
		/// </summary>
		public override Tool.Result Finish(bool aborted)
		{
			// A non-aborted finish inserts a hole from the points collected so far and returns
			// Finished whatever the base returned; an aborted finish passes the base result on.
			Tool.Result result = base.Finish(aborted);
			if (!aborted)
			{
				ExecuteInsertion();
				Poly.Points.Clear();
				return Tool.Result.Finished;
			}
			return result;
		}
		protected override Tool.Result TransferPoint(Vector3 point)
		{
			//case of missing insertion object
			if (this.Count == 0 && _originalInsertionObj == null)
			{
				MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgHoleWithoutInsertionObject"), 
					ResourceHelper.GetString("strHoleHowPolygon"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return Tool.Result.Finished;
			}
			//tool is still running - collect points
			this._insertionObject = this._originalInsertionObj;
			Tool.Result result = base.TransferPoint(point);
			// Compares result kinds, so any Completed-kind result from the base counts as a closed
			// polygon.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Completed))
			{
				ExecuteInsertion();
				Poly.Points.Clear();
				return Tool.Result.Finished;
			}
			return result;
		}
		public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			Tool.Result result = base.OnKeyDown(sender, e, viewMap);
			// A key that makes the base tool report completion runs the same insertion as a
			// completing click.
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Completed))
			{
				ExecuteInsertion();
				Poly.Points.Clear();
				return Tool.Result.Finished;
			}
			return result;
		}
		//instance of IHoleTool
		public BConstructionalElement CurrentInsertionObject
		{
			get
			{
				return _originalInsertionObj;
			}
			set
			{
				_originalInsertionObj = value;
			}
		}
		/// <summary>
		/// representing the state after the last point was clicked
		/// </summary>
		void ExecuteInsertion()
		{
			// Reached from Finish as well, where no point may have been accepted and the target
			// can still be null.
			if (this._insertionObject == null)
			{
				MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgHoleWithoutInsertionObject"),
					ResourceHelper.GetString("strHoleHowPolygon"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			//Ceiling or Wall
			BaseCeiling ceiling = null;
			BaseWall wall = null;
			switch (_holeType)
			{
				case HoleType.Wall:
					wall = this._insertionObject as BaseWall;
					break;
				case HoleType.Ceiling:
					ceiling = this._insertionObject as BaseCeiling;
					break;
			}
			//cut dupl point
			if (Poly.Points[0].NearEqual(Poly.Points[Poly.Points.Count - 1]))
			{
				Poly.Points.RemoveAt(Poly.Points.Count - 1);
			}
			//user validation
			Poly.Closed = true;
			Poly.RemoveUnnecessaryPoints();
			// Lets the user correct the extents; a rejected validation returns without inserting,
			// and the callers still clear the points.
			if (!Poly.UserValidation(Poly3.UserValidationFlags.None | Poly3.UserValidationFlags.AllowUserCorrection | 
				Poly3.UserValidationFlags.AllowUserCorrectionOnlyMinMax, true))
			{
				return;
			}
			//project to xy plane
			ViewMan2D viewMan = currentViewMap.ViewMan as ViewMan2D;
			Poly2 poly2D;
			if (viewMan == null)
			{
				poly2D = Poly.Flatten(Util.PlaneType.XY);
			}
			else
			{
				poly2D = new Poly2(viewMan.WCtoViewManC(Poly), Util.AxisType.Z);
			}
			//the center should be at the origin
			BBox2 polyBBox = poly2D.GetBBox();
			// Moves the bounding-box center to 0,0: a box from (2,1) to (4,2) shifts by (-3,-1.5),
			// giving corners (-1,-0.5) and (1,0.5).
			poly2D.Translate(-polyBBox.min.x - 0.5 * polyBBox.Width, -polyBBox.min.y - 0.5 * polyBBox.Height);
			//create a hole contour and insert it
			BaseOpeningElementContour contour = new BaseOpeningElementContour();
			contour.Origin.CopyValuesFrom(poly2D.Points[0]);
			contour.AddPoly(poly2D);
			//center is the refence point for the hole
			Vector3 center = Poly.GetCenter();
			Plane viewPlane = null;
			if (viewMan != null)
			{
				viewPlane = viewMan.ViewPlane;
			}
			switch (_holeType)
			{
				case HoleType.Wall:
					if (wall != null)
					{
						HoleToolUtil.CreateAndInsertHole(document, foil, undoText, wall, contour, center, _propsList, HoleType.Wall, viewPlane);
					}
					break;
				case HoleType.Ceiling:
					if (ceiling != null)
					{
						HoleToolUtil.CreateAndInsertHole(document, foil, undoText, ceiling, contour, center, _propsList, HoleType.Ceiling, viewPlane);
					}
					break;
				// Other hole types insert nothing and just drop the points.
				default:
					Poly.Points.Clear();
					break;
			}
		}
	}

	/// <summary>
	/// Rectangle tool for holes in walls or ceilings
	/// </summary>
	public class HoleToolRectangle : ToolRectangle, IHoleTool
	{
		HoleType _holeType;
		BasePropertiesCollList _propsList;
		private BConstructionalElement _insertionObject;
		private BConstructionalElement _originalInsertionObj;

		/// <summary>
		/// Val constructor
		/// </summary>
		public HoleToolRectangle(Document doc, BFoil foil, string undoText, Cursor cursor, Tool.ExclusiveMode exclusiveMode,
			HoleType holeType)
			: base(doc, foil, undoText, cursor, exclusiveMode, 2, RectType.Edge)
		{
			restrictToWorkingPlane = false;
			_holeType = holeType;
			switch (holeType)
			{
				case HoleType.Wall:
					EnsureVisibiliy(Application.ActiveView, typeof(BaseWall));
					break;
				case HoleType.Ceiling:
					EnsureVisibiliy(Application.ActiveView, typeof(BaseCeiling));
					break;
			}

			ToolConstraintStack.Push(new HoleToolConstraint(holeType));

			_propsList = Application.BaseProps.FindBasePropertiesList(typeof(BaseHole), Convert.ToInt32(holeType));
			if (_propsList.Count == 0)
			{
				Logging.Log(this, "HoleToolRectangle", "No base properties registered!", LoggingType.Info);
				_propsList.Add(new Torvolio.CaltaRa.Elements.Openings.BaseHoleProperties(HoleType.Ceiling));
			}
			_insertionObject = null;
			_originalInsertionObj = null;
			if (cursor == null)
			{
				CreateDefaultCursor(true);
			}
		}
		/// <summary>
		/// override Properties from CyCore.Tools.Tool
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			get { return _propsList; }
		}
		protected override Tool.Result TransferPoint(Vector3 point)
		{
			// Same first-point check as the polygon tool: the first corner needs an element under
			// the cursor.
			if (this.Count == 0 && _originalInsertionObj == null)
			{
				MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgHoleWithoutInsertionObject"), 
					ResourceHelper.GetString("strHoleHowRect"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				return Tool.Result.Finished;
			}
			this._insertionObject = this._originalInsertionObj;
			Tool.Result result = base.TransferPoint(point);
			if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Completed))
			{
				//case of missing insertion object
				if (this._insertionObject == null)
				{
					MessageBox.Show(Application.MDIWindow, ResourceHelper.GetString("msgHoleWithoutInsertionObject"),
						ResourceHelper.GetString("strHoleHowRect"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					Points.Clear();
					Count = 0;
					return Tool.Result.Finished;
				}
				//Ceiling or Wall
				BaseCeiling ceiling = null;
				BaseWall wall = null;
				switch (_holeType)
				{
					case HoleType.Wall:
						wall = this._insertionObject as BaseWall;
						break;
					case HoleType.Ceiling:
						ceiling = this._insertionObject as BaseCeiling;
						break;
				}
				//user validation
				BBox2 rect = null;
				if (ceiling != null)
				{
					// For a ceiling, the two corners in plan give the rectangle directly.
					rect = new BBox2(this.Points[0].x, this.Points[0].y, this.Points[1].x, this.Points[1].y);
				}
				if (wall != null)
				{
					// For a wall, the width is the horizontal distance between the corners and the
					// height their z difference: corners (0,0,1) and (3,4,2.5) give width 5 and
					// height 1.5.
					Vector3 horzProjectedPoint = new Vector3(this.Points[0]);
					horzProjectedPoint.z = this.Points[1].z;
					rect = new BBox2(new Vector2(), new Vector2(horzProjectedPoint.GetDistanceTo(this.Points[1]), Util.Abs(this.Points[0].z - this.Points[1].z)));
				}
				// A null rectangle, which arises when the element is neither wall nor ceiling, or
				// a rejected validation discards the corners without inserting.
				if (rect == null || !rect.UserValidation(BBox2.UserValidationFlags.AllowUserCorrectionOnlyMinMax, true))
				{
					Points.Clear();
					Count = 0;
					return Tool.Result.Finished;
				}
				//project to xy plane
				Plane viewPlane = null;
				ViewMan2D viewMan = currentViewMap.ViewMan as ViewMan2D;
				if (viewMan != null)
				{
					viewPlane = viewMan.ViewPlane;
				}
				//create a hole contour and insert it
				BaseOpeningElementContour contour = new BaseOpeningElementContour();
				switch (_holeType)
				{
					case HoleType.Wall:
						// Negative half sizes center the rectangle on its reference point, e.g.
						// 1.0 by 2.0 gives origin (-0.5,-1.0).
						contour.Origin.x = -0.5 * rect.Width;
						contour.Origin.y = -0.5 * rect.Height;
						contour.AddRect(rect.Width, rect.Height);
						if (wall != null)
						{
							// Wall holes sit at the 3D midpoint of the two corners.
							Vector3 center = this.Points[0].MidPoint(this.Points[1]);
							HoleToolUtil.CreateAndInsertHole(document, foil, undoText, wall, contour, center, _propsList, HoleType.Wall, viewPlane);
						}
						break;
					case HoleType.Ceiling:
						contour.Origin.x = -0.5 * rect.Width;
						contour.Origin.y = -0.5 * rect.Height;
						contour.AddRect(rect.Width, rect.Height);
						if (ceiling != null)
						{
							// Ceiling holes use the plan center, with z set to the ceiling
							// mid-thickness that HoleToolConstraint also snaps to.
							Vector3 center = new Vector3(rect.GetCenter());
							center.z = foil.WorkingPlane.PlanePoint.z + ceiling.CeilingProps.Level + 0.5 * ceiling.Thickness;
							HoleToolUtil.CreateAndInsertHole(document, foil, undoText, ceiling, contour, center, _propsList, HoleType.Ceiling, viewPlane);
						}
						break;
					default:
						Points.Clear();
						Count = 0;
						return result;
				}
				Points.Clear();
				Count = 0;
				return Tool.Result.Finished;
			}
			return Tool.Result.Finished;
		}
		public BConstructionalElement CurrentInsertionObject
		{
			get
			{
				return _originalInsertionObj;
			}
			set
			{
				_originalInsertionObj = value;
			}
		}
	}
}
