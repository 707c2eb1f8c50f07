/*
 * Shows and edits a floor's properties (level, thickness, materials, line and texture settings,
 * cladding and fill options) on a dialog page. Values move between the page's controls and a
 * BaseFloorProperties object in UpdateDialogData, in the direction its flag selects. When the
 * dialog data also holds a BaseLayoutProperties object, the page keeps that layout's thickness in
 * step with the height editor. It also routes the layout's ThicknessChanged event to the floor
 * object. The page can be built in two stages: a cheap pre-initialization that reads only size and
 * text, then PostInitialize to create the controls.
 */
using System;

using Torvolio.CyGUI.Base;


using Torvolio.CyCore.Graphics3D;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Floor;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;

using Torvolio.CyGUI.Drawing;

using Torvolio.CyMath;


namespace Torvolio.PlugIns.ConstructionalParts.Floor
{
	/// <summary>
	/// <b>Object properties dialog page for floor.</b>
	/// </summary>
	public partial class FloorPropertiesPage : CyUserDialogPage
	{
		System.Windows.Forms.GroupBox         grpMaterial;
		Torvolio.CaltaRa.Materials.AECMaterialSelector aecMaterialSelector;
		System.Windows.Forms.GroupBox grpDimensions;
		Torvolio.CyGUI.Controls.NumericEditor edtHeight;
		Torvolio.CyGUI.Controls.NumericEditor edtLevel;
		System.Windows.Forms.Label lblHeight;
		System.Windows.Forms.Label lblLevel;
		private System.ComponentModel.Container components = null;
		System.Windows.Forms.Label lblLineProperties;
		Torvolio.CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
		private System.Windows.Forms.CheckBox chkUseMaterialFillProps;
		private Infragistics.Win.Misc.UltraGroupBox UG_grpSettings;
		private System.Windows.Forms.CheckBox chkCreateInnerCladding;
		/// <summary>
		/// Layout object found among the dialog data objects, or null. It is kept so its
		/// ThicknessChanged handler can be detached again when the page is re-initialized or
		/// disposed.
		/// </summary>
		private Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties _uiLayoutProps;
		private Torvolio.CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;


		/// <summary>
		/// Default constructor.
		/// </summary>
		public FloorPropertiesPage() : this(false)
		{
		}

		/// <summary>
		/// Constructor. 
		/// </summary>
		/// <param name="preInitialize">
		/// If true, then call only the components that come out from resource 
		/// files and that are time-consuming. Use <b>PreSize</b> and
		/// <b>PreText</b> to get the size and text of the dialog 
		/// pages. Call <b>Initialize</b> then.
		/// </param>
		public FloorPropertiesPage(bool preInitialize)
		{
			// In pre-initialized mode only the stored size and caption are read from resources and
			// no controls are created, so the control fields stay null until PostInitialize builds
			// them.
			if(preInitialize)
			{
				preInitialized = true;

				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FloorPropertiesPage));

				preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
				return;
			}

			InitializePage();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}

			base.Dispose(disposing);

			BaseFloorProperties floorProps = base.Data as BaseFloorProperties;
			if (this._uiLayoutProps != null && floorProps!= null)
			{
				// Detaches the floor's handler so the layout object no longer calls into a floor
				// bound to a closed page.
				this._uiLayoutProps.ThicknessChanged -= new ThicknessChangedFunc(floorProps.OnThicknessChanged);
			}
		}

		/// <summary>
		/// Called when the dialog page is shown for the first time
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializePage();
		}

		/// <summary>
		/// Called as a response to the DialogPageShow event.
		/// </summary>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			BaseFloorProperties floorProps = base.Data as BaseFloorProperties;
			if (floorProps != null && floorProps.Materials.Count>0)
			{
				// While the flag is set, UpdateDialogData returns NoError at once, so filling the
				// selector cannot write back into the floor data.
				updatingDialogData = true;
				this.aecMaterialSelector.InitializeSelection(floorProps.Materials, 0);
				updatingDialogData = false;
			}
			if (floorProps!=null) 
			{
				this.prvLineProperties.LineProperties = floorProps.LineProps;
				this.textureTransformSelector.TextureTransform = floorProps.TextureTransform;
			}

			// attach to the layout properties thickness changed event
			if (this._uiLayoutProps != null && floorProps != null)
				this._uiLayoutProps.ThicknessChanged -= new ThicknessChangedFunc(floorProps.OnThicknessChanged);
			// Any earlier subscription is removed before the lookup and the new one is added after
			// it, so showing the page repeatedly never attaches the handler twice.
			this._uiLayoutProps = this.GetLayoutProperties();
			if (this._uiLayoutProps != null && floorProps!= null)
			{
				this._uiLayoutProps.ThicknessChanged += new ThicknessChangedFunc(floorProps.OnThicknessChanged);
			}
			base.OnInitDialogPage (sender, e);
		}

		/// <summary>
		/// Updates dialog page data.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard: setting editor values below raises ValueChanged, and any call back
			// into this method during an update returns NoError instead of copying data again.
			if (this.updatingDialogData)
				return UpdateDialogDataResult.NoError;

			BaseFloorProperties floorProps = base.Data as BaseFloorProperties;
			// A page with no floor data reports ErrorSetData in both directions.
			if (floorProps == null)
				return UpdateDialogDataResult.ErrorSetData;

			this.updatingDialogData = true;

			UpdateDialogDataResult res;
			// True copies the controls into the floor and resizes the layout to the new thickness.
			// False fills the controls from the floor and reports DataUpdated.
			if (updateDialogData)
			{
				floorProps.Level = this.edtLevel.Value;
				floorProps.Thickness = this.edtHeight.Value;
				floorProps.UseMaterialFillProps = this.chkUseMaterialFillProps.Checked;
				floorProps.BuildInternalCladding = this.chkCreateInnerCladding.Checked;

				if (this._uiLayoutProps != null)
					this._uiLayoutProps.AdjustLayout(floorProps.Thickness);
				
				res = UpdateDialogDataResult.Success;
			}
			else
			{
				this.edtLevel.Value = floorProps.Level;
				// The height editor shows the layout's thickness when a layout exists, since that
				// value may differ from the floor's own Thickness.
				if (this._uiLayoutProps != null)
					this.edtHeight.Value = _uiLayoutProps.Thickness;
				else
					this.edtHeight.Value = floorProps.Thickness;
				this.chkCreateInnerCladding.Checked = floorProps.BuildInternalCladding;
				this.chkUseMaterialFillProps.Checked = floorProps.UseMaterialFillProps;
				res = UpdateDialogDataResult.DataUpdated;
			}	
			this.updatingDialogData = false;
			return res;
		}
		
		/// <summary>
		/// Returns the first BaseLayoutProperties among the dialog data objects. It returns null
		/// when the list is null or holds none.
		/// </summary>
		private Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties GetLayoutProperties()
		{
			if (base.Data.DialogDataObjects != null)
			{
				foreach (object obj in base.Data.DialogDataObjects)
				{
					if (obj is Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties)
						return obj as Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties;
				}
			}
			return null;
		}
	
		private void PropertiesChangedHandlerPropsPreview(object sender, PropertiesPreviewEventArgs e)
		{
			base.OnNonVisualParamChanged(sender, e);
		}

		/// <summary>
		/// Resizes the layout on each height change, not only on commit, and then marks the page as
		/// changed.
		/// </summary>
		private void edtHeight_TextChanged(object sender, EventArgs e)
		{
			if (this._uiLayoutProps != null)
				this._uiLayoutProps.AdjustLayout(this.edtHeight.Value);
			base.OnDialogPageChanged(sender, e);
		}
		/// <summary>
		/// Builds the controls and connects their change events: the height also adjusts the
		/// layout, the level is a visual change, the check boxes are non-visual ones.
		/// </summary>
		private void InitializePage()
		{
			this.InitializeComponent();
			this.edtHeight.ValueChanged += new EventHandler(this.edtHeight_TextChanged);
			this.edtLevel.ValueChanged += new EventHandler(this.OnVisualParamChanged);
			this.aecMaterialSelector.MaterialChanged += new EventHandler(this.OnMaterialChanged);
			this.textureTransformSelector.TextureTransformed += new EventHandler(this.OnTextureTransformed);
			this.chkUseMaterialFillProps.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
			this.chkCreateInnerCladding.CheckedChanged += new EventHandler(this.OnNonVisualParamChanged);
		}

		#region Component Designer generated code
		/// <summary>
		/// The level editor is read-only and both numeric editors accept only positive values.
		/// </summary>
		private void InitializeComponent()
		{			
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FloorPropertiesPage));
			this.grpMaterial = new System.Windows.Forms.GroupBox();
            this.chkUseMaterialFillProps = new System.Windows.Forms.CheckBox();
			this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.lblLineProperties = new System.Windows.Forms.Label();
			this.grpDimensions = new System.Windows.Forms.GroupBox();
			this.edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.edtLevel = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblHeight = new System.Windows.Forms.Label();
			this.lblLevel = new System.Windows.Forms.Label();
			this.UG_grpSettings = new Infragistics.Win.Misc.UltraGroupBox();
			this.chkCreateInnerCladding = new System.Windows.Forms.CheckBox();
			this.grpMaterial.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
			this.grpDimensions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.edtLevel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.UG_grpSettings)).BeginInit();
			this.UG_grpSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpMaterial
			// 
			this.grpMaterial.Controls.Add(this.chkUseMaterialFillProps);
			this.grpMaterial.Controls.Add(this.prvLineProperties);
			this.grpMaterial.Controls.Add(this.textureTransformSelector);
			this.grpMaterial.Controls.Add(this.aecMaterialSelector);
			this.grpMaterial.Controls.Add(this.lblLineProperties);
			resources.ApplyResources(this.grpMaterial, "grpMaterial");
			this.grpMaterial.Name = "grpMaterial";
			this.grpMaterial.TabStop = false;
			// 
			// chkUseMaterialFillProps
			// 
			resources.ApplyResources(this.chkUseMaterialFillProps, "chkUseMaterialFillProps");
			this.chkUseMaterialFillProps.Name = "chkUseMaterialFillProps";
			this.chkUseMaterialFillProps.UseVisualStyleBackColor = true;
			// 
			// prvLineProperties
			// 
			this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
			this.prvLineProperties.Name = "prvLineProperties";
			this.prvLineProperties.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.PropertiesChangedHandlerPropsPreview);
			// 
			// textureTransformSelector
			// 
			resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
			this.textureTransformSelector.Name = "textureTransformSelector";
			this.textureTransformSelector.TextureTransform = null;
			// 
			// aecMaterialSelector
			// 
			resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
			this.aecMaterialSelector.DynamicList = false;
			this.aecMaterialSelector.Name = "aecMaterialSelector";
			// 
			// lblLineProperties
			// 
			resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
			this.lblLineProperties.Name = "lblLineProperties";
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add(this.edtHeight);
			this.grpDimensions.Controls.Add(this.edtLevel);
			this.grpDimensions.Controls.Add(this.lblHeight);
			this.grpDimensions.Controls.Add(this.lblLevel);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name = "grpDimensions";
			this.grpDimensions.TabStop = false;
			// 
			// edtHeight
			// 
			this.edtHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.edtHeight, "edtHeight");
			this.edtHeight.Name = "edtHeight";
			this.edtHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Positive;
			// 
			// edtLevel
			// 
			this.edtLevel.BackColor = System.Drawing.Color.Transparent;
			this.edtLevel.Editable = false;
			resources.ApplyResources(this.edtLevel, "edtLevel");
			this.edtLevel.Name = "edtLevel";
			this.edtLevel.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Positive;
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// lblLevel
			// 
			resources.ApplyResources(this.lblLevel, "lblLevel");
			this.lblLevel.Name = "lblLevel";
			// 
			// UG_grpSettings
			// 
			this.UG_grpSettings.Controls.Add(this.chkCreateInnerCladding);
			resources.ApplyResources(this.UG_grpSettings, "grpSettings");
			this.UG_grpSettings.Name = "grpSettings";
			// 
			// chkCreateInnerCladding
			// 
			resources.ApplyResources(this.chkCreateInnerCladding, "chkCreateInnerCladding");
			this.chkCreateInnerCladding.Name = "chkCreateInnerCladding";
			this.chkCreateInnerCladding.UseVisualStyleBackColor = true;
			// 
			// FloorPropertiesPage
			// 
			this.Controls.Add(this.UG_grpSettings);
			this.Controls.Add(this.grpDimensions);
			this.Controls.Add(this.grpMaterial);
			this.Name = "FloorPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.grpMaterial.ResumeLayout(false);
			this.grpMaterial.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
			this.grpDimensions.ResumeLayout(false);
			this.grpDimensions.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.edtLevel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.UG_grpSettings)).EndInit();
			this.UG_grpSettings.ResumeLayout(false);
			this.UG_grpSettings.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
}
}
