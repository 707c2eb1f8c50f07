/*
 * Lets the user pick a bar position as a fraction from 0 to 1, using a numeric percentage editor,
 * a 0–100 track bar or nine preset buttons, and exchanges that value with the DefaultProfile width
 * of a BarArrangementData. The editor holds the value: the buttons and the track bar write into
 * it, and its ValueChanging event moves the track bar back, so the two stay in step.
 * UpdateDialogData copies the value either into the data object or out of it.
 */
using Brivelin.CyAEC.Elements.OpeningConstruction;
using Brivelin.CyCore;
using Brivelin.CyGUI.Base;
using System;
using System.Windows.Forms;

namespace Brivelin.CyAEC.Controls.OpeningConstruction
{
	public class BarPositionDialog : CyDialog
	{
		private PictureBox picSketch;

		private TrackBar trackBar;

		private GroupBox grpValue;

		private Button btn20;

		private Button btn25;

		private Button btn33;

		private Button btn40;

		private Button btn50;

		private Button btn60;

		private Button btn66;

		private Button btn75;

		private Button btn80;

		private Label lblValue;

		private Brivelin.CyGUI.Controls.NumericEditor numValue;

		private readonly System.ComponentModel.IContainer components = null;

		public BarPositionDialog()
			: this(horizontal: false)
		{
		}

		/// <summary>
		/// horizontal only chooses which sketch bitmap is shown; the value handling is the same
		/// either way.
		/// </summary>
		public BarPositionDialog(bool horizontal)
			: base(DialogCreateFlags.StandardMenu)
		{
			InitializeComponent();
			if (horizontal)
			{
				picSketch.Image = ResourceHelper.LoadBitmap("imgBarPosHori");
			}
			else
			{
				picSketch.Image = ResourceHelper.LoadBitmap("imgBarPosVert");
			}
			numValue.ValueChanging += OnNumValueChanging;
		}

		/// <summary>
		/// Maps the fraction to track-bar steps: 1/3 gives 33.33, which rounds to 33. Setting the
		/// track bar from code does not raise its Scroll event, so this does not loop back into the
		/// editor.
		/// </summary>
		private void OnNumValueChanging(object sender, EventArgs eventArgs)
		{
			trackBar.Value = Brivelin.CyMath.Util.RoundToInt(numValue.Value * 100.0);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		public double Value
		{
			get
			{
				return numValue.Value;
			}
			set
			{
				numValue.Value = value;
			}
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
			numValue.Value = 0.3333333333333333;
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
			numValue.Value = 0.6666666666666666;
		}

		private void btn75_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.75;
		}

		private void btn80_Click(object sender, EventArgs e)
		{
			numValue.Value = 0.8;
		}

		/// <summary>
		/// Inverse of the mapping above: step 33 gives 0.33, so the track bar can only set whole
		/// percents.
		/// </summary>
		private void trackBar_Scroll(object sender, EventArgs e)
		{
			numValue.Value = 0.01 * (double)trackBar.Value;
		}

		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			base.OnInitDialog(sender, e);
		}

		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
		}

		protected override void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishedDialog(sender, e);
		}

		/// <summary>
		/// With updateDialogData true, the editor value is written into the model and the geometry
		/// is recomputed; with false, the model width is loaded into the editor. The
		/// updatingDialogData flag makes a nested call return None, and the finally block clears
		/// the flag even when an exception is thrown.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.None;
			}
			BarArrangementData barArrangementData = Data as BarArrangementData;
			if (barArrangementData == null)
			{
				return UpdateDialogDataResult.Error;
			}
			updatingDialogData = true;
			try
			{
				if (updateDialogData)
				{
					barArrangementData.BarArrangement.DefaultProfile.Width = numValue.Value;
					barArrangementData.BarArrangement.ComputeGeometry();
					return UpdateDialogDataResult.UpdateData;
				}
				numValue.Value = barArrangementData.BarArrangement.DefaultProfile.Width;
				return UpdateDialogDataResult.UpdateDialog;
			}
			finally
			{
				updatingDialogData = false;
			}
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Brivelin.CyAEC.Controls.OpeningConstruction.BarPositionDialog));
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
			this.numValue = new Brivelin.CyGUI.Controls.NumericEditor();
			this.lblValue = new System.Windows.Forms.Label();
			this.picSketch = new System.Windows.Forms.PictureBox();
			this.trackBar = new System.Windows.Forms.TrackBar();
			this.grpValue.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.numValue).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.picSketch).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.trackBar).BeginInit();
			((System.Windows.Forms.Control)this).SuspendLayout();
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn75);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn66);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn50);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn80);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn60);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn40);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn33);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn25);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.btn20);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.numValue);
			this.grpValue.Controls.Add((System.Windows.Forms.Control)(object)this.lblValue);
			resources.ApplyResources(this.grpValue, "grpValue");
			this.grpValue.Name = "grpValue";
			this.grpValue.TabStop = false;
			resources.ApplyResources(this.btn75, "btn75");
			this.btn75.Name = "btn75";
			this.btn75.UseVisualStyleBackColor = true;
			this.btn75.Click += new System.EventHandler(btn75_Click);
			resources.ApplyResources(this.btn66, "btn66");
			this.btn66.Name = "btn66";
			this.btn66.UseVisualStyleBackColor = true;
			this.btn66.Click += new System.EventHandler(btn66_Click);
			resources.ApplyResources(this.btn50, "btn50");
			this.btn50.Name = "btn50";
			this.btn50.UseVisualStyleBackColor = true;
			this.btn50.Click += new System.EventHandler(btn50_Click);
			resources.ApplyResources(this.btn80, "btn80");
			this.btn80.Name = "btn80";
			this.btn80.UseVisualStyleBackColor = true;
			this.btn80.Click += new System.EventHandler(btn80_Click);
			resources.ApplyResources(this.btn60, "btn60");
			this.btn60.Name = "btn60";
			this.btn60.UseVisualStyleBackColor = true;
			this.btn60.Click += new System.EventHandler(btn60_Click);
			resources.ApplyResources(this.btn40, "btn40");
			this.btn40.Name = "btn40";
			this.btn40.UseVisualStyleBackColor = true;
			this.btn40.Click += new System.EventHandler(btn40_Click);
			resources.ApplyResources(this.btn33, "btn33");
			this.btn33.Name = "btn33";
			this.btn33.UseVisualStyleBackColor = true;
			this.btn33.Click += new System.EventHandler(btn33_Click);
			resources.ApplyResources(this.btn25, "btn25");
			this.btn25.Name = "btn25";
			this.btn25.UseVisualStyleBackColor = true;
			this.btn25.Click += new System.EventHandler(btn25_Click);
			resources.ApplyResources(this.btn20, "btn20");
			this.btn20.Name = "btn20";
			this.btn20.UseVisualStyleBackColor = true;
			this.btn20.Click += new System.EventHandler(btn20_Click);
			((System.Windows.Forms.Control)this.numValue).BackColor = System.Drawing.Color.Transparent;
			this.numValue.LabelWidth = 24;
			resources.ApplyResources(this.numValue, "numValue");
			this.numValue.MaxValue = 1.0;
			((System.Windows.Forms.Control)this.numValue).Name = "numValue";
			this.numValue.Value = 0.5;
			this.numValue.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Percentage;
			resources.ApplyResources(this.lblValue, "lblValue");
			this.lblValue.BackColor = System.Drawing.Color.Transparent;
			this.lblValue.Name = "lblValue";
			resources.ApplyResources(this.picSketch, "picSketch");
			this.picSketch.Name = "picSketch";
			this.picSketch.TabStop = false;
			this.trackBar.LargeChange = 10;
			resources.ApplyResources(this.trackBar, "trackBar");
			this.trackBar.Maximum = 100;
			this.trackBar.Name = "trackBar";
			this.trackBar.SmallChange = 5;
			this.trackBar.Value = 50;
			this.trackBar.Scroll += new System.EventHandler(trackBar_Scroll);
			resources.ApplyResources(this, "$this");
			((System.Windows.Forms.Control)this).Controls.Add((System.Windows.Forms.Control)(object)this.trackBar);
			((System.Windows.Forms.Control)this).Controls.Add((System.Windows.Forms.Control)(object)this.picSketch);
			((System.Windows.Forms.Control)this).Controls.Add((System.Windows.Forms.Control)(object)this.grpValue);
			((System.Windows.Forms.Control)this).Name = "BarPositionDialog";
			((System.Windows.Forms.Form)this).ShowIcon = false;
			((System.Windows.Forms.Control)this).Controls.SetChildIndex((System.Windows.Forms.Control)(object)this.grpValue, 0);
			((System.Windows.Forms.Control)this).Controls.SetChildIndex((System.Windows.Forms.Control)(object)this.picSketch, 0);
			((System.Windows.Forms.Control)this).Controls.SetChildIndex((System.Windows.Forms.Control)(object)this.trackBar, 0);
			this.grpValue.ResumeLayout(false);
			this.grpValue.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.numValue).EndInit();
			((System.ComponentModel.ISupportInitialize)this.picSketch).EndInit();
			((System.ComponentModel.ISupportInitialize)this.trackBar).EndInit();
			((System.Windows.Forms.Control)this).ResumeLayout(false);
			((System.Windows.Forms.Control)this).PerformLayout();
		}
	}
}
