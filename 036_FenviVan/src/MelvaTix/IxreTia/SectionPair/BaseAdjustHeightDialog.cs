/*
 * Base dialog for adjusting a section pair's heights with a preview that can be undone. The
 * constructors compute the sections and clone the left and right sections as backups. Each
 * UpdateAdjustDialog restores these backups before the subclass's ComputeData runs, so every
 * adjustment starts from the original geometry rather than from the previous attempt. It then
 * redraws the dynamic sketch and roof surfaces, and cancelling the dialog restores the backups
 * once more.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Tools;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace FenviVan.MelvaTix.IxreTia.SectionPair
{
	public abstract class BaseAdjustHeightDialog : CyDialog
	{
		private SectionPairCalculator mPairCalc;

		private eSectionType mSectionType;

		private Section mSecLeftBackup;

		private RichTextBox richTextBox2;

        private SketchRoofSurfaces sketchRoofSurfaces1;

        private SketchDynamic sketchDynamic1;

		private Section mSecRightBackup;

		protected SectionPairCalculator PairCalc
		{
			get
			{
				return this.mPairCalc;
			}
		}

		/// <summary>
		/// Resolved through the calculator on each access, so it follows whichever section object
		/// the calculator holds for mSectionType.
		/// </summary>
		protected Section CurrSection
		{
			get
			{
				return this.PairCalc.GetSection(this.mSectionType);
			}
		}

		/// <summary>
		/// Uses a new calculator and leaves both backups and the sketch setup unset.
		/// </summary>
		public BaseAdjustHeightDialog()
		{
			this.mSectionType = eSectionType.eLeft;
			this.mPairCalc = new SectionPairCalculator();
			this.InitializeComponent();
		}

		public BaseAdjustHeightDialog(SectionPairCalculator pairCalc, eSectionType secType)
		{
			this.mSectionType = secType;
			this.mPairCalc = pairCalc;
			this.mPairCalc.ComputeSection();
			// The right section is optional; a null mSecRightBackup later tells ResetSections to
			// leave the right side alone.
			this.mSecLeftBackup = (PairCalc.mSecLeft.Clone() as Section);
			if (PairCalc.mSecRight != null)
			{
				this.mSecRightBackup = (PairCalc.mSecRight.Clone() as Section);
			}
			this.InitializeComponent();
			this.InitSketchControls();
		}

		public BaseAdjustHeightDialog(SectionPairCalculator pairCalc)
		{
			this.mSectionType = eSectionType.eLeft;
			// An exchanged pair puts the section being edited on the right.
			if (pairCalc.mSectionExchanged)
			{
				this.mSectionType = eSectionType.eRight;
			}
			this.mPairCalc = pairCalc;
			this.mPairCalc.ComputeSection();
			this.mSecLeftBackup = (PairCalc.mSecLeft.Clone() as Section);
			if (PairCalc.mSecRight != null)
			{
				this.mSecRightBackup = (PairCalc.mSecRight.Clone() as Section);
			}
			this.InitializeComponent();
			this.InitSketchControls();
		}

		protected void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(BaseAdjustHeightDialog));
			this.richTextBox2 = new RichTextBox();
			this.sketchRoofSurfaces1 = new SketchRoofSurfaces();
			this.sketchDynamic1 = new SketchDynamic();
			base.SuspendLayout();
			this.richTextBox2.BackColor = SystemColors.Control;
			this.richTextBox2.BorderStyle = BorderStyle.None;
			componentResourceManager.ApplyResources(this.richTextBox2, "richTextBox2");
			this.richTextBox2.Name = "richTextBox2";
			this.richTextBox2.ReadOnly = true;
			componentResourceManager.ApplyResources(this.sketchRoofSurfaces1, "sketchRoofSurfaces1");
			this.sketchRoofSurfaces1.BackColor = Color.White;
			this.sketchRoofSurfaces1.DecimalPlaces = 3;
			this.sketchRoofSurfaces1.Name = "sketchRoofSurfaces1";
			this.sketchRoofSurfaces1.OppoSectionSurfaceColor = Color.DarkRed;
			this.sketchRoofSurfaces1.RoofLineColor = Color.White;
			this.sketchRoofSurfaces1.RoofSurfaceColor = Color.DarkRed;
			this.sketchRoofSurfaces1.SectionExchanged = false;
			this.sketchRoofSurfaces1.SectionSurfaceColor = Color.Firebrick;
			this.sketchRoofSurfaces1.VirtualSize = new Size(226, 224);
			this.sketchRoofSurfaces1.WithArrows = false;
			this.sketchRoofSurfaces1.WorldHeight = 100.0;
			this.sketchRoofSurfaces1.WorldWidth = 100.0;
			componentResourceManager.ApplyResources(this.sketchDynamic1, "sketchDynamic1");
			this.sketchDynamic1.BackColor = Color.White;
			this.sketchDynamic1.DecimalPlaces = 3;
			this.sketchDynamic1.Name = "sketchDynamic1";
			this.sketchDynamic1.VirtualSize = new Size(562, 498);
			componentResourceManager.ApplyResources(this, "$this");
			base.Controls.Add(this.richTextBox2);
			base.Controls.Add(this.sketchRoofSurfaces1);
			base.Controls.Add(this.sketchDynamic1);
			base.FormBorderStyle = FormBorderStyle.FixedSingle;
			base.Name = "BaseAdjustHeightDialog";
			base.FinishingDialog += new CyFinishDialogEventHandler(this.AdjustHeightDialog_FinishingDialog);
			base.Controls.SetChildIndex(this.sketchDynamic1, 0);
			base.Controls.SetChildIndex(this.sketchRoofSurfaces1, 0);
			base.Controls.SetChildIndex(this.richTextBox2, 0);
			base.ResumeLayout(false);
		}

		/// <summary>
		/// Order matters: the sections are reset first so ComputeData works from the originals, the
		/// sketches are drawn from the computed result, and ShowControls comes last so it reads the
		/// final values.
		/// </summary>
		protected void UpdateAdjustDialog()
		{
			this.ResetSections();
			this.ComputeData();
			this.UpdateSketchControls();
			this.ShowControls();
		}

		protected void ResetSections()
		{
			// Values are copied into the existing section objects rather than replacing them, so
			// the calculator keeps the same instances, and SetParents is called again after each
			// copy.
			this.mSecLeftBackup.CopyValuesTo((RoofSection)PairCalc.mSecLeft);
			PairCalc.mSecLeft.SetParents();
			if (this.mSecRightBackup != null)
			{
				this.mSecRightBackup.CopyValuesTo((RoofSection)PairCalc.mSecRight);
				PairCalc.mSecRight.SetParents();
			}
		}

		protected void AdjustHeightDialog_FinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
			try
			{
				// Only Cancel restores the originals; any other result keeps the adjusted
				// sections.
				if (e.Result == DialogResult.Cancel)
				{
					this.ResetSections();
				}
			}
			catch (Exception ex)
			{
				// A failure while restoring is logged with its stack trace and not rethrown, so
				// the dialog still closes.
				Logging.Log(this, ex.StackTrace, LoggingType.eError);
			}
		}

		protected void DrawArc(Vector2 center, Color fillColor, bool mirroring, double mirrorPos)
		{
			// Each marker is a circle of radius 0.5 in 100 segments filled with the given colour,
			// with a small turquoise circle of radius 0.08 at its centre.
			Poly2 poly = new Circle2(center, 0.5).Discretize(100, true);
			PairMath.MirroringHor(mirroring, mirrorPos, poly);
			SketchPolygon sketchPolygon = new SketchPolygon(this.sketchDynamic1, poly);
			sketchPolygon.Filling.FillColor = fillColor;
			sketchPolygon.Filling.FillStyle = FillStyle.eSolid;
			sketchPolygon.LineProps.Width = 1f;
			this.sketchDynamic1.AddPrimitive(sketchPolygon);
			poly = new Circle2(center, 0.08).Discretize();
			PairMath.MirroringHor(mirroring, mirrorPos, poly);
			sketchPolygon = new SketchPolygon(this.sketchDynamic1, poly);
			sketchPolygon.Filling.FillColor = Color.FromArgb(80, Color.Turquoise.R, Color.Turquoise.G, Color.Turquoise.B);
			sketchPolygon.Filling.FillStyle = FillStyle.eSolid;
			sketchPolygon.LineProps.Width = 1f;
			this.sketchDynamic1.AddPrimitive(sketchPolygon);
		}

		protected void DrawArrow(Vector2 center, Color col, bool mirroring, double mirrorPos, double pitch)
		{
			Poly2 poly = new Poly2();
			poly.Scale(PairMath.GetMeasureFaktor(CurrSection.CeilingWidth), PairMath.GetMeasureFaktor(CurrSection.CeilingWidth));
			// The arrow is rotated by -pitch around center and mirrored with the section's
			// settings.
			poly = PairMath.CreateDoubleArrow(center, -pitch);
			PairMath.MirroringHor(mirroring, mirrorPos, poly);
			SketchPolygon sketchPolygon = new SketchPolygon(this.sketchDynamic1, poly);
			sketchPolygon.Filling.FillColor = col;
			sketchPolygon.Filling.FillStyle = FillStyle.eSolid;
			sketchPolygon.LineProps.Width = 1f;
			this.sketchDynamic1.AddPrimitive(sketchPolygon);
		}

		protected virtual void DrawAdjustPoint()
		{
		}

		protected void UpdateSketchControls()
		{
			// The pair is rebuilt and the dynamic sketch refreshed before the markers are drawn,
			// so DrawAdjustPoint adds to the current drawing.
			this.PairCalc.CreateSectionPair(-1, -1);
			this.PairCalc.UpdateSketchDynamic(this.sketchDynamic1);
			this.DrawAdjustPoint();
			this.PairCalc.mTheRoofBuffer.ChangeRoofShapeStructure(this.PairCalc.mSecLeft, this.PairCalc.mSecRight);
			this.sketchRoofSurfaces1.RefreshRoofSurfaces(this.PairCalc.mTheRoofBuffer, this.PairCalc.mSecLeft, this.PairCalc.mSecRight, this.PairCalc.mSectionExchanged);
		}

		protected virtual void ComputeData()
		{
		}

		protected virtual void ShowControls()
		{
		}

		private void InitSketchControls()
		{
			// The dynamic sketch is disabled and only shows the preview; the surface sketch gets
			// the exchanged flag so it draws the sections on the correct sides.
			this.sketchDynamic1.Enabled = false;
			this.sketchRoofSurfaces1.SectionExchanged = this.PairCalc.mSectionExchanged;
		}
	}
}
