/*
 * Edits a strip foundation's level, height, thickness, material, line properties and texture
 * transform on a dialog page bound to a BaseStripFoundationProperties object. Controls are built
 * now or in PostInitialize. OnInitDialogPage subscribes the data to a layout's thickness changes,
 * and Dispose removes that subscription. The data keeps per-face lists, but the page shows only
 * the first face's line properties and texture transform. It writes one set of line properties
 * into every face entry and one material into every material entry.
 */
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts.Foundation
{
  [CLSCompliant(false)]
  public partial class StripFoundationPropertiesPage : CyUserDialogPage
  {
    private GroupBox grpDimensions;
    private NumericEditor edtLevel;
    private Label lblLevel;
    private GroupBox grpRepresentation;
    private Label lblLineProperties;
    private LinePropertiesPreview prvLineProperties;
    private AECMaterialSelector aecMaterialSelector;
    private TextureTransformSelector textureTransformSelector;
    private NumericEditor edtThickness;
    private Label lblThickness;
    private NumericEditor edtHeight;
    private Label lblHeight;
    private BaseLayoutProperties layoutProperties;

    public StripFoundationPropertiesPage()
      : this(false)
    {
    }

    /// <summary>
    /// Preinitialization reads only the size and caption from resources; PostInitialize creates the
    /// controls later.
    /// </summary>
    public StripFoundationPropertiesPage(bool preInitialize)
    {
      if (preInitialize)
      {
        this.preInitialized = true;
        System.Resources.ResourceManager resourceManager = new System.Resources.ResourceManager(typeof (StripFoundationPropertiesPage));
        this.preInitSize = (Size) resourceManager.GetObject("$this.Size");
        this.preInitText = resourceManager.GetString("$this.Text");
      }
      else
        this.InitializePage();
    }

    /// <summary>
    /// Builds the controls and connects the editors' changes to the page's change handling.
    /// </summary>
    private void InitializePage()
    {
      // Material changes are wired to OnSelectedMaterialChanged inside InitializeComponent instead
      // of here.
      this.InitializeComponent();
      this.edtThickness.ValueChanged += new EventHandler(this.OnVisualParamChanged);
      this.edtLevel.ValueChanged += new EventHandler(this.OnVisualParamChanged);
      this.edtHeight.ValueChanged += new EventHandler(this.OnVisualParamChanged);
      this.textureTransformSelector.TextureTransformed += new EventHandler(this.OnTextureTransformed);
    }

    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resourceManager = new System.ComponentModel.ComponentResourceManager(typeof (StripFoundationPropertiesPage));
      this.grpDimensions = new GroupBox();
      this.edtThickness = new NumericEditor();
      this.lblThickness = new Label();
      this.edtHeight = new NumericEditor();
      this.edtLevel = new NumericEditor();
      this.lblHeight = new Label();
      this.lblLevel = new Label();
      this.grpRepresentation = new GroupBox();
      this.aecMaterialSelector = new AECMaterialSelector();
      this.lblLineProperties = new Label();
      this.prvLineProperties = new LinePropertiesPreview();
      this.textureTransformSelector = new TextureTransformSelector();
      this.grpDimensions.SuspendLayout();
      ((ISupportInitialize) this.edtThickness).BeginInit();
      ((ISupportInitialize) this.edtHeight).BeginInit();
      ((ISupportInitialize) this.edtLevel).BeginInit();
      this.grpRepresentation.SuspendLayout();
      ((ISupportInitialize) this.aecMaterialSelector).BeginInit();
      ((ISupportInitialize) this).BeginInit();
      this.SuspendLayout();
      this.grpDimensions.Controls.Add((Control) this.edtThickness);
      this.grpDimensions.Controls.Add((Control) this.lblThickness);
      this.grpDimensions.Controls.Add((Control) this.edtHeight);
      this.grpDimensions.Controls.Add((Control) this.edtLevel);
      this.grpDimensions.Controls.Add((Control) this.lblHeight);
      this.grpDimensions.Controls.Add((Control) this.lblLevel);
      resourceManager.ApplyResources((object) this.grpDimensions, "grpDimensions");
      this.grpDimensions.Name = "grpDimensions";
      this.grpDimensions.TabStop = false;
      resourceManager.ApplyResources((object) this.edtThickness, "edtThickness");
      this.edtThickness.BackColor = Color.Transparent;
      this.edtThickness.MaxValue = 10.0;
      this.edtThickness.MinValue = 0.001;
      this.edtThickness.Name = "edtThickness";
      this.edtThickness.ValueType = NumericValueType.PositiveValue;
      resourceManager.ApplyResources((object) this.lblThickness, "lblThichness");
      this.lblThickness.Name = "lblThichness";
      resourceManager.ApplyResources((object) this.edtHeight, "edtHeight");
      this.edtHeight.BackColor = Color.Transparent;
      this.edtHeight.MaxValue = 10.0;
      this.edtHeight.MinValue = 0.001;
      this.edtHeight.Name = "edtHeight";
      this.edtHeight.ValueType = NumericValueType.PositiveValue;
      resourceManager.ApplyResources((object) this.edtLevel, "edtLevel");
      this.edtLevel.BackColor = Color.Transparent;
      this.edtLevel.MaxValue = 1000.0;
      this.edtLevel.MinValue = -1000.0;
      this.edtLevel.Name = "edtLevel";
      this.edtLevel.ValueType = NumericValueType.PositiveValue;
      resourceManager.ApplyResources((object) this.lblHeight, "lblHeight");
      this.lblHeight.Name = "lblHeight";
      resourceManager.ApplyResources((object) this.lblLevel, "lblLevel");
      this.lblLevel.Name = "lblLevel";
      this.grpRepresentation.Controls.Add((Control) this.aecMaterialSelector);
      this.grpRepresentation.Controls.Add((Control) this.lblLineProperties);
      this.grpRepresentation.Controls.Add((Control) this.prvLineProperties);
      this.grpRepresentation.Controls.Add((Control) this.textureTransformSelector);
      resourceManager.ApplyResources((object) this.grpRepresentation, "grpRepresentation");
      this.grpRepresentation.Name = "grpRepresentation";
      this.grpRepresentation.TabStop = false;
      resourceManager.ApplyResources((object) this.aecMaterialSelector, "aecMaterialSelector");
      this.aecMaterialSelector.DynamicList = false;
      this.aecMaterialSelector.Name = "aecMaterialSelector";
      this.aecMaterialSelector.MaterialChanged += new EventHandler(this.OnSelectedMaterialChanged);
      resourceManager.ApplyResources((object) this.lblLineProperties, "lblLineProperties");
      this.lblLineProperties.Name = "lblLineProperties";
      resourceManager.ApplyResources((object) this.prvLineProperties, "prvLineProperties");
      this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
      this.prvLineProperties.Name = "prvLineProperties";
      this.prvLineProperties.PropertiesChanged += new PropertiesChangedEventHandler(this.OnLinePropertiesChanged);
      resourceManager.ApplyResources((object) this.textureTransformSelector, "textureTransformSelector");
      this.textureTransformSelector.Name = "textureTransformSelector";
      this.textureTransformSelector.TextureTransform = (Transform3D) null;
      this.Controls.Add((Control) this.grpRepresentation);
      this.Controls.Add((Control) this.grpDimensions);
      this.Name = nameof (StripFoundationPropertiesPage);
      resourceManager.ApplyResources((object) this, "$this");
      this.grpDimensions.ResumeLayout(false);
      this.grpDimensions.PerformLayout();
      ((ISupportInitialize) this.edtThickness).EndInit();
      ((ISupportInitialize) this.edtHeight).EndInit();
      ((ISupportInitialize) this.edtLevel).EndInit();
      this.grpRepresentation.ResumeLayout(false);
      this.grpRepresentation.PerformLayout();
      ((ISupportInitialize) this.aecMaterialSelector).EndInit();
      ((ISupportInitialize) this).EndInit();
      this.ResumeLayout(false);
    }

    /// <summary>
    /// Removes the layout subscription made in OnInitDialogPage, when both the layout and the strip
    /// data exist.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      base.Dispose(disposing);
      BaseStripFoundationProperties data = this.Data as BaseStripFoundationProperties;
      if (this.layoutProperties == null || data == null)
        return;
      this.layoutProperties.ThicknessChanged -= new ThicknessChangedFunc(data.OnThicknessChanged);
    }

    public override void PostInitialize()
    {
      base.PostInitialize();
      this.InitializePage();
    }

    /// <summary>
    /// Reads index 0 of WallFaceLineProps and TextureTransformList, so both lists need at least one
    /// entry when data is present.
    /// </summary>
    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      BaseStripFoundationProperties data = this.Data as BaseStripFoundationProperties;
      if (data != null && data.Materials.Count > 0)
        this.aecMaterialSelector.InitializeSelection(data.Materials, 0);
      if (data != null)
      {
        this.prvLineProperties.LineProperties = data.WallFaceLineProps[0];
        this.textureTransformSelector.TextureTransform = data.TextureTransformList[0];
      }
      this.layoutProperties = this.FindLayoutProperties();
      if (this.layoutProperties != null && data != null)
        this.layoutProperties.ThicknessChanged += new ThicknessChangedFunc(data.OnThicknessChanged);
      base.OnInitDialogPage(sender, e);
    }

    /// <summary>
    /// Writing sets level, height and thickness, resizes the layout and copies the preview's line
    /// properties into every wall face entry. Reading loads the editors and copies face 0's line
    /// properties into the preview. A present layout's thickness wins and overwrites the data's
    /// thickness. Example: with three faces, one preview edit changes all three entries.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(
      bool updateDialogData)
    {
      // The flag stays set during the update, so nested calls caused by editor changes return
      // None.
      if (this.updatingDialogData)
        return UpdateDialogDataResult.None;
      BaseStripFoundationProperties data = this.Data as BaseStripFoundationProperties;
      if (data == null)
        return UpdateDialogDataResult.Failed;
      this.updatingDialogData = true;
      UpdateDialogDataResult updateDialogDataResult;
      if (updateDialogData)
      {
        data.Level = this.edtLevel.Value;
        data.Height = this.edtHeight.Value;
        data.Thickness = this.edtThickness.Value;
        if (this.layoutProperties != null)
          this.layoutProperties.AdjustLayout(data.Thickness);
        foreach (LineProperties wallFaceLineProp in data.WallFaceLineProps)
          wallFaceLineProp.CopyValuesFrom((CyDialogData) this.prvLineProperties.LineProperties);
        updateDialogDataResult = UpdateDialogDataResult.DataChanged;
      }
      else
      {
        if (this.layoutProperties != null)
        {
          this.edtThickness.Value = this.layoutProperties.Thickness;
          data.Thickness = this.layoutProperties.Thickness;
        }
        else
          this.edtThickness.Value = data.Thickness;
        this.edtLevel.Value = data.Level;
        // Copies values into the preview's existing object instead of replacing it.
        this.prvLineProperties.LineProperties.CopyValuesFrom((CyDialogData) data.WallFaceLineProps[0]);
        this.edtHeight.Value = data.Height;
        updateDialogDataResult = UpdateDialogDataResult.Updated;
      }
      this.updatingDialogData = false;
      return updateDialogDataResult;
    }

    private void OnLinePropertiesChanged(
      object sender,
      PropertiesPreviewEventArgs e)
    {
      // Line edits are reported as non-visual changes.
      this.OnNonVisualParamChanged(sender, (EventArgs) e);
    }

    /// <summary>
    /// Returns the first BaseLayoutProperties among the dialog data objects, or null when there is
    /// none or the list is null.
    /// </summary>
    private BaseLayoutProperties FindLayoutProperties()
    {
      if (this.Data.DialogDataObjects != null)
      {
        foreach (object dialogDataObject in this.Data.DialogDataObjects)
        {
          if (dialogDataObject is BaseLayoutProperties)
            return dialogDataObject as BaseLayoutProperties;
        }
      }
      return (BaseLayoutProperties) null;
    }

    /// <summary>
    /// Copies the selected material into every material of the data, so all of them match the
    /// selection, then reports the change through the page's material handling. Does nothing when
    /// Data is not strip foundation properties.
    /// </summary>
    private void OnSelectedMaterialChanged(object sender, EventArgs e)
    {
      BaseStripFoundationProperties data = this.Data as BaseStripFoundationProperties;
      if (data == null)
        return;
      foreach (IAECMaterial material in data.Materials)
        (material as AECMaterial).CopyValuesFrom(this.aecMaterialSelector.Material);
      this.OnMaterialChanged(sender, e);
    }
  }
}
