/*
 * Provides the property page for a bearer's dimensions, its per-face 2D line display and its
 * per-face materials, all bound to a BaseWallProperties object held in Data. OnInitDialogPage
 * fills the two face combos, finds a sibling page's BaseLayoutProperties and subscribes the wall
 * properties to its thickness changes. UpdateDialogData moves values in either direction between
 * editors and data, and on save it also pushes the new thickness into the layout. The combo
 * handlers use the selected index to pick the matching entry in the wall's line-property, material
 * and texture-transform lists. Dispose removes the thickness subscription again.
 */
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts.Bearer
{
  public class BearerPropertiesPage : CyUserDialogPage
  {
    public BearerPropertiesPage()
    {
      InitializeComponent();
    }

    private Infragistics.Win.Misc.UltraGroupBox grpDimensions;

    private NumericEditor edtWidth;

    private Label lblWidth;

    private Label lblLength;

    /// <summary>
    /// Disabled in OnInitDialogPage, so on save the length written back is the value loaded into
    /// the editor.
    /// </summary>
    private NumericEditor edtLength;

    private Infragistics.Win.Misc.UltraGroupBox grpDisplayFormat2D;

    private Infragistics.Win.Misc.UltraGroupBox grpMaterial;

    private Infragistics.Win.UltraWinEditors.UltraComboEditor cboMatWallFace;

    private Label lblMatWallFace;

    private TextureTransformSelector textureTransformSelector;

    private NumericEditor edtHeight;

    private Label lblHeight;

    private AECMaterialSelector aecMaterialSelector;

    /// <summary>
    /// Layout properties found on another page of the same dialog; it stays null until
    /// OnInitDialogPage runs, or if no page carries them.
    /// </summary>
    private BaseLayoutProperties baseLayoutProps;

    private Infragistics.Win.Misc.UltraButton btnTransfer;

    /// <summary>
    /// After a face is chosen, this holds that face's entry from WallFaceLineProps itself, so edits
    /// in the preview change that face directly.
    /// </summary>
    private LinePropertiesPreview prvLineProperties;

    private Label lblLineProperties;

    private Label lblWallFace;

    private Infragistics.Win.UltraWinEditors.UltraComboEditor cboWallFace;

    private readonly System.ComponentModel.Container components;

    /// <summary>
    /// Runs base disposal first, then reads Data again to reach the wall properties that
    /// OnInitDialogPage subscribed, and detaches their handler from the layout's ThicknessChanged.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
      BaseWallProperties baseWallProperties = base.Data as BaseWallProperties;
      if (this.baseLayoutProps != null && baseWallProperties != null)
      {
        this.baseLayoutProps.ThicknessChanged -= new ThicknessChangedFunc(baseWallProperties.OnThicknessChanged);
      }
    }

    /// <summary>
    /// The length editor is locked even when Data is not wall properties. In that case the method
    /// returns before base.OnInitDialogPage, leaving the combos empty and nothing subscribed.
    /// </summary>
    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      this.edtLength.Enabled = false;
      BaseWallProperties baseWallProperties = base.Data as BaseWallProperties;
      if (baseWallProperties == null)
      {
        return;
      }
      // The combos must be filled before index 0 is selected below. Otherwise there is no item at
      // that index.
      this.InitWallFaces();
      this.InitMatWallFaces(baseWallProperties);
      this.cboWallFace.SelectedIndex = 0;
      this.cboMatWallFace.SelectedIndex = 0;
      // Looked up here so that UpdateDialogData and Dispose can use it later. Wall properties then
      // follow thickness edits made on the layout page.
      this.baseLayoutProps = this.FindLayoutProperties();
      if (this.baseLayoutProps != null)
      {
        this.baseLayoutProps.ThicknessChanged += new ThicknessChangedFunc(baseWallProperties.OnThicknessChanged);
      }
      base.OnInitDialogPage(sender, e);
    }

    /// <summary>
    /// A true argument copies editors into the data and returns DialogDataUpdated. A false argument
    /// copies data into the editors and returns PageUpdated. A call made while another is running
    /// returns None, and a missing Data returns Error.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      if (this.updatingDialogData)
      {
        return UpdateDialogDataResult.None;
      }
      BaseWallProperties baseWallProperties = base.Data as BaseWallProperties;
      if (baseWallProperties == null)
      {
        return UpdateDialogDataResult.Error;
      }
      // Guards against re-entry while values are written, for example when setting an editor value
      // leads back into this method.
      this.updatingDialogData = true;
      UpdateDialogDataResult result;
      if (updateDialogData)
      {
        baseWallProperties.Length = this.edtLength.Value;
        baseWallProperties.Height = this.edtHeight.Value;
        baseWallProperties.Thickness = this.edtWidth.Value;
        if (this.baseLayoutProps != null)
        {
          // Keeps the layout in step with the width just stored, so both pages agree on thickness.
          this.baseLayoutProps.AdjustLayout(baseWallProperties.Thickness);
        }
        result = UpdateDialogDataResult.DialogDataUpdated;
      }
      else
      {
        this.edtWidth.Value = baseWallProperties.Thickness;
        if (this.baseLayoutProps != null)
        {
          // When a layout page exists, its thickness overrides the wall's value that was written
          // just above.
          this.edtWidth.Value = this.baseLayoutProps.Thickness;
        }
        else
        {
          this.edtWidth.Value = baseWallProperties.Thickness;
        }
        this.edtLength.Value = baseWallProperties.Length;
        this.edtHeight.Value = baseWallProperties.Height;
        result = UpdateDialogDataResult.PageUpdated;
      }
      this.updatingDialogData = false;
      return result;
    }

    /// <summary>
    /// Scans the other pages of the same dialog container and returns the data object of the first
    /// page holding BaseLayoutProperties. It skips this page and returns null when no page has
    /// them.
    /// </summary>
    private BaseLayoutProperties FindLayoutProperties()
    {
      foreach (CyPageNode cyPageNode in base.PageNode.DialogPageContainer.PageNodes)
      {
        if (cyPageNode.DialogPage != this)
        {
          BaseLayoutProperties baseLayoutProperties = cyPageNode.DataObject as BaseLayoutProperties;
          if (baseLayoutProperties != null)
          {
            return baseLayoutProperties;
          }
        }
      }
      return null;
    }

    /// <summary>
    /// The order of items is right, rear, left, front. Item i is used as the index into
    /// WallFaceLineProps in cboWallFace_ValueChanged, so this order must match that list.
    /// </summary>
    private void InitWallFaces()
    {
      this.cboWallFace.Items.Add(ResourceHelper.GetString("strBearerFaceRight"));
      this.cboWallFace.Items.Add(ResourceHelper.GetString("strBearerFaceRear"));
      this.cboWallFace.Items.Add(ResourceHelper.GetString("strBearerFaceLeft"));
      this.cboWallFace.Items.Add(ResourceHelper.GetString("strBearerFaceFront"));
    }

    private void InitMatWallFaces(BaseWallProperties wallProps)
    {
      if (wallProps == null)
      {
        return;
      }
      // The out flag returned with each description is not read.
      bool flag = false;
      // Adds one entry per material, so combo index i matches Materials[i] and
      // TextureTransformList[i]. The material selector starts on the first material when any
      // exist.
      for (int i = 0; i < wallProps.Materials.Count; i++)
      {
        this.cboMatWallFace.Items.Add(wallProps.GetMatWallFaceDescription(i, out flag));
      }
      if (wallProps.Materials.Count > 0)
      {
        this.aecMaterialSelector.InitializeSelection(wallProps.Materials, 0);
      }
    }

    private void btnTransfer_Click(object sender, EventArgs e)
    {
      BaseWallProperties baseWallProperties = base.Data as BaseWallProperties;
      if (baseWallProperties == null)
      {
        return;
      }
      // After a Yes answer, copies the preview's current settings into every face's line
      // properties. Because the preview holds the selected face's entry, this spreads that face's
      // style to all faces.
      string text = ResourceHelper.GetString("strTransferLinedates");
      string text2 = ResourceHelper.GetString("strCaptionTransferLinedates");
      if (MessageBox.Show(this, text, text2, MessageBoxButtons.YesNo) == DialogResult.Yes)
      {
        foreach (LineProperties lineProperties in baseWallProperties.WallFaceLineProps)
        {
          lineProperties.CopyValuesFrom(this.prvLineProperties.LineProperties);
        }
      }
    }

    private void cboWallFace_ValueChanged(object sender, EventArgs e)
    {
      BaseWallProperties baseWallProperties = base.Data as BaseWallProperties;
      if (baseWallProperties == null)
      {
        return;
      }
      int selectedIndex = this.cboWallFace.SelectedIndex;
      // An index of -1 (no selection) or one past the list's end leaves the preview unchanged.
      if (selectedIndex < 0 || selectedIndex >= baseWallProperties.WallFaceLineProps.Count)
      {
        return;
      }
      this.prvLineProperties.LineProperties = baseWallProperties.WallFaceLineProps[selectedIndex];
      this.prvLineProperties.Invalidate();
    }

    private void cboMatWallFace_ValueChanged(object sender, EventArgs e)
    {
      BaseWallProperties baseWallProperties = base.Data as BaseWallProperties;
      if (baseWallProperties == null)
      {
        return;
      }
      int selectedIndex = this.cboMatWallFace.SelectedIndex;
      // Each list is bounds-checked on its own. If an index lies past the end of only one list,
      // only that selector is left unchanged.
      if (selectedIndex >= 0 && selectedIndex < baseWallProperties.Materials.Count)
      {
        this.aecMaterialSelector.InitializeSelection(baseWallProperties.Materials, selectedIndex);
      }
      if (selectedIndex >= 0 && selectedIndex < baseWallProperties.TextureTransformList.Count)
      {
        this.textureTransformSelector.TextureTransform = baseWallProperties.TextureTransformList[selectedIndex];
      }
    }

    /// <summary>
    /// Builds the dimensions, 2D display and material groups, with text and placement taken from
    /// resources. Height, width and length accept no less than 0.01, and width accepts at most 10.
    /// It also wires the button and both combo handlers.
    /// </summary>
    private void InitializeComponent()
    {
      ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(BearerPropertiesPage));
      this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
      this.edtHeight = new NumericEditor();
      this.lblHeight = new Label();
      this.edtWidth = new NumericEditor();
      this.edtLength = new NumericEditor();
      this.lblWidth = new Label();
      this.lblLength = new Label();
      this.grpDisplayFormat2D = new Infragistics.Win.Misc.UltraGroupBox();
      this.btnTransfer = new Infragistics.Win.Misc.UltraButton();
      this.prvLineProperties = new LinePropertiesPreview();
      this.lblLineProperties = new Label();
      this.lblWallFace = new Label();
      this.cboWallFace = new Infragistics.Win.UltraWinEditors.UltraComboEditor();
      this.grpMaterial = new Infragistics.Win.Misc.UltraGroupBox();
      this.aecMaterialSelector = new AECMaterialSelector();
      this.textureTransformSelector = new TextureTransformSelector();
      this.lblMatWallFace = new Label();
      this.cboMatWallFace = new Infragistics.Win.UltraWinEditors.UltraComboEditor();
      ((ISupportInitialize)this.grpDimensions).BeginInit();
      this.grpDimensions.SuspendLayout();
      ((ISupportInitialize)this.edtHeight).BeginInit();
      ((ISupportInitialize)this.edtWidth).BeginInit();
      ((ISupportInitialize)this.edtLength).BeginInit();
      ((ISupportInitialize)this.grpDisplayFormat2D).BeginInit();
      this.grpDisplayFormat2D.SuspendLayout();
      ((ISupportInitialize)this.cboWallFace).BeginInit();
      ((ISupportInitialize)this.grpMaterial).BeginInit();
      this.grpMaterial.SuspendLayout();
      ((ISupportInitialize)this.aecMaterialSelector).BeginInit();
      ((ISupportInitialize)this.cboMatWallFace).BeginInit();
      ((ISupportInitialize)this).BeginInit();
      this.SuspendLayout();
      this.grpDimensions.Controls.Add(this.edtHeight);
      this.grpDimensions.Controls.Add(this.lblHeight);
      this.grpDimensions.Controls.Add(this.edtWidth);
      this.grpDimensions.Controls.Add(this.edtLength);
      this.grpDimensions.Controls.Add(this.lblWidth);
      this.grpDimensions.Controls.Add(this.lblLength);
      componentResourceManager.ApplyResources(this.grpDimensions, "grpDimensions");
      this.grpDimensions.Name = "grpDimensions";
      this.edtHeight.BackColor = Color.Transparent;
      componentResourceManager.ApplyResources(this.edtHeight, "edtHeight");
      this.edtHeight.MinValue = 0.01;
      this.edtHeight.Name = "edtHeight";
      this.edtHeight.Value = 1.0;
      this.edtHeight.ValueType = NumericValueType.Double;
      componentResourceManager.ApplyResources(this.lblHeight, "lblHeight");
      this.lblHeight.Name = "lblHeight";
      this.edtWidth.BackColor = Color.Transparent;
      componentResourceManager.ApplyResources(this.edtWidth, "edtWidth");
      this.edtWidth.MaxValue = 10.0;
      this.edtWidth.MinValue = 0.01;
      this.edtWidth.Name = "edtWidth";
      this.edtWidth.Value = 1.0;
      this.edtWidth.ValueType = NumericValueType.Double;
      this.edtLength.BackColor = Color.Transparent;
      componentResourceManager.ApplyResources(this.edtLength, "edtLength");
      this.edtLength.MinValue = 0.01;
      this.edtLength.Name = "edtLength";
      this.edtLength.Value = 1.0;
      this.edtLength.ValueType = NumericValueType.Double;
      componentResourceManager.ApplyResources(this.lblWidth, "lblWidth");
      this.lblWidth.Name = "lblWidth";
      componentResourceManager.ApplyResources(this.lblLength, "lblLength");
      this.lblLength.Name = "lblLength";
      this.grpDisplayFormat2D.Controls.Add(this.btnTransfer);
      this.grpDisplayFormat2D.Controls.Add(this.prvLineProperties);
      this.grpDisplayFormat2D.Controls.Add(this.lblLineProperties);
      this.grpDisplayFormat2D.Controls.Add(this.lblWallFace);
      this.grpDisplayFormat2D.Controls.Add(this.cboWallFace);
      componentResourceManager.ApplyResources(this.grpDisplayFormat2D, "grpDisplayFormat2D");
      this.grpDisplayFormat2D.Name = "grpDisplayFormat2D";
      this.btnTransfer.ButtonStyle = (Infragistics.Win.UIElementButtonStyle)14;
      componentResourceManager.ApplyResources(this.btnTransfer, "btnTransfer");
      this.btnTransfer.Name = "btnTransfer";
      this.btnTransfer.Click += this.btnTransfer_Click;
      this.prvLineProperties.BorderStyle = Border3DStyle.RaisedInner;
      this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
      componentResourceManager.ApplyResources(this.prvLineProperties, "prvLineProperties");
      this.prvLineProperties.Name = "prvLineProperties";
      componentResourceManager.ApplyResources(this.lblLineProperties, "lblLineProperties");
      this.lblLineProperties.Name = "lblLineProperties";
      componentResourceManager.ApplyResources(this.lblWallFace, "lblWallFace");
      this.lblWallFace.Name = "lblWallFace";
      this.cboWallFace.DropDownStyle = (Infragistics.Win.DropDownStyle)1;
      componentResourceManager.ApplyResources(this.cboWallFace, "cboWallFace");
      this.cboWallFace.Name = "cboWallFace";
      this.cboWallFace.ValueChanged += this.cboWallFace_ValueChanged;
      this.grpMaterial.Controls.Add(this.aecMaterialSelector);
      this.grpMaterial.Controls.Add(this.textureTransformSelector);
      this.grpMaterial.Controls.Add(this.lblMatWallFace);
      this.grpMaterial.Controls.Add(this.cboMatWallFace);
      componentResourceManager.ApplyResources(this.grpMaterial, "grpMaterial");
      this.grpMaterial.Name = "grpMaterial";
      componentResourceManager.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
      this.aecMaterialSelector.Name = "aecMaterialSelector";
      componentResourceManager.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
      this.textureTransformSelector.Name = "textureTransformSelector";
      this.textureTransformSelector.TextureTransform = null;
      componentResourceManager.ApplyResources(this.lblMatWallFace, "lblMatWallFace");
      this.lblMatWallFace.Name = "lblMatWallFace";
      this.cboMatWallFace.DropDownStyle = (Infragistics.Win.DropDownStyle)1;
      componentResourceManager.ApplyResources(this.cboMatWallFace, "cboMatWallFace");
      this.cboMatWallFace.Name = "cboMatWallFace";
      this.cboMatWallFace.ValueChanged += this.cboMatWallFace_ValueChanged;
      this.Controls.Add(this.grpDisplayFormat2D);
      this.Controls.Add(this.grpDimensions);
      this.Controls.Add(this.grpMaterial);
      this.Name = "BearerPropertiesPage";
      componentResourceManager.ApplyResources(this, "$this");
      ((ISupportInitialize)this.grpDimensions).EndInit();
      this.grpDimensions.ResumeLayout(false);
      this.grpDimensions.PerformLayout();
      ((ISupportInitialize)this.edtHeight).EndInit();
      ((ISupportInitialize)this.edtWidth).EndInit();
      ((ISupportInitialize)this.edtLength).EndInit();
      ((ISupportInitialize)this.grpDisplayFormat2D).EndInit();
      this.grpDisplayFormat2D.ResumeLayout(false);
      this.grpDisplayFormat2D.PerformLayout();
      ((ISupportInitialize)this.cboWallFace).EndInit();
      ((ISupportInitialize)this.grpMaterial).EndInit();
      this.grpMaterial.ResumeLayout(false);
      this.grpMaterial.PerformLayout();
      ((ISupportInitialize)this.aecMaterialSelector).EndInit();
      ((ISupportInitialize)this.cboMatWallFace).EndInit();
      ((ISupportInitialize)this).EndInit();
      this.ResumeLayout(false);
    }
  }
}
