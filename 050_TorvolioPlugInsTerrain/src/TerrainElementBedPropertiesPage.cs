/*
 * Shows and edits a terrain bed element's properties on a dialog page whose controls
 * InitializeComponent builds. OnInitDialogPage loads the line and fill previews, the material
 * selector and the texture transform from Data. It loads area and volume from the element that
 * owns Data. UpdateDialogData moves height, height below ground and name between the editors and
 * Data in either direction, and the updatingDialogData flag stops nested calls. Edits in the two
 * previews are passed on through OnNonVisualParamChanged.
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

	public class TerrainElementBedPropertiesPage : CyUserDialogPage
	{
		private Infragistics.Win.Misc.UltraGroupBox grpRepresentation;
		private FillPropertiesPreview prvFillProperties;
		private Label lblFill;
		private Label lblLineProperties;
		private LinePropertiesPreview prvLineProperties;
		private Label lblMaterial;
		private TextureTransformSelector textureTransformSelector;
		private AECMaterialSelector aecMaterialSelector;
		private IContainer components;

		private NumericEditor numHeight;
		private Label label1;

		private NumericEditor numHeightBelowGround;
		private Label label2;

		/// <summary>
		/// Area and volume are set only in OnInitDialogPage from the owning bed, and
		/// UpdateDialogData never writes them back into the properties.
		/// </summary>
		private NumericEditor numArea;
		private Label lblArea;

		private NumericEditor numVolume;
		private Label lblVolume;

		private Label lblName;
		private TextBox txtName;

		private Infragistics.Win.Misc.UltraGroupBox grpProperties;

		/// <summary>
		/// Initializes a new instance of the <see cref="TerrainElementBedPropertiesPage"/> class.
		/// </summary>
		public TerrainElementBedPropertiesPage()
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
			// If Data is of another type, no control is loaded, but the base init still runs.
			var props = this.Data as TerrainElementBedProperties;

			if (props != null)
			{
				// These explicit casts throw if LineProps or FillProps hold another type, while a
				// null passes through unchanged.
				prvLineProperties.LineProperties = (LineProperties)props.LineProps;
				prvFillProperties.FillProperties = (HatchFillProperties)props.FillProps;
				// With an empty Materials list the selector keeps its designer state.
				if (props.Materials.Count > 0)
				{
					this.aecMaterialSelector.InitializeSelection(props.Materials, 0);
				}
				textureTransformSelector.TextureTransform = props.TextureTransform;

				// When the parent is not a TerrainElementBed (for example null), both editors keep
				// their designer values.
				var bed = this.Data.Parent as TerrainElementBed;
				if (bed != null)
				{
					// The displayed volume is the sum of both parts: 12 above ground plus 3 below
					// shows 15.
					numVolume.Value = bed.VolumeAboveGround + bed.VolumeBelowGround;
					numArea.Value = bed.Area;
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
			// A nested call made while an update is in progress returns NotUpdated and changes
			// nothing.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.NotUpdated;
			}
			updatingDialogData = true;
			var props = this.Data as TerrainElementBedProperties;
			if (props == null)
			{
				// The flag is cleared before this early return so that later calls are not all
				// turned away by the guard.
				updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}

			var result = UpdateDialogDataResult.NotUpdated;
			// With false, values are copied from the properties into the editors and the result is
			// Updated. With true, values are copied from the editors into the properties and the
			// result is Changed, whether or not any value differed.
			if (!updateDialogData)
			{
				numHeight.Value = props.Height;
				numHeightBelowGround.Value = props.HeightBelowGround;
				txtName.Text = props.ObjectName;
				result = UpdateDialogDataResult.Updated;
			}
			else
			{
				props.Height = this.numHeight.Value;
				props.HeightBelowGround = this.numHeightBelowGround.Value;
				props.ObjectName = this.txtName.Text;
				result = UpdateDialogDataResult.Changed;
			}

			updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Both preview handlers forward the sender and arguments unchanged to
		/// OnNonVisualParamChanged.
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
			var resources = new ComponentResourceManager(typeof(TerrainElementBedPropertiesPage));
			this.grpRepresentation = new Infragistics.Win.Misc.UltraGroupBox();
			this.lblMaterial = new Label();
			this.textureTransformSelector = new TextureTransformSelector();
			this.aecMaterialSelector = new AECMaterialSelector();
			this.prvFillProperties = new FillPropertiesPreview();
			this.lblFill = new Label();
			this.lblLineProperties = new Label();
			this.prvLineProperties = new LinePropertiesPreview();
			this.numHeight = new NumericEditor();
			this.label1 = new Label();
			this.numHeightBelowGround = new NumericEditor();
			this.label2 = new Label();
			this.numArea = new NumericEditor();
			this.lblArea = new Label();
			this.numVolume = new NumericEditor();
			this.lblVolume = new Label();
			this.lblName = new Label();
			this.txtName = new TextBox();
			this.grpProperties = new Infragistics.Win.Misc.UltraGroupBox();
			((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).BeginInit();
			this.grpRepresentation.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeightBelowGround)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numArea)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numVolume)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpProperties)).BeginInit();
			this.grpProperties.SuspendLayout();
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
			// numHeight
			// 
			this.numHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeight, "numHeight");
			this.numHeight.MaxValue = 500000000D;
			this.numHeight.Name = "numHeight";
			this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// numHeightBelowGround
			// 
			this.numHeightBelowGround.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numHeightBelowGround, "numHeightBelowGround");
			this.numHeightBelowGround.MaxValue = 500000000D;
			this.numHeightBelowGround.Name = "numHeightBelowGround";
			this.numHeightBelowGround.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// numArea
			// 
			this.numArea.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numArea, "numArea");
			this.numArea.MaxValue = 500000000D;
			this.numArea.Name = "numArea";
			this.numArea.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Area;
			// 
			// lblArea
			// 
			resources.ApplyResources(this.lblArea, "lblArea");
			this.lblArea.Name = "lblArea";
			// 
			// numVolume
			// 
			this.numVolume.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numVolume, "numVolume");
			this.numVolume.MaxValue = 500000000D;
			this.numVolume.Name = "numVolume";
			this.numVolume.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Volume;
			// 
			// lblVolume
			// 
			resources.ApplyResources(this.lblVolume, "lblVolume");
			this.lblVolume.Name = "lblVolume";
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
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
			resources.ApplyResources(this.grpProperties, "grpProperties");
			this.grpProperties.Name = "grpProperties";
			// 
			// TerrainElementBedPropertiesPage
			// 
			this.Controls.Add(this.grpProperties);
			this.Controls.Add(this.grpRepresentation);
			this.Name = "TerrainElementBedPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpRepresentation)).EndInit();
			this.grpRepresentation.ResumeLayout(false);
			this.grpRepresentation.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numHeightBelowGround)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numArea)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numVolume)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpProperties)).EndInit();
			this.grpProperties.ResumeLayout(false);
			this.grpProperties.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion
	}
}
