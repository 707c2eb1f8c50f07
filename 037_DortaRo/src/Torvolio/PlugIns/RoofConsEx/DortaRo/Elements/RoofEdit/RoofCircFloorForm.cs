/*
 * Shows a dialog for a circular roof outline and keeps a working copy of the roof shape
 * properties. It is built from a centre point p1 and a point p2: p2 sets the start angle and,
 * through its distance to p1, the radius. UpdateDialogData(false) fills the editors from these
 * points and from the copy's inferior purlin and default crease. Each editor change goes through
 * DataChanged, which writes the values back into the copy and rebuilds the RoofPoly polygon from
 * the angle, segment count and diameter. The caller reads the results through Props and RoofPoly.
 */
using System;

using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using FenviVan.MelvaTix.Elements.Roof;

using Torvolio.CyGUI.Base;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.RoofConsEx.DortaRo.Elements.RoofEdit {
    public class RoofCircFloorForm : CyDialog { 

        #region "Wir brauchen"

        /// <summary>
        /// A clone of the properties passed to the constructor, so edits never reach the caller's
        /// object directly.
        /// </summary>
        private RoofShapeProperties props;
        /// <summary>
        /// p1 is the circle centre, and p2 gives the start direction and the radius.
        /// </summary>
        private Torvolio.CyMath.Vector3 p1, p2;

        #endregion

        /// <summary>
        /// Returns the edited clone, not the object passed to the constructor.
        /// </summary>
        public FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties Props
        {
            get {
                return props;
            }
        }

        /// <summary>
        /// Always the same Poly3 instance; RecalcPoints clears and refills it in place.
        /// </summary>
        public Torvolio.CyMath.Geo3D.Poly3 RoofPoly
        {
            get {
                return this.roofPoly;
            }
        }

        private Torvolio.CyMath.Geo3D.Poly3 roofPoly = new Torvolio.CyMath.Geo3D.Poly3();

        #region "Dialog einbinden"

        public RoofCircFloorForm(FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties props,
            Torvolio.CyMath.Vector3 p1, Torvolio.CyMath.Vector3 p2)
        {
            // The editors must exist before UpdateDialogData fills them, and they must be filled
            // before RecalcPoints reads them.
            InitializeComponent();            

            // our own copy for the `Apply´ button
            this.props = props.Clone() as FenviVan.MelvaTix.Elements.Roof.RoofShapeProperties;
            this.p1 = p1;
            this.p2 = p2;

            UpdateDialogData(false);

            RecalcPoints();
        }

        protected override Torvolio.CyGUI.Base.UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // The flag guards against re-entry: if setting an editor value raises ValueChanged,
            // the call from DataChanged returns AlreadyUpdating.
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.AlreadyUpdating;
            }
            UpdateDialogDataResult result;
            
            updatingDialogData = true;

            // Both directions read and write this inferior purlin of the copy's default section.
            Torvolio.CaltaRa.Elements.Roof.TemplatePurlin purl =
                this.props.DefaultSection.InferiorPurlin;

            if (!updateDialogData)
            {
                // init dialog with default values

                // startAngle
                //      -3.14159265358979....3.14159265358979
                //      atan2 is returning -pi....+pi
                Vector3 k = this.p2 - this.p1;
                // Example: with p1 (0,0) and p2 (0,-1), atan2 gives -pi/2, which becomes 3pi/2.
                // Values between -0.001 and 0 stay as they are.
                double a = Util.Atan2(k.y, k.x);
                if (a < -0.001 /* avoid 0 <-> 2 * pi glitches */)
                {
                    a += 2.0 * Math.PI;
                }
                this.numStartAngle.Value = a;

                // count segments
                this.numCountSegments.Value = 6.0;

                // diameter
                this.numDiameter.Value = this.p1.GetDistanceTo(this.p2) * 2.0;                

                // supportHeight
                this.numSupportHeight.Value = purl.SuppHeight;

                // groundMeasure
                this.numGroundMeasure.Value = purl.GroundDist;

                // roofOverhang
                if (purl.ParentCrease != null)
                {
                    // When there is no parent crease, the overhang editor keeps the value set in
                    // the designer.
                    this.numRoofOverhang.Value = purl.ParentCrease.Overhang;
                }

                // infPurlinHeight
                this.numInfPurlinHeight.Value = purl.Size.y;

                // infPurlinWidth
                this.numInfPurlinWidth.Value = purl.Size.x;

                // roofGradient
                this.numRoofGradient.Value = this.props.DefaultCrease.Pitch;

                result = UpdateDialogDataResult.Updated;
            }
            else
            {
                // write back dialog data:

                purl.SuppHeight = this.numSupportHeight.Value;
                // Only purlin, overhang and pitch values are written back; the start angle,
                // segment count, diameter and wall checkbox only affect the polygon.
                purl.GroundDist = this.numGroundMeasure.Value;
                if (purl.ParentCrease != null)
                {
                    purl.ParentCrease.Overhang = this.numRoofOverhang.Value;
                }

                // Size.y holds the purlin height and Size.x the width, matching the order used
                // when the editors are filled.
                purl.Size.y = this.numInfPurlinHeight.Value;
                purl.Size.x = this.numInfPurlinWidth.Value;

                this.props.DefaultCrease.Pitch = this.numRoofGradient.Value;
                // Runs after the pitch and purlin values are stored, so it works on the new
                // values.
                this.props.DefaultSection.CalcCreases();

                result = UpdateDialogDataResult.Applied;
            }

            updatingDialogData = false;
            return result;
        }

        #endregion        

        #region "Erzeugung neuer Elemente beim Start"        

        /// <summary>
        /// Every editor and the wall checkbox raise this handler: it notifies the base dialog,
        /// writes the values back, then rebuilds the polygon.
        /// </summary>
        private void DataChanged(object sender, EventArgs e)
        {
            base.OnDialogChanged(sender, e);
            this.UpdateDialogData(true);
            RecalcPoints();
        }

        /// <summary>
        /// Calculate the points for the display window
        /// </summary>
        private void RecalcPoints()
        {
            // Clearing first makes each call replace the outline rather than add to it.
            roofPoly.Points.Clear();

            // init the points on the circle
            double a = this.numStartAngle.Value;
            double cd = this.numCountSegments.Value;
            double r = this.numDiameter.Value / 2.0;
            // Example: 6 segments, diameter 10 and start angle 0 give ar = pi/3 and r = 5, so
            // there are six points 60 degrees apart at distance 5 from p1. The segment editor is
            // set to 3..24 and the diameter to at least 0.5.
            double ar = 2.0 * Math.PI / cd;
            for(int vi = 0; vi < cd; vi++)
            {
                double wi = a + vi * ar;
                
                // Every point gets z = 0 whatever the height of p1.
                roofPoly.Points.Add(new Torvolio.CyMath.Vector3(
                    this.p1.x + r * Torvolio.CyMath.Util.Cos(wi),
                    this.p1.y + r * Torvolio.CyMath.Util.Sin(wi),
                    0.0));
            }
        }
        #endregion

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param> 
        protected override void Dispose( bool disposing )
        {
            // The designer container is disposed only on an explicit Dispose, not from a
            // finalizer.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #endregion

        #region Generated Code

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label lblStartAngle;
        private NumericEditor numStartAngle;
        private System.Windows.Forms.Label lblCountSegments;
        private NumericEditor numCountSegments;
        private System.Windows.Forms.Label lblDiameter;
        private NumericEditor numDiameter;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Label lblRoofOverhang;
        private NumericEditor numRoofOverhang;
        private System.Windows.Forms.Label lblRoofGradient;
        private NumericEditor numRoofGradient;
        private System.Windows.Forms.Label lblInfPurlinHeight;
        private NumericEditor numInfPurlinHeight;
        private System.Windows.Forms.Label lblInfPurlinWidth;
        private NumericEditor numInfPurlinWidth;
        private System.Windows.Forms.Label lblGroundMeasure;
        private NumericEditor numGroundMeasure;
        private System.Windows.Forms.Label lblSupportHeight;
        private NumericEditor numSupportHeight;
        private System.Windows.Forms.GroupBox groupBox3;
        /// <summary>
        /// Public, so code outside the dialog can read the wall option.
        /// </summary>
        public Infragistics.Win.UltraWinEditors.UltraCheckEditor chkWithWalls;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoofCircFloorForm));
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lblStartAngle = new System.Windows.Forms.Label();
            this.numStartAngle = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblCountSegments = new System.Windows.Forms.Label();
            this.numCountSegments = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDiameter = new System.Windows.Forms.Label();
            this.numDiameter = new Torvolio.CyGUI.Controls.NumericEditor();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.lblRoofOverhang = new System.Windows.Forms.Label();
            this.numRoofOverhang = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRoofGradient = new System.Windows.Forms.Label();
            this.numRoofGradient = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblInfPurlinHeight = new System.Windows.Forms.Label();
            this.numInfPurlinHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblInfPurlinWidth = new System.Windows.Forms.Label();
            this.numInfPurlinWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblGroundMeasure = new System.Windows.Forms.Label();
            this.numGroundMeasure = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSupportHeight = new System.Windows.Forms.Label();
            this.numSupportHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.chkWithWalls = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numStartAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCountSegments)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDiameter)).BeginInit();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofOverhang)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofGradient)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numInfPurlinHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numInfPurlinWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numGroundMeasure)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSupportHeight)).BeginInit();
            this.groupBox3.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lblStartAngle);
            this.groupBox1.Controls.Add(this.numStartAngle);
            this.groupBox1.Controls.Add(this.lblCountSegments);
            this.groupBox1.Controls.Add(this.numCountSegments);
            this.groupBox1.Controls.Add(this.lblDiameter);
            this.groupBox1.Controls.Add(this.numDiameter);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // lblStartAngle
            // 
            resources.ApplyResources(this.lblStartAngle, "lblStartAngle");
            this.lblStartAngle.Name = "lblStartAngle";
            // 
            // numStartAngle
            // 
            this.numStartAngle.BackColor = System.Drawing.Color.Transparent;
            this.numStartAngle.DecimalPlaces = -4;
            this.numStartAngle.LabelWidth = 40;
            resources.ApplyResources(this.numStartAngle, "numStartAngle");
            this.numStartAngle.MaxValue = 9999;
            this.numStartAngle.MinValue = -9999;
            this.numStartAngle.Name = "numStartAngle";
            this.numStartAngle.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
            this.numStartAngle.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblCountSegments
            // 
            resources.ApplyResources(this.lblCountSegments, "lblCountSegments");
            this.lblCountSegments.Name = "lblCountSegments";
            // 
            // numCountSegments
            // 
            this.numCountSegments.BackColor = System.Drawing.Color.Transparent;
            this.numCountSegments.DecimalPlaces = 0;
            this.numCountSegments.LabelWidth = 40;
            resources.ApplyResources(this.numCountSegments, "numCountSegments");
            this.numCountSegments.MaxValue = 24;
            this.numCountSegments.MinValue = 3;
            this.numCountSegments.Name = "numCountSegments";
            this.numCountSegments.Value = 6;
            this.numCountSegments.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Integer;
            this.numCountSegments.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblDiameter
            // 
            resources.ApplyResources(this.lblDiameter, "lblDiameter");
            this.lblDiameter.Name = "lblDiameter";
            // 
            // numDiameter
            // 
            this.numDiameter.BackColor = System.Drawing.Color.Transparent;
            this.numDiameter.DecimalPlaces = -4;
            this.numDiameter.LabelWidth = 40;
            resources.ApplyResources(this.numDiameter, "numDiameter");
            this.numDiameter.MaxValue = 999;
            this.numDiameter.MinValue = 0.5;
            this.numDiameter.Name = "numDiameter";
            this.numDiameter.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDiameter.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.lblRoofOverhang);
            this.groupBox2.Controls.Add(this.numRoofOverhang);
            this.groupBox2.Controls.Add(this.lblRoofGradient);
            this.groupBox2.Controls.Add(this.numRoofGradient);
            this.groupBox2.Controls.Add(this.lblInfPurlinHeight);
            this.groupBox2.Controls.Add(this.numInfPurlinHeight);
            this.groupBox2.Controls.Add(this.lblInfPurlinWidth);
            this.groupBox2.Controls.Add(this.numInfPurlinWidth);
            this.groupBox2.Controls.Add(this.lblGroundMeasure);
            this.groupBox2.Controls.Add(this.numGroundMeasure);
            this.groupBox2.Controls.Add(this.lblSupportHeight);
            this.groupBox2.Controls.Add(this.numSupportHeight);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // lblRoofOverhang
            // 
            resources.ApplyResources(this.lblRoofOverhang, "lblRoofOverhang");
            this.lblRoofOverhang.Name = "lblRoofOverhang";
            // 
            // numRoofOverhang
            // 
            this.numRoofOverhang.BackColor = System.Drawing.Color.Transparent;
            this.numRoofOverhang.DecimalPlaces = -4;
            this.numRoofOverhang.LabelWidth = 40;
            resources.ApplyResources(this.numRoofOverhang, "numRoofOverhang");
            this.numRoofOverhang.MaxValue = 9999;
            this.numRoofOverhang.MinValue =  -9999;
            this.numRoofOverhang.Name = "numRoofOverhang";
            this.numRoofOverhang.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numRoofOverhang.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblRoofGradient
            // 
            resources.ApplyResources(this.lblRoofGradient, "lblRoofGradient");
            this.lblRoofGradient.Name = "lblRoofGradient";
            // 
            // numRoofGradient
            // 
            this.numRoofGradient.BackColor = System.Drawing.Color.Transparent;
            this.numRoofGradient.DecimalPlaces = -4;
            this.numRoofGradient.LabelWidth = 40;
            resources.ApplyResources(this.numRoofGradient, "numRoofGradient");
            this.numRoofGradient.MaxValue = 9999;
            this.numRoofGradient.MinValue = -9999;
            this.numRoofGradient.Name = "numRoofGradient";
            this.numRoofGradient.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Angle;
            this.numRoofGradient.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblInfPurlinHeight
            // 
            resources.ApplyResources(this.lblInfPurlinHeight, "lblInfPurlinHeight");
            this.lblInfPurlinHeight.Name = "lblInfPurlinHeight";
            // 
            // numInfPurlinHeight
            // 
            this.numInfPurlinHeight.BackColor = System.Drawing.Color.Transparent;
            this.numInfPurlinHeight.DecimalPlaces = -4;
            this.numInfPurlinHeight.LabelWidth = 40;
            resources.ApplyResources(this.numInfPurlinHeight, "numInfPurlinHeight");
            this.numInfPurlinHeight.MaxValue = 9999;
            this.numInfPurlinHeight.MinValue = 0.001;
            this.numInfPurlinHeight.Name = "numInfPurlinHeight";
            this.numInfPurlinHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numInfPurlinHeight.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblInfPurlinWidth
            // 
            resources.ApplyResources(this.lblInfPurlinWidth, "lblInfPurlinWidth");
            this.lblInfPurlinWidth.Name = "lblInfPurlinWidth";
            // 
            // numInfPurlinWidth
            // 
            this.numInfPurlinWidth.BackColor = System.Drawing.Color.Transparent;
            this.numInfPurlinWidth.DecimalPlaces = -4;
            this.numInfPurlinWidth.LabelWidth = 40;
            resources.ApplyResources(this.numInfPurlinWidth, "numInfPurlinWidth");
            this.numInfPurlinWidth.MaxValue = 9999;
            this.numInfPurlinWidth.MinValue = 0.001;
            this.numInfPurlinWidth.Name = "numInfPurlinWidth";
            this.numInfPurlinWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numInfPurlinWidth.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblGroundMeasure
            // 
            resources.ApplyResources(this.lblGroundMeasure, "lblGroundMeasure");
            this.lblGroundMeasure.Name = "lblGroundMeasure";
            // 
            // numGroundMeasure
            // 
            this.numGroundMeasure.BackColor = System.Drawing.Color.Transparent;
            this.numGroundMeasure.DecimalPlaces = -4;
            this.numGroundMeasure.LabelWidth = 40;            
            resources.ApplyResources(this.numGroundMeasure, "numGroundMeasure");
            this.numGroundMeasure.MaxValue = 9999;
            this.numGroundMeasure.MinValue = 0.001;
            this.numGroundMeasure.Name = "numGroundMeasure";
            this.numGroundMeasure.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numGroundMeasure.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // lblSupportHeight
            // 
            resources.ApplyResources(this.lblSupportHeight, "lblSupportHeight");
            this.lblSupportHeight.Name = "lblSupportHeight";
            // 
            // numSupportHeight
            // 
            this.numSupportHeight.BackColor = System.Drawing.Color.Transparent;
            this.numSupportHeight.DecimalPlaces = -4;
            this.numSupportHeight.LabelWidth = 40;
            resources.ApplyResources(this.numSupportHeight, "numSupportHeight");
            this.numSupportHeight.MaxValue = 9999;
            this.numSupportHeight.MinValue = -9999;
            this.numSupportHeight.Name = "numSupportHeight";
            this.numSupportHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numSupportHeight.ValueChanged += new System.EventHandler(this.DataChanged);
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.chkWithWalls);
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // chkWithWalls
            // 
            resources.ApplyResources(this.chkWithWalls, "chkWithWalls");
            this.chkWithWalls.Name = "chkWithWalls";
            this.chkWithWalls.CheckedChanged += new System.EventHandler(this.DataChanged);
            // 
            // RoofCircFloorForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox2);
            this.Name = "RoofCircFloorForm";
            this.Controls.SetChildIndex(this.groupBox2, 0);
            this.Controls.SetChildIndex(this.groupBox3, 0);
            this.Controls.SetChildIndex(this.groupBox1, 0);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numStartAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCountSegments)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDiameter)).EndInit();
            this.groupBox2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numRoofOverhang)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRoofGradient)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numInfPurlinHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numInfPurlinWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numGroundMeasure)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSupportHeight)).EndInit();
            this.groupBox3.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
