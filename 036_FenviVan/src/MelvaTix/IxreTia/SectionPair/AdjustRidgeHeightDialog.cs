/*
 * Lets the user set a section's ridge height to an entered value and choose which point of the
 * roof stays fixed: the eave, the inferior purlin, the height at the wall, or the support heights.
 * Every change of the entered value or the chosen point runs the base class's UpdateAdjustDialog.
 * That call restores the backed-up sections and calls ComputeData here to apply the height. It
 * then redraws both sketches, calling DrawAdjustPoint to mark the fixed point. Last, ShowControls
 * writes the resulting height and the chosen option back into the controls.
 */
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using FenviVan.MelvaTix.Tools;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace FenviVan.MelvaTix.IxreTia.SectionPair
{
	public class AdjustRidgeHeightDialog : BaseAdjustHeightDialog
	{
		/// <summary>
		/// Set only by the section-type constructor, so the first update waits for the Load event,
		/// when the controls and sections are ready.
		/// </summary>
		private bool mUpdateOnLoad;

        private UltraGroupBox ultraGroupBox1;

        private UltraGroupBox ultraGroupBox2;

        private BatiNumericBox numRidgeHeight;

        private UltraLabel ultraLabel1;

        private RadioButton optAdjustPointSuppHeight;

        private RadioButton optAdjustPointWall;

        private RadioButton optAdjustPointInfPur;

        private RadioButton optAdjustPointEave;

		private Container components;

		/// <summary>
		/// The chosen fixed point; it starts at the enum's default value until ShowControls or a
		/// radio button changes it.
		/// </summary>
		private eRidgeHeightAdjustPoint mAdjustPoint;

		public AdjustRidgeHeightDialog(SectionPairCalculator pairCalc, eSectionType secType) : base(pairCalc, secType)
		{
			this.InitializeComponent();
			this.mUpdateOnLoad = true;
		}

		/// <summary>
		/// Applies targetHeight at once rather than on Load, and the base class picks the left or
		/// right section from the calculator's exchanged flag.
		/// </summary>
		public AdjustRidgeHeightDialog(SectionPairCalculator pairCalc, double targetHeight) : base(pairCalc)
		{
			this.InitializeComponent();
			this.mUpdateOnLoad = false;
			this.numRidgeHeight.Value = targetHeight;
			// ShowControls at the end of this update overwrites the box with the height actually
			// reached, which may differ from targetHeight.
			this.UpdateAdjustDialog();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		protected void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(AdjustRidgeHeightDialog));
			this.ultraGroupBox1 = new UltraGroupBox();
			this.optAdjustPointSuppHeight = new RadioButton();
			this.optAdjustPointWall = new RadioButton();
			this.optAdjustPointInfPur = new RadioButton();
			this.optAdjustPointEave = new RadioButton();
			this.ultraGroupBox2 = new UltraGroupBox();
			this.numRidgeHeight = new BatiNumericBox();
			this.ultraLabel1 = new UltraLabel();
			this.ultraGroupBox1.BeginInit();
			this.ultraGroupBox1.SuspendLayout();
			this.ultraGroupBox2.BeginInit();
			this.ultraGroupBox2.SuspendLayout();
			this.numRidgeHeight.BeginInit();
			base.SuspendLayout();
			this.ultraGroupBox1.Controls.Add(this.optAdjustPointSuppHeight);
			this.ultraGroupBox1.Controls.Add(this.optAdjustPointWall);
			this.ultraGroupBox1.Controls.Add(this.optAdjustPointInfPur);
			this.ultraGroupBox1.Controls.Add(this.optAdjustPointEave);
			componentResourceManager.ApplyResources(this.ultraGroupBox1, "ultraGroupBox1");
			this.ultraGroupBox1.Name = "ultraGroupBox1";
			componentResourceManager.ApplyResources(this.optAdjustPointSuppHeight, "optAdjustPointSuppHeight");
			this.optAdjustPointSuppHeight.Name = "optAdjustPointSuppHeight";
			this.optAdjustPointSuppHeight.TabStop = true;
			this.optAdjustPointSuppHeight.UseVisualStyleBackColor = true;
			this.optAdjustPointSuppHeight.CheckedChanged += new EventHandler(this.optAdjustPointSuppHeight_CheckedChanged);
			componentResourceManager.ApplyResources(this.optAdjustPointWall, "optAdjustPointWall");
			this.optAdjustPointWall.Name = "optAdjustPointWall";
			this.optAdjustPointWall.TabStop = true;
			this.optAdjustPointWall.UseVisualStyleBackColor = true;
			this.optAdjustPointWall.CheckedChanged += new EventHandler(this.optAdjustPointWall_CheckedChanged);
			componentResourceManager.ApplyResources(this.optAdjustPointInfPur, "optAdjustPointInfPur");
			this.optAdjustPointInfPur.Name = "optAdjustPointInfPur";
			this.optAdjustPointInfPur.TabStop = true;
			this.optAdjustPointInfPur.UseVisualStyleBackColor = true;
			this.optAdjustPointInfPur.CheckedChanged += new EventHandler(this.optAdjustPointInfPur_CheckedChanged);
			componentResourceManager.ApplyResources(this.optAdjustPointEave, "optAdjustPointEave");
			this.optAdjustPointEave.Name = "optAdjustPointEave";
			this.optAdjustPointEave.TabStop = true;
			this.optAdjustPointEave.UseVisualStyleBackColor = true;
			this.optAdjustPointEave.CheckedChanged += new EventHandler(this.optAdjustPointEave_CheckedChanged);
			this.ultraGroupBox2.Controls.Add(this.numRidgeHeight);
			this.ultraGroupBox2.Controls.Add(this.ultraLabel1);
			componentResourceManager.ApplyResources(this.ultraGroupBox2, "ultraGroupBox2");
			this.ultraGroupBox2.Name = "ultraGroupBox2";
			this.numRidgeHeight.BackColor = Color.Transparent;
			this.numRidgeHeight.BatiValueType = eRennotraNumericValueType.Length;
			componentResourceManager.ApplyResources(this.numRidgeHeight, "numRidgeHeight");
			this.numRidgeHeight.MaxValue = 9999;
			this.numRidgeHeight.Name = "numRidgeHeight";
			this.numRidgeHeight.Value = 1;
			this.numRidgeHeight.ValueType = NumericValueType.Distance;
			this.numRidgeHeight.Leave += new EventHandler(this.numRidgeHeight_Leave);
			componentResourceManager.ApplyResources(this.ultraLabel1, "ultraLabel1");
			this.ultraLabel1.Name = "ultraLabel1";
			componentResourceManager.ApplyResources(this, "$this");
			base.Controls.Add(this.ultraGroupBox2);
			base.Controls.Add(this.ultraGroupBox1);
			base.Name = "AdjustRidgeHeightDialog";
			base.Load += new EventHandler(this.AdjustRidgeHeightDialog_Load);
			this.ultraGroupBox1.EndInit();
			this.ultraGroupBox1.ResumeLayout(false);
			this.ultraGroupBox1.PerformLayout();
			this.ultraGroupBox2.EndInit();
			this.ultraGroupBox2.ResumeLayout(false);
			this.numRidgeHeight.EndInit();
			base.ResumeLayout(false);
		}

		protected override void ComputeData()
		{
			// Does nothing when the section is already within 0.0001 of the entered height, so a
			// reset-and-recompute with an unchanged value leaves the restored sections untouched.
			if (!Torvolio.CyMath.Util.NearEqual(base.CurrSection.GetRidgeHeight(), this.numRidgeHeight.Value, 0.0001))
			{
				if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eChangeSupportHeight)
				{
					// Current height minus entered height, e.g. 8.0 - 7.5 = 0.5; the same offset
					// goes to both sections so the pair stays matched.
					double num = base.CurrSection.GetRidgeHeight() - this.numRidgeHeight.Value;
					base.CurrSection.MoveCompleteSupportHeights(num);
					if (base.CurrSection.OppoSection != null)
					{
						base.CurrSection.OppoSection.MoveCompleteSupportHeights(num);
						return;
					}
				}
				else
				{
					// A verge crease, or no last crease, is skipped, so only the opposite section
					// may change.
					if (base.CurrSection.LastCrease != null && !base.CurrSection.LastCrease.IsVerge)
					{
						base.CurrSection.LastCrease.AdjustRidge_Height(this.mAdjustPoint, this.numRidgeHeight.Value);
					}
					// The opposite section follows only when section width is automatic and its
					// last crease is not a verge and it has a ridge purlin; otherwise only the
					// current section moves.
					if (base.CurrSection.OppoSection != null && base.CurrSection.AutoSectionWidth && !base.CurrSection.OppoSection.LastCrease.IsVerge && base.CurrSection.OppoSection.RidgePurlin != null)
					{
						base.CurrSection.OppoSection.LastCrease.AdjustRidge_Height(this.mAdjustPoint, this.numRidgeHeight.Value);
						return;
					}
				}
			}
		}

		/// <summary>
		/// Setting Checked raises CheckedChanged, but the handlers return because mAdjustPoint
		/// already matches, so this does not start another update.
		/// </summary>
		protected override void ShowControls()
		{
			this.numRidgeHeight.Value = base.CurrSection.GetRidgeHeight();
			if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eAdjustAtEave)
			{
				this.optAdjustPointEave.Checked = true;
				return;
			}
			if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eAdjustAtInferiorPurlin)
			{
				this.optAdjustPointInfPur.Checked = true;
				return;
			}
			if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eAdjustAtHeightAboutWall)
			{
				this.optAdjustPointWall.Checked = true;
				return;
			}
			if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eChangeSupportHeight)
			{
				this.optAdjustPointSuppHeight.Checked = true;
			}
		}

		protected override void DrawAdjustPoint()
		{
			// The eave point lies Overhang before LayerDistance, at EavesHeight; each marker is
			// mirrored with its own section's settings so it lands on the drawn side.
			if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eAdjustAtEave)
			{
				base.DrawArc(new Vector2(base.CurrSection.LastCrease.LayerDistance - base.CurrSection.LastCrease.Overhang, base.CurrSection.LastCrease.EavesHeight), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.Mirroring, base.CurrSection.MirrorPosition);
				if (base.CurrSection.OppoSection != null)
				{
					base.DrawArc(new Vector2(base.CurrSection.OppoSection.LastCrease.LayerDistance - base.CurrSection.OppoSection.LastCrease.Overhang, base.CurrSection.OppoSection.LastCrease.EavesHeight), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.OppoSection.Mirroring, base.CurrSection.OppoSection.MirrorPosition);
				}
			}
			else if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eAdjustAtInferiorPurlin)
			{
				if (base.CurrSection.LastCrease.InfPurlin != null)
				{
					// Marks the top of the inferior purlin: its support height plus its height
					// Size.y.
					base.DrawArc(new Vector2(base.CurrSection.LastCrease.InfPurlin.GroundDist, base.CurrSection.LastCrease.InfPurlin.SuppHeight + base.CurrSection.LastCrease.InfPurlin.Size.y), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.Mirroring, base.CurrSection.MirrorPosition);
				}
				if (base.CurrSection.OppoSection != null && base.CurrSection.OppoSection.LastCrease.InfPurlin != null)
				{
					base.DrawArc(new Vector2(base.CurrSection.OppoSection.LastCrease.InfPurlin.GroundDist, base.CurrSection.OppoSection.LastCrease.InfPurlin.SuppHeight + base.CurrSection.OppoSection.LastCrease.InfPurlin.Size.y), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.OppoSection.Mirroring, base.CurrSection.OppoSection.MirrorPosition);
				}
			}
			else if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eAdjustAtHeightAboutWall)
			{
				base.DrawArc(new Vector2(base.CurrSection.LastCrease.LayerDistance, base.CurrSection.LastCrease.GetCutPointHeight), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.Mirroring, base.CurrSection.MirrorPosition);
				if (base.CurrSection.OppoSection != null)
				{
					base.DrawArc(new Vector2(base.CurrSection.OppoSection.LastCrease.LayerDistance, base.CurrSection.OppoSection.LastCrease.GetCutPointHeight), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.OppoSection.Mirroring, base.CurrSection.OppoSection.MirrorPosition);
				}
			}
			else if (this.mAdjustPoint == eRidgeHeightAdjustPoint.eChangeSupportHeight)
			{
				// The arrow is drawn at x = 0, halfway up the inferior purlin, and turned by 90
				// degrees converted to radians, so it points vertically.
				base.DrawArrow(new Vector2(0, base.CurrSection.InferiorPurlin.SuppHeight + base.CurrSection.InferiorPurlin.Size.y / 2), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.Mirroring, base.CurrSection.MirrorPosition, Torvolio.CyMath.Util.DegreesToRadians(90));
				if (base.CurrSection.OppoSection != null)
				{
					base.DrawArrow(new Vector2(0, base.CurrSection.OppoSection.InferiorPurlin.SuppHeight + base.CurrSection.OppoSection.InferiorPurlin.Size.y / 2), Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), base.CurrSection.OppoSection.Mirroring, base.CurrSection.OppoSection.MirrorPosition, Torvolio.CyMath.Util.DegreesToRadians(90));
				}
			}
			// Whatever point is chosen, the ridge point is also marked, at the end of the last
			// crease's width and at its section height above the cut point, in a pale blue.
			base.DrawArc(new Vector2(base.CurrSection.LastCrease.LayerDistance + base.CurrSection.LastCrease.SectionWidth, base.CurrSection.LastCrease.SectionHeight + base.CurrSection.LastCrease.GetCutPointHeight), Color.FromArgb(100, 130, 130, 255), base.CurrSection.Mirroring, base.CurrSection.MirrorPosition);
		}

		private void AdjustRidgeHeightDialog_Load(object sender, EventArgs e)
		{
			// The inferior-purlin option stays enabled for a single-crease section; with more
			// creases it is disabled unless the last crease has a garret roof purlin and the
			// crease before it has purlins.
			if (base.CurrSection.RoofCreases.Count != 1 && (!base.CurrSection.LastCrease.WithGarretRoofPurlin || base.CurrSection.RoofCreases[base.CurrSection.RoofCreases.Count - 2].Purlins.Count == 0))
			{
				this.optAdjustPointInfPur.Enabled = false;
			}
			// The opposite section is checked the same way, and either failing disables the option
			// for both.
			if (base.CurrSection.OppoSection != null && base.CurrSection.OppoSection.RoofCreases.Count != 1 && (!base.CurrSection.OppoSection.LastCrease.WithGarretRoofPurlin || base.CurrSection.OppoSection.RoofCreases[base.CurrSection.OppoSection.RoofCreases.Count - 2].Purlins.Count == 0))
			{
				this.optAdjustPointInfPur.Enabled = false;
			}
			// ShowControls runs before any update so the radio button for the initial mAdjustPoint
			// is checked.
			this.ShowControls();
			if (this.mUpdateOnLoad)
			{
				this.UpdateAdjustDialog();
			}
		}

		private void optAdjustPointEave_CheckedChanged(object sender, EventArgs e)
		{
			// CheckedChanged also fires on the button being unchecked, and when ShowControls
			// re-checks the current choice; both cases are ignored here.
			if (this.optAdjustPointEave.Checked && this.mAdjustPoint != eRidgeHeightAdjustPoint.eAdjustAtEave)
			{
				this.mAdjustPoint = eRidgeHeightAdjustPoint.eAdjustAtEave;
				this.UpdateAdjustDialog();
			}
		}

		private void optAdjustPointInfPur_CheckedChanged(object sender, EventArgs e)
		{
			if (this.optAdjustPointInfPur.Checked && this.mAdjustPoint != eRidgeHeightAdjustPoint.eAdjustAtInferiorPurlin)
			{
				this.mAdjustPoint = eRidgeHeightAdjustPoint.eAdjustAtInferiorPurlin;
				this.UpdateAdjustDialog();
			}
		}

		private void optAdjustPointWall_CheckedChanged(object sender, EventArgs e)
		{
			if (this.optAdjustPointWall.Checked && this.mAdjustPoint != eRidgeHeightAdjustPoint.eAdjustAtHeightAboutWall)
			{
				this.mAdjustPoint = eRidgeHeightAdjustPoint.eAdjustAtHeightAboutWall;
				this.UpdateAdjustDialog();
			}
		}

		private void optAdjustPointSuppHeight_CheckedChanged(object sender, EventArgs e)
		{
			if (this.optAdjustPointSuppHeight.Checked && this.mAdjustPoint != eRidgeHeightAdjustPoint.eChangeSupportHeight)
			{
				this.mAdjustPoint = eRidgeHeightAdjustPoint.eChangeSupportHeight;
				this.UpdateAdjustDialog();
			}
		}

		/// <summary>
		/// The entered height is applied when focus leaves the box, not on each keystroke.
		/// </summary>
		private void numRidgeHeight_Leave(object sender, EventArgs e)
		{
			this.UpdateAdjustDialog();
		}
	}
}
