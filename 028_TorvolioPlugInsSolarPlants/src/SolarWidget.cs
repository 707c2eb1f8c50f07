/*
 * A borderless widget form that shows a kWh value beside its owner window and fades in and out
 * through an alpha-shaped layer. Its position is kept as an offset from the owner's right and top
 * edges in static fields, so all instances share it. Relocate applies the offset, and OnMove saves
 * a new one after the user drags the widget.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyGUI.Controls.AlphaForms;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants
{
	public class SolarWidget: Form
	{ 
		/// <summary>
		/// dx is added to Owner.Right - Width, so -300 puts the widget's right edge 300 px left of
		/// the owner's right edge.
		/// </summary>
		private static int dx = -300;
		private static int dy = 50;
		private bool relocating = false;
		private System.ComponentModel.IContainer components;
		private AlphaFormsTransformer alphaFormsTransformer;
		private Label lblValue;
		private Label lblText;
		private AlphaFormsMarker alphaFormsMarker;
	
		public SolarWidget()
		{
			this.InitializeComponent();
			VersionResources.ReadOpen();
			this.BackgroundImage = VersionResources.ReadValue<Bitmap>("imgSolarWidgetBack", null);
			this.alphaFormsTransformer.BackgroundImage = VersionResources.ReadValue<Bitmap>("imgSolarWidgetMask", null);
			VersionResources.ReadClose();
		}
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			this.Relocate();
			this.alphaFormsTransformer.TransformForm(0);
		}
		protected override void OnShown(EventArgs e)
		{
			// The designer sets Opacity to 0, so the form stays invisible until this fade runs.
			this.alphaFormsTransformer.Fade(FadeType.In, false, false, 250);
			base.OnShown(e);
		}
		protected override void OnMove(EventArgs e)
		{
			base.OnMove(e);
			if (this.Visible)
			{
				// The relocating flag stops moves made by Relocate, including clamped ones, from
				// being saved as the new offset.
				if (this.relocating || this.Owner == null) { return; }
				// This inverts Relocate's formula: Left 700, Owner.Right 1000 and Width 200 give
				// dx -100, which reproduces Left 700.
				SolarWidget.dx = (Left - this.Owner.Right) + this.Width;
				SolarWidget.dy = Top - this.Owner.Top;
			}
		}
		protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			this.alphaFormsTransformer.Fade(FadeType.Out, true, false, 250);
			base.OnClosing(e);
		}

		public Double Value
		{
			set
			{
				Torvolio.PrilaZo.Unit utfKwH = Torvolio.PrilaZo.GlobalConfig.Units[15];
				// Falls back to a fixed two-decimal kWh format when that unit entry is null.
				lblValue.Text = utfKwH != null ? utfKwH.FormatValue((double)value, true, 2) : String.Format("{0:########0.00} kWh", value);
			}
		}
		public void Relocate()
		{
			this.relocating = true;
			try
			{
				if (this.Owner == null) { return; }
				if (this.Owner.WindowState == FormWindowState.Minimized) { this.WindowState = FormWindowState.Minimized; }
				else { 
					this.WindowState = FormWindowState.Normal; 
				}
				int mOX = this.Owner.Left + (this.Owner.Width / 2);
				int mOY = this.Owner.Top + (this.Owner.Height / 2);
				
				// Util.Max and Util.Min compare the offset position with the owner's centre point
				// mOX/mOY.
				this.Left = Torvolio.CyMath.Util.Max(mOX, this.Owner.Right - this.Width + SolarWidget.dx);
				this.Top = Torvolio.CyMath.Util.Min(mOY, this.Owner.Top + SolarWidget.dy);
			}
			finally { this.relocating = false; }
		}

		private void lblValue_DoubleClick(object sender, EventArgs e)
		{
			SolarPlants.PlaceSolarPlant(Torvolio.CyCore.Application.ActiveDocument);
			SolarPlants.UpdateSolarWidget(Torvolio.CyCore.Application.ActiveDocument);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarWidget));
			this.alphaFormsTransformer = new Torvolio.CyGUI.Controls.AlphaForms.AlphaFormsTransformer();
			this.alphaFormsMarker = new Torvolio.CyGUI.Controls.AlphaForms.AlphaFormsMarker();
			this.lblValue = new System.Windows.Forms.Label();
			this.lblText = new System.Windows.Forms.Label();
			this.alphaFormsTransformer.SuspendLayout();
			this.SuspendLayout();

			resources.ApplyResources(this.alphaFormsTransformer, "alphaFormsTransformer");
			this.alphaFormsTransformer.CanDrag = true;
			this.alphaFormsTransformer.Controls.Add(this.alphaFormsMarker);
			this.alphaFormsTransformer.Controls.Add(this.lblValue);
			this.alphaFormsTransformer.Controls.Add(this.lblText);
			this.alphaFormsTransformer.DragSleep = ((uint)(30u));
			this.alphaFormsTransformer.Name = "alphaFormsTransformer";
			this.alphaFormsTransformer.DoubleClick += new System.EventHandler(this.lblValue_DoubleClick);

			this.alphaFormsMarker.BackColor = System.Drawing.Color.Transparent;
			this.alphaFormsMarker.FillBorder = ((uint)(0u));
			resources.ApplyResources(this.alphaFormsMarker, "alphaFormsMarker");
			this.alphaFormsMarker.Name = "alphaFormsMarker";
		
			resources.ApplyResources(this.lblValue, "lblValue");
			this.lblValue.BackColor = System.Drawing.Color.Transparent;
			this.lblValue.Name = "lblValue";
			this.lblValue.DoubleClick += new System.EventHandler(this.lblValue_DoubleClick);


			resources.ApplyResources(this.lblText, "lblText");
			this.lblText.BackColor = System.Drawing.Color.Transparent;
			this.lblText.Name = "lblText";
			this.lblText.DoubleClick += new System.EventHandler(this.lblValue_DoubleClick);

			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.BackColor = System.Drawing.SystemColors.ControlLight;
			this.Controls.Add(this.alphaFormsTransformer);
			this.DoubleBuffered = true;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "SolarWidget";
			this.Opacity = 0D;
			this.ShowInTaskbar = false;
			this.alphaFormsTransformer.ResumeLayout(false);
			this.alphaFormsTransformer.PerformLayout();
			this.ResumeLayout(false);
		}

	} //class SolarWidget
}
