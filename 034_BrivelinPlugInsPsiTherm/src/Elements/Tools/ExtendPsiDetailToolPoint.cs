/*
 * Moves the element points at one picked point by the vector from the first to the last picked
 * point, with z set to zero. The move goes through ExtendPsiDetailTool.MovePoints, so all changed
 * elements resize in one call; the points and the count are then reset for the next move.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Moves one point of a detail: every element point at the first picked point goes to the
	/// second one.
	/// </summary>
	public class ExtendPsiDetailToolPoint : ToolNPoints
	{
		/// <summary>
		/// Has the same members as ExtendPsiDetailTool's enum, and TransferPoint maps one to the
		/// other.
		/// </summary>
		public enum ePsiDetailHandleType { all, boundaryAndUValues };

		private readonly bool showOptionsControl;
		private readonly ePsiDetailHandleType handleType;

		public ExtendPsiDetailToolPoint(IViewMap viewMap, Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode,
			int numberOfPoints, bool showOptionsControl, ePsiDetailHandleType handleType)
			: base(doc, foil, undoText, cursor, exclusiveMode, numberOfPoints)
		{
			this.startViewMap = viewMap;
			this.showOptionsControl = showOptionsControl;
			this.handleType = handleType;
			if (cursor == null)
				this.cursor = new Torvolio.CyCore.Cursors.CursorStandard(this, Torvolio.CyCore.Cursors.CursorStandard.CursorType.RubberLine);
		}

		protected override void CreateOptionsControl()
		{
			if (showOptionsControl)
				optionsControl = new ExtendPsiDetailOptionsControl(this);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (result != Result.Done)
				return result;
			try
			{
				Vector3 from = points[0];
				Vector3 move = points[points.Count - 1] - from;
				move.z = 0.0;
				ExtendPsiDetailTool.ePsiDetailHandleType handled = handleType == ePsiDetailHandleType.all ?
					ExtendPsiDetailTool.ePsiDetailHandleType.all : ExtendPsiDetailTool.ePsiDetailHandleType.boundaryAndUValues;
				// A point is taken when both its x and its y lie less than 1e-4 m from the first
				// pick, a square and not a circle: from (2, 1), a point at (2.00005, 0.99995)
				// moves, one at (2.0002, 1) does not.
				ExtendPsiDetailTool.MovePoints(document, foil, handled,
					delegate(Vector3 p) { return Math.Abs(p.x - from.x) < ExtendPsiDetailTool.Tolerance && Math.Abs(p.y - from.y) < ExtendPsiDetailTool.Tolerance; }, move);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
			// Both are reset, also after a logged failure, so the next picks start a new move.
			points.Clear();
			Count = 0;
			return Result.GoOn;
		}
	}
}
