/*
 * Lets the user change the eaves height of one roof crease in a section pair, and optionally the
 * crease with the same index in the opposite section. Five radio buttons pick how the change is
 * applied, and a numeric box takes the target height. Picking a mode, leaving the height box or
 * toggling the opposite checkbox calls UpdateAdjustDialog. By mode, ComputeData either moves the
 * inferior purlin support, recalculates the overhang or lets each crease adjust itself to the
 * target. DrawAdjustPoint marks the chosen pivot and the eaves point in the section view, and both
 * creases are looked up again through m_creaseIndex each time they are used.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;

using FenviVan.MelvaTix.Tools;

namespace FenviVan.MelvaTix.IxreTia.SectionPair
{
    public class AdjustEavesHeightDialog : BaseAdjustHeightDialog
    {
        #region Felder
        /// <summary>
        /// True only when the section-type constructor was used; the Load handler then starts an
        /// update at once.
        /// </summary>
        private bool m_initEavesHeight;
        private Infragistics.Win.Misc.UltraGroupBox groupBox1;
        private Infragistics.Win.Misc.UltraGroupBox groupBox2;
        private System.Windows.Forms.RadioButton optChangeSuppHeight;
        private System.Windows.Forms.RadioButton optAdjustWall;
        private System.Windows.Forms.RadioButton optAdjustInfPur;
        private System.Windows.Forms.RadioButton optChangeProjection;
        private System.Windows.Forms.RadioButton optAdjustRidge;
        private System.Windows.Forms.CheckBox chkChangeOpposite;
        /// <summary>
        /// Length input with three decimals, limited to -9999 to 9999; it holds the absolute target
        /// eaves height, not a difference.
        /// </summary>
        private FenviVan.MelvaTix.Tools.BatiNumericBox numEavesHeight;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Index into RoofCreases, used for both the current and the opposite section.
        /// </summary>
        private int m_creaseIndex;
        private System.ComponentModel.Container components;
        /// <summary>
        /// Written only by the radio handlers; it selects the branch taken in ComputeData,
        /// ShowControls and DrawAdjustPoint.
        /// </summary>
        private eEavesHeightAdjustPoint m_eavesAdjustType;
        #endregion

        /// <summary>
        /// Konstrukteur
        /// </summary>
        /// <param name="pairCalc">Paar-Berechnung</param>
        /// <param name="secType">Schnittart</param>
        /// <param name="creaseIndex">Falzindex</param>
        public AdjustEavesHeightDialog(SectionPairCalculator pairCalc, eSectionType secType, int creaseIndex)
            : base(pairCalc, secType)
        {
            // Only the index is stored; the crease itself is resolved through m_creaseAt whenever
            // it is needed.
            m_creaseIndex = creaseIndex;
            InitializeComponent();
            m_initEavesHeight = true;
        }

        /// <summary>
        /// Konstrukteur
        /// </summary>
        /// <param name="pairCalc">Paar-Berechnung</param>
        /// <param name="targetHeight">Zielhöhe</param>
        /// <param name="creaseIndex">Falzindex</param>
        public AdjustEavesHeightDialog(SectionPairCalculator pairCalc, double targetHeight, int creaseIndex)
            : base(pairCalc)
        {
            m_creaseIndex = creaseIndex;
            InitializeComponent();
            m_initEavesHeight = false;
            // Must follow InitializeComponent, which creates the box and gives it the value 1.
            numEavesHeight.Value = targetHeight;
            // Later the Load handler calls ShowControls, which writes the crease's current eaves
            // height back into the box.
            UpdateAdjustDialog();
        }

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode muss nicht mit dem Code-Editor geändert werden.
        /// </summary>
        protected void InitializeComponent()
        {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AdjustEavesHeightDialog));
			this.groupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
			this.optChangeSuppHeight = new System.Windows.Forms.RadioButton();
			this.optAdjustWall = new System.Windows.Forms.RadioButton();
			this.optAdjustInfPur = new System.Windows.Forms.RadioButton();
			this.optChangeProjection = new System.Windows.Forms.RadioButton();
			this.optAdjustRidge = new System.Windows.Forms.RadioButton();
			this.groupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
			this.numEavesHeight = new FenviVan.MelvaTix.Tools.BatiNumericBox();
			this.label1 = new System.Windows.Forms.Label();
			this.chkChangeOpposite = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.groupBox1)).BeginInit();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.groupBox2)).BeginInit();
			this.groupBox2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numEavesHeight)).BeginInit();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.optChangeSuppHeight);
			this.groupBox1.Controls.Add(this.optAdjustWall);
			this.groupBox1.Controls.Add(this.optAdjustInfPur);
			this.groupBox1.Controls.Add(this.optChangeProjection);
			this.groupBox1.Controls.Add(this.optAdjustRidge);
			resources.ApplyResources(this.groupBox1, "ultraGroupBox1");
			this.groupBox1.Name = "ultraGroupBox1";
			// 
			// optChangeSuppHeight
			// 
			resources.ApplyResources(this.optChangeSuppHeight, "optChangeSuppHeight");
			this.optChangeSuppHeight.Name = "optChangeSuppHeight";
			this.optChangeSuppHeight.UseVisualStyleBackColor = true;
			this.optChangeSuppHeight.CheckedChanged += new System.EventHandler(this.optChangeSuppHeight_CheckedChanged);
			// 
			// optAdjustWall
			// 
			resources.ApplyResources(this.optAdjustWall, "optAdjustWall");
			this.optAdjustWall.Name = "optAdjustWall";
			this.optAdjustWall.UseVisualStyleBackColor = true;
			this.optAdjustWall.CheckedChanged += new System.EventHandler(this.optAdjustWall_CheckedChanged);
			// 
			// optAdjustInfPur
			// 
			resources.ApplyResources(this.optAdjustInfPur, "optAdjustInfPur");
			this.optAdjustInfPur.Name = "optAdjustInfPur";
			this.optAdjustInfPur.UseVisualStyleBackColor = true;
			this.optAdjustInfPur.CheckedChanged += new System.EventHandler(this.optAdjustInfPur_CheckedChanged);
			// 
			// optChangeProjection
			// 
			resources.ApplyResources(this.optChangeProjection, "optChangeProjection");
			this.optChangeProjection.Name = "optChangeProjection";
			this.optChangeProjection.UseVisualStyleBackColor = true;
			this.optChangeProjection.CheckedChanged += new System.EventHandler(this.optChangeProjection_CheckedChanged);
			// 
			// optAdjustRidge
			// 
			resources.ApplyResources(this.optAdjustRidge, "optAdjustRidge");
			this.optAdjustRidge.Checked = true;
			this.optAdjustRidge.Name = "optAdjustRidge";
			this.optAdjustRidge.TabStop = true;
			this.optAdjustRidge.UseVisualStyleBackColor = true;
			this.optAdjustRidge.CheckedChanged += new System.EventHandler(this.optAdjustRidge_CheckedChanged);
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.numEavesHeight);
			this.groupBox2.Controls.Add(this.label1);
			resources.ApplyResources(this.groupBox2, "ultraGroupBox2");
			this.groupBox2.Name = "ultraGroupBox2";
			// 
			// numEavesHeight
			// 
			this.numEavesHeight.BackColor = System.Drawing.Color.Transparent;
			this.numEavesHeight.BatiValueType = FenviVan.MelvaTix.Tools.eRennotraNumericValueType.Length;
			this.numEavesHeight.DecimalPlaces = 3;
			resources.ApplyResources(this.numEavesHeight, "numEavesHeight");
			this.numEavesHeight.MaxValue = 9999D;
			this.numEavesHeight.MinValue = -9999D;
			this.numEavesHeight.Name = "numEavesHeight";
			this.numEavesHeight.RoundValue = false;
			this.numEavesHeight.Value = 1D;
			this.numEavesHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numEavesHeight.Leave += new System.EventHandler(this.numEavesHeight_Leave);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// chkChangeOpposite
			// 
			resources.ApplyResources(this.chkChangeOpposite, "chkChangeOpposite");
			this.chkChangeOpposite.Name = "chkChangeOpposite";
			this.chkChangeOpposite.UseVisualStyleBackColor = true;
			this.chkChangeOpposite.CheckedChanged += new System.EventHandler(this.chkChangeOpposite_CheckedChanged);
			// 
			// AdjustEavesHeightDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.chkChangeOpposite);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.groupBox1);
			this.Name = "AdjustEavesHeightDialog";
			this.Load += new System.EventHandler(this.AdjustEavesHeightDialog_Load);
			((System.ComponentModel.ISupportInitialize)(this.groupBox1)).EndInit();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.groupBox2)).EndInit();
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numEavesHeight)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

        }

        #endregion

        #region Methoden

        /// <summary>
        /// Berechnet die Punktverschiebung.
        /// </summary>
        protected override void ComputeData()
        {
            // Differences within 1e-4 count as no change, so nothing is moved.
            if (!Util.NearEqual(m_creaseAt.EavesHeight, numEavesHeight.Value, 1e-4))
            {
                // Current minus target, so lowering from 2.5 to 2.3 gives 0.2 and raising gives a
                // negative value.
                double height = m_creaseAt.EavesHeight - numEavesHeight.Value;
                // In these two modes both creases receive the same difference; the other modes
                // pass the absolute target instead.
                if (m_eavesAdjustType == eEavesHeightAdjustPoint.eChangeSupportHeight)
                {
                    if (m_creaseAt != null) 
                        m_creaseAt.MoveInfPurlinSuppHeight(height);
                    if (m_creaseAtOpp != null) 
                        m_creaseAtOpp.MoveInfPurlinSuppHeight(height);
                }
                else if (m_eavesAdjustType == eEavesHeightAdjustPoint.eChangeProjection)
                {
                    if (m_creaseAt != null) 
                        m_creaseAt.CalcOverhangOnEaveMove(height);
                    if (m_creaseAtOpp != null) 
                        m_creaseAtOpp.CalcOverhangOnEaveMove(height);
                }
                else
                {
                    // The ridge, inferior purlin and wall modes pass the mode itself, so the
                    // crease picks its pivot point.
                    if (m_creaseAt != null)
                        m_creaseAt.AdjustEave_Height(m_eavesAdjustType, numEavesHeight.Value);
                    if (m_creaseAtOpp != null)
                        m_creaseAtOpp.AdjustEave_Height(m_eavesAdjustType, numEavesHeight.Value);
                }
            }
        }

        /// <summary>
        /// Loads the crease's current eaves height and checks the radio for the current mode.
        /// Setting Checked raises that button's handler only when its state changes. A value not
        /// covered by the switch leaves the radios as they are.
        /// </summary>
        protected override void ShowControls()
        {
            numEavesHeight.Value = m_creaseAt.GetEavesHeight();

            switch (m_eavesAdjustType)
            {
                case eEavesHeightAdjustPoint.eAdjustAtRidge:
                    optAdjustRidge.Checked = true;
                    break;
                case eEavesHeightAdjustPoint.eAdjustAtInferiorPurlin:
                    optAdjustInfPur.Checked = true;
                    break;
                case eEavesHeightAdjustPoint.eAdjustAtHeightAboutWall:
                    optAdjustWall.Checked = true;
                    break;
                case eEavesHeightAdjustPoint.eChangeSupportHeight:
                    optChangeSuppHeight.Checked = true;
                    break;
                case eEavesHeightAdjustPoint.eChangeProjection:
                    optChangeProjection.Checked = true;
                    break;
            }
        }

        /// <summary>
        /// Draws a half-transparent orange-red marker at the pivot of the current mode and a
        /// light-blue vertical arrow at each eaves point. Marks for the opposite crease use the
        /// opposite section's mirroring, so they appear on its side of the drawing.
        /// </summary>
        protected override void DrawAdjustPoint()
        {
            switch (m_eavesAdjustType)
            {
                case eEavesHeightAdjustPoint.eAdjustAtRidge:
                    // The ridge pivot is marked only on the current crease: at x = layer distance
                    // + section width, y = section height + cut-point height.
                    DrawArc(new Vector2(m_creaseAt.LayerDistance + m_creaseAt.SectionWidth, m_creaseAt.SectionHeight + m_creaseAt.GetCutPointHeight),
                        Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.Mirroring, CurrSection.MirrorPosition);
                    break;
                case eEavesHeightAdjustPoint.eAdjustAtInferiorPurlin:
                    if (m_creaseAt.InfPurlin != null)
                    {
                        // Marks the top edge of the inferior purlin, which is its support height
                        // plus its height y.
                        DrawArc(new Vector2(m_creaseAt.InfPurlin.GroundDist, m_creaseAt.InfPurlin.SuppHeight + m_creaseAt.InfPurlin.Size.y),
                            Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.Mirroring, CurrSection.MirrorPosition);
                    }
                    if (m_creaseAtOpp != null && m_creaseAtOpp.InfPurlin != null)
                    {
                        DrawArc(new Vector2(m_creaseAtOpp.InfPurlin.GroundDist, m_creaseAtOpp.InfPurlin.SuppHeight + m_creaseAtOpp.InfPurlin.Size.y),
                            Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.OppoSection.Mirroring, CurrSection.OppoSection.MirrorPosition);
                    }
                    break;
                case eEavesHeightAdjustPoint.eAdjustAtHeightAboutWall:
                    DrawArc(new Vector2(m_creaseAt.LayerDistance, m_creaseAt.GetCutPointHeight),
                        Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.Mirroring, CurrSection.MirrorPosition);
                    if (m_creaseAtOpp != null)
                    {
                        DrawArc(new Vector2(m_creaseAtOpp.LayerDistance, m_creaseAtOpp.GetCutPointHeight),
                            Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.OppoSection.Mirroring, CurrSection.OppoSection.MirrorPosition);
                    }
                    break;
                case eEavesHeightAdjustPoint.eChangeSupportHeight:
                    if (m_creaseAt.InfPurlin != null)
                    {
                        // Vertical arrow (90°) at the purlin's mid-height, showing that the
                        // support moves up or down.
                        DrawArrow(new Vector2(0, m_creaseAt.InfPurlin.SuppHeight + m_creaseAt.InfPurlin.Size.y / 2),
                            Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.Mirroring, CurrSection.MirrorPosition, Util.DegreesToRadians(90));
                    }
                    if (m_creaseAtOpp != null && m_creaseAtOpp.InfPurlin != null)
                    {
                        DrawArrow(new Vector2(0, m_creaseAtOpp.InfPurlin.SuppHeight + m_creaseAtOpp.InfPurlin.Size.y / 2),
                            Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.OppoSection.Mirroring, CurrSection.OppoSection.MirrorPosition, Util.DegreesToRadians(90));
                    }
                    break;
                case eEavesHeightAdjustPoint.eChangeProjection:
                    if (m_creaseAt.InfPurlin != null)
                    {
                        // Arrow turned to the roof pitch, placed halfway along the projection and
                        // halfway down from layer height to eaves height.
                        DrawArrow(new Vector2(m_creaseAt.LayerDistance - m_creaseAt.Projection / 2, m_creaseAt.GetCutPointHeight - (m_creaseAt.LayerHeight - m_creaseAt.EavesHeight) / 2),
                            Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.Mirroring, CurrSection.MirrorPosition, m_creaseAt.Pitch);
                    }
                    if (m_creaseAtOpp != null && m_creaseAtOpp.InfPurlin != null)
                    {
                        DrawArrow(new Vector2(m_creaseAtOpp.LayerDistance - m_creaseAtOpp.Projection / 2, m_creaseAtOpp.GetCutPointHeight - (m_creaseAtOpp.LayerHeight - m_creaseAtOpp.EavesHeight) / 2),
                            Color.FromArgb(100, Color.OrangeRed.R, Color.OrangeRed.G, Color.OrangeRed.B), CurrSection.OppoSection.Mirroring, CurrSection.OppoSection.MirrorPosition, m_creaseAtOpp.Pitch);
                    }
                    break;
            }
            // Drawn in every mode, at the eaves point: layer distance minus projection, at the
            // eaves height.
            DrawArrow(new Vector2(m_creaseAt.LayerDistance - m_creaseAt.Projection, m_creaseAt.EavesHeight), 
                Color.FromArgb(100, Color.FromArgb(130, 130, 255)), CurrSection.Mirroring, CurrSection.MirrorPosition, Util.DegreesToRadians(90));

            if (m_creaseAtOpp != null)
                DrawArrow(new Vector2(m_creaseAtOpp.LayerDistance - m_creaseAtOpp.Projection, m_creaseAtOpp.EavesHeight),
                    Color.FromArgb(100, Color.FromArgb(130, 130, 255)), CurrSection.OppoSection.Mirroring, CurrSection.OppoSection.MirrorPosition, Util.DegreesToRadians(90));
        }
        #endregion

        #region Eigenschaften
        /// <summary>
        /// Returns null when the index is outside 0..Count-1 or the entry is not a Crease; with
        /// three creases only 0, 1 and 2 resolve.
        /// </summary>
        private Crease m_creaseAt
        {
            get
            {
                int creaseCnt = CurrSection.RoofCreases.Count - 1;
                if (m_creaseIndex >= 0 && m_creaseIndex <= creaseCnt)
                {
                    return CurrSection.RoofCreases[m_creaseIndex] as Crease;
                }
                return null;
            }
        }

        /// <summary>
        /// Null unless an opposite section exists and the checkbox is checked, so unchecking takes
        /// the opposite side out of every step at once.
        /// </summary>
        private Crease m_creaseAtOpp
        {
            get
            {
                if (CurrSection.OppoSection != null && chkChangeOpposite.Checked)
                {
                    int creaseCnt = CurrSection.OppoSection.RoofCreases.Count - 1;
                    if (m_creaseIndex >= 0 && m_creaseIndex <= creaseCnt)
                    {
                        return CurrSection.OppoSection.RoofCreases[m_creaseIndex] as Crease;
                    }
                }
                return null;
            }
        }

        #endregion

        #region Event-Methoden
        /// <summary>
        /// CheckedChanged also fires on the button that loses its check; testing Checked keeps it
        /// to one update per switch.
        /// </summary>
        private void optAdjustRidge_CheckedChanged(object sender, EventArgs e)
        {
            if (optAdjustRidge.Checked)
            {
                m_eavesAdjustType = eEavesHeightAdjustPoint.eAdjustAtRidge;
                UpdateAdjustDialog();
            }
        }

        private void optAdjustInfPur_CheckedChanged(object sender, EventArgs e)
        {
            if (optAdjustInfPur.Checked)
            {
                m_eavesAdjustType = eEavesHeightAdjustPoint.eAdjustAtInferiorPurlin;
                UpdateAdjustDialog();
            }
        }

        private void optAdjustWall_CheckedChanged(object sender, EventArgs e)
        {
            if (optAdjustWall.Checked)
            {
                m_eavesAdjustType = eEavesHeightAdjustPoint.eAdjustAtHeightAboutWall;
                UpdateAdjustDialog();
            }
        }

        private void optChangeProjection_CheckedChanged(object sender, EventArgs e)
        {
            if (optChangeProjection.Checked)
            {
                m_eavesAdjustType = eEavesHeightAdjustPoint.eChangeProjection;
                UpdateAdjustDialog();
            }
        }

        private void optChangeSuppHeight_CheckedChanged(object sender, EventArgs e)
        {
            if (optChangeSuppHeight.Checked)
            {
                m_eavesAdjustType = eEavesHeightAdjustPoint.eChangeSupportHeight;
                UpdateAdjustDialog();
            }
        }

        /// <summary>
        /// Reacts on Leave rather than on every value change, so typing does not recompute after
        /// each keystroke.
        /// </summary>
        private void numEavesHeight_Leave(object sender, EventArgs e)
        {
            UpdateAdjustDialog();
        }

        /// <summary>
        /// The checkbox changes what m_creaseAtOpp returns, so the adjustment and the drawing are
        /// run again.
        /// </summary>
        private void chkChangeOpposite_CheckedChanged(object sender, EventArgs e)
        {
            UpdateAdjustDialog();
        }

        private void AdjustEavesHeightDialog_Load(object sender, System.EventArgs e)
        {
            // Only the crease at index 0 may also change the opposite section.
            if (m_creaseIndex != 0)
                chkChangeOpposite.Enabled = false;

            // Without an inferior purlin, the two modes that work on it are disabled.
            if (m_creaseAt.InfPurlin == null)
            {
                optChangeSuppHeight.Enabled = false;
                optAdjustInfPur.Enabled = false;
            }
            ShowControls();
            // After the target-height constructor, an update has already run in that constructor.
            if (m_initEavesHeight)
                UpdateAdjustDialog();
        }
        #endregion
    }
}
