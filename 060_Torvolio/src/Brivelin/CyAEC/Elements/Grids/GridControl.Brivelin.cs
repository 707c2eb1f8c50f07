/*
 * Designer part of GridControl: builds a row-settings group with height and distance editors and a
 * column-settings group with width, distance, distribution and alignment options, and wires every
 * editor's ValueChanged to dataChanged.
 */
namespace Brivelin.CyAEC.Elements.Grids
{
	partial class GridControl
	{
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Verwendete Ressourcen bereinigen.
		/// </summary>
		/// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// Item order in both option sets matters. GridControl reads optFixedHeight index 1 as
		/// AverageGridY and casts optAlignmentX's index to GridAlignment, so reordering the items
		/// changes the stored values.
		/// </summary>
		private void InitializeComponent()
		{
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
			this.optAlignmentX = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.lblElementHeight = new System.Windows.Forms.Label();
			this.numElementHeight = new Brivelin.CyGUI.Controls.NumericEditor();
			this.label1 = new System.Windows.Forms.Label();
			this.lblElementWidth = new System.Windows.Forms.Label();
			this.numElementWidth = new Brivelin.CyGUI.Controls.NumericEditor();
			this.lblDistanceX = new System.Windows.Forms.Label();
			this.numDistanceY = new Brivelin.CyGUI.Controls.NumericEditor();
			this.numDistanceX = new Brivelin.CyGUI.Controls.NumericEditor();
			this.grpRowSettings = new System.Windows.Forms.GroupBox();
			this.grpColumnSettings = new System.Windows.Forms.GroupBox();
			this.optFixedHeight = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			((System.ComponentModel.ISupportInitialize)(this.optAlignmentX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).BeginInit();
			this.grpRowSettings.SuspendLayout();
			this.grpColumnSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.optFixedHeight)).BeginInit();
			this.SuspendLayout();
			// 
			// optAlignmentX
			// 
			this.optAlignmentX.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem1.DataValue = "Default Item";
			valueListItem1.DisplayText = "mittig";
			valueListItem2.DataValue = "ValueListItem1";
			valueListItem2.DisplayText = "links";
			valueListItem3.DataValue = "ValueListItem2";
			valueListItem3.DisplayText = "rechts";
			this.optAlignmentX.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3});
			this.optAlignmentX.Location = new System.Drawing.Point(32, 107);
			this.optAlignmentX.Name = "optAlignmentX";
			this.optAlignmentX.Size = new System.Drawing.Size(116, 47);
			this.optAlignmentX.TabIndex = 14;
			this.optAlignmentX.ValueChanged += new System.EventHandler(this.dataChanged);
			// 
			// lblElementHeight
			// 
			this.lblElementHeight.AutoSize = true;
			this.lblElementHeight.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblElementHeight.Location = new System.Drawing.Point(15, 26);
			this.lblElementHeight.Name = "lblElementHeight";
			this.lblElementHeight.Size = new System.Drawing.Size(65, 13);
			this.lblElementHeight.TabIndex = 7;
			this.lblElementHeight.Text = "Reihenhöhe";
			// 
			// numElementHeight
			// 
			this.numElementHeight.BackColor = System.Drawing.Color.Transparent;
			this.numElementHeight.LabelWidth = 24;
			this.numElementHeight.Location = new System.Drawing.Point(90, 23);
			this.numElementHeight.Name = "numElementHeight";
			this.numElementHeight.Size = new System.Drawing.Size(92, 21);
			this.numElementHeight.TabIndex = 8;
			this.numElementHeight.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
			this.numElementHeight.ValueChanged += new System.EventHandler(this.dataChanged);
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.label1.Location = new System.Drawing.Point(13, 50);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(49, 13);
			this.label1.TabIndex = 6;
			this.label1.Text = "Abstand ";
			// 
			// lblElementWidth
			// 
			this.lblElementWidth.AutoSize = true;
			this.lblElementWidth.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblElementWidth.Location = new System.Drawing.Point(13, 27);
			this.lblElementWidth.Name = "lblElementWidth";
			this.lblElementWidth.Size = new System.Drawing.Size(71, 13);
			this.lblElementWidth.TabIndex = 4;
			this.lblElementWidth.Text = "Elementbreite";
			// 
			// numElementWidth
			// 
			this.numElementWidth.BackColor = System.Drawing.Color.Transparent;
			this.numElementWidth.LabelWidth = 24;
			this.numElementWidth.Location = new System.Drawing.Point(90, 24);
			this.numElementWidth.Name = "numElementWidth";
			this.numElementWidth.Size = new System.Drawing.Size(92, 21);
			this.numElementWidth.TabIndex = 5;
			this.numElementWidth.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
			this.numElementWidth.ValueChanged += new System.EventHandler(this.dataChanged);
			// 
			// lblDistanceX
			// 
			this.lblDistanceX.AutoSize = true;
			this.lblDistanceX.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblDistanceX.Location = new System.Drawing.Point(15, 50);
			this.lblDistanceX.Name = "lblDistanceX";
			this.lblDistanceX.Size = new System.Drawing.Size(46, 13);
			this.lblDistanceX.TabIndex = 0;
			this.lblDistanceX.Text = "Abstand";
			// 
			// numDistanceY
			// 
			this.numDistanceY.BackColor = System.Drawing.Color.Transparent;
			this.numDistanceY.LabelWidth = 24;
			this.numDistanceY.Location = new System.Drawing.Point(90, 47);
			this.numDistanceY.MaxValue = 1000D;
			this.numDistanceY.Name = "numDistanceY";
			this.numDistanceY.Size = new System.Drawing.Size(92, 21);
			this.numDistanceY.TabIndex = 3;
			this.numDistanceY.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
			this.numDistanceY.ValueChanged += new System.EventHandler(this.dataChanged);
			// 
			// numDistanceX
			// 
			this.numDistanceX.BackColor = System.Drawing.Color.Transparent;
			this.numDistanceX.LabelWidth = 24;
			this.numDistanceX.Location = new System.Drawing.Point(90, 47);
			this.numDistanceX.MaxValue = 1000D;
			this.numDistanceX.Name = "numDistanceX";
			this.numDistanceX.Size = new System.Drawing.Size(92, 21);
			this.numDistanceX.TabIndex = 1;
			this.numDistanceX.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
			this.numDistanceX.ValueChanged += new System.EventHandler(this.dataChanged);
			// 
			// grpRowSettings
			// 
			this.grpRowSettings.Controls.Add(this.lblElementHeight);
			this.grpRowSettings.Controls.Add(this.numElementHeight);
			this.grpRowSettings.Controls.Add(this.lblDistanceX);
			this.grpRowSettings.Controls.Add(this.numDistanceX);
			this.grpRowSettings.Location = new System.Drawing.Point(3, 3);
			this.grpRowSettings.Name = "grpRowSettings";
			this.grpRowSettings.Size = new System.Drawing.Size(201, 158);
			this.grpRowSettings.TabIndex = 19;
			this.grpRowSettings.TabStop = false;
			this.grpRowSettings.Text = "Reiheneinstellungen";
			// 
			// grpColumnSettings
			// 
			this.grpColumnSettings.Controls.Add(this.optFixedHeight);
			this.grpColumnSettings.Controls.Add(this.lblElementWidth);
			this.grpColumnSettings.Controls.Add(this.numElementWidth);
			this.grpColumnSettings.Controls.Add(this.optAlignmentX);
			this.grpColumnSettings.Controls.Add(this.label1);
			this.grpColumnSettings.Controls.Add(this.numDistanceY);
			this.grpColumnSettings.Location = new System.Drawing.Point(206, 3);
			this.grpColumnSettings.Name = "grpColumnSettings";
			this.grpColumnSettings.Size = new System.Drawing.Size(201, 158);
			this.grpColumnSettings.TabIndex = 20;
			this.grpColumnSettings.TabStop = false;
			this.grpColumnSettings.Text = "Spalteneinstellungen";
			// 
			// optFixedHeight
			// 
			this.optFixedHeight.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem4.DataValue = "ValueListItem1";
			valueListItem4.DisplayText = "feste Spaltenbreite";
			valueListItem5.DataValue = "Default Item";
			valueListItem5.DisplayText = "gleichmäßig verteilen";
			this.optFixedHeight.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem4,
            valueListItem5});
			this.optFixedHeight.Location = new System.Drawing.Point(16, 74);
			this.optFixedHeight.Name = "optFixedHeight";
			this.optFixedHeight.Size = new System.Drawing.Size(143, 28);
			this.optFixedHeight.TabIndex = 15;
			this.optFixedHeight.ValueChanged += new System.EventHandler(this.dataChanged);
			// 
			// GridControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpColumnSettings);
			this.Controls.Add(this.grpRowSettings);
			this.Name = "GridControl";
			this.Size = new System.Drawing.Size(413, 164);
			((System.ComponentModel.ISupportInitialize)(this.optAlignmentX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numElementWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceX)).EndInit();
			this.grpRowSettings.ResumeLayout(false);
			this.grpRowSettings.PerformLayout();
			this.grpColumnSettings.ResumeLayout(false);
			this.grpColumnSettings.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.optFixedHeight)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion

		private Infragistics.Win.UltraWinEditors.UltraOptionSet optAlignmentX;
		private System.Windows.Forms.Label lblElementHeight;
		private Brivelin.CyGUI.Controls.NumericEditor numElementHeight;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label lblElementWidth;
		private Brivelin.CyGUI.Controls.NumericEditor numElementWidth;
		private System.Windows.Forms.Label lblDistanceX;
		private Brivelin.CyGUI.Controls.NumericEditor numDistanceY;
		private Brivelin.CyGUI.Controls.NumericEditor numDistanceX;
		private System.Windows.Forms.GroupBox grpColumnSettings;
		private System.Windows.Forms.GroupBox grpRowSettings;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optFixedHeight;
	}
}
