/*
 * Declares the child controls of LayoutPropertiesControl and builds them. Layout and texts are
 * applied from the class's resources, and each button, selector, editor and the preview are
 * connected to handlers in the other part of the class. The layer width editor is limited to
 * lengths from 0.001 to 10.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Layer
{
	partial class LayoutPropertiesControl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.GroupBox grpLayout;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.Button btnDown;
		private System.Windows.Forms.Button btnUp;
		private System.Windows.Forms.Button btnNewBottom;
		private System.Windows.Forms.Button btnNewTop;
		private System.Windows.Forms.GroupBox grpCurrentLayer;
		private System.Windows.Forms.ComboBox cboLayer;
		private System.Windows.Forms.CheckBox chkLoadBearing;
		private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
		private Torvolio.CaltaRa.Materials.AECMaterialSelector acmsMaterial;
		private Torvolio.CyGUI.Controls.NumericEditor numWidth;
		private System.Windows.Forms.Label lblLineProperties;
		private System.Windows.Forms.Label lblMaterialSelector;
		private System.Windows.Forms.Label lblWidth;
		private System.Windows.Forms.Label lblLayer;
		private Torvolio.CaltaRa.Controls.Layer.LayoutPreview layoutPreview;
		private Torvolio.CyGUI.Controls.CatalogFileSelector catalogLayoutSelector;
		private System.Windows.Forms.Button btnSaveLayer;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			// components starts null and InitializeComponent never assigns it. The null check
			// keeps Dispose from failing in that case, so only the base disposal runs.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LayoutPropertiesControl));
			this.grpLayout = new System.Windows.Forms.GroupBox();
			this.btnSaveLayer = new System.Windows.Forms.Button();
			this.catalogLayoutSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnDown = new System.Windows.Forms.Button();
			this.btnUp = new System.Windows.Forms.Button();
			this.btnNewBottom = new System.Windows.Forms.Button();
			this.btnNewTop = new System.Windows.Forms.Button();
			this.grpCurrentLayer = new System.Windows.Forms.GroupBox();
			this.cboLayer = new System.Windows.Forms.ComboBox();
			this.chkLoadBearing = new System.Windows.Forms.CheckBox();
			this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.acmsMaterial = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblLineProperties = new System.Windows.Forms.Label();
			this.lblMaterialSelector = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.lblLayer = new System.Windows.Forms.Label();
			this.layoutPreview = new Torvolio.CaltaRa.Controls.Layer.LayoutPreview();
			this.grpLayout.SuspendLayout();
			this.grpCurrentLayer.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.acmsMaterial)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.layoutPreview)).BeginInit();
			this.SuspendLayout();
			// 
			// grpLayout
			// 
			resources.ApplyResources(this.grpLayout, "grpLayout");
			this.grpLayout.Controls.Add(this.btnSaveLayer);
			this.grpLayout.Controls.Add(this.catalogLayoutSelector);
			this.grpLayout.Controls.Add(this.btnDelete);
			this.grpLayout.Controls.Add(this.btnDown);
			this.grpLayout.Controls.Add(this.btnUp);
			this.grpLayout.Controls.Add(this.btnNewBottom);
			this.grpLayout.Controls.Add(this.btnNewTop);
			this.grpLayout.Name = "grpLayout";
			this.grpLayout.TabStop = false;
			// 
			// btnSaveLayer
			// 
			resources.ApplyResources(this.btnSaveLayer, "btnSaveLayer");
			this.btnSaveLayer.Name = "btnSaveLayer";
			this.btnSaveLayer.Click += new System.EventHandler(this.btnSaveLayer_Click);
			// 
			// catalogLayoutSelector
			// 
			resources.ApplyResources(this.catalogLayoutSelector, "catalogLayoutSelector");
			this.catalogLayoutSelector.DisplayFilter = null;
			this.catalogLayoutSelector.Name = "catalogLayoutSelector";
			this.catalogLayoutSelector.SplitButton = false;
			this.catalogLayoutSelector.UseVisualStyleBackColor = true;
			this.catalogLayoutSelector.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.catalogLayoutSelector_FileChanged);
			// 
			// btnDelete
			// 
			resources.ApplyResources(this.btnDelete, "btnDelete");
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_UltraClick);
			// 
			// btnDown
			// 
			resources.ApplyResources(this.btnDown, "btnDown");
			this.btnDown.Name = "btnDown";
			this.btnDown.Click += new System.EventHandler(this.btnDown_UltraClick);
			// 
			// btnUp
			// 
			resources.ApplyResources(this.btnUp, "btnUp");
			this.btnUp.Name = "btnUp";
			this.btnUp.Click += new System.EventHandler(this.btnUp_UltraClick);
			// 
			// btnNewBottom
			// 
			resources.ApplyResources(this.btnNewBottom, "btnNewBottom");
			this.btnNewBottom.Name = "btnNewBottom";
			this.btnNewBottom.Click += new System.EventHandler(this.btnNewBottom_UltraClick);
			// 
			// btnNewTop
			// 
			resources.ApplyResources(this.btnNewTop, "btnNewTop");
			this.btnNewTop.Name = "btnNewTop";
			this.btnNewTop.Click += new System.EventHandler(this.btnNewTop_UltraClick);
			// 
			// grpCurrentLayer
			// 
			resources.ApplyResources(this.grpCurrentLayer, "grpCurrentLayer");
			this.grpCurrentLayer.Controls.Add(this.cboLayer);
			this.grpCurrentLayer.Controls.Add(this.chkLoadBearing);
			this.grpCurrentLayer.Controls.Add(this.prvLineProperties);
			this.grpCurrentLayer.Controls.Add(this.acmsMaterial);
			this.grpCurrentLayer.Controls.Add(this.numWidth);
			this.grpCurrentLayer.Controls.Add(this.lblLineProperties);
			this.grpCurrentLayer.Controls.Add(this.lblMaterialSelector);
			this.grpCurrentLayer.Controls.Add(this.lblWidth);
			this.grpCurrentLayer.Controls.Add(this.lblLayer);
			this.grpCurrentLayer.Name = "grpCurrentLayer";
			this.grpCurrentLayer.TabStop = false;
			// 
			// cboLayer
			// 
			resources.ApplyResources(this.cboLayer, "cboLayer");
			this.cboLayer.FormattingEnabled = true;
			this.cboLayer.Name = "cboLayer";
			this.cboLayer.SelectedIndexChanged += new System.EventHandler(this.cboLayer_SelectedIndexChanged);
			this.cboLayer.TextChanged += new System.EventHandler(this.cboLayer_TextChange);
			// 
			// chkLoadBearing
			// 
			resources.ApplyResources(this.chkLoadBearing, "chkLoadBearing");
			this.chkLoadBearing.Name = "chkLoadBearing";
			this.chkLoadBearing.UseVisualStyleBackColor = true;
			this.chkLoadBearing.CheckedChanged += new System.EventHandler(this.validElement_UltraValueChanged);
			// 
			// prvLineProperties
			// 
			resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
			this.prvLineProperties.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			this.prvLineProperties.Name = "prvLineProperties";
			this.prvLineProperties.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.prvLineProperties_PropertiesChanged);
			// 
			// acmsMaterial
			// 
			this.acmsMaterial.DynamicList = false;
			resources.ApplyResources(this.acmsMaterial, "aecMaterialSelector");
			this.acmsMaterial.Name = "aecMaterialSelector";
			this.acmsMaterial.MaterialChanged += new System.EventHandler(this.selMaterial_MaterialChanged);
			// 
			// numWidth
			// 
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			this.numWidth.MaxValue = 10d;
			this.numWidth.MinValue = 0.001;
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			this.numWidth.ValueChanged += new System.EventHandler(this.validElement_UltraValueChanged);
			// 
			// lblLineProperties
			// 
			resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
			this.lblLineProperties.Name = "lblLineProperties";
			// 
			// lblMaterialSelector
			// 
			resources.ApplyResources(this.lblMaterialSelector, "lblMaterialSelector");
			this.lblMaterialSelector.Name = "lblMaterialSelector";
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// lblLayer
			// 
			resources.ApplyResources(this.lblLayer, "lblLayer");
			this.lblLayer.Name = "lblLayer";
			// 
			// layoutPreview
			// 
			this.layoutPreview.AllowZoom = false;
			this.layoutPreview.BackColor = System.Drawing.Color.White;
			this.layoutPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.layoutPreview.Cursor = System.Windows.Forms.Cursors.Hand;
			this.layoutPreview.DisablePainting = false;
			this.layoutPreview.HideLineWidth = false;
			resources.ApplyResources(this.layoutPreview, "layoutPreview");
			this.layoutPreview.Name = "layoutPreview";
			this.layoutPreview.LayerSelected += new System.EventHandler(this.layoutPreview_LayerSelected);
			// 
			// LayoutPropertiesControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpLayout);
			this.Controls.Add(this.grpCurrentLayer);
			this.Controls.Add(this.layoutPreview);
			this.Name = "LayoutPropertiesControl";
			this.grpLayout.ResumeLayout(false);
			this.grpCurrentLayer.ResumeLayout(false);
			this.grpCurrentLayer.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.acmsMaterial)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.layoutPreview)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
