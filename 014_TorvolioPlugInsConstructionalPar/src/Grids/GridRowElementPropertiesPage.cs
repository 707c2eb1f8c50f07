/*
 * A dialog page that edits a grid row element's height, top border, width, resize mode, opening
 * handling and material. Controls are built either in the constructor or, for pre-initialized
 * pages, in PostInitialize after only the size and title have been read from resources.
 * OnInitDialogPage runs with updatingDialogData set. When the element offers fixed dimensions, it
 * hides the height editor and shows a combo box of those values in its place. UpdateDialogData
 * moves values between the controls and Data in either direction, shows the height without the top
 * border, and adds the border back when storing.
 */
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
		/// <summary>
		/// Container released in Dispose.
		/// </summary>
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
			// Without controls, this instance only carries the resource size and title until
			// PostInitialize builds the controls.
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
            // The flag is set first so that control changes made while configuring the combo box
            // do not trigger a data transfer.
            updatingDialogData = true;
            BaseGridRowElementProperties props = this.Data as BaseGridRowElementProperties;
            // With no suitable Data, the flag is cleared and the base still runs, so the
            // initialization event is raised in every case.
            if (props == null)
            {
                updatingDialogData = false;
                base.OnInitDialogPage(sender, e);
                return;
            }
            // The combo box appears only when at least one fixed dimension exists. Otherwise, its
            // Visible setting is false and the height editor keeps its state.
            this.cbHeights.Visible = props.FixDimensions.Count > 0;
            if (this.cbHeights.Visible)
            {
                this.numHeight.Visible = false;
                // The combo box takes the editor's left edge of 160, so it lines up with the other
                // value controls.
                this.cbHeights.Left = this.numHeight.Left;
                this.cbHeights.DataSource = props.FixDimensions;
                // If the current height is not among the fixed dimensions, no item is selected.
                // The next check then falls back to the first entry.
                this.cbHeights.SelectedItem = props.Height;
                if (this.cbHeights.SelectedIndex < 0)
                    this.cbHeights.SelectedIndex = 0;
            }
            // The flag is cleared before the base call, so handlers raised by the base can
            // transfer data.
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
            // Setting controls below can raise change events. If they call back here, this returns
            // Undefined and avoids nested transfers.
            if (updatingDialogData)
                return UpdateDialogDataResult.Undefined;
            // Any Data that is not a BaseGridRowElementProperties, including null, yields
            // NoDataSet with no changes.
            BaseGridRowElementProperties props = this.Data as BaseGridRowElementProperties;
            if (props == null)
                return UpdateDialogDataResult.NoDataSet;
            UpdateDialogDataResult returnCode = UpdateDialogDataResult.Failed;
            updatingDialogData = true;
            try
            {
                if (updateDialogData)
                {
                    // The stored height includes the top border. For example, editor height 2.75
                    // and border 0.25 store Height 3.0.
                    props.Height = numHeight.Value + numBorder.Value;
                    props.Width = numWidth.Value;
                    // A checked box stores All, and an unchecked box stores Width.
                    props.ResizeOptions = chkContinuous.Checked ? GridResizeOptions.All : GridResizeOptions.Width;
                    props.BorderTop = numBorder.Value;
                    props.IgnoreOpenings = chkIgnoreOpenings.Checked;
                    returnCode = UpdateDialogDataResult.Success;
                }
                else
                {
                    // This reverses the sum above. Height 3.0 with BorderTop 0.25 shows 2.75.
                    numHeight.Value = props.Height - props.BorderTop;
                    numWidth.Value = props.Width;
                    chkContinuous.Checked = props.ResizeOptions == GridResizeOptions.All;
                    numBorder.Value = props.BorderTop;
                    chkIgnoreOpenings.Checked = props.IgnoreOpenings;
                    // User marks a transfer from Data into the controls.
                    returnCode = UpdateDialogDataResult.User;
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and swallowed, and the result stays Failed.
                Torvolio.PrilaZo.Logging.Log(this, "UpdateDialogData", ex, Torvolio.PrilaZo.LoggingType.Error);
            }
            finally
            {
                // The flag is cleared on every exit path, including exceptions.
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

		/// <summary>
		/// The selected material's index is written into Data when Data is a
		/// BaseGridArrayElementProperties. This handler is subscribed before OnMaterialChanged, so
		/// it runs first.
		/// </summary>
		void acmsMaterial_MaterialChanged(object sender, EventArgs e)
		{
			BaseGridArrayElementProperties props = this.Data as BaseGridArrayElementProperties;
			if (props != null)
				props.MaterialId = this.acmsMaterial.Material.VisuMaterialIndex;
		}

		/// <summary>
		/// This builds the controls after the base step for instances constructed with
		/// preInitialize set.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeAlignment();
		}



		/// <summary>
		/// Creates the page's controls in a plain layout: each label with its control on one row,
		/// top to bottom, and connects their events.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.grpProperties = new System.Windows.Forms.GroupBox();
			this.lblMaterial = new System.Windows.Forms.Label();
			this.acmsMaterial = new AECMaterialDynamicSelector();
			this.textureSelector = new TextureTransformSelector();
			this.lblHeight = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.numHeight = new NumericEditor();
			this.numBorder = new NumericEditor();
			this.numWidth = new NumericEditor();
			this.lblBorder = new System.Windows.Forms.Label();
			this.cbHeights = new System.Windows.Forms.ComboBox();
			this.chkContinuous = new System.Windows.Forms.CheckBox();
			this.chkIgnoreOpenings = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			int top = 8;
			this.lblMaterial.Text = ResourceHelper.GetString("GridRowElementPropertiesPage.lblMaterial");
			this.lblMaterial.Name = "lblMaterial";
			this.lblMaterial.SetBounds(8, top + 3, 150, 21);
			this.Controls.Add(this.lblMaterial);
			this.acmsMaterial.Name = "acmsMaterial";
			this.acmsMaterial.SetBounds(160, top, 180, 21);
			this.Controls.Add(this.acmsMaterial);
			top += 26;
			this.textureSelector.Name = "textureSelector";
			this.textureSelector.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.textureSelector);
			top += 26;
			this.lblHeight.Text = ResourceHelper.GetString("GridRowElementPropertiesPage.lblHeight");
			this.lblHeight.Name = "lblHeight";
			this.lblHeight.SetBounds(8, top + 3, 150, 21);
			this.Controls.Add(this.lblHeight);
			this.numHeight.Name = "numHeight";
			this.numHeight.SetBounds(160, top, 180, 21);
			this.Controls.Add(this.numHeight);
			top += 26;
			this.lblBorder.Text = ResourceHelper.GetString("GridRowElementPropertiesPage.lblBorder");
			this.lblBorder.Name = "lblBorder";
			this.lblBorder.SetBounds(8, top + 3, 150, 21);
			this.Controls.Add(this.lblBorder);
			this.numBorder.Name = "numBorder";
			this.numBorder.SetBounds(160, top, 180, 21);
			this.Controls.Add(this.numBorder);
			top += 26;
			this.lblWidth.Text = ResourceHelper.GetString("GridRowElementPropertiesPage.lblWidth");
			this.lblWidth.Name = "lblWidth";
			this.lblWidth.SetBounds(8, top + 3, 150, 21);
			this.Controls.Add(this.lblWidth);
			this.numWidth.Name = "numWidth";
			this.numWidth.SetBounds(160, top, 180, 21);
			this.Controls.Add(this.numWidth);
			top += 26;
			this.cbHeights.Name = "cbHeights";
			this.cbHeights.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.cbHeights);
			top += 26;
			this.chkContinuous.Text = ResourceHelper.GetString("GridRowElementPropertiesPage.chkContinuous");
			this.chkContinuous.Name = "chkContinuous";
			this.chkContinuous.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.chkContinuous);
			top += 26;
			this.chkIgnoreOpenings.Text = ResourceHelper.GetString("GridRowElementPropertiesPage.chkIgnoreOpenings");
			this.chkIgnoreOpenings.Name = "chkIgnoreOpenings";
			this.chkIgnoreOpenings.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.chkIgnoreOpenings);
			top += 26;
			this.numWidth.ValueChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.numHeight.ValueChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.numBorder.ValueChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.chkContinuous.CheckedChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.chkIgnoreOpenings.CheckedChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.acmsMaterial.MaterialChanged += new System.EventHandler(this.acmsMaterial_MaterialChanged);
			this.acmsMaterial.MaterialChanged += new System.EventHandler(this.OnMaterialChanged);
			this.textureSelector.TextureTransformed += new System.EventHandler(this.OnTextureTransformed);
			this.Name = "GridRowElementPropertiesPage";
			this.Text = ResourceHelper.GetString("GridRowElementPropertiesPage.Text");
			this.Size = new System.Drawing.Size(352, top + 8);
			this.ResumeLayout(false);
		}

	}
}
