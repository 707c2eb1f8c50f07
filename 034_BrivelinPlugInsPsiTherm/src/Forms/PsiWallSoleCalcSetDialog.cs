/*
 * Shows a small fixed dialog with a Calculate button and a Close button for one psi detail in one
 * view. Calculate runs the detail's calculation and sets the dialog result from its outcome, which
 * ends the dialog when it is shown modally.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore;

using Brivelin.PlugIns.PsiTherm.Elements;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
	/// <summary>
	/// Psi calculation of a wall/sole detail: Calculate runs the detail's calculation in the view and closes the
	/// dialog.
	/// </summary>
	public class PsiWallSoleCalcSetDialog : Form
	{
		private readonly PsiDetailElement detail;
		private readonly IView view;

		public PsiWallSoleCalcSetDialog(PsiDetailElement detail, IView view)
		{
			this.detail = detail;
			this.view = view;

			Text = ResourceHelper.GetString("strWallSoleTitle");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MinimizeBox = false;
			MaximizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(250, 50);

			Button btnCalculate = new Button();
			btnCalculate.Text = ResourceHelper.GetString("strMultiTempCalculate");
			btnCalculate.SetBounds(82, 12, 75, 25);
			btnCalculate.Click += OnCalculateClick;
			Button btnClose = new Button();
			btnClose.Text = ResourceHelper.GetString("strClose");
			btnClose.DialogResult = DialogResult.Cancel;
			btnClose.SetBounds(163, 12, 75, 25);
			// Escape presses Close, whose DialogResult of Cancel ends the dialog with Cancel.
			CancelButton = btnClose;
			Controls.AddRange(new Control[] { btnCalculate, btnClose });
		}

		private void OnCalculateClick(object sender, EventArgs e)
		{
			// Starts false, so the result stays OK unless UpdateCalculation sets the flag through
			// the ref parameter.
			bool canceled = false;
			detail.UpdateCalculation(view, true, ref canceled);
			DialogResult = canceled ? DialogResult.Cancel : DialogResult.OK;
		}
	}
}
