/*
 * A one-point tool that places a fixed-size rectangle, spanned by min and max relative to the
 * picked point, and prints it. A click in the start view prints the shifted area, Enter prints the
 * whole start view, and Escape aborts without printing. While the mouse is over any other view,
 * that view shows a No cursor; the cursor it replaced is restored on leaving or in Finish. The
 * four rectangle corners are registered as toggle offsets, and TransferPoint adds the current one
 * to the picked point.
 */
namespace Torvolio.CyCore.Printing
{
	using System;
	using Torvolio.CyGUI;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyCore.V2D;
	using Torvolio.CyCore.Tools;

	///	<summary>
	///	Tool for printing an area of a 2D view.	</summary>
	public class ToolPrintArea : ToolOnePoint
	{
		#region Fields

		private Vector2 areaMin;
		private Vector2 areaMax;

		///	<summary>	Holds the view cursor that was replaced.	</summary>
		private System.Windows.Forms.Cursor oldCursor;
		private IViewMapGeo oldViewMap;
		#endregion

		#region Constructor and destructor

		///	<summary>	Class constructor with filling of mandatory values.	</summary>
		public ToolPrintArea(Document doc, BFoil foil, Vector2 min, Vector2 max) :
			base(doc, foil, "", new CursorCrossGeo(null, min, max), ExclusiveMode.Exclusive)
		{
			// These are offsets relative to the placed point, not absolute view positions.
			areaMin = min;
			areaMax = max;

			this.restrictToWorkingPlane = false;

			ViewMap2D vm = startViewMap as ViewMap2D;
			if(vm != null)
			{
				// The corners are added in order min, (max.x, min.y), max, (min.x, max.y),
				// converted to world coordinates. This happens only when the start view map is 2D.
				this.ToggleOffsets.Add(vm.ViewManGtoWCG(min));
				int idx2 = this.ToggleOffsets.Add(vm.ViewManGtoWCG(new Vector2(max.x, min.y)));
				int idx3 = this.ToggleOffsets.Add(vm.ViewManGtoWCG(max));
				int idx4 = this.ToggleOffsets.Add(vm.ViewManGtoWCG(new Vector2(min.x, max.y)));
			}
		}
		#endregion

		#region Methods

		public override Result OnMouseEnter(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			if(viewMap != null)
				if(viewMap != this.startViewMap)
				{
					// The replaced cursor and its view are remembered, so OnMouseLeave or Finish
					// can put the cursor back.
					oldCursor = viewMap.ViewForm.Cursor;
					oldViewMap = viewMap;
					viewMap.ViewForm.Cursor = System.Windows.Forms.Cursors.No;
				}

			return base.OnMouseEnter(sender, e, viewMap);
		}

		public override Result OnMouseLeave(object sender, EventArgs e, IViewMapGeo viewMap)
		{
			if(viewMap != null)
			{
				if(viewMap != this.startViewMap)
				{
					// The cursor is restored on the view being left, or on the remembered one if
					// that differs, and both fields are cleared afterwards.
					if(oldViewMap != null && oldViewMap == viewMap)
						viewMap.ViewForm.Cursor = oldCursor;
					else if(oldViewMap != null)
						oldViewMap.ViewForm.Cursor = oldCursor;
					oldCursor = null;
					oldViewMap = null;
				}
			}
			return base.OnMouseLeave(sender, e, viewMap);
		}

		public override Result OnMouseDown(object sender, System.Windows.Forms.MouseEventArgs e, IViewMapGeo viewMap)
		{
			// Clicks in other views are swallowed, so only the start view can place the area.
			if(viewMap == startViewMap)
				return base.OnMouseDown(sender, e, viewMap);

			return Result.GoOn;
		}

		public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
		{
			Result result = Result.GoOn;

			switch(e.KeyCode)
			{
				case System.Windows.Forms.Keys.Return:		// Enter
					// The cursor image is cleared before Finish, so no rectangle is left on screen
					// after printing or aborting.
					UpdateAllViews(ViewUpdateReason.ClearCursor);
					result = Finish(false);
					break;

				case System.Windows.Forms.Keys.Escape:		// ESC
					UpdateAllViews(ViewUpdateReason.ClearCursor);
					result = Finish(true);
					break;

				default:
					result = base.OnKeyDown(sender, e, viewMap);
					break;
			} // switch

			return result;
		}

		/// <summary>
		/// Restores any replaced cursor, then prints the whole start view unless the tool
		/// was aborted.
		/// </summary>
		public override Result Finish(bool aborted)
		{
			if(this.oldCursor != null && this.oldViewMap != null)
			{
				this.oldViewMap.ViewForm.Cursor = this.oldCursor;
				this.oldCursor = null;
				this.oldViewMap = null;
			}

			// Print the view
			if(!aborted)
				Application.PrintDocument.PrintView(this.startViewMap);

			return Result.Done;
		}

		/// <summary>
		/// Prints the area placed at the transferred point.
		/// </summary>
		/// <param name="point">Point</param>
		protected override Result TransferPoint(Vector3 point)
		{
			Result r = base.TransferPoint(point);

			UpdateAllViews(ViewUpdateReason.ClearCursor);

			// The area is first shifted by the toggle offset, then moved to the view-manager
			// position of the point. For example, min (0,0), max (10,5) and dp (3,4) give the box
			// (3,4)-(13,9).
			point += this.ToggleOffset;

			ViewMap2D vm = this.startViewMap as ViewMap2D;
			// Without a 2D start view nothing is printed.
			if(vm == null)
				return Result.Exit;

			Vector2 dp = vm.WCtoViewManG(point);

			BBox2 area = new BBox2(areaMin + dp, areaMax + dp);

			Application.PrintDocument.PrintViewArea(vm, area);

			return Result.Done;
		}

		/// <summary>	Sets text of statusbar depending on context.	</summary>
		public override void SetStatusbarText()
		{
			Application.StatusbarText = ResourceHelper.GetString(A.PP.L(16703));
		}
		#endregion
	} // class
} // namespace [end]
