/*
 * Edits the trapezoidal-profile cladding of a roof's default crease in a dialog page. Activating
 * the page calls UpdateDialogData(false), which copies the crease's cladding values into the
 * editors. A call with true writes the editors back, makes trapezoid the roof's cladding type and
 * copies the result to every crease in all roof sections. The shared updatingDialogData flag makes
 * any call that arrives while a pass is running return NoChange. After each pass the limits of the
 * width editors are reset, and on Load four editors are placed on the sketch.
 */
using Torvolio.CyGUI.Base;
using System;
using Torvolio.CyGUI.Controls;
using CyAEC = Torvolio.CaltaRa;

namespace Torvolio.PlugIns.RoofConsEx.Pages
{
    public class TrapezProfileCladdingPage : CyUserDialogPage
    {
        public TrapezProfileCladdingPage()
        {
            InitializeComponent();
        }

        public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
        {
            base.OnPageActivated(sender, psea);
            // Passing false fills the controls from the data, so the page shows the current values
            // each time it is shown.
            UpdateDialogData(false);
        }

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.CheckBox cbWithTrapezProfileCladding;
        private System.Windows.Forms.TextBox txtLettering;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Read-only editor showing a derived total, segment count times segment width.
        /// </summary>
        private CyGUI.Controls.NumericEditor numWidth;
        private System.Windows.Forms.Label lbWidth;
        private Infragistics.Win.Misc.UltraGroupBox boxHightEdges;
        private CyGUI.Controls.NumericEditor numHightLedges;
        private System.Windows.Forms.Label lbHightLedges;
        private CyGUI.Controls.NumericEditor numSegWidth;
        private System.Windows.Forms.Label lbSegWidth;
        private CyGUI.Controls.NumericEditor numWidthTop;
        private System.Windows.Forms.Label lbLedgesWidthTop;
        private CyGUI.Sketches.SketchStatic sketchStatic1;
        private CyGUI.Controls.NumericEditor numCntLedges;
        private System.Windows.Forms.Label label2;
        private CyGUI.Controls.NumericEditor numWidthLower;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.GroupBox boxTrapezoidaleElement;
        private System.Windows.Forms.GroupBox boxMaterial;
        private CyAEC.Materials.AECMaterialSelector selMatCladding;
        private CyCore.Graphics3D.TextureTransformSelector selTexCladding;
        private System.Windows.Forms.Label lblGladding;
        private System.Windows.Forms.CheckBox chkFreezeMat;
        private System.Windows.Forms.Label lbRep2D;
        private CyGUI.Drawing.LinePropertiesPreview prvLineProps;
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            try
            {
                // Data is cast to a different type here than in UpdateDialogData; if the cast
                // fails or the list is empty, the selectors are left as they are.
                var data = Data as CyAEC.Elements.Roof.RoofStyleBaseProperties;
                if (data != null && data.Materials.Count > 0)
                {
                    // Setting the flag while the selectors are filled makes any UpdateDialogData
                    // call triggered by them return at once.
                    updatingDialogData = true;

                    // The same slot is used for both the material list and the texture transform
                    // list.
                    int indexItem = 13;
                    selMatCladding.InitializeSelection(data.Materials, indexItem);
                    selTexCladding.TextureTransform = data.TextureTransformList[indexItem];

                    updatingDialogData = false;
                }
            } catch { }

            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            try
            {
                var data = Data as FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties;
                var crease = data.DefaultCrease as FenviVan.MelvaTix.IxreTia.Crease;
                // A null or other-typed Data throws inside the try, and the catch returns
                // NoChange.
                if (crease == null) return UpdateDialogDataResult.NoChange;

                var props = crease.TrapezCladding;
                if (props == null) return UpdateDialogDataResult.NoChange;
                // This guard follows the null checks, so a reentrant call still returns NoChange.
                if (updatingDialogData) return UpdateDialogDataResult.NoChange;
                updatingDialogData = true;

                UpdateDialogDataResult res;
                if (!updateDialogData)
                {
                    this.cbWithTrapezProfileCladding.Checked = props.Create;
                    this.txtLettering.Text = props.Name;
                    this.numCntLedges.Value = props.CntSegments;
                    // Example: 4 segments of width 250 show a total width of 1000.
                    this.numWidth.Value = (props.CntSegments * props.SegmentWidth);
                    this.numHightLedges.Value = props.LedgeHeight;
                    this.numWidthTop.Value = props.LedgeWidthTop;
                    // The lower width adds the slope on both sides, e.g. top 100 and slope 30 give
                    // 160.
                    this.numWidthLower.Value = props.LedgeWidthTop + (2.0 * props.LedgeWidthSlope);
                    this.numSegWidth.Value = (props.SegmentWidth);

                    if (this.prvLineProps.LineProperties == null)
                        this.prvLineProps.LineProperties = new CyGUI.Drawing.LineProperties(props.LineProps);
                    else this.prvLineProps.LineProperties.CopyValuesFrom(props.LineProps);

                    res = UpdateDialogDataResult.DialogData;
                } else
                {
                    var props2 = crease.CorrugatedSheetCladding;
                    var props3 = crease.StandingSeamCladding;

                    props.Create = this.cbWithTrapezProfileCladding.Checked;
                    // Choosing trapezoid switches off the corrugated and standing-seam claddings.
                    // Unchecking resets neither them nor the cladding type.
                    if (props.Create)
                    {
                        data.CladdingProps.CladdingType = CyAEC.Elements.Roof.RoofCladdingType.Trapezprofil;
                        if (props2 != null) props2.Create = false;
                        if (props3 != null) props3.Create = false;
                    }

                    props.Name = this.txtLettering.Text;
                    props.SegmentWidth = (this.numSegWidth.Value);
                    // The cast drops any fraction, e.g. 3.7 becomes 3. The editor is limited to 1
                    // through 50.
                    props.CntSegments = (int)this.numCntLedges.Value;
                    props.LedgeHeight = this.numHightLedges.Value;
                    props.LedgeWidthTop = this.numWidthTop.Value;
                    // This inverts the load formula: (160 - 100) / 2 gives back the slope of 30.
                    props.LedgeWidthSlope = (this.numWidthLower.Value - props.LedgeWidthTop) / 2.0;

                    if (this.prvLineProps.LineProperties != null)
                        props.LineProps.CopyValuesFrom(this.prvLineProps.LineProperties);

                    // The copy runs after the edits above are written into props, so every crease
                    // gets the values of this edit.
                    foreach (var section in data.RoofSections)
                        foreach (var b in section.RoofCreases)
                        {
                            // Creases of any other type are skipped.
                            var crease2 = b as FenviVan.MelvaTix.IxreTia.Crease;
                            if (crease2 != null)
                                crease2.TrapezCladding.CopyValues(crease.TrapezCladding);
                        }

                    res = UpdateDialogDataResult.UiData;
                }

                // Assigning only on a change avoids setting Enabled again when it already matches.
                if (boxTrapezoidaleElement.Enabled != props.Create)
                    boxTrapezoidaleElement.Enabled = props.Create;

                // The flag is cleared before the limits are set, so if setting a MaxValue fires a
                // change event that calls back here, the call is not blocked. Any exception above
                // is caught below, where the flag is cleared as well.
                updatingDialogData = false;
                // The lower width may not exceed one segment, e.g. 250. The top width is then
                // capped at the current lower width, e.g. 160.
                numWidthLower.MaxValue = props.SegmentWidth;
                numWidthTop.MaxValue = numWidthLower.Value;
                return res;
            }
            catch { updatingDialogData = false; return UpdateDialogDataResult.NoChange; }
        }

        private void TrapezProfileCladdingPage_Load(object sender, EventArgs e)
        {
            // Each editor is placed at a fixed point on the sketch and labelled with a short text
            // from the resources.
            sketchStatic1.AddControl(this.numHightLedges, new CyMath.Vector2(52, 65), ResourceHelper.GetString("strShortCutHeight"));
            sketchStatic1.AddControl(this.numSegWidth, new CyMath.Vector2(105, 10), ResourceHelper.GetString("strShortCutSegWidth"));
            sketchStatic1.AddControl(this.numWidthTop, new CyMath.Vector2(150, 55), ResourceHelper.GetString("strShortCutUpperWidth"));
            sketchStatic1.AddControl(this.numWidthLower, new CyMath.Vector2(150, 98), ResourceHelper.GetString("strShortCutLowerWidth"));
        }
        /// <summary>
        /// Frees the container of components, then lets the base class dispose the controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Builds the controls and nests them in their group boxes. Text and layout come from the
        /// resources. The count editor is limited to 1 through 50, the total-width editor cannot be
        /// edited, and the only handler hooked here is Load.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resource = new System.ComponentModel.ComponentResourceManager(typeof(TrapezProfileCladdingPage));
            this.cbWithTrapezProfileCladding = new System.Windows.Forms.CheckBox();
            this.txtLettering = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.numWidth = new CyGUI.Controls.NumericEditor();
            this.lbWidth = new System.Windows.Forms.Label();
            this.boxHightEdges = new Infragistics.Win.Misc.UltraGroupBox();
            this.lbRep2D = new System.Windows.Forms.Label();
            this.prvLineProps = new CyGUI.Drawing.LinePropertiesPreview();
            this.numWidthLower = new CyGUI.Controls.NumericEditor();
            this.label3 = new System.Windows.Forms.Label();
            this.sketchStatic1 = new CyGUI.Sketches.SketchStatic();
            this.numSegWidth = new CyGUI.Controls.NumericEditor();
            this.lbSegWidth = new System.Windows.Forms.Label();
            this.numWidthTop = new CyGUI.Controls.NumericEditor();
            this.lbLedgesWidthTop = new System.Windows.Forms.Label();
            this.numHightLedges = new CyGUI.Controls.NumericEditor();
            this.lbHightLedges = new System.Windows.Forms.Label();
            this.numCntLedges = new CyGUI.Controls.NumericEditor();
            this.label2 = new System.Windows.Forms.Label();
            this.boxTrapezoidaleElement = new System.Windows.Forms.GroupBox();
            this.boxMaterial = new System.Windows.Forms.GroupBox();
            this.chkFreezeMat = new System.Windows.Forms.CheckBox();
            this.selMatCladding = new CyAEC.Materials.AECMaterialSelector();
            this.selTexCladding = new CyCore.Graphics3D.TextureTransformSelector();
            this.lblGladding = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.boxHightEdges)).BeginInit();
            this.boxHightEdges.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWidthLower)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketchStatic1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSegWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidthTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHightLedges)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCntLedges)).BeginInit();
            this.boxTrapezoidaleElement.SuspendLayout();
            this.boxMaterial.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.selMatCladding)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // cbWithTrapezProfileCladding
            // 
            resource.ApplyResources(this.cbWithTrapezProfileCladding, "cbWithTrapezProfileCladding");
            this.cbWithTrapezProfileCladding.Name = "cbWithTrapezProfileCladding";
            this.cbWithTrapezProfileCladding.UseVisualStyleBackColor = true;
            // 
            // txtLettering
            // 
            resource.ApplyResources(this.txtLettering, "txtLettering");
            this.txtLettering.Name = "txtLettering";
            // 
            // label1
            // 
            resource.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.Editable = false;
            this.numWidth.LabelWidth = 24;
            resource.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Measurement;
            // 
            // lbWidth
            // 
            resource.ApplyResources(this.lbWidth, "lbWidth");
            this.lbWidth.Name = "lbWidth";
            // 
            // boxHightEdges
            // 
            this.boxHightEdges.Controls.Add(this.lbRep2D);
            this.boxHightEdges.Controls.Add(this.prvLineProps);
            this.boxHightEdges.Controls.Add(this.numWidthLower);
            this.boxHightEdges.Controls.Add(this.label3);
            this.boxHightEdges.Controls.Add(this.sketchStatic1);
            this.boxHightEdges.Controls.Add(this.numSegWidth);
            this.boxHightEdges.Controls.Add(this.lbSegWidth);
            this.boxHightEdges.Controls.Add(this.numWidthTop);
            this.boxHightEdges.Controls.Add(this.lbLedgesWidthTop);
            this.boxHightEdges.Controls.Add(this.numHightLedges);
            this.boxHightEdges.Controls.Add(this.lbHightLedges);
            resource.ApplyResources(this.boxHightEdges, "boxHightEdges");
            this.boxHightEdges.Name = "boxHightEdges";
            // 
            // lbRep2D
            // 
            resource.ApplyResources(this.lbRep2D, "lbRep2D");
            this.lbRep2D.Name = "lbRep2D";
            // 
            // prvLineProps
            // 
            this.prvLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resource.ApplyResources(this.prvLineProps, "prvLineProps");
            this.prvLineProps.Name = "prvLineProps";
            this.prvLineProps.TabStop = false;
            // 
            // numWidthLower
            // 
            this.numWidthLower.BackColor = System.Drawing.Color.Transparent;
            this.numWidthLower.LabelWidth = 24;
            resource.ApplyResources(this.numWidthLower, "numWidthLower");
            this.numWidthLower.Name = "numWidthLower";
            this.numWidthLower.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Measurement;
            // 
            // label3
            // 
            resource.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // sketchStatic1
            // 
            this.sketchStatic1.BackColor = System.Drawing.Color.White;
            resource.ApplyResources(this.sketchStatic1, "sketchStatic1");
            this.sketchStatic1.Name = "sketchStatic1";
            this.sketchStatic1.TabStop = false;
            // 
            // numSegWidth
            // 
            this.numSegWidth.BackColor = System.Drawing.Color.Transparent;
            this.numSegWidth.LabelWidth = 24;
            resource.ApplyResources(this.numSegWidth, "numSegWidth");
            this.numSegWidth.Name = "numSegWidth";
            this.numSegWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Measurement;
            // 
            // lbSegWidth
            // 
            resource.ApplyResources(this.lbSegWidth, "lbSegWidth");
            this.lbSegWidth.Name = "lbSegWidth";
            // 
            // numWidthTop
            // 
            this.numWidthTop.BackColor = System.Drawing.Color.Transparent;
            this.numWidthTop.LabelWidth = 24;
            resource.ApplyResources(this.numWidthTop, "numWidthTop");
            this.numWidthTop.Name = "numWidthTop";
            this.numWidthTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Measurement;
            // 
            // lbLedgesWidthTop
            // 
            resource.ApplyResources(this.lbLedgesWidthTop, "lbLedgesWidthTop");
            this.lbLedgesWidthTop.Name = "lbLedgesWidthTop";
            // 
            // numHightLedges
            // 
            this.numHightLedges.BackColor = System.Drawing.Color.Transparent;
            this.numHightLedges.LabelWidth = 24;
            resource.ApplyResources(this.numHightLedges, "numHightLedges");
            this.numHightLedges.Name = "numHightLedges";
            this.numHightLedges.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Measurement;
            // 
            // lbHightLedges
            // 
            resource.ApplyResources(this.lbHightLedges, "lbHightLedges");
            this.lbHightLedges.Name = "lbHightLedges";
            // 
            // numCntLedges
            // 
            this.numCntLedges.BackColor = System.Drawing.Color.Transparent;
            this.numCntLedges.LabelWidth = 24;
            resource.ApplyResources(this.numCntLedges, "numCntLedges");
            this.numCntLedges.MaxValue = 50;
            this.numCntLedges.MinValue = 1;
            this.numCntLedges.Name = "numCntLedges";
            // 
            // label2
            // 
            resource.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // boxTrapezoidaleElement
            // 
            this.boxTrapezoidaleElement.Controls.Add(this.boxMaterial);
            this.boxTrapezoidaleElement.Controls.Add(this.label1);
            this.boxTrapezoidaleElement.Controls.Add(this.numCntLedges);
            this.boxTrapezoidaleElement.Controls.Add(this.lbWidth);
            this.boxTrapezoidaleElement.Controls.Add(this.label2);
            this.boxTrapezoidaleElement.Controls.Add(this.numWidth);
            this.boxTrapezoidaleElement.Controls.Add(this.boxHightEdges);
            this.boxTrapezoidaleElement.Controls.Add(this.txtLettering);
            resource.ApplyResources(this.boxTrapezoidaleElement, "boxTrapezoidaleElement");
            this.boxTrapezoidaleElement.Name = "boxTrapezoidaleElement";
            this.boxTrapezoidaleElement.TabStop = false;
            // 
            // boxMaterial
            // 
            this.boxMaterial.Controls.Add(this.chkFreezeMat);
            this.boxMaterial.Controls.Add(this.selMatCladding);
            this.boxMaterial.Controls.Add(this.selTexCladding);
            this.boxMaterial.Controls.Add(this.lblGladding);
            resource.ApplyResources(this.boxMaterial, "boxMaterial");
            this.boxMaterial.Name = "boxMaterial";
            this.boxMaterial.TabStop = false;
            // 
            // chkFreezeMat
            // 
            resource.ApplyResources(this.chkFreezeMat, "chkFreezeMat");
            this.chkFreezeMat.Name = "chkFreezeMat";
            this.chkFreezeMat.UseVisualStyleBackColor = true;
            // 
            // selMatCladding
            // 
            resource.ApplyResources(this.selMatCladding, "selMatCladding");
            this.selMatCladding.Name = "selMatCladding";
            // 
            // selTexCladding
            // 
            resource.ApplyResources(this.selTexCladding, "selTexCladding");
            this.selTexCladding.Name = "selTexCladding";
            this.selTexCladding.TextureTransform = null;
            // 
            // lblGladding
            // 
            resource.ApplyResources(this.lblGladding, "lblGladding");
            this.lblGladding.Name = "lblGladding";
            // 
            // TrapezProfileCladdingPage
            // 
            resource.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.boxTrapezoidaleElement);
            this.Controls.Add(this.cbWithTrapezProfileCladding);
            this.Name = "TrapezProfileCladdingPage";
            this.Load += new System.EventHandler(this.TrapezProfileCladdingPage_Load);
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.boxHightEdges)).EndInit();
            this.boxHightEdges.ResumeLayout(false);
            this.boxHightEdges.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numWidthLower)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sketchStatic1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSegWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidthTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHightLedges)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCntLedges)).EndInit();
            this.boxTrapezoidaleElement.ResumeLayout(false);
            this.boxTrapezoidaleElement.PerformLayout();
            this.boxMaterial.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.selMatCladding)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
