/*
 * Designer half of the standing-seam cladding page: creates and nests its controls as the
 * corrugated-sheet page does, minus the segment count and total width editors. It hooks Load to
 * Input_Load, which places the height and segment width editors on the sketch.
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
    partial class StandingSeamCladdingPage
    {
        private IContainer components = null;
        private CheckBox cbWithStandingSeamCladding;
        private TextBox txtLettering;
        private Label label1;
        private UltraGroupBox boxHightEdges;
        private NumericEditor numHightLedges;
        private Label lbHightLedges;
        private NumericEditor numSegmentWidth;
        private Label lbLedgesWidthTop;
        private SketchStatic sketchStatic1;
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        private GroupBox boxStandingSeamElement;
        private GroupBox boxMaterial;
        private AECMaterialSelector selMatCladding;
        private TextureTransformSelector selTexCladding;
        private Label lblGladding;
        private CheckBox chkFreezeMat;


        /// <summary>
        /// Each BeginInit and SuspendLayout above is matched by an EndInit or ResumeLayout at the
        /// end, so the settings in between apply as one batch.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StandingSeamCladdingPage));
            cbWithStandingSeamCladding = new CheckBox();
            txtLettering = new TextBox();
            label1 = new Label();
            boxHightEdges = new UltraGroupBox();
            sketchStatic1 = new SketchStatic();
            numSegmentWidth = new NumericEditor();
            lbLedgesWidthTop = new Label();
            numHightLedges = new NumericEditor();
            lbHightLedges = new Label();
            boxStandingSeamElement = new GroupBox();
            boxMaterial = new GroupBox();
            chkFreezeMat = new CheckBox();
            selMatCladding = new AECMaterialSelector();
            selTexCladding = new TextureTransformSelector();
            lblGladding = new Label();
            ((ISupportInitialize)this.boxHightEdges).BeginInit();
            this.boxHightEdges.SuspendLayout();
            ((ISupportInitialize)this.sketchStatic1).BeginInit();
            ((ISupportInitialize)this.numSegmentWidth).BeginInit();
            ((ISupportInitialize)this.numHightLedges).BeginInit();
            this.boxStandingSeamElement.SuspendLayout();
            this.boxMaterial.SuspendLayout();
            ((ISupportInitialize)this.selMatCladding).BeginInit();
            ((ISupportInitialize)this).BeginInit();
            SuspendLayout();
            // 
            // cbWithStandingSeamCladding
            // 
            resources.ApplyResources(cbWithStandingSeamCladding, "cbWithStandingSeamCladding");
            cbWithStandingSeamCladding.Name = "cbWithStandingSeamCladding";
            cbWithStandingSeamCladding.UseVisualStyleBackColor = true;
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
            boxHightEdges.Controls.Add(numSegmentWidth);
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
            // numSegmentWidth
            // 
            numSegmentWidth.BackColor = System.Drawing.Color.Transparent;
            numSegmentWidth.LabelWidth = 24;
            resources.ApplyResources(numSegmentWidth, "numSegmentWidth");
            numSegmentWidth.Name = "numSegmentWidth";
            numSegmentWidth.ValueType = NumericValueType.LENGTH;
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
            // boxStandingSeamElement
            // 
            boxStandingSeamElement.Controls.Add(boxMaterial);
            boxStandingSeamElement.Controls.Add(label1);
            boxStandingSeamElement.Controls.Add(boxHightEdges);
            boxStandingSeamElement.Controls.Add(txtLettering);
            resources.ApplyResources(boxStandingSeamElement, "boxStandingSeamElement");
            boxStandingSeamElement.Name = "boxStandingSeamElement";
            boxStandingSeamElement.TabStop = false;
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
            // StandingSeamCladdingPage
            // 
            resources.ApplyResources(this, "$this");
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(boxStandingSeamElement);
            Controls.Add(cbWithStandingSeamCladding);
            Name = "StandingSeamCladdingPage";
            Load += new EventHandler(Input_Load);
            ((ISupportInitialize)this.boxHightEdges).EndInit();
            this.boxHightEdges.ResumeLayout(false);
            this.boxHightEdges.PerformLayout();
            ((ISupportInitialize)this.sketchStatic1).EndInit();
            ((ISupportInitialize)this.numSegmentWidth).EndInit();
            ((ISupportInitialize)this.numHightLedges).EndInit();
            this.boxStandingSeamElement.ResumeLayout(false);
            this.boxStandingSeamElement.PerformLayout();
            this.boxMaterial.ResumeLayout(false);
            ((ISupportInitialize)this.selMatCladding).EndInit();
            ((ISupportInitialize)this).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
