/*
 * Builds the profile editor form as a split container whose second panel holds a four-tab control.
 * The first tab carries a sketch, a text box, three buttons and a length editor for the width. The
 * second tab holds the segment-count editor, a sketch and the table for the middle part. The third
 * and fourth tabs each pair a coordinate table with a sketch. When the form loads, only the middle
 * table receives coordinates; the other two keep the null Coords the designer gives them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.UltraWinTabControl;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyGUI;

namespace Torvolio.PlugIns.RoofConsEx.MetalCladding
{
	partial class TrapezoidaleProfileEditor : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private UltraTabControl tabProfileData;
		private UltraTabSharedControlsPage ultraTabSharedControlsPage1;
		private UltraTabPageControl ultraTabPageControl1;
		private UltraTabPageControl ultraTabPageControl2;
		private UltraTabPageControl ultraTabPageControl3;
		private CoordinateTableCrtl coordinateTableCrtlMiddle;
		private Label lbWidth;
		private TextBox textBox1;
		private Button btSave;
		private Button btNew;
		private Button btRead;
		private Label label1;
		private NumericEditor numWidth;
		private Label lbCntSegments;
		private SketchStatic sketchStatic1;
		private UltraTabPageControl ultraTabPageControl4;
		private SketchStatic sketchStatic2;
		private Label label2;
		private NumericEditor numCntSegs;
		private SketchStatic sketchStatic3;
		private SketchStatic sketchStatic4;
		private CoordinateTableCrtl coordinateTableCrtl1;
		private CoordinateTableCrtl coordinateTableCrtl2;
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && ( components != null ) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TrapezoidaleProfileEditor));
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab3 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab4 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			this.ultraTabPageControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.sketchStatic1 = new Torvolio.CyGUI.Sketches.SketchStatic();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.btSave = new System.Windows.Forms.Button();
			this.btNew = new System.Windows.Forms.Button();
			this.btRead = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lbWidth = new System.Windows.Forms.Label();
			this.ultraTabPageControl2 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.lbCntSegments = new System.Windows.Forms.Label();
			this.numCntSegs = new Torvolio.CyGUI.Controls.NumericEditor();
			this.sketchStatic2 = new Torvolio.CyGUI.Sketches.SketchStatic();
			this.ultraTabPageControl3 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.coordinateTableCrtl1 = new Torvolio.PlugIns.RoofConsEx.MetalCladding.CoordinateTableCrtl();
			this.sketchStatic3 = new Torvolio.CyGUI.Sketches.SketchStatic();
			this.ultraTabPageControl4 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.coordinateTableCrtl2 = new Torvolio.PlugIns.RoofConsEx.MetalCladding.CoordinateTableCrtl();
			this.sketchStatic4 = new Torvolio.CyGUI.Sketches.SketchStatic();
			this.coordinateTableCrtlMiddle = new Torvolio.PlugIns.RoofConsEx.MetalCladding.CoordinateTableCrtl();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.tabProfileData = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
			this.ultraTabSharedControlsPage1 = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
			this.ultraTabPageControl1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			this.ultraTabPageControl2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numCntSegs)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic2)).BeginInit();
			this.ultraTabPageControl3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic3)).BeginInit();
			this.ultraTabPageControl4.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic4)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.tabProfileData)).BeginInit();
			this.tabProfileData.SuspendLayout();
			this.SuspendLayout();
			// 
			// ultraTabPageControl1
			// 
			this.ultraTabPageControl1.Controls.Add(this.sketchStatic1);
			this.ultraTabPageControl1.Controls.Add(this.textBox1);
			this.ultraTabPageControl1.Controls.Add(this.btSave);
			this.ultraTabPageControl1.Controls.Add(this.btNew);
			this.ultraTabPageControl1.Controls.Add(this.btRead);
			this.ultraTabPageControl1.Controls.Add(this.label1);
			this.ultraTabPageControl1.Controls.Add(this.numWidth);
			this.ultraTabPageControl1.Controls.Add(this.lbWidth);
			resources.ApplyResources(this.ultraTabPageControl1, "ultraTabPageControl1");
			this.ultraTabPageControl1.Name = "ultraTabPageControl1";
			// 
			// sketchStatic1
			// 
			resources.ApplyResources(this.sketchStatic1, "sketchStatic1");
			this.sketchStatic1.BackColor = System.Drawing.Color.White;
			this.sketchStatic1.Name = "sketchStatic1";
			this.sketchStatic1.TabStop = false;
			// 
			// textBox1
			// 
			resources.ApplyResources(this.textBox1, "textBox1");
			this.textBox1.Name = "textBox1";
			// 
			// btSave
			// 
			resources.ApplyResources(this.btSave, "btSave");
			this.btSave.Name = "btSave";
			this.btSave.UseVisualStyleBackColor = true;
			// 
			// btNew
			// 
			resources.ApplyResources(this.btNew, "btNew");
			this.btNew.Name = "btNew";
			this.btNew.UseVisualStyleBackColor = true;
			// 
			// btRead
			// 
			resources.ApplyResources(this.btRead, "btRead");
			this.btRead.Name = "btRead";
			this.btRead.UseVisualStyleBackColor = true;
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			this.numWidth.LabelWidth = 24;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lbWidth
			// 
			resources.ApplyResources(this.lbWidth, "lbWidth");
			this.lbWidth.Name = "lbWidth";
			// 
			// ultraTabPageControl2
			// 
			this.ultraTabPageControl2.Controls.Add(this.lbCntSegments);
			this.ultraTabPageControl2.Controls.Add(this.numCntSegs);
			this.ultraTabPageControl2.Controls.Add(this.sketchStatic2);
			this.ultraTabPageControl2.Controls.Add(this.coordinateTableCrtlMiddle);
			resources.ApplyResources(this.ultraTabPageControl2, "ultraTabPageControl2");
			this.ultraTabPageControl2.Name = "ultraTabPageControl2";
			// 
			// lbCntSegments
			// 
			resources.ApplyResources(this.lbCntSegments, "lbCntSegments");
			this.lbCntSegments.Name = "lbCntSegments";
			// 
			// numCntSegs
			// 
			this.numCntSegs.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numCntSegs, "numCntSegs");
			this.numCntSegs.Name = "numCntSegs";
			// 
			// sketchStatic2
			// 
			resources.ApplyResources(this.sketchStatic2, "sketchStatic2");
			this.sketchStatic2.BackColor = System.Drawing.Color.White;
			this.sketchStatic2.Name = "sketchStatic2";
			this.sketchStatic2.TabStop = false;
			// 
			// ultraTabPageControl3
			// 
			this.ultraTabPageControl3.Controls.Add(this.coordinateTableCrtl1);
			this.ultraTabPageControl3.Controls.Add(this.sketchStatic3);
			resources.ApplyResources(this.ultraTabPageControl3, "ultraTabPageControl3");
			this.ultraTabPageControl3.Name = "ultraTabPageControl3";
			// 
			// coordinateTableCrtl1
			// 
			this.coordinateTableCrtl1.Coords = null;
			resources.ApplyResources(this.coordinateTableCrtl1, "coordinateTableCrtl1");
			this.coordinateTableCrtl1.Name = "coordinateTableCrtl1";
			// 
			// sketchStatic3
			// 
			resources.ApplyResources(this.sketchStatic3, "sketchStatic3");
			this.sketchStatic3.BackColor = System.Drawing.Color.White;
			this.sketchStatic3.Name = "sketchStatic3";
			this.sketchStatic3.TabStop = false;
			// 
			// ultraTabPageControl4
			// 
			this.ultraTabPageControl4.Controls.Add(this.coordinateTableCrtl2);
			this.ultraTabPageControl4.Controls.Add(this.sketchStatic4);
			resources.ApplyResources(this.ultraTabPageControl4, "ultraTabPageControl4");
			this.ultraTabPageControl4.Name = "ultraTabPageControl4";
			// 
			// coordinateTableCrtl2
			// 
			this.coordinateTableCrtl2.Coords = null;
			resources.ApplyResources(this.coordinateTableCrtl2, "coordinateTableCrtl2");
			this.coordinateTableCrtl2.Name = "coordinateTableCrtl2";
			// 
			// sketchStatic4
			// 
			resources.ApplyResources(this.sketchStatic4, "sketchStatic4");
			this.sketchStatic4.BackColor = System.Drawing.Color.White;
			this.sketchStatic4.Name = "sketchStatic4";
			this.sketchStatic4.TabStop = false;
			// 
			// coordinateTableCrtlMiddle
			// 
			this.coordinateTableCrtlMiddle.Coords = null;
			resources.ApplyResources(this.coordinateTableCrtlMiddle, "coordinateTableCrtlMiddle");
			this.coordinateTableCrtlMiddle.Name = "coordinateTableCrtlMiddle";
			// 
			// splitContainer1
			// 
			resources.ApplyResources(this.splitContainer1, "splitContainer1");
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.tabProfileData);
			// 
			// tabProfileData
			// 
			this.tabProfileData.Controls.Add(this.ultraTabSharedControlsPage1);
			this.tabProfileData.Controls.Add(this.ultraTabPageControl1);
			this.tabProfileData.Controls.Add(this.ultraTabPageControl2);
			this.tabProfileData.Controls.Add(this.ultraTabPageControl3);
			this.tabProfileData.Controls.Add(this.ultraTabPageControl4);
			resources.ApplyResources(this.tabProfileData, "tabProfileData");
			this.tabProfileData.Name = "tabProfileData";
			this.tabProfileData.SharedControlsPage = this.ultraTabSharedControlsPage1;
			ultraTab1.TabPage = this.ultraTabPageControl1;
			resources.ApplyResources(ultraTab1, "ultraTab1");
			ultraTab1.ForceApplyResources = "";
			ultraTab2.TabPage = this.ultraTabPageControl2;
			resources.ApplyResources(ultraTab2, "ultraTab2");
			ultraTab2.ForceApplyResources = "";
			ultraTab3.TabPage = this.ultraTabPageControl3;
			resources.ApplyResources(ultraTab3, "ultraTab3");
			ultraTab3.ForceApplyResources = "";
			ultraTab4.TabPage = this.ultraTabPageControl4;
			resources.ApplyResources(ultraTab4, "ultraTab4");
			ultraTab4.ForceApplyResources = "";
			this.tabProfileData.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
            ultraTab1,
            ultraTab2,
            ultraTab3,
            ultraTab4});
			this.tabProfileData.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007;
			// 
			// ultraTabSharedControlsPage1
			// 
			resources.ApplyResources(this.ultraTabSharedControlsPage1, "ultraTabSharedControlsPage1");
			this.ultraTabSharedControlsPage1.Name = "ultraTabSharedControlsPage1";
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.splitContainer1);
			this.Name = "TrapezoidaleProfileEditor";
			this.Load += new System.EventHandler(this.TrapezoidaleProfileEditor_Load);
			this.ultraTabPageControl1.ResumeLayout(false);
			this.ultraTabPageControl1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			this.ultraTabPageControl2.ResumeLayout(false);
			this.ultraTabPageControl2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numCntSegs)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic2)).EndInit();
			this.ultraTabPageControl3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic3)).EndInit();
			this.ultraTabPageControl4.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic4)).EndInit();
			this.splitContainer1.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
			this.splitContainer1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.tabProfileData)).EndInit();
			this.tabProfileData.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion

		/// <summary>
		/// Hands the table a new list; the table keeps that same reference and writes cell edits
		/// and row deletions straight into it.
		/// </summary>
		private void TrapezoidaleProfileEditor_Load( object sender, EventArgs e )
		{
			List<Vector2> c = new List<Vector2>();
			c.Add( new Vector2( 0, 0.0 ) );
			c.Add( new Vector2( 0.001, 0.01 ) );
			c.Add( new Vector2( 0.005, 0.015 ) );
			c.Add( new Vector2( 12323, 0.1234567 ) );
			// Setting Coords rebuilds the grid at once, one row per point, numbered 1 to 4.
			this.coordinateTableCrtlMiddle.Coords = c;
		}
	}
}
