/*
 * Asks for a view direction in degrees and keeps it in radians. A caller sets ViewAngle and Slope,
 * calls RefreshValues to show them in the two fields, then shows the dialog modally. Only a click
 * on OK writes the fields back to the properties, so after Cancel they keep what the caller set.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CyCore.Views
{
	/// <summary>
	/// Asks for the direction of a new perspective (section) view: the view angle around the
	/// vertical axis and the slope against the horizontal, shown in degrees and kept in radians.
	/// </summary>
	public class PerspectiveDialog : Form
	{
		private readonly NumericUpDown numViewAngle = new NumericUpDown();
		private readonly NumericUpDown numSlope = new NumericUpDown();
		private double viewAngle;
		private double slope;

		public PerspectiveDialog()
		{
			this.Text = ResourceHelper.GetString("PerspectiveDialog.Title");
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.ClientSize = new Size(280, 120);

			Label labelViewAngle = new Label();
			labelViewAngle.Text = ResourceHelper.GetString("PerspectiveDialog.ViewAngle");
			labelViewAngle.SetBounds(12, 15, 140, 20);
			this.numViewAngle.SetBounds(160, 12, 100, 20);
			// The angle field allows one full turn either way; the slope field allows straight
			// down to straight up.
			this.numViewAngle.Minimum = -360;
			this.numViewAngle.Maximum = 360;
			this.numViewAngle.DecimalPlaces = 1;

			Label labelSlope = new Label();
			labelSlope.Text = ResourceHelper.GetString("PerspectiveDialog.Slope");
			labelSlope.SetBounds(12, 45, 140, 20);
			this.numSlope.SetBounds(160, 42, 100, 20);
			this.numSlope.Minimum = -90;
			this.numSlope.Maximum = 90;
			this.numSlope.DecimalPlaces = 1;

			Button ok = new Button();
			ok.Text = ResourceHelper.GetString("PerspectiveDialog.OK");
			ok.DialogResult = DialogResult.OK;
			ok.SetBounds(104, 82, 75, 25);
			// Cancel gets no handler, so nothing is converted when the dialog is dismissed.
			ok.Click += new EventHandler(this.OnOk);
			Button cancel = new Button();
			cancel.Text = ResourceHelper.GetString("PerspectiveDialog.Cancel");
			cancel.DialogResult = DialogResult.Cancel;
			cancel.SetBounds(185, 82, 75, 25);

			this.Controls.AddRange(new Control[] { labelViewAngle, this.numViewAngle, labelSlope, this.numSlope, ok, cancel });
			this.AcceptButton = ok;
			this.CancelButton = cancel;
		}

		/// <summary>The view angle around the vertical axis (radians).</summary>
		public double ViewAngle
		{
			get { return this.viewAngle; }
			set { this.viewAngle = value; }
		}

		/// <summary>The slope against the horizontal (radians).</summary>
		public double Slope
		{
			get { return this.slope; }
			set { this.slope = value; }
		}

		/// <summary>
		/// Shows the present values in the fields.
		/// </summary>
		public void RefreshValues()
		{
			// Must run after the properties are set and before the dialog is shown, or the fields
			// keep their start value of zero.
			this.numViewAngle.Value = Clamp(this.numViewAngle, this.viewAngle * 180.0 / Math.PI);
			this.numSlope.Value = Clamp(this.numSlope, this.slope * 180.0 / Math.PI);
		}

		private static decimal Clamp(NumericUpDown field, double degrees)
		{
			// Rounds to the fields' one decimal place and keeps the value between the field's
			// Minimum and Maximum, which NumericUpDown requires of Value; e.g. a slope of 2
			// radians is 114.59 degrees, rounds to 114.6 and becomes 90.
			decimal value = (decimal)Math.Round(degrees, 1);
			return Math.Max(field.Minimum, Math.Min(field.Maximum, value));
		}

		private void OnOk(object sender, EventArgs e)
		{
			// The inverse of RefreshValues: 90.0 degrees becomes π/2 radians; a value that was
			// clamped does not come back.
			this.viewAngle = (double)this.numViewAngle.Value * Math.PI / 180.0;
			this.slope = (double)this.numSlope.Value * Math.PI / 180.0;
		}
	}
}
