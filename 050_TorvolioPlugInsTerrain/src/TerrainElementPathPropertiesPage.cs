/*
 * Shows and edits a terrain path element's properties on a dialog page laid out by
 * InitializeComponent. At page init, the line and fill previews, material selector and texture
 * transform are loaded from Data. Area and volume come from the path that owns Data.
 * UpdateDialogData carries width, height, height below ground and name between the editors and
 * Data, in the direction its argument picks, with the updatingDialogData flag blocking nested
 * calls. Edits in either preview reach the dialog through OnNonVisualParamChanged.
 */
namespace Torvolio.Plugins.Terrain
{
	using Torvolio.CaltaRa.Elements.Terrain;
	using Torvolio.CaltaRa.Materials;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Graphics2D;
	using Torvolio.CyCore.Graphics3D;
	using Torvolio.CyCore.Hatchures;
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;
	using Torvolio.CyGUI.Drawing;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	public class TerrainElementPathPropertiesPage : CyUserDialogPage
	{
		private Infragistics.Win.Misc.UltraGroupBox grpRepresentation;
		private FillPropertiesPreview prvFillProperties;
		private Label lblFill;
		private Label lblLineProperties;
		private LinePropertiesPreview prvLineProperties;
		private Label lblMaterial;
		private TextureTransformSelector textureTransformSelector;
		private AECMaterialSelector aecMaterialSelector;
		private Infragistics.Win.Misc.UltraGroupBox grpProperties;
		private Label lblWidth;
		/// <summary>
		/// InitializeComponent limits this editor to 0.1 through 500000, while the other numeric
		/// editors on this page allow values up to 500000000000.
		/// </summary>
		private NumericEditor numWidth;
		private IContainer components;

		private NumericEditor numHeight;
		private Label label1;

		private NumericEditor numHeightBelowGround;
		private Label label2;

		private NumericEditor numVolume;
		private Label lblVolume;

		/// <summary>
		/// Set only at init from the owning path, and no update step writes area or volume back
		/// into the properties.
		/// </summary>
		private NumericEditor numArea;
		private Label lblArea;

		private TextBox txtName;
		private Label lblName;

		/// <summary>
		/// Initializes a new instance of the <see cref="TerrainElementPathPropertiesPage"/> class.
		/// </summary>
		public TerrainElementPathPropertiesPage()
		{

			InitializeComponent();
			
			ResourceHelper.ApplyResources(this);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Called when the dialog page is to be initialized.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">An <see cref="CyInitDialogEventArgs"/> that contains the event data.</param>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// If Data is not a TerrainElementPathProperties, nothing is loaded, but the base init
			// is still called.
			var props = this.Data as TerrainElementPathProperties;
			if (props != null)
			{
				// The explicit casts throw when the stored line or fill properties are of another
				// type, and a null is assigned as is.
				prvLineProperties.LineProperties = (LineProperties)props.LineProps;
				prvFillProperties.FillProperties = (HatchFillProperties)props.FillProps;
				// An empty Materials list leaves the selector untouched.
				if (props.Materials.Count > 0)
				{
					this.aecMaterialSelector.InitializeSelection(props.Materials, 0);
				}
				textureTransformSelector.TextureTransform = props.TextureTransform;

				// Without a TerrainElementPath parent (for example a null Parent), area and volume
				// stay at their designer values.
				var path = this.Data.Parent as TerrainElementPath;
				if (path != null)
				{
					// The displayed total adds both parts: 40 above ground plus 10 below shows 50.
					numVolume.Value = path.VolumeAboveGround + path.VolumeBelowGround;
					numArea.Value = path.Area;
				}

			}


			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Called when the dialog data are updated.
		/// </summary>
		/// <param name="updateDialogData">Set to <c>true</c> if the dialog data have to be updated with the values of the child controls. Otherwise the child controls get the values of the dialog data.</param>
		/// <returns>The updated state of the the dialog data.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A re-entrant call during an update returns NotUpdated and leaves both the editors
			// and the properties as they are.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.NotUpdated;
			}
			updatingDialogData = true;
			var props = this.Data as TerrainElementPathProperties;
			if (props == null)
			{
				// The flag is reset here too, or every later call would stop at the guard above.
				updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}

			var result = UpdateDialogDataResult.NotUpdated;
			// The loading direction reports Updated. The writing direction always reports Changed,
			// even when the editors still hold the loaded values.
			if (!updateDialogData)
			{
				numWidth.Value = props.Width;
				numHeight.Value = props.Height;
				numHeightBelowGround.Value = props.HeightBelowGround;
				txtName.Text = props.ObjectName;
				result = UpdateDialogDataResult.Updated;
			}
			else
			{
				props.Width = this.numWidth.Value;
				props.Height = this.numHeight.Value;
				props.HeightBelowGround = this.numHeightBelowGround.Value;
				props.ObjectName = this.txtName.Text;
				result = UpdateDialogDataResult.Changed;
			}

			updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Line and fill preview changes both go to OnNonVisualParamChanged with their original
		/// sender and arguments.
		/// </summary>
		void prvLineProperties_LinePropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			OnNonVisualParamChanged(sender, e);
		}

		void prvFillProperties_FillPropertiesChanged(object sender, PropertiesPreviewEventArgs e)
		{
			this.OnNonVisualParamChanged(sender, e);
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(TerrainElementPathPropertiesPage));
			this.grpRepresentation = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblMaterial = new System.Windows.Forms.Label();
			this.textureTransformSelector = new Torvolio.CyCore.Graphics3D.TextureTransformSelector();
			this.aecMaterialSelector = new Torvolio.CaltaRa.Materials.AECMaterialSelector();
			this.prvFillProperties = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
			this.lblFill = new System.Windows.Forms.Label();
			this.lblLineProperties = new System.Windows.Forms.Label();
			this.prvLineProperties = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
			this.grpProperties = new Infragistics.Win.Misc.UltraGroupBox();
			this.txtName = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.lblVolume = new System.Windows.Forms.Label();
			this.numVolume = new NumericEditor();
			this.lblArea = new System.Windows.Forms.Label();
			this.numArea = new NumericEditor();
			this.label2 = new System.Windows.Forms.Label();
			this.numHeightBelowGround = new NumericEditor();
			this.label1 = new System.Windows.Forms.Label();
			this.numHeight = new NumericEditor();
			this.lblWidth = new System.Windows.Forms.Label();
			this.numWidth = new NumericEditor();
			((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).BeginInit();
			this.grpRepresentation.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpProperties)).BeginInit();
			this.grpProperties.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numVolume)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numArea)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeightBelowGround)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpRepresentation
			// 
			this.grpRepresentation.Controls.Add(this.lblMaterial);
			this.grpRepresentation.Controls.Add(this.textureTransformSelector);
			this.grpRepresentation.Controls.Add(this.aecMaterialSelector);
			this.grpRepresentation.Controls.Add(this.prvFillProperties);
			this.grpRepresentation.Controls.Add(this.lblFill);
			this.grpRepresentation.Controls.Add(this.lblLineProperties);
			this.grpRepresentation.Controls.Add(this.prvLineProperties);
			resources.ApplyResources(this.grpRepresentation, "grpRepresentation");
			this.grpRepresentation.Name = "grpRepresentation";
			// 
			// lblMaterial
			// 
			resources.ApplyResources(this.lblMaterial, "lblMaterial");
			this.lblMaterial.Name = "lblMaterial";
			// 
			// textureTransformSelector
			// 
			resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
			this.textureTransformSelector.Name = "textureTransformSelector";
			this.textureTransformSelector.TextureTransform = null;
			// 
			// aecMaterialSelector
			// 
			this.aecMaterialSelector.DynamicList = false;
			resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
			this.aecMaterialSelector.Name = "aecMaterialSelector";
			// 
			// prvFillProperties
			// 
			this.prvFillProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			this.prvFillProperties.FillProperties = null;
			resources.ApplyResources(this.prvFillProperties, "prvFillProperties");
			this.prvFillProperties.Name = "prvFillProperties";
			this.prvFillProperties.PropertiesChanged += this.prvFillProperties_FillPropertiesChanged;
			// 
			// lblFill
			// 
			resources.ApplyResources(this.lblFill, "lblFill");
			this.lblFill.Name = "lblFill";
			// 
			// lblLineProperties
			// 
			resources.ApplyResources(this.lblLineProperties, "lblLineProperties");
			this.lblLineProperties.Name = "lblLineProperties";
			// 
			// prvLineProperties
			// 
			this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources(this.prvLineProperties, "prvLineProperties");
			this.prvLineProperties.Name = "prvLineProperties";
			this.prvLineProperties.PropertiesChanged += this.prvLineProperties_LinePropertiesChanged;
			// 
			// grpProperties
			// 
			this.grpProperties.Controls.Add(this.txtName);
			this.grpProperties.Controls.Add(this.lblName);
			this.grpProperties.Controls.Add(this.lblVolume);
			this.grpProperties.Controls.Add(this.numVolume);
			this.grpProperties.Controls.Add(this.lblArea);
			this.grpProperties.Controls.Add(this.numArea);
			this.grpProperties.Controls.Add(this.label2);
			this.grpProperties.Controls.Add(this.numHeightBelowGround);
			this.grpProperties.Controls.Add(this.label1);
			this.grpProperties.Controls.Add(this.numHeight);
			this.grpProperties.Controls.Add(this.lblWidth);
			this.grpProperties.Controls.Add(this.numWidth);
			resources.ApplyResources(this.grpProperties, "grpProperties");
			this.grpProperties.Name = "grpProperties";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// lblVolume
			// 
			resources.ApplyResources(this.lblVolume, "lblVolume");
			this.lblVolume.Name = "lblVolume";
			// 
			// numVolume
			// 
			this.numVolume.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numVolume, "numVolume");
			this.numVolume.MaxValue = 500000000000D;
			this.numVolume.Name = "numVolume";
			this.numVolume.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Volume;
			// 
			// lblArea
			// 
			resources.ApplyResources(this.lblArea, "lblArea");
			this.lblArea.Name = "lblArea";
			// 
			// numArea
			// 
			this.numArea.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numArea, "numArea");
			this.numArea.MaxValue = 500000000000D;
			this.numArea.Name = "numArea";
			this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Area;
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// numHeightBelowGround
			// 
			this.numHeightBelowGround.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeightBelowGround, "numHeightBelowGround");
			this.numHeightBelowGround.MaxValue = 500000000000D;
			this.numHeightBelowGround.Name = "numHeightBelowGround";
			this.numHeightBelowGround.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MaxValue = 500000000000D;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.MaxValue = 500000D;
			this.numWidth.MinValue = 0.1D;
			this.numWidth.Name = "numWidth";
			this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// TerrainElementPathPropertiesPage
			// 
			this.Controls.Add(this.grpProperties);
			this.Controls.Add(this.grpRepresentation);
			this.Name = "TerrainElementPathPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).EndInit();
			this.grpRepresentation.ResumeLayout(false);
			this.grpRepresentation.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpProperties)).EndInit();
			this.grpProperties.ResumeLayout(false);
			this.grpProperties.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numVolume)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numArea)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeightBelowGround)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion
	}
}
