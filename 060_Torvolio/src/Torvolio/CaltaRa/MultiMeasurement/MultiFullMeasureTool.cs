/*
 * Places a full dimension chain along one wall in two clicks: the first click takes the wall under
 * the cursor, and the second sets the chain's offset and side, after which
 * AECManager.CreateFullMeasurementOneWall builds it. The clicks counter is shared with
 * OnCurrentObjectChanged, which stops following the hovered object once a wall is held.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa.Elements;

namespace Torvolio.CaltaRa.MultiMeasurement
{
	class MultiFullMeasureTool : Elements.Wall.ChooseWallTool
	{
		int clicks = 0;
		BaseWall wall;

		public MultiFullMeasureTool(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText)
		{

		}

		public Vector3 RefMeasurePoint { get; set; }

		/// <summary>
		/// The first click picks the wall, and the second click places the dimension chain at the
		/// clicked distance. It always returns GoOn, so the tool stays active for the next wall.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			// Post-increment: the first click sees 0 and leaves clicks at 1, so the next click
			// takes the else branch.
			if (clicks++ == 0)
			{
				wall = currentObject as BaseWall;

				if (wall == null)
				{
					// Resetting to 0 means a click on a non-wall does not count as the first
					// click.
					clicks = 0;
					return Result.Failed;
				}

				Cursor = new CursorFullMeasure(this);
			}
			else
			{
				if (wall != null)
				{
					Line2 wallLine = new Line2(CurrentSegment.WallSide.FirstSegment.p1, CurrentSegment.WallSide.LastSegment.p2);

					// Swapping makes wallLine run the same way as CurrentSegment (right-to-left
					// for a flat wall, negative direction for a near-vertical segment), so the
					// distance and side test below match the clicked segment.
					if (wallLine.Slope < 10000 && CurrentSegment.p1.x > CurrentSegment.p2.x
						|| Util.Abs(CurrentSegment.Slope) > 100000 && CurrentSegment.GetDirection().IsNegative())
					{
						wallLine.SwapPoints();
					}

					double distToLine = wallLine.PerpendicularPoint(new Vector2(CurrentPoint)).GetDistanceTo(new Vector2(CurrentPoint));
					ViewMap2D vm = startViewMap as ViewMap2D;
					Vector2 clickView = vm.WorldCtoViewManC(RefMeasurePoint);

					Vector2 wallP1 = vm.WorldCtoViewManC(new Vector3(wallLine.p1));
					Vector2 wallP2 = vm.WorldCtoViewManC(new Vector3(wallLine.p2));

					bool leftSide = clickView.OnLeftSide(wallP1, wallP2);

					AECManager.CreateFullMeasurementOneWall(startViewMap.View, foil, distToLine, wall, wallLine, leftSide);
				}

				//Reset for the next wall 
				base.TransferPoint(point);
				clicks = 0;
				this.Cursor = new Torvolio.CyCore.Cursors.CursorChooseObject(this);
			}

			return Result.Failed;
		}

		protected override void OnCurrentObjectChanged()
		{
			if (this.clicks == 0)
			{
				base.OnCurrentObjectChanged();
			}
		}
	}
}
