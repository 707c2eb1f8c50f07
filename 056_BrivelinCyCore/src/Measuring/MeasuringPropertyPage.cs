/*
 * Edits a MeasuringProperties object through a checkbox and two colour buttons, whose BackColor
 * holds the chosen colour. Toggling the checkbox or confirming a colour calls
 * UpdateDialogData(true), which writes all three values into the properties.
 * UpdateDialogData(false) shows the properties' values on the controls. The updatingDialogData
 * flag stops these two paths from feeding each other while either one runs.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Measuring
{
	/// <summary>
	/// The dialog page of the measuring tool's properties (<see cref="MeasuringProperties"/>):
	/// whether measurings are kept until the tool ends, and the colours of the measuring line
	/// and of its arrows.
	/// </summary>
	public class MeasuringPropertyPage : CyUserDialogPage
	{
		private readonly CheckBox checkBoxPermanent;
		private readonly Button buttonLineColor;
		private readonly Button buttonFillColor;

		public MeasuringPropertyPage()
		{
			this.Text = Torvolio.CyCore.ResourceHelper.GetString("MeasuringPropertyPage.Title");

			this.checkBoxPermanent = new CheckBox();
			this.checkBoxPermanent.Text = Torvolio.CyCore.ResourceHelper.GetString("MeasuringPropertyPage.Permanent");
			this.checkBoxPermanent.Location = new Point(12, 12);
			this.checkBoxPermanent.AutoSize = true;
			this.checkBoxPermanent.CheckedChanged += new EventHandler(this.OnControlChanged);

			this.buttonLineColor = new Button();
			this.buttonLineColor.Text = Torvolio.CyCore.ResourceHelper.GetString("MeasuringPropertyPage.LineColor");
			this.buttonLineColor.Location = new Point(12, 44);
			this.buttonLineColor.Size = new Size(160, 24);
			this.buttonLineColor.Click += new EventHandler(this.OnLineColorClick);

			this.buttonFillColor = new Button();
			this.buttonFillColor.Text = Torvolio.CyCore.ResourceHelper.GetString("MeasuringPropertyPage.FillColor");
			this.buttonFillColor.Location = new Point(12, 76);
			this.buttonFillColor.Size = new Size(160, 24);
			this.buttonFillColor.Click += new EventHandler(this.OnFillColorClick);

			this.Controls.Add(this.checkBoxPermanent);
			this.Controls.Add(this.buttonLineColor);
			this.Controls.Add(this.buttonFillColor);
		}

		private void OnControlChanged(object sender, EventArgs e)
		{
			// Loading the checkbox raises CheckedChanged; the flag is set then, so the half-loaded
			// values are not written back.
			if (!this.updatingDialogData)
			{
				this.UpdateDialogData(true);
			}
		}

		/// <summary>
		/// Lets the user choose a colour; the button shows it.
		/// </summary>
		private static bool ChooseColor(Button button)
		{
			using (ColorDialog dialog = new ColorDialog())
			{
				// The dialog opens on the button's current colour.
				dialog.Color = button.BackColor;
				if (dialog.ShowDialog() != DialogResult.OK)
				{
					// Cancelling leaves both the button and the properties unchanged.
					return false;
				}
				button.BackColor = dialog.Color;
				return true;
			}
		}

		private void OnLineColorClick(object sender, EventArgs e)
		{
			// Only a confirmed choice writes the values to the properties.
			if (ChooseColor(this.buttonLineColor))
			{
				this.UpdateDialogData(true);
			}
		}

		private void OnFillColorClick(object sender, EventArgs e)
		{
			if (ChooseColor(this.buttonFillColor))
			{
				this.UpdateDialogData(true);
			}
		}

		/// <summary>
		/// With updateDialogData the page's values go into the properties, otherwise the
		/// properties' values are shown.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			MeasuringProperties props = this.Data as MeasuringProperties;
			if (props == null)
			{
				// Data of any other type returns this result before any control is touched.
				return UpdateDialogDataResult.DataTypeInvalid;
			}
			if (this.updatingDialogData)
			{
				// A call made while an update is already running does nothing.
				return UpdateDialogDataResult.NoOperation;
			}

			this.updatingDialogData = true;
			try
			{
				if (updateDialogData)
				{
					// All three values are written together, not only the one that changed.
					props.Permanent = this.checkBoxPermanent.Checked;
					props.LineProps.LineColor = this.buttonLineColor.BackColor;
					props.FillProps.FillColor = this.buttonFillColor.BackColor;
					return UpdateDialogDataResult.DataValidated;
				}

				this.checkBoxPermanent.Checked = props.Permanent;
				this.buttonLineColor.BackColor = props.LineProps.LineColor;
				this.buttonFillColor.BackColor = props.FillProps.FillColor;
				return UpdateDialogDataResult.DialogUpdated;
			}
			finally
			{
				// The flag is cleared even when an exception is thrown; otherwise later changes on
				// the page would be ignored.
				this.updatingDialogData = false;
			}
		}
	}
}
