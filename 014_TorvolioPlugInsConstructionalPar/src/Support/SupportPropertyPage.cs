/*
 * Edits a support's width, depth and height (fixed or automatic) and shows its material, line
 * properties and texture transform. OnInitDialogPage fills the material selector, line preview and
 * texture selector from Data when it is a BaseSupportProperties. UpdateDialogData then copies the
 * dimension fields in one direction, guarded by updatingDialogData, and ends with UpdateControls
 * so the height editor follows the auto/fixed choice.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Support
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Support;
	using Torvolio.CaltaRa.Materials;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Graphics3D;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;
	using Torvolio.CyGUI.Drawing;
	using Torvolio.CyMath;

	/// <summary>
	/// 	Property page for constructional parts of class Support.
	///		See <see cref="Torvolio.PlugIns.ConstructionalParts.Support.SupportDialog">Torvolio.PlugIns.ConstructionalParts.Support.SupportDialog</see>.
	/// </summary>
	public class SupportPropertyPage : CyUserDialogPage
	{
		public SupportPropertyPage()
		{
			InitializeComponent();
		}

		private CyGUI.Drawing.LinePropertiesPreview prvLineProperties;
		private System.Windows.Forms.GroupBox grpDimensions;
		private System.Windows.Forms.Label lblHeight;
		private System.Windows.Forms.Label lblDepth;
		private CyGUI.Controls.NumericEditor edtDepth;
		private CyGUI.Controls.NumericEditor edtWidth;
		private System.Windows.Forms.Label lblWidth;
		private System.Windows.Forms.GroupBox grpRepresentation;
		private CyGUI.Controls.NumericEditor edtHeight;
		private System.Windows.Forms.Label lblLineProperties;
		private System.Windows.Forms.RadioButton optHeightFixed;
		private System.Windows.Forms.RadioButton optHeightAuto;
		private CyCore.Graphics3D.TextureTransformSelector textureTransformSelector;
		private AECMaterialSelector aecMaterialSelector;

		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( SupportPropertyPage ) );
			this.lblLineProperties = new System.Windows.Forms.Label();
			this.prvLineProperties = new CyGUI.Drawing.LinePropertiesPreview();
			this.grpDimensions = new System.Windows.Forms.GroupBox();
			this.edtHeight = new CyGUI.Controls.NumericEditor();
			this.optHeightFixed = new System.Windows.Forms.RadioButton();
			this.optHeightAuto = new System.Windows.Forms.RadioButton();
			this.lblHeight = new System.Windows.Forms.Label();
			this.edtDepth = new CyGUI.Controls.NumericEditor();
			this.edtWidth = new CyGUI.Controls.NumericEditor();
			this.lblDepth = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.grpRepresentation = new System.Windows.Forms.GroupBox();
			this.textureTransformSelector = new CyCore.Graphics3D.TextureTransformSelector();
			this.aecMaterialSelector = new AECMaterialSelector();
			this.grpDimensions.SuspendLayout();
			( (System.ComponentModel.ISupportInitialize) ( this.edtHeight ) ).BeginInit();
			( (System.ComponentModel.ISupportInitialize) ( this.edtDepth ) ).BeginInit();
			( (System.ComponentModel.ISupportInitialize) ( this.edtWidth ) ).BeginInit();
			this.grpRepresentation.SuspendLayout();
			( (System.ComponentModel.ISupportInitialize) ( this.aecMaterialSelector ) ).BeginInit();
			( (System.ComponentModel.ISupportInitialize) ( this ) ).BeginInit();
			this.SuspendLayout();
			// 
			// lblLineProperties
			// 
			resources.ApplyResources( this.lblLineProperties, "lblLineProperties" );
			this.lblLineProperties.Name = "lblLineProperties";
			// 
			// prvLineProperties
			// 
			this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
			resources.ApplyResources( this.prvLineProperties, "prvLineProperties" );
			this.prvLineProperties.Name = "prvLineProperties";
			this.prvLineProperties.PropertiesChanged += new CyGUI.Drawing.PropertiesChangedEventHandler( this.props_PropertiesChanged );
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add( this.edtHeight );
			this.grpDimensions.Controls.Add( this.optHeightFixed );
			this.grpDimensions.Controls.Add( this.optHeightAuto );
			this.grpDimensions.Controls.Add( this.lblHeight );
			this.grpDimensions.Controls.Add( this.edtDepth );
			this.grpDimensions.Controls.Add( this.edtWidth );
			this.grpDimensions.Controls.Add( this.lblDepth );
			this.grpDimensions.Controls.Add( this.lblWidth );
			resources.ApplyResources( this.grpDimensions, "grpDimensions" );
			this.grpDimensions.Name = "grpDimensions";
			// 
			// edtHeight
			// 
			this.edtHeight.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources( this.edtHeight, "edtHeight" );
			this.edtHeight.Name = "edtHeight";
			this.edtHeight.ValueType = CyGUI.Controls.NumericValueType.Length;
			// 
			// optHeightFixed
			// 
			resources.ApplyResources( this.optHeightFixed, "optHeightFixed" );
			this.optHeightFixed.Name = "optHeightFixed";
			// 
			// optHeightAuto
			// 
			this.optHeightAuto.Checked = true;
			resources.ApplyResources( this.optHeightAuto, "optHeightAuto" );
			this.optHeightAuto.Name = "optHeightAuto";
			this.optHeightAuto.TabStop = true;
			// 
			// lblHeight
			// 
			resources.ApplyResources( this.lblHeight, "lblHeight" );
			this.lblHeight.Name = "lblHeight";
			// 
			// edtDepth
			// 
			this.edtDepth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources( this.edtDepth, "edtDepth" );
			this.edtDepth.Name = "edtDepth";
			this.edtDepth.ValueType = CyGUI.Controls.NumericValueType.Length;
			// 
			// edtWidth
			// 
			this.edtWidth.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources( this.edtWidth, "edtWidth" );
			this.edtWidth.Name = "edtWidth";
			this.edtWidth.ValueType = CyGUI.Controls.NumericValueType.Length;
			// 
			// lblDepth
			// 
			resources.ApplyResources( this.lblDepth, "lblDepth" );
			this.lblDepth.Name = "lblDepth";
			// 
			// lblWidth
			// 
			resources.ApplyResources( this.lblWidth, "lblWidth" );
			this.lblWidth.Name = "lblWidth";
			// 
			// grpRepresentation
			// 
			this.grpRepresentation.Controls.Add( this.textureTransformSelector );
			this.grpRepresentation.Controls.Add( this.aecMaterialSelector );
			this.grpRepresentation.Controls.Add( this.lblLineProperties );
			this.grpRepresentation.Controls.Add( this.prvLineProperties );
			resources.ApplyResources( this.grpRepresentation, "grpRepresentation" );
			this.grpRepresentation.Name = "grpRepresentation";
			// 
			// textureTransformSelector
			// 
			resources.ApplyResources( this.textureTransformSelector, "textureTransformSelector" );
			this.textureTransformSelector.Name = "textureTransformSelector";
			this.textureTransformSelector.TextureTransform = null;
			// 
			// aecMaterialSelector
			// 
			resources.ApplyResources( this.aecMaterialSelector, "aecMaterialSelector" );
			this.aecMaterialSelector.Name = "aecMaterialSelector";
			// 
			// SupportPropertyPage
			// 
			this.Controls.Add( this.grpRepresentation );
			this.Controls.Add( this.grpDimensions );
			this.Name = "SupportPropertyPage";
			resources.ApplyResources( this, "$this" );
			this.grpDimensions.ResumeLayout( false );
			this.grpDimensions.PerformLayout();
			( (System.ComponentModel.ISupportInitialize) ( this.edtHeight ) ).EndInit();
			( (System.ComponentModel.ISupportInitialize) ( this.edtDepth ) ).EndInit();
			( (System.ComponentModel.ISupportInitialize) ( this.edtWidth ) ).EndInit();
			this.grpRepresentation.ResumeLayout( false );
			this.grpRepresentation.PerformLayout();
			( (System.ComponentModel.ISupportInitialize) ( this.aecMaterialSelector ) ).EndInit();
			( (System.ComponentModel.ISupportInitialize) ( this ) ).EndInit();
			this.ResumeLayout( false );
		}
		#endregion

		#region CyUserDialogPage overrides
		protected override void OnInitDialogPage( object sender, CyInitDialogEventArgs e )
		{
			BaseSupportProperties suppProps = Data as BaseSupportProperties;

			// The material selector is set only when at least one material exists, starting with
			// index 0; with an empty list it keeps its designer state.
			if( suppProps != null && suppProps.Materials.Count > 0 )
			{
				this.aecMaterialSelector.InitializeSelection( suppProps.Materials, 0 );
			}

			if( suppProps != null )
			{
				this.prvLineProperties.LineProperties = suppProps.LineProps;
				this.textureTransformSelector.TextureTransform = suppProps.TextureTransform;
			}

			base.OnInitDialogPage( sender, e );
		}

		protected override UpdateDialogDataResult UpdateDialogData( bool updateDialogData )
		{
			// A nested call made while a transfer is running does nothing and returns None.
			if( updatingDialogData )
			{
				return UpdateDialogDataResult.None;
			}

			BaseSupportProperties suppProps = Data as BaseSupportProperties;

			// This check comes before updatingDialogData is set, so an Error return never leaves
			// the flag stuck at true.
			if( suppProps == null )
			{
				return UpdateDialogDataResult.Error;
			}

			updatingDialogData = true;

			UpdateDialogDataResult ret;

			// True copies controls into the data and returns Data; false loads the controls from
			// the data and returns Dialog.
			if( updateDialogData )
			{
				suppProps.AutoHeight = this.optHeightAuto.Checked;
				suppProps.Width = this.edtWidth.Value;
				suppProps.Depth = this.edtDepth.Value;
				// Height is stored even under auto height, taken from the disabled editor's
				// current value.
				suppProps.Height = this.edtHeight.Value;

				ret = UpdateDialogDataResult.Data;
			}
			else
			{
				this.optHeightAuto.Checked = suppProps.AutoHeight;
				this.edtWidth.Value = suppProps.Width;
				this.edtDepth.Value = suppProps.Depth;
				this.edtHeight.Value = suppProps.Height;

				ret = UpdateDialogDataResult.Dialog;
			}

			// This runs in both directions, so a freshly loaded AutoHeight also updates the fixed
			// option and the editor's enabled state.
			UpdateControls();

			updatingDialogData = false;

			return ret;
		}
		#endregion

		private void props_PropertiesChanged( object sender, PropertiesPreviewEventArgs e )
		{
			// Line-preview edits are reported as non-visual parameter changes.
			OnNonVisualParamChanged( sender, e );
		}

		private void UpdateControls()
		{
			// For example, auto checked gives fixed unchecked and a disabled height editor.
			this.optHeightFixed.Checked = !this.optHeightAuto.Checked;
			this.edtHeight.Enabled = this.optHeightFixed.Checked;
		}

	}
}
