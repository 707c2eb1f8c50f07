/*
 * Shows and edits a foundation's level, thickness, material, line properties and texture transform
 * on a dialog page bound to a BaseFoundationProperties object. OnInitDialogPage fills the
 * selectors from the data. It also looks up a BaseLayoutProperties among the dialog's data objects
 * and subscribes the data to its thickness changes, and Dispose removes that subscription.
 * UpdateDialogData moves level and thickness between the editors and the data, and a present
 * layout's thickness takes precedence.
 */
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore.Collections;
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
  public partial class FoundationPropertiesPage : CyUserDialogPage
  {
    private GroupBox grpDimensions;
    private NumericEditor edtLevel;
    private Label lblLevel;
    private GroupBox grpRepresentation;
    private Label lblLineProperties;
    private LinePropertiesPreview prvLineProperties;
    private AECMaterialSelector aecMaterialSelector;
    private TextureTransformSelector textureTransformSelector;
    private BaseLayoutProperties layoutProperties;
    private NumericEditor edtThickness;
    private Label lblThickness;
    private Label lblMaterial;

    public FoundationPropertiesPage()
      : this(false)
    {
    }

    /// <summary>
    /// With preInitialize true no controls are created; only the size and caption are read from
    /// resources, and PostInitialize builds the controls later.
    /// </summary>
    public FoundationPropertiesPage(bool preInitialize)
    {
      if (preInitialize)
      {
        this.preInitialized = true;
        System.Resources.ResourceManager resourceManager = new System.Resources.ResourceManager(typeof (FoundationPropertiesPage));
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
      // Must run first, since the handlers below attach to editors it creates.
      this.InitializeComponent();
      this.edtThickness.ValueChanged += new EventHandler(this.OnVisualParamChanged);
      this.edtLevel.ValueChanged += new EventHandler(this.OnVisualParamChanged);
      this.aecMaterialSelector.MaterialChanged += new EventHandler(this.OnMaterialChanged);
      this.textureTransformSelector.TextureTransformed += new EventHandler(this.OnTextureTransformed);
    }

    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resourceManager = new System.ComponentModel.ComponentResourceManager(typeof (FoundationPropertiesPage));
      this.grpDimensions = new GroupBox();
      this.edtThickness = new NumericEditor();
      this.lblThickness = new Label();
      this.edtLevel = new NumericEditor();
      this.lblLevel = new Label();
      this.grpRepresentation = new GroupBox();
      this.aecMaterialSelector = new AECMaterialSelector();
      this.lblLineProperties = new Label();
      this.prvLineProperties = new LinePropertiesPreview();
      this.textureTransformSelector = new TextureTransformSelector();
      this.lblMaterial = new Label();
      this.grpDimensions.SuspendLayout();
      ((ISupportInitialize) this.edtThickness).BeginInit();
      ((ISupportInitialize) this.edtLevel).BeginInit();
      this.grpRepresentation.SuspendLayout();
      ((ISupportInitialize) this.aecMaterialSelector).BeginInit();
      ((ISupportInitialize) this).BeginInit();
      this.SuspendLayout();
      this.grpDimensions.Controls.Add((Control) this.edtThickness);
      this.grpDimensions.Controls.Add((Control) this.lblThickness);
      this.grpDimensions.Controls.Add((Control) this.edtLevel);
      this.grpDimensions.Controls.Add((Control) this.lblLevel);
      resourceManager.ApplyResources((object) this.grpDimensions, "grpDimensions");
      this.grpDimensions.Name = "grpDimensions";
      this.grpDimensions.TabStop = false;
      this.edtThickness.BackColor = Color.Transparent;
      resourceManager.ApplyResources((object) this.edtThickness, "edtThickness");
      this.edtThickness.MaxValue = 10.0;
      this.edtThickness.MinValue = 0.001;
      this.edtThickness.Name = "edtThickness";
      this.edtThickness.ValueType = NumericValueType.PositiveValue;
      resourceManager.ApplyResources((object) this.lblThickness, "lblThichness");
      this.lblThickness.Name = "lblThichness";
      this.edtLevel.BackColor = Color.Transparent;
      resourceManager.ApplyResources((object) this.edtLevel, "edtLevel");
      this.edtLevel.MaxValue = 1000.0;
      this.edtLevel.MinValue = -1000.0;
      this.edtLevel.Name = "edtLevel";
      this.edtLevel.ValueType = NumericValueType.PositiveValue;
      resourceManager.ApplyResources((object) this.lblLevel, "lblLevel");
      this.lblLevel.Name = "lblLevel";
      this.grpRepresentation.Controls.Add((Control) this.lblMaterial);
      this.grpRepresentation.Controls.Add((Control) this.aecMaterialSelector);
      this.grpRepresentation.Controls.Add((Control) this.lblLineProperties);
      this.grpRepresentation.Controls.Add((Control) this.prvLineProperties);
      this.grpRepresentation.Controls.Add((Control) this.textureTransformSelector);
      resourceManager.ApplyResources((object) this.grpRepresentation, "grpRepresentation");
      this.grpRepresentation.Name = "grpRepresentation";
      this.grpRepresentation.TabStop = false;
      this.aecMaterialSelector.DynamicList = false;
      resourceManager.ApplyResources((object) this.aecMaterialSelector, "aecMaterialSelector");
      this.aecMaterialSelector.Name = "aecMaterialSelector";
      resourceManager.ApplyResources((object) this.lblLineProperties, "lblLineProperties");
      this.lblLineProperties.Name = "lblLineProperties";
      this.prvLineProperties.Cursor = System.Windows.Forms.Cursors.Hand;
      resourceManager.ApplyResources((object) this.prvLineProperties, "prvLineProperties");
      this.prvLineProperties.Name = "prvLineProperties";
      this.prvLineProperties.PropertiesChanged += new PropertiesChangedEventHandler(this.OnLinePropertiesChanged);
      resourceManager.ApplyResources((object) this.textureTransformSelector, "textureTransformSelector");
      this.textureTransformSelector.Name = "textureTransformSelector";
      this.textureTransformSelector.TextureTransform = (Transform3D) null;
      resourceManager.ApplyResources((object) this.lblMaterial, "lblMaterial");
      this.lblMaterial.Name = "lblMaterial";
      this.Controls.Add((Control) this.grpRepresentation);
      this.Controls.Add((Control) this.grpDimensions);
      this.Name = nameof (FoundationPropertiesPage);
      resourceManager.ApplyResources((object) this, "$this");
      this.grpDimensions.ResumeLayout(false);
      this.grpDimensions.PerformLayout();
      ((ISupportInitialize) this.edtThickness).EndInit();
      ((ISupportInitialize) this.edtLevel).EndInit();
      this.grpRepresentation.ResumeLayout(false);
      this.grpRepresentation.PerformLayout();
      ((ISupportInitialize) this.aecMaterialSelector).EndInit();
      ((ISupportInitialize) this).EndInit();
      this.ResumeLayout(false);
    }

    /// <summary>
    /// Undoes the ThicknessChanged subscription made in OnInitDialogPage; nothing is removed when
    /// no layout was found or Data is not foundation properties.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      base.Dispose(disposing);
      BaseFoundationProperties data = this.Data as BaseFoundationProperties;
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
    /// Only the first material, at index 0, is preselected, and only when the data has materials.
    /// </summary>
    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      BaseFoundationProperties data = this.Data as BaseFoundationProperties;
      if (data != null && data.Materials.Count > 0)
        this.aecMaterialSelector.InitializeSelection(data.Materials, 0);
      if (data != null)
      {
        this.prvLineProperties.LineProperties = data.LineProps;
        this.textureTransformSelector.TextureTransform = data.TextureTransform;
      }
      this.layoutProperties = this.FindLayoutProperties();
      if (this.layoutProperties != null && data != null)
        this.layoutProperties.ThicknessChanged += new ThicknessChangedFunc(data.OnThicknessChanged);
      base.OnInitDialogPage(sender, e);
    }

    /// <summary>
    /// True writes the editors into the data and resizes the layout to the new thickness; false
    /// loads the editors. Example: if the layout reports 0.3 while the data holds 0.25, loading
    /// shows 0.3 and also sets the data's thickness to 0.3.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData(
      bool updateDialogData)
    {
      // The flag stays set for the whole update, so a nested call raised by changing editor values
      // returns None.
      if (this.updatingDialogData)
        return UpdateDialogDataResult.None;
      BaseFoundationProperties data = this.Data as BaseFoundationProperties;
      if (data == null)
        return UpdateDialogDataResult.Failed;
      this.updatingDialogData = true;
      UpdateDialogDataResult updateDialogDataResult;
      if (updateDialogData)
      {
        data.Level = this.edtLevel.Value;
        data.Thickness = this.edtThickness.Value;
        if (this.layoutProperties != null)
          this.layoutProperties.AdjustLayout(data.Thickness);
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
        updateDialogDataResult = UpdateDialogDataResult.Updated;
      }
      this.updatingDialogData = false;
      return updateDialogDataResult;
    }

    /// <summary>
    /// Line property edits are reported as non-visual changes, unlike the numeric editors.
    /// </summary>
    private void OnLinePropertiesChanged(
      object sender,
      PropertiesPreviewEventArgs e)
    {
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
  }
}
