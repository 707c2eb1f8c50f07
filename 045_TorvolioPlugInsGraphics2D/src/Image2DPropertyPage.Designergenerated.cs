/*
 * Builds the image property page's controls: a fill group holding fill and line previews plus a
 * white panel whose Paint handler draws the shape, and a dimensions group with width and height
 * editors, an aspect-ratio checkbox and keep-width/keep-height radio buttons wired to change
 * handlers.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyMath;
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace Torvolio.PlugIns.Graphics2D
{
	public partial class Image2DPropertyPage
	{
		#region windows components
		private System.Windows.Forms.GroupBox grpFillProps;
		/// <summary>
		/// Repainted by OnPreviewPanelPaint, which draws the shape inset about ten pixels using
		/// both previews' properties.
		/// </summary>
		private System.Windows.Forms.Panel previewPanel;
		private Torvolio.CyCore.Graphics2D.FillPropertiesPreview prvFillProperties;
		private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
		private System.Windows.Forms.Label lblFilling;
		private System.Windows.Forms.Label lblBorder;
		private System.Windows.Forms.GroupBox grpDimensions;
		private System.Windows.Forms.Label lblHeight;
		/// <summary>
		/// Accepts decimals from 0.001 to 10000, as numWidth does.
		/// </summary>
		private Torvolio.CyGUI.Controls.NumericEditor numHeight;
		private Torvolio.CyGUI.Controls.NumericEditor numWidth;
		private System.Windows.Forms.Label lblWidth;
		/// <summary>
		/// Kept opposite to optKeepHeight by the two CheckedChanged handlers; both buttons are
		/// enabled only while the data's KeepAspectRatio is true.
		/// </summary>
		private System.Windows.Forms.RadioButton optKeepWidth;
		private System.Windows.Forms.CheckBox chkKeepAspectRatio;
		private System.Windows.Forms.RadioButton optKeepHeight;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private readonly System.ComponentModel.Container components;
		#endregion // windows components

		#region Vom Designer generierter Code
		// <summary> 
		// Required method for Designer support - do not modify 
		// the contents of this method with the code editor.
		// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Image2DPropertyPage));
			this.grpFillProps = new System.Windows.Forms.GroupBox();
			this.previewPanel = new System.Windows.Forms.Panel();
			this.prvFillProperties = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
			this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.lblFilling = new System.Windows.Forms.Label();
			this.lblBorder = new System.Windows.Forms.Label();
			this.grpDimensions = new System.Windows.Forms.GroupBox();
			this.optKeepHeight = new System.Windows.Forms.RadioButton();
			this.optKeepWidth = new System.Windows.Forms.RadioButton();
			this.chkKeepAspectRatio = new System.Windows.Forms.CheckBox();
			this.lblHeight = new System.Windows.Forms.Label();
			this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblWidth = new System.Windows.Forms.Label();
			this.grpFillProps.SuspendLayout();
			this.grpDimensions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpFillProps
			// 
			this.grpFillProps.Controls.Add(this.previewPanel);
			this.grpFillProps.Controls.Add(this.prvFillProperties);
			this.grpFillProps.Controls.Add(this.prvLineProperties);
			this.grpFillProps.Controls.Add(this.lblFilling);
			this.grpFillProps.Controls.Add(this.lblBorder);
			resources.ApplyResources(this.grpFillProps, "grpFillProps");
			this.grpFillProps.Name = "grpFillProps";
			this.grpFillProps.TabStop = false;
			// 
			// previewPanel
			// 
			this.previewPanel.BackColor = System.Drawing.Color.White;
			this.previewPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources(this.previewPanel, "previewPanel");
			this.previewPanel.Name = "previewPanel";
			this.previewPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.OnPreviewPanelPaint);
			// 
			// prvFillProperties
			// 
			this.prvFillProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			this.prvFillProperties.FillProperties = null;
			resources.ApplyResources(this.prvFillProperties, "prvFillProperties");
			this.prvFillProperties.Name = "prvFillProperties";
			// 
			// prvLineProperties
			// 
			this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
			this.prvLineProperties.Name = "prvLineProperties";
			// 
			// lblFilling
			// 
			resources.ApplyResources(this.lblFilling, "lblFilling");
			this.lblFilling.Name = "lblFilling";
			// 
			// lblBorder
			// 
			resources.ApplyResources(this.lblBorder, "lblBorder");
			this.lblBorder.Name = "lblBorder";
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add(this.optKeepHeight);
			this.grpDimensions.Controls.Add(this.optKeepWidth);
			this.grpDimensions.Controls.Add(this.chkKeepAspectRatio);
			this.grpDimensions.Controls.Add(this.lblHeight);
			this.grpDimensions.Controls.Add(this.numHeight);
			this.grpDimensions.Controls.Add(this.numWidth);
			this.grpDimensions.Controls.Add(this.lblWidth);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name = "grpDimensions";
			this.grpDimensions.TabStop = false;
			// 
			// optKeepHeight
			// 
			resources.ApplyResources(this.optKeepHeight, "optKeepHeight");
			this.optKeepHeight.Name = "optKeepHeight";
			this.optKeepHeight.TabStop = true;
			this.optKeepHeight.UseVisualStyleBackColor = true;
			this.optKeepHeight.CheckedChanged += new System.EventHandler(this.OnKeepHeightCheckChanged);
			// 
			// optKeepWidth
			// 
			resources.ApplyResources(this.optKeepWidth, "optKeepWidth");
			this.optKeepWidth.Name = "optKeepWidth";
			this.optKeepWidth.TabStop = true;
			this.optKeepWidth.UseVisualStyleBackColor = true;
			this.optKeepWidth.CheckedChanged += new System.EventHandler(this.OnKeepWidthCheckChanged);
			// 
			// chkKeepAspectRatio
			// 
			resources.ApplyResources(this.chkKeepAspectRatio, "chkKeepAspectRatio");
			this.chkKeepAspectRatio.Name = "chkKeepAspectRatio";
			this.chkKeepAspectRatio.UseVisualStyleBackColor = true;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MaxValue = 10000D;
			this.numHeight.MinValue = 0.001D;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.MaxValue = 10000D;
			this.numWidth.MinValue = 0.001D;
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Decimal;
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// Image2DPropertyPage
			// 
			this.Controls.Add(this.grpDimensions);
			this.Controls.Add(this.grpFillProps);
			this.Name = "Image2DPropertyPage";
			resources.ApplyResources(this, "$this");
			this.grpFillProps.ResumeLayout(false);
			this.grpDimensions.ResumeLayout(false);
			this.grpDimensions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
