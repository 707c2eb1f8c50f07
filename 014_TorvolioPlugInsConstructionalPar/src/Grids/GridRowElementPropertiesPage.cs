namespace Torvolio.PlugIns.ConstructionalParts.Grids
{
	using System;
	using System.ComponentModel;
	using System.Text;
	using System.Windows.Forms;

	using Torvolio.CyCore.Graphics3D;
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements.Grids;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Materials;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyGUI.Controls;

	using Strings = Torvolio.PlugIns.ConstructionalParts.Resources.Strings;
    /// <summary>
    /// Defines the properties page used to set the values of a element component.
    /// </summary>
	public partial class GridRowElementPropertiesPage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox grpProperties;
		private System.Windows.Forms.Label lblMaterial;
		private AECMaterialDynamicSelector acmsMaterial;
		private TextureTransformSelector textureSelector;
		private System.Windows.Forms.Label lblHeight;
		private System.Windows.Forms.Label lblWidth;
		private NumericEditor numHeight;
		private NumericEditor numBorder;
		private NumericEditor numWidth;
		private System.Windows.Forms.Label lblBorder;
		private System.Windows.Forms.ComboBox cbHeights;
		private System.Windows.Forms.CheckBox chkContinuous;
		private System.Windows.Forms.CheckBox chkIgnoreOpenings;
        /// <summary>
        /// Creates a new instance of the <see cref="GridRowElementPropertiesPage"/> class.
        /// </summary>
		public GridRowElementPropertiesPage() : this(false)
		{
		}
        /// <summary>
        /// Creates a new instance of the <see cref="GridRowElementPropertiesPage"/> class.
        /// </summary>
        /// <param name="preInitialize">Determines whether the instance is used for pre initialization.</param>
		public GridRowElementPropertiesPage(bool preInitialize)
		{
			// A pre-initializing instance builds no controls. It only reads its size and caption
			// from the resources, and PostInitialize builds the controls later.
			if (preInitialize)
			{
				preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(GridRowElementPropertiesPage));
				preInitSize = (System.Drawing.Size)(resources.GetObject("$this.Size"));
				preInitText = resources.GetString("$this.Text");
			}
			else
			InitializeAlignment();
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
        /// <summary>
        /// Allows derived classes to perform initialization procedures when the dialog page is initialized.
        /// </summary>
        /// <param name="sender">The sender which caused the event.</param>
        /// <param name="e">The event parameters.</param>
        /// <remarks>
        /// Don't forget to call this method from derived classes after the initialization procedures to
        /// raise the event appropriate.
        /// </remarks>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // Guards against the combo's DataSource and selection changes writing back into the
            // properties.
            updatingDialogData = true;
            BaseGridRowElementProperties props = this.Data as BaseGridRowElementProperties;
            if (props == null) return;
            // When fixed heights exist, a combo replaces the height editor at the same left
            // position.
            this.cbHeights.Visible = props.FixDimensions.Count > 0;
            if (this.cbHeights.Visible)
            {
                this.numHeight.Visible = false;
                this.cbHeights.Left = this.numHeight.Left;
                this.cbHeights.DataSource = props.FixDimensions;
                this.cbHeights.SelectedItem = props.Height;
                // If the current height is not one of the fixed values, the first one is selected.
                if (this.cbHeights.SelectedIndex < 0)
                    this.cbHeights.SelectedIndex = 0;
            }
            updatingDialogData = false;
            base.OnInitDialogPage(sender, e);
        }
        /// <summary>
        /// Updates the dialog data of the variable control or the control itself.
        /// </summary>
        /// <param name="updateDialogData">true to update the dialog data from this control.</param>
        /// <returns>A respective enumeration.</returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.NoOperation;
            BaseGridRowElementProperties props = this.Data as BaseGridRowElementProperties;
            if (props == null)
                return UpdateDialogDataResult.DataInvalid;
            // Stays Failed if an exception is thrown. The exception is logged, not rethrown.
            UpdateDialogDataResult returnCode = UpdateDialogDataResult.DataInvalid;
            updatingDialogData = true;
            try
            {
                if (updateDialogData)
                {
                    // The stored height includes the top border. For example, 2.0 + 0.1 gives 2.1,
                    // and reading back subtracts it again to show 2.0.
                    props.Height = numHeight.Value + numBorder.Value;
                    props.Width = numWidth.Value;
                    // Continuous allows resizing in all directions; otherwise only the width is
                    // resized.
                    props.ResizeOptions = chkContinuous.Checked ? GridResizeOptions.ResizeAll : GridResizeOptions.FitAll;
                    props.BorderTop = numBorder.Value;
                    props.IgnoreOpenings = chkIgnoreOpenings.Checked;
                    returnCode = UpdateDialogDataResult.DataValidated;
                }
                else
                {
                    numHeight.Value = props.Height - props.BorderTop;
                    numWidth.Value = props.Width;
                    chkContinuous.Checked = props.ResizeOptions == GridResizeOptions.ResizeAll;
                    numBorder.Value = props.BorderTop;
                    chkIgnoreOpenings.Checked = props.IgnoreOpenings;
                    returnCode = UpdateDialogDataResult.DataValidated;
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(this, "UpdateDialogData", ex, Torvolio.PrilaZo.LoggingType.Error);
            }
            finally
            {
                updatingDialogData = false;
            }
            return returnCode;
        }
        protected override void OnDialogPageChanged(object sender, EventArgs e)
        {
            base.OnDialogPageChanged(sender, e);
        }

		void InitializeAlignment()
		{
			InitializeComponent();
		}

		void acmsMaterial_MaterialChanged(object sender, EventArgs e)
		{
			// The material is stored as its visual material index, and only when Data is array
			// element properties.
			BaseGridArrayElementProperties props = this.Data as BaseGridArrayElementProperties;
			if (props != null)
				props.MaterialId = this.acmsMaterial.Material.VisuMaterialIndex;
		}

		public override void PostInitialize()
		{
			base.PostInitialize();
			// Builds the controls that a pre-initializing constructor skipped.
			InitializeAlignment();
		}
	}
}
