/*
 * Lets the user pick a relative bar position as a fraction from 0 to 1, using a numeric editor, a
 * track bar scaled 0 to 100 and preset buttons from 0.2 to 0.8. The numeric editor holds the
 * value. The track bar mirrors it at a factor of 100, and a user scroll writes it back divided by
 * 100. A sketch image chosen by orientation is shown beside them. UpdateDialogData moves the value
 * between the editor and the DefaultProfile Width of the BarArrangementData held in Data, and
 * recomputes the arrangement geometry when it writes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Drawing;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	/// <summary>
	/// Dialog to choose the relative position of a bar.
	/// </summary>
	public class BarPositionDialog : Torvolio.CyGUI.Base.CyDialog
	{
		private System.Windows.Forms.PictureBox picSketch;
		private System.Windows.Forms.TrackBar trackBar;
		private System.Windows.Forms.GroupBox grpValue;
		private System.Windows.Forms.Button btn20;
		private System.Windows.Forms.Button btn25;
		private System.Windows.Forms.Button btn33;
		private System.Windows.Forms.Button btn40;
		private System.Windows.Forms.Button btn50;
		private System.Windows.Forms.Button btn60;
		private System.Windows.Forms.Button btn66;
		private System.Windows.Forms.Button btn75;
		private System.Windows.Forms.Button btn80;
		private System.Windows.Forms.Label lblValue;
		private Torvolio.CyGUI.Controls.NumericEditor numValue;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private readonly System.ComponentModel.IContainer components = null;
 
		/// <summary>
		/// The parameterless constructor shows the vertical sketch.
		/// </summary>
		public BarPositionDialog() : this(false)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BarPositionDialog" /> class.
		/// </summary>
		public BarPositionDialog(bool horizontal) : base(DialogCreateFlags.AutoAdjustDialogSize)
		{
			//
			// Required for Windows Form Designer support
			//
			this.InitializeComponent();
			//
			if (horizontal)
				this.picSketch.Image = ResourceHelper.LoadBitmap("imgBarPosHori");
			else
				this.picSketch.Image = ResourceHelper.LoadBitmap("imgBarPosVert");

			// Subscribed after InitializeComponent, so the designer's starting values (0.5 in the
			// editor, 50 on the slider) are set before this handler is attached.
			numValue.ValueChanging += OnNumValueChanged;
		}

		private void OnNumValueChanged(object sender, EventArgs e)
		{
			// Scales the fraction to the track bar's 0 to 100 range and rounds it to an integer.
			// For example, a value of 1/3 gives 33.33 and the slider shows a whole step, so values
			// that are not whole hundredths are only approximated there.
			this.trackBar.Value = Util.RoundToInt(numValue.Value * 100.0);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing && components !=null)
				components.Dispose();

			base.Dispose(disposing);
		}

		public double Value
		{
			get { return this.numValue.Value; }
			set { this.numValue.Value = value; }
		}

		private void btn20_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.2;
		}

		private void btn25_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.25;
		}

		private void btn33_Click(object sender, EventArgs e)
		{
			// An exact third rather than 0.33; the track bar shows it as a rounded whole step.
			numValue.Value = 1.0 / 3.0;
		}

		private void btn40_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.4;
		}

		private void btn50_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.5;
		}

		private void btn60_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.6;
		}

		private void btn66_Click(object sender, EventArgs e)
		{
			numValue.Value = 2.0 / 3.0;
		}

		private void btn75_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.75;
		}

		private void btn80_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.8;
		}

		private void OnTrackBarValueChanged(object sender, EventArgs e)
		{
			// Wired to the track bar's Scroll event, which user moves raise but the programmatic
			// set in OnNumValueChanged does not, so the two controls do not feed each other in a
			// loop. A slider position of 33 gives 0.33, which replaces an exact third chosen by a
			// button.
			numValue.Value = 0.01 * this.trackBar.Value;
		}
 
		/// <summary>
		/// Invoked when the dialog is initialized.
		/// </summary>
		/// <param name="sender">The sender of this event.</param>
		/// <param name="e">The event data.</param>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			base.OnInitDialog(sender, e);
		}

		/// <summary>
		/// Invoked before the dialog will be closed.
		/// </summary>
		/// <param name="sender">The sender of this event.</param>
		/// <param name="e">The event data.</param>
		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
			var result = e.Result;
		}

		/// <summary>
		/// Invoked after the dialog has been closed.
		/// </summary>
		/// <param name="sender">The sender of this event.</param>
		/// <param name="e">The event data.</param>
		protected override void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishedDialog (sender, e);
		}

		/// <summary>
		/// This method is called to update the data and/or dialog.
		/// </summary>
		/// <param name="updateDialogData">
		/// If <b>true</b> the data are taken from the dialog otherwise the dialog is 
		/// set from the data.
		/// </param>
		/// <returns>
		/// Returns a combination of <see cref="UpdateDialogDataResult"/> flags, that
		/// represent what sections were updated.
		/// </returns>
		protected override UpdateDialogDataResult UpdateDialogData(
			bool updateDialogData)
		{
			// Re-entry guard: a nested call made while an exchange is running does nothing and
			// reports None.
			if (this.updatingDialogData)
				return UpdateDialogDataResult.None;

			BarArrangementData props = this.Data as BarArrangementData;
			
			// When Data holds no BarArrangementData there is nothing to exchange, and this is
			// reported as NoChanges rather than None.
			if (props == null)
				return UpdateDialogDataResult.NoChanges;

			this.updatingDialogData = true;
			try
			{
				if (updateDialogData)
				{
					// To data
					props.BarArrangement.DefaultProfile.Width = this.numValue.Value;
					// The arrangement is recomputed right after the width is written, so its
					// geometry reflects the new value.
					props.BarArrangement.ComputeGeometry();
					return UpdateDialogDataResult.UpdatedData;
				}
				else
				{
					// From data
					this.numValue.Value = 
						props.BarArrangement.DefaultProfile.Width;
					return UpdateDialogDataResult.UpdatedDialog;
				}
			}
			finally
			{
				// Cleared in finally so that an exception during the exchange does not block all
				// later updates.
				this.updatingDialogData = false;
			}
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BarPositionDialog));
			this.grpValue = new System.Windows.Forms.GroupBox();
			this.btn75 = new System.Windows.Forms.Button();
			this.btn66 = new System.Windows.Forms.Button();
			this.btn50 = new System.Windows.Forms.Button();
			this.btn80 = new System.Windows.Forms.Button();
			this.btn60 = new System.Windows.Forms.Button();
			this.btn40 = new System.Windows.Forms.Button();
			this.btn33 = new System.Windows.Forms.Button();
			this.btn25 = new System.Windows.Forms.Button();
			this.btn20 = new System.Windows.Forms.Button();
			this.numValue = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblValue = new System.Windows.Forms.Label();
			this.picSketch = new System.Windows.Forms.PictureBox();
			this.trackBar = new System.Windows.Forms.TrackBar();
			this.grpValue.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numValue)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picSketch)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.trackBar)).BeginInit();
			this.SuspendLayout();
			// 
			// grpValue
			// 
			this.grpValue.Controls.Add(this.btn75);
			this.grpValue.Controls.Add(this.btn66);
			this.grpValue.Controls.Add(this.btn50);
			this.grpValue.Controls.Add(this.btn80);
			this.grpValue.Controls.Add(this.btn60);
			this.grpValue.Controls.Add(this.btn40);
			this.grpValue.Controls.Add(this.btn33);
			this.grpValue.Controls.Add(this.btn25);
			this.grpValue.Controls.Add(this.btn20);
			this.grpValue.Controls.Add(this.numValue);
			this.grpValue.Controls.Add(this.lblValue);
			resources.ApplyResources(this.grpValue, "grpValue");
			this.grpValue.Name = "grpValue";
			this.grpValue.TabStop = false;
			// 
			// btn75
			// 
			resources.ApplyResources(this.btn75, "btn75");
			this.btn75.Name = "btn75";
			this.btn75.UseVisualStyleBackColor = true;
			this.btn75.Click += new System.EventHandler(this.btn75_Click);
			// 
			// btn66
			// 
			resources.ApplyResources(this.btn66, "btn66");
			this.btn66.Name = "btn66";
			this.btn66.UseVisualStyleBackColor = true;
			this.btn66.Click += new System.EventHandler(this.btn66_Click);
			// 
			// btn50
			// 
			resources.ApplyResources(this.btn50, "btn50");
			this.btn50.Name = "btn50";
			this.btn50.UseVisualStyleBackColor = true;
			this.btn50.Click += new System.EventHandler(this.btn50_Click);
			// 
			// btn80
			// 
			resources.ApplyResources(this.btn80, "btn80");
			this.btn80.Name = "btn80";
			this.btn80.UseVisualStyleBackColor = true;
			this.btn80.Click += new System.EventHandler(this.btn80_Click);
			// 
			// btn60
			// 
			resources.ApplyResources(this.btn60, "btn60");
			this.btn60.Name = "btn60";
			this.btn60.UseVisualStyleBackColor = true;
			this.btn60.Click += new System.EventHandler(this.btn60_Click);
			// 
			// btn40
			// 
			resources.ApplyResources(this.btn40, "btn40");
			this.btn40.Name = "btn40";
			this.btn40.UseVisualStyleBackColor = true;
			this.btn40.Click += new System.EventHandler(this.btn40_Click);
			// 
			// btn33
			// 
			resources.ApplyResources(this.btn33, "btn33");
			this.btn33.Name = "btn33";
			this.btn33.UseVisualStyleBackColor = true;
			this.btn33.Click += new System.EventHandler(this.btn33_Click);
			// 
			// btn25
			// 
			resources.ApplyResources(this.btn25, "btn25");
			this.btn25.Name = "btn25";
			this.btn25.UseVisualStyleBackColor = true;
			this.btn25.Click += new System.EventHandler(this.btn25_Click);
			// 
			// btn20
			// 
			resources.ApplyResources(this.btn20, "btn20");
			this.btn20.Name = "btn20";
			this.btn20.UseVisualStyleBackColor = true;
			this.btn20.Click += new System.EventHandler(this.btn20_Click);
			// 
			// numValue
			// 
			this.numValue.BackColor = System.Drawing.Color.Transparent;
			this.numValue.LabelWidth = 24;
			resources.ApplyResources(this.numValue, "numValue");
			this.numValue.MaxValue = 1D;
			this.numValue.Name = "numValue";
			this.numValue.Value = 0.5D;
			this.numValue.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// lblValue
			// 
			resources.ApplyResources(this.lblValue, "lblValue");
			this.lblValue.BackColor = System.Drawing.Color.Transparent;
			this.lblValue.Name = "lblValue";
			// 
			// picSketch
			// 
			resources.ApplyResources(this.picSketch, "picSketch");
			this.picSketch.Name = "picSketch";
			this.picSketch.TabStop = false;
			// 
			// trackBar
			// 
			this.trackBar.LargeChange = 10;
			resources.ApplyResources(this.trackBar, "trackBar");
			this.trackBar.Maximum = 100;
			this.trackBar.Name = "trackBar";
			this.trackBar.SmallChange = 5;
			this.trackBar.Value = 50;
			this.trackBar.Scroll += new System.EventHandler(this.OnTrackBarValueChanged);
			// 
			// BarPositionDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.trackBar);
			this.Controls.Add(this.picSketch);
			this.Controls.Add(this.grpValue);
			this.Name = "BarPositionDialog";
			this.ShowIcon = false;
			this.Controls.SetChildIndex(this.grpValue, 0);
			this.Controls.SetChildIndex(this.picSketch, 0);
			this.Controls.SetChildIndex(this.trackBar, 0);
			this.grpValue.ResumeLayout(false);
			this.grpValue.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numValue)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picSketch)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.trackBar)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
