/*
 * Designer half of the corrugated-sheet cladding page: creates the controls, applies their
 * localized layout from the resource manager and nests them, with the enable checkbox directly on
 * the page and the other controls inside group boxes. It also hooks the page's Load event to
 * Input_Load, which places the two ledge editors on the sketch.
 */
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConsEx.Pages
{
    partial class CorrugatedSheetCladdingPage
    {
        private IContainer components = null;
        private CheckBox cbWithCorrugatedSheetCladding;
        private TextBox txtLettering;
        private Label label1;
        private NumericEditor numWidth;
        private Label lbWidth;
        private UltraGroupBox boxHightEdges;
        private NumericEditor numHightLedges;
        private Label lbHightLedges;
        private NumericEditor numWidthTop;
        private Label lbLedgesWidthTop;
        private SketchStatic sketchStatic1;
        private NumericEditor numCntLedges;
        private Label label2;
        private GroupBox boxTrapezoidaleElement;
        private GroupBox boxMaterial;
        private AECMaterialSelector selMatCladding;
        private TextureTransformSelector selTexCladding;
        private Label lblGladding;
        private CheckBox chkFreezeMat;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Init and layout are suspended for the page and its containers first and resumed at the
        /// end, so the property settings in between take effect as one batch.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(CorrugatedSheetCladdingPage));
            cbWithCorrugatedSheetCladding = new CheckBox();
            txtLettering = new TextBox();
            label1 = new Label();
            boxHightEdges = new UltraGroupBox();
            sketchStatic1 = new SketchStatic();
            numWidthTop = new NumericEditor();
            lbLedgesWidthTop = new Label();
            numHightLedges = new NumericEditor();
            lbHightLedges = new Label();
            numCntLedges = new NumericEditor();
            label2 = new Label();
            numWidth = new NumericEditor();
            lbWidth = new Label();
            boxTrapezoidaleElement = new GroupBox();
            boxMaterial = new GroupBox();
            chkFreezeMat = new CheckBox();
            selMatCladding = new AECMaterialSelector();
            selTexCladding = new TextureTransformSelector();
            lblGladding = new Label();
            ((ISupportInitialize)this.numWidth).BeginInit();
            ((ISupportInitialize)this.boxHightEdges).BeginInit();
            this.boxHightEdges.SuspendLayout();
            ((ISupportInitialize)this.sketchStatic1).BeginInit();
            ((ISupportInitialize)this.numWidthTop).BeginInit();
            ((ISupportInitialize)this.numHightLedges).BeginInit();
            ((ISupportInitialize)this.numCntLedges).BeginInit();
            this.boxTrapezoidaleElement.SuspendLayout();
            this.boxMaterial.SuspendLayout();
            ((ISupportInitialize)this.selMatCladding).BeginInit();
            ((ISupportInitialize)this).BeginInit();
            SuspendLayout();
            // 
            // cbWithCorrugatedSheetCladding
            // 
            resources.ApplyResources(cbWithCorrugatedSheetCladding, "cbWithCorrugatedSheetCladding");
            cbWithCorrugatedSheetCladding.Name = "cbWithCorrugatedSheetCladding";
            cbWithCorrugatedSheetCladding.UseVisualStyleBackColor = true;
            // 
            // txtLettering
            // 
            resources.ApplyResources(txtLettering, "txtLettering");
            txtLettering.Name = "txtLettering";
            // 
            // label1
            // 
            resources.ApplyResources(label1, "label1");
            label1.Name = "label1";
            // 
            // boxHightEdges
            // 
            boxHightEdges.Controls.Add(sketchStatic1);
            boxHightEdges.Controls.Add(numWidthTop);
            boxHightEdges.Controls.Add(lbLedgesWidthTop);
            boxHightEdges.Controls.Add(numHightLedges);
            boxHightEdges.Controls.Add(lbHightLedges);
            resources.ApplyResources(boxHightEdges, "boxHightEdges");
            boxHightEdges.Name = "boxHightEdges";
            // 
            // sketchStatic1
            // 
            sketchStatic1.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(sketchStatic1, "sketchStatic1");
            sketchStatic1.Name = "sketchStatic1";
            sketchStatic1.TabStop = false;
            // 
            // numWidthTop
            // 
            numWidthTop.BackColor = System.Drawing.Color.Transparent;
            numWidthTop.LabelWidth = 24;
            resources.ApplyResources(numWidthTop, "numWidthTop");
            numWidthTop.Name = "numWidthTop";
            numWidthTop.ValueType = NumericValueType.LENGTH;
            // 
            // lbLedgesWidthTop
            // 
            resources.ApplyResources(lbLedgesWidthTop, "lbLedgesWidthTop");
            lbLedgesWidthTop.Name = "lbLedgesWidthTop";
            // 
            // numHightLedges
            // 
            numHightLedges.BackColor = System.Drawing.Color.Transparent;
            numHightLedges.LabelWidth = 24;
            resources.ApplyResources(numHightLedges, "numHightLedges");
            numHightLedges.Name = "numHightLedges";
            numHightLedges.ValueType = NumericValueType.LENGTH;
            // 
            // lbHightLedges
            // 
            resources.ApplyResources(lbHightLedges, "lbHightLedges");
            lbHightLedges.Name = "lbHightLedges";
            // 
            // numCntLedges
            // 
            numCntLedges.BackColor = System.Drawing.Color.Transparent;
            numCntLedges.LabelWidth = 24;
            resources.ApplyResources(numCntLedges, "numCntLedges");
            numCntLedges.MaxValue = 50D;
            numCntLedges.MinValue = 1D;
            numCntLedges.Name = "numCntLedges";
            // 
            // label2
            // 
            resources.ApplyResources(label2, "label2");
            label2.Name = "label2";
            // 
            // numWidth
            // 
            numWidth.BackColor = System.Drawing.Color.Transparent;
            numWidth.Editable = false;
            numWidth.LabelWidth = 24;
            resources.ApplyResources(numWidth, "numWidth");
            numWidth.Name = "numWidth";
            numWidth.ValueType = NumericValueType.LENGTH;
            // 
            // lbWidth
            // 
            resources.ApplyResources(lbWidth, "lbWidth");
            lbWidth.Name = "lbWidth";
            // 
            // boxTrapezoidaleElement
            // 
            boxTrapezoidaleElement.Controls.Add(boxMaterial);
            boxTrapezoidaleElement.Controls.Add(label1);
            boxTrapezoidaleElement.Controls.Add(numCntLedges);
            boxTrapezoidaleElement.Controls.Add(lbWidth);
            boxTrapezoidaleElement.Controls.Add(label2);
            boxTrapezoidaleElement.Controls.Add(numWidth);
            boxTrapezoidaleElement.Controls.Add(boxHightEdges);
            boxTrapezoidaleElement.Controls.Add(txtLettering);
            resources.ApplyResources(boxTrapezoidaleElement, "boxTrapezoidaleElement");
            boxTrapezoidaleElement.Name = "boxTrapezoidaleElement";
            boxTrapezoidaleElement.TabStop = false;
            // 
            // boxMaterial
            // 
            boxMaterial.Controls.Add(chkFreezeMat);
            boxMaterial.Controls.Add(selMatCladding);
            boxMaterial.Controls.Add(selTexCladding);
            boxMaterial.Controls.Add(lblGladding);
            resources.ApplyResources(boxMaterial, "boxMaterial");
            boxMaterial.Name = "boxMaterial";
            boxMaterial.TabStop = false;
            // 
            // chkFreezeMat
            // 
            resources.ApplyResources(chkFreezeMat, "chkFreezeMat");
            chkFreezeMat.Name = "chkFreezeMat";
            chkFreezeMat.UseVisualStyleBackColor = true;
            // 
            // selMatCladding
            // 
            resources.ApplyResources(selMatCladding, "selMatCladding");
            selMatCladding.Name = "selMatCladding";
            // 
            // selTexCladding
            // 
            resources.ApplyResources(selTexCladding, "selTexCladding");
            selTexCladding.Name = "selTexCladding";
            selTexCladding.TextureTransform = null;
            // 
            // lblGladding
            // 
            resources.ApplyResources(lblGladding, "lblGladding");
            lblGladding.Name = "lblGladding";
            // 
            // CorrugatedSheetCladdingPage
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(boxTrapezoidaleElement);
            Controls.Add(cbWithCorrugatedSheetCladding);
            Name = "CorrugatedSheetCladdingPage";
            Load += new EventHandler(Input_Load);
            ((ISupportInitialize)this.numWidth).EndInit();
            ((ISupportInitialize)this.boxHightEdges).EndInit();
            this.boxHightEdges.ResumeLayout(false);
            this.boxHightEdges.PerformLayout();
            ((ISupportInitialize)this.sketchStatic1).EndInit();
            ((ISupportInitialize)this.numWidthTop).EndInit();
            ((ISupportInitialize)this.numHightLedges).EndInit();
            ((ISupportInitialize)this.numCntLedges).EndInit();
            this.boxTrapezoidaleElement.ResumeLayout(false);
            this.boxTrapezoidaleElement.PerformLayout();
            this.boxMaterial.ResumeLayout(false);
            ((ISupportInitialize)this.selMatCladding).EndInit();
            ((ISupportInitialize)this).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
