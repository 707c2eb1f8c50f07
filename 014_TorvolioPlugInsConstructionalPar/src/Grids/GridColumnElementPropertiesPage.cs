/*
 * A dialog page that edits a grid column element's width, height, right border, resize mode,
 * opening handling and material. In normal construction the controls are built at once; in
 * pre-initialization mode only the page size and title are read from resources, and PostInitialize
 * builds the controls later. UpdateDialogData copies values between the controls and the Data
 * object in either direction, and the updatingDialogData flag blocks nested calls. The width
 * editor shows the width without the border, and the border is added back when the width is
 * stored.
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
	public partial class GridColumnElementPropertiesPage : CyUserDialogPage
	{
		/// <summary>
		/// Container released in Dispose.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox grpProperties;
		private System.Windows.Forms.Label lblMaterial;
		private AECMaterialDynamicSelector acmsMaterial;
		private TextureTransformSelector textureSelector;
		private System.Windows.Forms.CheckBox chkIgnoreOpenings;
		private System.Windows.Forms.Label lblHeight;
		private System.Windows.Forms.CheckBox chkContinuous;
		private System.Windows.Forms.Label lblWidth;
		private NumericEditor nBorder;
		private NumericEditor nWidth;
		private NumericEditor nHeight;
		private System.Windows.Forms.Label lblBorder;
		private System.Windows.Forms.ComboBox cbWidths;
        /// <summary>
        /// Creates a new instance of the <see cref="GridColumnElementPropertiesPage"/> class.
        /// </summary>
		public GridColumnElementPropertiesPage() : this(false)
		{
		}
        /// <summary>
        /// Creates a new instance of the <see cref="GridColumnElementPropertiesPage"/> class.
        /// </summary>
        /// <param name="preInitialize">Determines whether the instance is used for pre initialization.</param>
		public GridColumnElementPropertiesPage(bool preInitialize)
		{
			// The pre-initialization path creates no child controls. It only records the stored
			// size and title, and PostInitialize must run before the page has any controls to work
			// with.
			if (preInitialize)
			{
				preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(GridColumnElementPropertiesPage));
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
        /// Updates the dialog data of the variable control or the control itself.
        /// </summary>
        /// <param name="updateDialogData">true to update the dialog data from this control.</param>
        /// <returns>A respective enumeration.</returns>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Setting control values below can raise change events. If those lead back here, this
            // guard returns Undefined instead of starting a second transfer on half-updated
            // values.
            if (updatingDialogData)
                return UpdateDialogDataResult.Undefined;
            // Any Data that is not a BaseGridColumnElementProperties, including null, ends here
            // with NoDataSet, and nothing is read or written.
            BaseGridColumnElementProperties props = this.Data as BaseGridColumnElementProperties;
            if (props == null)
                return UpdateDialogDataResult.NoDataSet;
            // This stays Failed only if an exception interrupts either branch.
            UpdateDialogDataResult returnCode = UpdateDialogDataResult.Failed;
            updatingDialogData = true;
            try
            {
                if (updateDialogData)
                {
                    // The stored width includes the right border. For example, border 0.2 and
                    // editor width 1.0 store Width 1.2.
                    props.Width = nBorder.Value + nWidth.Value;
                    props.Height = nHeight.Value;
                    // The checkbox selects between only two modes: checked stores All, and
                    // unchecked stores Width.
                    props.ResizeOptions = chkContinuous.Checked ? GridResizeOptions.All : GridResizeOptions.Width;
                    props.BorderRight = nBorder.Value;
                    props.IgnoreOpenings = chkIgnoreOpenings.Checked;
                    returnCode = UpdateDialogDataResult.Success;
                }
                else
                {
                    // This reverses the sum used when writing. Width 1.2 with BorderRight 0.2
                    // shows 0.2 in the border editor and 1.0 in the width editor.
                    nBorder.Value = props.BorderRight;
                    nWidth.Value = props.Width - props.BorderRight;
                    nHeight.Value = props.Height;
                    // Any ResizeOptions value other than All leaves the box unchecked.
                    chkContinuous.Checked = props.ResizeOptions == GridResizeOptions.All;
                    chkIgnoreOpenings.Checked = props.IgnoreOpenings;
                    returnCode = UpdateDialogDataResult.User;
                }
            }
            catch (Exception ex)
            {
                // The exception is logged, not rethrown, so the caller sees Failed.
                Torvolio.PrilaZo.Logging.Log(this, "UpdateDialogData", ex, Torvolio.PrilaZo.LoggingType.Error);
            }
            finally
            {
                // The flag is cleared even after an exception, so later transfers are not blocked.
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
		/// The material index is written straight into Data, and nothing happens when Data is not a
		/// BaseGridArrayElementProperties. InitializeComponent subscribes this handler before
		/// OnMaterialChanged, so it runs first.
		/// </summary>
		void acmsMaterial_MaterialChanged(object sender, EventArgs e)
		{
			BaseGridArrayElementProperties props = this.Data as BaseGridArrayElementProperties;
			if (props != null)
				props.MaterialId = this.acmsMaterial.Material.VisuMaterialIndex;
		}

		/// <summary>
		/// This is the deferred control-building step for pages created with preInitialize set.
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
			this.chkIgnoreOpenings = new System.Windows.Forms.CheckBox();
			this.lblHeight = new System.Windows.Forms.Label();
			this.chkContinuous = new System.Windows.Forms.CheckBox();
			this.lblWidth = new System.Windows.Forms.Label();
			this.nBorder = new NumericEditor();
			this.nWidth = new NumericEditor();
			this.nHeight = new NumericEditor();
			this.lblBorder = new System.Windows.Forms.Label();
			this.cbWidths = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			int top = 8;
			this.lblMaterial.Text = ResourceHelper.GetString("GridColumnElementPropertiesPage.lblMaterial");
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
			this.chkIgnoreOpenings.Text = ResourceHelper.GetString("GridColumnElementPropertiesPage.chkIgnoreOpenings");
			this.chkIgnoreOpenings.Name = "chkIgnoreOpenings";
			this.chkIgnoreOpenings.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.chkIgnoreOpenings);
			top += 26;
			this.chkContinuous.Text = ResourceHelper.GetString("GridColumnElementPropertiesPage.chkContinuous");
			this.chkContinuous.Name = "chkContinuous";
			this.chkContinuous.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.chkContinuous);
			top += 26;
			this.lblBorder.Text = ResourceHelper.GetString("GridColumnElementPropertiesPage.lblBorder");
			this.lblBorder.Name = "lblBorder";
			this.lblBorder.SetBounds(8, top + 3, 150, 21);
			this.Controls.Add(this.lblBorder);
			this.nBorder.Name = "nBorder";
			this.nBorder.SetBounds(160, top, 180, 21);
			this.Controls.Add(this.nBorder);
			top += 26;
			this.lblWidth.Text = ResourceHelper.GetString("GridColumnElementPropertiesPage.lblWidth");
			this.lblWidth.Name = "lblWidth";
			this.lblWidth.SetBounds(8, top + 3, 150, 21);
			this.Controls.Add(this.lblWidth);
			this.nWidth.Name = "nWidth";
			this.nWidth.SetBounds(160, top, 180, 21);
			this.Controls.Add(this.nWidth);
			top += 26;
			this.lblHeight.Text = ResourceHelper.GetString("GridColumnElementPropertiesPage.lblHeight");
			this.lblHeight.Name = "lblHeight";
			this.lblHeight.SetBounds(8, top + 3, 150, 21);
			this.Controls.Add(this.lblHeight);
			this.nHeight.Name = "nHeight";
			this.nHeight.SetBounds(160, top, 180, 21);
			this.Controls.Add(this.nHeight);
			top += 26;
			this.cbWidths.Name = "cbWidths";
			this.cbWidths.SetBounds(8, top, 332, 21);
			this.Controls.Add(this.cbWidths);
			top += 26;
			this.nWidth.ValueChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.nHeight.ValueChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.nBorder.ValueChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.chkContinuous.CheckedChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.chkIgnoreOpenings.CheckedChanged += new System.EventHandler(this.OnVisualParamChanged);
			this.acmsMaterial.MaterialChanged += new System.EventHandler(this.acmsMaterial_MaterialChanged);
			this.acmsMaterial.MaterialChanged += new System.EventHandler(this.OnMaterialChanged);
			this.textureSelector.TextureTransformed += new System.EventHandler(this.OnTextureTransformed);
			this.Name = "GridColumnElementPropertiesPage";
			this.Text = ResourceHelper.GetString("GridColumnElementPropertiesPage.Text");
			this.Size = new System.Drawing.Size(352, top + 8);
			this.ResumeLayout(false);
		}

	}
}
