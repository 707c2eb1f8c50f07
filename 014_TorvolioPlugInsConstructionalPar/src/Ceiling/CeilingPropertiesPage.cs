/*
 * Edits a ceiling's level, thickness, material, texture transform, line style and fill option on a
 * dialog page bound to a BaseCeilingProperties object held in Data. OnInitDialogPage loads the
 * non-numeric settings, detects an automatic parent ceiling, and hooks the layout properties found
 * among the dialog data objects. UpdateDialogData then copies values between the controls and the
 * data in either direction. For an automatic ceiling the level editor is locked and the level is
 * recomputed from the thickness, so that level plus thickness stays at the value captured at init.
 * Dispose detaches the thickness handler attached at init.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa;
using Torvolio.CyGUI;

namespace Torvolio.PlugIns.ConstructionalParts.Ceiling
{
  public class CeilingPropertiesPage: CyUserDialogPage
  {
    private GroupBox grpDimensions;
    private NumericEditor edtHeight;
    private Label lblHeight;
    private NumericEditor edtLevel;
    private Label lblLevel;
    private GroupBox grpRepresentation;
    private Label lblLineProperties;
    private LinePropertiesPreview prvLineProperties;
    private AECMaterialSelector aecMaterialSelector;
    private TextureTransformSelector textureTransformSelector;
    private CheckBox chkUseMaterialFillProps;
    private BaseLayoutProperties layoutProperties;
    
    /// <summary>
    /// True when the ceiling's parent is an automatic BaseCeiling; the level editor is then
    /// disabled and the level is derived from the thickness.
    /// </summary>
    bool blockEdit = false;
    /// <summary>
    /// Top of the ceiling (level plus thickness), captured at init when blockEdit is set; for
    /// example, level 2.5 and thickness 0.2 give 2.7.
    /// </summary>
    double offset = 0;

    public CeilingPropertiesPage(): this(false)
    {
    }

    /// <summary>
    /// With preInitialize the controls are not built yet; only the size and caption are read from
    /// resources, and PostInitialize builds the controls later.
    /// </summary>
    public CeilingPropertiesPage(bool preInitialize)
    {
      if(preInitialize)
      {
        preInitialized = true;
        System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CeilingPropertiesPage));
        preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
        preInitText = resources.GetString("$this.Text");
      }
      else
        InitializeControls();
    }

    protected override void Dispose(bool disposing)
    {
      base.Dispose( disposing );
      var o = Data as Torvolio.CaltaRa.Elements.Ceiling.BaseCeilingProperties;
      // Detaches the handler that OnInitDialogPage attached, so the layout properties stop calling
      // into this page's data object.
      if(layoutProperties != null && o != null)
        layoutProperties.ThicknessChanged -= o.OnThicknessChanged;
    }

    public override void PostInitialize()
    {
      base.PostInitialize();
      InitializeControls();
    }

    protected override void OnInitDialogPage(object sender, Torvolio.CyGUI.Base.CyInitDialogEventArgs e)
    {
      var data = Data as Torvolio.CaltaRa.Elements.Ceiling.BaseCeilingProperties;
      // The first material is selected only when the list is not empty.
      if(data != null && data.Materials.Count > 0)
        aecMaterialSelector.InitializeSelection(data.Materials, 0);
      if(data != null)
      {
        prvLineProperties.LineProperties = data.LineProps;
        textureTransformSelector.TextureTransform = data.TextureTransform;
        if(data.Parent != null)
        {
          var b = data.Parent as BaseCeiling;
          if(b != null && b.Automatic)
          {
            blockEdit = true;
            // Keeps the ceiling top fixed, so later thickness edits move the level instead.
            offset = data.Level + data.Thickness;
            edtLevel.Enabled = false;
          }
        }
      }

      // When layout properties are present, UpdateDialogData takes the thickness from them, so the
      // page follows layer-based thickness changes.
      layoutProperties = GetLayoutProperties();
      if(layoutProperties != null && data != null)
        layoutProperties.ThicknessChanged += data.OnThicknessChanged;

      base.OnInitDialogPage( sender, e );
    }

    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // Guards against re-entry, because setting editor values below fires ValueChanged handlers
      // that can trigger another update.
      if(updatingDialogData)
        return UpdateDialogDataResult.None;

      var data = Data as Torvolio.CaltaRa.Elements.Ceiling.BaseCeilingProperties;
      if(data == null)
        return UpdateDialogDataResult.NoChanges;

      updatingDialogData = true;

      UpdateDialogDataResult rslt;
      // True copies the controls into the data; false refreshes the controls from the data.
      if(updateDialogData)
      {
        data.Level = edtLevel.Value;
        data.Thickness = edtHeight.Value;
        data.UseMaterialFillProps = chkUseMaterialFillProps.Checked;
        // Passes the new thickness on to the layout properties so their layout is adjusted to it.
        if(layoutProperties != null)
          layoutProperties.AdjustLayout(data.Thickness);
        rslt = UpdateDialogDataResult.DataUpdated;
      }
      else
      {
        if(layoutProperties != null)
        {
          // The layout thickness takes precedence over the stored one and is also written back
          // into the data.
          edtHeight.Value = layoutProperties.Thickness;
          data.Thickness = layoutProperties.Thickness;
        }
        else
          edtHeight.Value = data.Thickness;

        if(blockEdit)
        {
          // For example, an offset of 2.7 and a height of 0.3 give a level of 2.4, and that level
          // is stored in the data as well.
          edtLevel.Value = offset - edtHeight.Value;
          data.Level = edtLevel.Value;
        }
        else
          edtLevel.Value = data.Level;
        chkUseMaterialFillProps.Checked = data.UseMaterialFillProps;
        rslt = UpdateDialogDataResult.DialogUpdated;
      }

      updatingDialogData = false;
      return rslt;
    }

    private void prvLineProperties_PropertiesChanged(object sender, PropertiesPreviewEventArgs e)
    {
      OnNonVisualParamChanged(sender, e);
    }

    private void edtHeight_ValueChanged(object sender, EventArgs e)
    {
      // Keeps the level in step while the height is being edited, using the same offset rule as
      // UpdateDialogData.
      if(blockEdit)
        edtLevel.Value = offset - edtHeight.Value;
      // A height change alters the ceiling's graphics, so it is reported as a graphics change
      // rather than through OnNonVisualParamChanged.
      OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.ObjectGraphicsPropertiesChanged, this.Data));
    }

    private void InitializeControls()
    {
      // The designer-built controls must exist before the handlers below are attached.
      InitializeComponent();
      edtLevel.ValueChanged += new EventHandler(OnNonVisualParamChanged);
      aecMaterialSelector.MaterialChanged += new EventHandler(OnMaterialChanged);
      textureTransformSelector.TextureTransformed += new EventHandler(OnTextureTransformed);
      chkUseMaterialFillProps.CheckedChanged += new EventHandler(OnNonVisualParamChanged);
    }

    /// <summary>
    /// Returns the first BaseLayoutProperties among the dialog data objects, or null when there is
    /// none or the list is null.
    /// </summary>
    private BaseLayoutProperties GetLayoutProperties()
    {
      if(Data.DialogDataObjects != null)
      {
        foreach (var o in Data.DialogDataObjects)
        {
          if(o is BaseLayoutProperties)
            return o as BaseLayoutProperties;
        }
      }
      return null;
    }

    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CeilingPropertiesPage));
      this.grpDimensions = new System.Windows.Forms.GroupBox();
      this.edtHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.edtLevel = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblHeight = new System.Windows.Forms.Label();
      this.lblLevel = new System.Windows.Forms.Label();
      this.grpRepresentation = new System.Windows.Forms.GroupBox();
      this.chkUseMaterialFillProps = new System.Windows.Forms.CheckBox();
      this.aecMaterialSelector = new CaltaRa.Materials.AECMaterialSelector();
      this.lblLineProperties = new System.Windows.Forms.Label();
      this.prvLineProperties = new CyGUI.Drawing.LinePropertiesPreview();
      this.textureTransformSelector = new CyCore.Graphics3D.TextureTransformSelector();
      this.grpDimensions.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.edtLevel)).BeginInit();
      this.grpRepresentation.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      this.SuspendLayout();
      // 
      // grpDimensions
      // 
      this.grpDimensions.Controls.Add(this.edtHeight);
      this.grpDimensions.Controls.Add(this.edtLevel);
      this.grpDimensions.Controls.Add(this.lblHeight);
      this.grpDimensions.Controls.Add(this.lblLevel);
      resources.ApplyResources(this.grpDimensions, "grpDimensions");
      this.grpDimensions.Name = "grpDimensions";
      this.grpDimensions.TabStop = false;
      // 
      // edtHeight
      // 
      this.edtHeight.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.edtHeight, "edtHeight");
      this.edtHeight.MaxValue = 10D;
      this.edtHeight.MinValue = 0.001D;
      this.edtHeight.Name = "edtHeight";
      this.edtHeight.Value = 1;
      this.edtHeight.ValueType = CyGUI.Controls.NumericValueType.Length;
      this.edtHeight.ValueChanged += new System.EventHandler(this.edtHeight_ValueChanged);
      // 
      // edtLevel
      // 
      this.edtLevel.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.edtLevel, "edtLevel");
      this.edtLevel.MaxValue = 1000D;
      this.edtLevel.MinValue = -1000D;
      this.edtLevel.Name = "edtLevel";
      this.edtLevel.Value = 1;
      this.edtLevel.ValueType = CyGUI.Controls.NumericValueType.Length;
      // 
      // lblHeight
      // 
      resources.ApplyResources(this.lblHeight, "lblHeight");
      this.lblHeight.Name = "lblHeight";
      // 
      // lblLevel
      // 
      resources.ApplyResources(this.lblLevel, "lblLevel");
      this.lblLevel.Name = "lblLevel";
      // 
      // grpRepresentation
      // 
      this.grpRepresentation.Controls.Add(this.chkUseMaterialFillProps);
      this.grpRepresentation.Controls.Add(this.aecMaterialSelector);
      this.grpRepresentation.Controls.Add(this.lblLineProperties);
      this.grpRepresentation.Controls.Add(this.prvLineProperties);
      this.grpRepresentation.Controls.Add(this.textureTransformSelector);
      resources.ApplyResources(this.grpRepresentation, "grpRepresentation");
      this.grpRepresentation.Name = "grpRepresentation";
      this.grpRepresentation.TabStop = false;
      // 
      // chkUseMaterialFillProps
      // 
      resources.ApplyResources(this.chkUseMaterialFillProps, "chkUseMaterialFillProps");
      this.chkUseMaterialFillProps.Name = "chkUseMaterialFillProps";
      this.chkUseMaterialFillProps.UseVisualStyleBackColor = true;
      // 
      // aecMaterialSelector
      // 
      resources.ApplyResources(this.aecMaterialSelector, "aecMaterialSelector");
      this.aecMaterialSelector.Name = "aecMaterialSelector";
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
      this.prvLineProperties.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.prvLineProperties_PropertiesChanged);
      // 
      // textureTransformSelector
      // 
      resources.ApplyResources(this.textureTransformSelector, "textureTransformSelector");
      this.textureTransformSelector.Name = "textureTransformSelector";
      this.textureTransformSelector.TextureTransform = null;
      // 
      // CeilingPropertiesPage
      // 
      this.Controls.Add(this.grpRepresentation);
      this.Controls.Add(this.grpDimensions);
      this.Name = "CeilingPropertiesPage";
      resources.ApplyResources(this, "$this");
      this.grpDimensions.ResumeLayout(false);
      this.grpDimensions.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.edtHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.edtLevel)).EndInit();
      this.grpRepresentation.ResumeLayout(false);
      this.grpRepresentation.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.aecMaterialSelector)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      this.ResumeLayout(false);

    }
  }
}
