namespace Torvolio.CyCore.Tools.PointConstruction
{
	using System;
	using System.Windows.Forms;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyGUI;
	using Torvolio.CyMath;

	/// <summary>
	/// Point construction: a reference point is picked, then the offset from it is typed in; the
	/// point the offset leads to goes to the tool this one was started from.
	/// </summary>
	public class ToolPointWithOffset : Tool
	{
		private readonly Tool parentTool;

		public ToolPointWithOffset(Tool tool, Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable)
		{
			this.restrictToWorkingPlane = false;
			this.parentTool = tool;
			this.cursor = new CursorStandard(this, CursorStandard.CursorType.CrossWire);
		}

		public Tool ParentTool
		{
			get { return this.parentTool; }
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			Vector3 reference = new Vector3(this.currentPoint);

			EditPointDialog dialog = new EditPointDialog(new Vector3());
			dialog.Title = ResourceHelper.GetString("ToolPointWithOffset.Title");
			Form owner = this.CurrentViewMap != null ? this.CurrentViewMap.View as Form : null;
			if (dialog.ShowDialog(owner) != DialogResult.OK || dialog.Point3D == null)
			{
				return Result.Abort;
			}
			this.currentPoint = reference + dialog.Point3D;
			return Result.Point;
		}
	}
}
