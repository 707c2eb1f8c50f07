/*
 * Edits a FillProperties object held in Data through a modal dialog. A five-item option set picks
 * the fill style, and the color, hatch, gradient and image controls are enabled to match that
 * choice. UpdateDialogData moves values from the controls into the data when validating, or from
 * the data into the controls otherwise, and then re-applies the enabled state. The image path
 * takes its own route: picking a file writes ImagePath straight into the data in
 * pickImage_PathChanged and refreshes the preview. The inherited updatingDialogData flag is shared
 * by both routes so that loading the controls is not taken as a user edit.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;

using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Misc;

using Torvolio.WelneRel.Controls;

using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.CyGUI.Base;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyGUI.Drawing
{
    /// <summary>
    /// A Fill Properties dialog.
    /// </summary>
    public class FillPropertiesDialog : CyDialog
    {
        #region private members

        private GroupBox grpFillStyle;
        /// <summary>
        /// Its item values are the integers 0 to 4, which are cast directly to and from FillStyle.
        /// </summary>
        private UltraOptionSet optFillStyle;
        private GroupBox grpOptions;
        /// <summary>
        /// Shared by the Solid, Hatch and LinearGradient styles; EnableControls rewrites its text
        /// for each of them.
        /// </summary>
        private Label lblFillColor;
        private Label lblBackColor;
        private Label lblLinearGradientMode;
        private Label lblHatchStyle;
        private HatchStyleComboBox cboHatchStyle;
        private LinearGradientModeComboBox cboLinearGradientMode;
        private GroupBox grpImage;
        private FilePicker pickImage;
        private Label lblPath;
        private PathLabel lblImagePath;
        /// <summary>
        /// Hidden each time EnableControls runs, as lblImagePath is; no code here makes either one
        /// visible.
        /// </summary>
        private CheckBox chkStoreImagePath;
        private PictureBox picPreview;
        private ColorSelector colFillColor;
        private ColorSelector colBackColor;
        private Label lblTransparency;
        /// <summary>
        /// Set to a maximum of 1 with a percentage value type. It is the only control wired to both
        /// ValueChanging and ValueChanged.
        /// </summary>
        private NumericEditor numTransparency;
        private System.ComponentModel.IContainer components;

        #endregion
    
        #region public members

        /// <summary>
        /// Hooks the value controls to the base change handlers once InitializeComponent has
        /// created them; pickImage and picPreview are wired inside InitializeComponent instead.
        /// </summary>
        public FillPropertiesDialog() : base(DialogCreateFlags.HelpButton)
        {
            InitializeComponent();

            optFillStyle.ValueChanged += new EventHandler(OnDialogChanged);
            colFillColor.ColorChanged += new EventHandler(OnDialogChanged);
            colBackColor.ColorChanged += new EventHandler(OnDialogChanged);
            cboHatchStyle.SelectedValueChanged += new EventHandler(OnDialogChanged);
            // Transparency also reports in-progress edits through OnDialogChanging, before the
            // final ValueChanged.
            numTransparency.ValueChanging += new EventHandler(OnDialogChanging);
            numTransparency.ValueChanged += new EventHandler(OnDialogChanged);
            cboLinearGradientMode.SelectedValueChanged += new EventHandler(OnDialogChanged);
        }

        #endregion

        #region protected members

        /// <summary>
        /// Releases the resources used by this Component.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region privat members

        /// <summary>
        /// Clicking the preview image is a second way to choose the texture file.
        /// </summary>
        private void picPreview_Click(object sender, EventArgs e)
        {
            // preset open dialog with last picked image path
            CyOpenFileDialog dlg = new CyOpenFileDialog(CyFileType.BitmapFile);
            // The dialog is preset only when the file exists, so an empty or stale path just opens
            // it without a selection.
            if(!String.IsNullOrEmpty(pickImage.Path) && System.IO.File.Exists(pickImage.Path))
            {
                dlg.InitialFile = pickImage.Path;
            }

            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                // Prefers a path relative to the bitmap default paths; when that lookup returns
                // null, the full chosen path is kept.
                System.String path = IOManager.IORegistry[CyFileType.BitmapFile].DefaultPaths.GetRelativePath(dlg.ChosenFile);
                pickImage.Path = path != null ? path : dlg.ChosenFile;

                // data will be updated through pickImage.PathChanged()
            }
        }
        
        #region pickImage

        /// <summary>
        /// Writes the picked path straight into the data, because UpdateDialogData never copies
        /// ImagePath from the controls.
        /// </summary>
        private void pickImage_PathChanged(object sender, EventArgs e)
        {
            // UpdateDialogData assigns pickImage.Path while loading the controls, and this guard
            // keeps that load from being written back as a new pick.
            if (updatingDialogData)
                return;

            FillProperties fillProperties = Data as FillProperties;
            if (fillProperties == null)
                return;

            // Any pick turns StoreImagePath on; chkStoreImagePath is never read.
            fillProperties.StoreImagePath = true;
            fillProperties.ImagePath = pickImage.Path;

            UpdatePreview(fillProperties);
        }
        
        private void UpdatePreview(FillProperties fillProperties)
        {
            if (fillProperties == null)
            {
                return;
            }
                
            // Shows the image that the FillProperties yields for its current ImagePath. Refresh
            // repaints at once.
            picPreview.Image = fillProperties.Image;
            picPreview.Refresh();
        }

        #endregion

        /// <summary>
        /// Adjusts the data before the base initialization runs.
        /// </summary>
        protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
        {
            FillProperties fillProperties = Data as FillProperties;

            // symbol fills cannot be edited here, they are shown as empty
            if (fillProperties != null)
            {
                if (fillProperties.FillStyle == FillStyle.Symbol)
                {
                    // This changes the Data object itself, not only what the controls show.
                    fillProperties.FillStyle = FillStyle.Empty;
                }
            }

            base.OnInitDialog(sender, e);
        }

        /// <summary>
        /// With true, copies the controls into the FillProperties and returns DataValidated. With
        /// false, loads the controls from it and returns DialogUpdated. In both cases
        /// EnableControls runs afterwards.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call made while an update is already in progress returns NoOperation and leaves
            // data and controls untouched.
            if (updatingDialogData)
                return UpdateDialogDataResult.NoOperation;

            FillProperties fillProperties = Data as FillProperties;
            // Data that is not a FillProperties, including null, is reported as DataTypeInvalid.
            if (fillProperties == null)
                return UpdateDialogDataResult.DataTypeInvalid;

            // Set before any control is written, so that handlers raised by these assignments,
            // such as pickImage_PathChanged, see the update in progress.
            updatingDialogData = true;

            UpdateDialogDataResult result;

            // The fill style is cast in both directions, so the option items' DataValues 0 to 4
            // must match FillStyle's integer values.
            if (updateDialogData)
            {
                // validate dialog controls to data
                fillProperties.FillStyle = (FillStyle)optFillStyle.Value;
                // ImagePath is not copied here; pickImage_PathChanged has already stored it.
                fillProperties.FillColor = colFillColor.Color;
                fillProperties.BackColor = colBackColor.Color;
                fillProperties.HatchStyle = cboHatchStyle.SelectedHatchStyle;
                fillProperties.LinearGradientMode = cboLinearGradientMode.SelectedLinearGradientMode;
                // The value cannot exceed 1 because of the editor's MaxValue.
                fillProperties.Transparency = numTransparency.Value;

                result = UpdateDialogDataResult.DataValidated;
            }
            else
            {
                // update dialog controls from data
                optFillStyle.Value = (int)fillProperties.FillStyle;
                colFillColor.Color = fillProperties.FillColor;
                colBackColor.Color = fillProperties.BackColor;
                cboHatchStyle.SelectedHatchStyle = fillProperties.HatchStyle;
                cboLinearGradientMode.SelectedLinearGradientMode = fillProperties.LinearGradientMode;
                numTransparency.Value = fillProperties.Transparency;
                // If this assignment raises PathChanged, the flag set above makes the handler
                // ignore it.
                pickImage.Path = fillProperties.ImagePath;

                // Loads the preview from the ImagePath just shown.
                UpdatePreview(fillProperties);

                result = UpdateDialogDataResult.DialogUpdated;
            }

            // Runs for both directions, so the enabled state follows the option set's current
            // value.
            EnableControls();

            // Cleared before returning, so later user edits reach pickImage_PathChanged normally.
            updatingDialogData = false;

            return result;
        }

        /// <summary>
        /// Enables controls of this window in regard to the current fill style.
        /// </summary>
        private void EnableControls()
        {
            // Everything is disabled first so each case only enables its own controls. The
            // transparency editor and its label are never touched here and stay enabled for every
            // style.
            lblFillColor.Enabled = false;
            colFillColor.Enabled = false;
            lblBackColor.Enabled = false;
            colBackColor.Enabled = false;
            lblHatchStyle.Enabled = false;
            cboHatchStyle.Enabled = false;
            lblPath.Enabled = false;
            pickImage.Enabled = false;
            lblImagePath.Visible = false;
            chkStoreImagePath.Visible = false;
            picPreview.Enabled = false;
            lblLinearGradientMode.Enabled = false;
            cboLinearGradientMode.Enabled = false;

            // Reads the option set rather than the data, so the layout follows the user's choice
            // before it is validated.
            switch ((FillStyle)optFillStyle.Value)
            {
                // Empty leaves every style-specific control disabled.
                case FillStyle.Empty:
                    break;

                case FillStyle.Solid:
                    {
                        lblFillColor.Text = ResourceHelper.GetString("strFillColor");
                        lblFillColor.Enabled = true;
                        colFillColor.Enabled = true;
                    }
                    break;

                // Texture enables only the image picker, its label and the preview.
                case FillStyle.Texture:
                    {
                        lblPath.Enabled = true;
                        pickImage.Enabled = true;
                        picPreview.Enabled = true;
                    }
                    break;

                case FillStyle.Hatch:
                    {
                        // The two shared color labels are renamed for Hatch, to hatch color and
                        // back color.
                        lblFillColor.Text = ResourceHelper.GetString("strHatchColor");
                        lblFillColor.Enabled = true;
                        colFillColor.Enabled = true;
                        lblBackColor.Text = ResourceHelper.GetString("strBackColor");
                        lblBackColor.Enabled = true;
                        colBackColor.Enabled = true;
                        lblHatchStyle.Enabled = true;
                        cboHatchStyle.Enabled = true;
                    }
                    break;

                case FillStyle.LinearGradient:
                    {
                        // For a linear gradient, the fill and back color selectors serve as start
                        // and end colors.
                        lblFillColor.Text = ResourceHelper.GetString("strStartColor");
                        lblFillColor.Enabled = true;
                        colFillColor.Enabled = true;
                        lblBackColor.Text = ResourceHelper.GetString("strEndColor");
                        lblBackColor.Enabled = true;
                        colBackColor.Enabled = true;
                        lblLinearGradientMode.Enabled = true;
                        cboLinearGradientMode.Enabled = true;
                    }
                    break;

            }
        }

        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FillPropertiesDialog));
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
            Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
            this.grpFillStyle = new System.Windows.Forms.GroupBox();
            this.optFillStyle = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.grpOptions = new System.Windows.Forms.GroupBox();
            this.colBackColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
            this.colFillColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
            this.cboLinearGradientMode = new Torvolio.CyGUI.Controls.LinearGradientModeComboBox();
            this.cboHatchStyle = new Torvolio.CyGUI.Controls.HatchStyleComboBox();
            this.lblHatchStyle = new System.Windows.Forms.Label();
            this.lblLinearGradientMode = new System.Windows.Forms.Label();
            this.lblBackColor = new System.Windows.Forms.Label();
            this.lblFillColor = new System.Windows.Forms.Label();
            this.grpImage = new System.Windows.Forms.GroupBox();
            this.pickImage = new Torvolio.WelneRel.Controls.FilePicker();
            this.lblPath = new System.Windows.Forms.Label();
            this.chkStoreImagePath = new System.Windows.Forms.CheckBox();
            this.picPreview = new System.Windows.Forms.PictureBox();
            this.lblImagePath = new Torvolio.CyGUI.Controls.PathLabel();
            this.lblTransparency = new System.Windows.Forms.Label();
            this.numTransparency = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpFillStyle.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.optFillStyle)).BeginInit();
            this.grpOptions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboLinearGradientMode)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboHatchStyle)).BeginInit();
            this.grpImage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTransparency)).BeginInit();
            this.SuspendLayout();
            // 
            // grpFillStyle
            // 
            this.grpFillStyle.Controls.Add(this.optFillStyle);
            resources.ApplyResources(this.grpFillStyle, "grpFillStyle");
            this.grpFillStyle.Name = "grpFillStyle";
            this.grpFillStyle.TabStop = false;
            // 
            // optFillStyle
            // 
            this.optFillStyle.BackColor = System.Drawing.Color.Transparent;
            this.optFillStyle.BackColorInternal = System.Drawing.Color.Transparent;
            this.optFillStyle.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            valueListItem1.DataValue = 0;
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem1.ForceApplyResources = "DisplayText";
            valueListItem2.DataValue = 1;
            resources.ApplyResources(valueListItem2, "valueListItem2");
            valueListItem2.ForceApplyResources = "DisplayText";
            valueListItem3.DataValue = 2;
            resources.ApplyResources(valueListItem3, "valueListItem3");
            valueListItem3.ForceApplyResources = "DisplayText";
            valueListItem4.DataValue = 3;
            resources.ApplyResources(valueListItem4, "valueListItem4");
            valueListItem4.ForceApplyResources = "DisplayText";
            valueListItem5.DataValue = 4;
            resources.ApplyResources(valueListItem5, "valueListItem5");
            valueListItem5.ForceApplyResources = "DisplayText";
            this.optFillStyle.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3,
            valueListItem4,
            valueListItem5});
            this.optFillStyle.ItemSpacingVertical = 4;
            resources.ApplyResources(this.optFillStyle, "optFillStyle");
            this.optFillStyle.Name = "optFillStyle";
            this.optFillStyle.TextIndentation = 2;
            // 
            // grpOptions
            // 
            this.grpOptions.Controls.Add(this.lblTransparency);
            this.grpOptions.Controls.Add(this.colBackColor);
            this.grpOptions.Controls.Add(this.numTransparency);
            this.grpOptions.Controls.Add(this.colFillColor);
            this.grpOptions.Controls.Add(this.cboLinearGradientMode);
            this.grpOptions.Controls.Add(this.cboHatchStyle);
            this.grpOptions.Controls.Add(this.lblHatchStyle);
            this.grpOptions.Controls.Add(this.lblLinearGradientMode);
            this.grpOptions.Controls.Add(this.lblBackColor);
            this.grpOptions.Controls.Add(this.lblFillColor);
            resources.ApplyResources(this.grpOptions, "grpOptions");
            this.grpOptions.Name = "grpOptions";
            this.grpOptions.TabStop = false;
            // 
            // colBackColor
            // 
            this.colBackColor.Color = System.Drawing.Color.White;
            resources.ApplyResources(this.colBackColor, "colBackColor");
            this.colBackColor.Name = "colBackColor";
            // 
            // colFillColor
            // 
            this.colFillColor.Color = System.Drawing.Color.White;
            resources.ApplyResources(this.colFillColor, "colFillColor");
            this.colFillColor.Name = "colFillColor";
            // 
            // cboLinearGradientMode
            // 
            this.cboLinearGradientMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboLinearGradientMode, "cboLinearGradientMode");
            this.cboLinearGradientMode.Name = "cboLinearGradientMode";
            // 
            // cboHatchStyle
            // 
            this.cboHatchStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.cboHatchStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboHatchStyle, "cboHatchStyle");
            this.cboHatchStyle.Name = "cboHatchStyle";
            // 
            // lblHatchStyle
            // 
            resources.ApplyResources(this.lblHatchStyle, "lblHatchStyle");
            this.lblHatchStyle.Name = "lblHatchStyle";
            // 
            // lblLinearGradientMode
            // 
            resources.ApplyResources(this.lblLinearGradientMode, "lblLinearGradientMode");
            this.lblLinearGradientMode.Name = "lblLinearGradientMode";
            // 
            // lblBackColor
            // 
            resources.ApplyResources(this.lblBackColor, "lblBackColor");
            this.lblBackColor.Name = "lblBackColor";
            // 
            // lblFillColor
            // 
            resources.ApplyResources(this.lblFillColor, "lblFillColor");
            this.lblFillColor.Name = "lblFillColor";
            // 
            // grpImage
            // 
            this.grpImage.Controls.Add(this.pickImage);
            this.grpImage.Controls.Add(this.lblPath);
            this.grpImage.Controls.Add(this.chkStoreImagePath);
            this.grpImage.Controls.Add(this.picPreview);
            this.grpImage.Controls.Add(this.lblImagePath);
            resources.ApplyResources(this.grpImage, "grpImage");
            this.grpImage.Name = "grpImage";
            this.grpImage.TabStop = false;
            // 
            // pickImage
            // 
            this.pickImage.FileType = Torvolio.PrilaZo.IO.CyFileType.BitmapFile;
            resources.ApplyResources(this.pickImage, "pickImage");
            this.pickImage.Name = "pickImage";
            this.pickImage.PathChanged += new System.EventHandler(this.pickImage_PathChanged);
            // 
            // lblPath
            // 
            resources.ApplyResources(this.lblPath, "lblPath");
            this.lblPath.Name = "lblPath";
            // 
            // chkStoreImagePath
            // 
            resources.ApplyResources(this.chkStoreImagePath, "chkStoreImagePath");
            this.chkStoreImagePath.Name = "chkStoreImagePath";
            // 
            // picPreview
            // 
            this.picPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.picPreview.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.picPreview, "picPreview");
            this.picPreview.Name = "picPreview";
            this.picPreview.TabStop = false;
            this.picPreview.Click += new System.EventHandler(this.picPreview_Click);
            // 
            // lblImagePath
            // 
            resources.ApplyResources(this.lblImagePath, "lblImagePath");
            this.lblImagePath.Name = "lblImagePath";
            // 
            // lblTransparency
            // 
            resources.ApplyResources(this.lblTransparency, "lblTransparency");
            this.lblTransparency.Name = "lblTransparency";
            // 
            // numTransparency
            // 
            this.numTransparency.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numTransparency, "numTransparency");
            this.numTransparency.MaxValue = 1D;
            this.numTransparency.Name = "numTransparency";
            this.numTransparency.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Percentage;
            // 
            // FillPropertiesDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.grpImage);
            this.Controls.Add(this.grpOptions);
            this.Controls.Add(this.grpFillStyle);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Name = "FillPropertiesDialog";
            this.Controls.SetChildIndex(this.grpFillStyle, 0);
            this.Controls.SetChildIndex(this.grpOptions, 0);
            this.Controls.SetChildIndex(this.grpImage, 0);
            this.grpFillStyle.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.optFillStyle)).EndInit();
            this.grpOptions.ResumeLayout(false);
            this.grpOptions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboLinearGradientMode)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboHatchStyle)).EndInit();
            this.grpImage.ResumeLayout(false);
            this.grpImage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTransparency)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
