/*
 * Turns a typed angle and distance into a point measured from a base point and hands it back
 * through the tool stack. The constructor fixes the base point and the starting cursor point.
 * OnActivate derives the opening angle and distance from them and shows a modal dialog at once. On
 * OK it sets currentPoint and pops itself with Result.Point; otherwise it pops with Result.Done.
 * Only x and y are measured and set; the base point's z is kept.
 */
namespace Torvolio.CyCore.Tools.PointConstruction
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyMath;
	using Cursor = Torvolio.CyCore.Cursors.Cursor;

	/// <summary>
	/// Point construction: the point lies at a typed angle (in the working plane, from the x axis)
	/// and distance from the last point; it goes to the tool this one was started from. The
	/// dialog opens with the angle and distance of the present cursor point.
	/// </summary>
	public class ToolPointAngleAndLength : Tool
	{
		private readonly Tool parentTool;
		private readonly Vector3 basePoint;
		private readonly Vector3 initialPoint;

		public ToolPointAngleAndLength(Tool tool, Document doc, BFoil foil, string undoText, Cursor cursor,
			ExclusiveMode exclusiveMode, Vector3 lastPoint, Vector3 currentPoint)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.restrictToWorkingPlane = false;
			this.parentTool = tool;
			this.basePoint = lastPoint != null ? new Vector3(lastPoint) : new Vector3();
			// With no current point the base itself is the start, so the dialog opens with angle 0
			// and length 0, since Atan2(0, 0) is 0.
			this.initialPoint = currentPoint != null ? new Vector3(currentPoint) : new Vector3(this.basePoint);
			this.currentPoint = new Vector3(this.initialPoint);
		}

		public Tool ParentTool
		{
			get { return this.parentTool; }
		}

		/// <summary>
		/// The dialog opens as soon as the tool runs.
		/// </summary>
		public override void OnActivate()
		{
			base.OnActivate();

			double dx = this.initialPoint.x - this.basePoint.x;
			double dy = this.initialPoint.y - this.basePoint.y;
			// Example: base (0,0) and initial (3,4) give dx 3, dy 4, an angle of 53.13 degrees and
			// a length of 5. Atan2 yields -180 to 180, which fits the angle field's range.
			double angle = Math.Atan2(dy, dx) * 180.0 / Math.PI;
			double length = Math.Sqrt(dx * dx + dy * dy);

			using (Form dialog = new Form())
			{
				dialog.Text = ResourceHelper.GetString("ToolPointAngleAndLength.Title");
				dialog.FormBorderStyle = FormBorderStyle.FixedDialog;
				dialog.MaximizeBox = false;
				dialog.MinimizeBox = false;
				dialog.StartPosition = FormStartPosition.CenterParent;
				dialog.ClientSize = new Size(280, 120);

				Label lblAngle = new Label();
				lblAngle.Text = ResourceHelper.GetString("ToolPointAngleAndLength.Angle");
				lblAngle.SetBounds(12, 15, 140, 20);
				NumericUpDown numAngle = new NumericUpDown();
				numAngle.SetBounds(160, 12, 100, 20);
				numAngle.Minimum = -360;
				numAngle.Maximum = 360;
				numAngle.DecimalPlaces = 2;
				numAngle.Value = (decimal)Math.Round(angle, 2);

				Label lblLength = new Label();
				lblLength.Text = ResourceHelper.GetString("ToolPointAngleAndLength.Length");
				lblLength.SetBounds(12, 45, 140, 20);
				NumericUpDown numLength = new NumericUpDown();
				numLength.SetBounds(160, 42, 100, 20);
				numLength.Minimum = 0;
				numLength.Maximum = 1000000;
				numLength.DecimalPlaces = 3;
				// Clamped because NumericUpDown throws when Value is set above Maximum, so a
				// greater distance opens as 1000000.
				numLength.Value = Math.Min(numLength.Maximum, (decimal)Math.Round(length, 3));

				Button ok = new Button();
				ok.Text = ResourceHelper.GetString("PerspectiveDialog.OK");
				ok.DialogResult = DialogResult.OK;
				ok.SetBounds(104, 82, 75, 25);
				Button cancel = new Button();
				cancel.Text = ResourceHelper.GetString("PerspectiveDialog.Cancel");
				cancel.DialogResult = DialogResult.Cancel;
				cancel.SetBounds(185, 82, 75, 25);

				dialog.Controls.AddRange(new Control[] { lblAngle, numAngle, lblLength, numLength, ok, cancel });
				dialog.AcceptButton = ok;
				dialog.CancelButton = cancel;

				Form owner = this.CurrentViewMap != null ? this.CurrentViewMap.View as Form : null;
				ToolStack stack = this.document.ToolStack;
				if (dialog.ShowDialog(owner) == DialogResult.OK)
				{
					double radians = (double)numAngle.Value * Math.PI / 180.0;
					double distance = (double)numLength.Value;
					// For an angle of 90 and a distance of 2, the point lies 2 along y from the
					// base, at the base's height.
					this.currentPoint = new Vector3(this.basePoint.x + Math.Cos(radians) * distance,
						this.basePoint.y + Math.Sin(radians) * distance, this.basePoint.z);
					if (stack != null)
					{
						stack.Pop(Result.Point);
					}
				}
				else if (stack != null)
				{
					// Cancel pops this tool with Done instead of Point.
					stack.Pop(Result.Done);
				}
			}
		}

		/// <summary>
		/// A point given to this tool is returned unchanged.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			// base.TransferPoint is not called, so the point passed in leaves currentPoint
			// unchanged.
			return Result.Point;
		}
	}
}
