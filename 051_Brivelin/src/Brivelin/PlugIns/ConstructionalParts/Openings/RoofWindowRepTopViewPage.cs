/*
 * Builds a dialog page for a roof window's top-view representation, with layout, texts and sizes
 * read from the class's resources in InitializeComponent. On init, it gives the line and fill
 * properties of the bound RoofWindowRepresentationProperties to two preview controls. Every option
 * set and numeric editor sends ValueChanged to OnNonVisualParamChanged. Both previews reach the
 * same handler through OnPreviewPropertiesChanged. UpdateDialogData only checks the bound data and
 * picks a result code, guarded by the updatingDialogData flag.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Containers;
using Brivelin.CyGUI.Forms;
using Brivelin.CyGUI.Controls;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath;
using Brivelin.CyMath.Geometry;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Elements.Openings;

namespace Brivelin.PlugIns.ConstructionalParts.Openings
{
  /// <summary>
  /// Summary description for RoofWindowRepTopViewPage.
  /// </summary>
  public class RoofWindowRepTopViewPage : CyUserDialogPage
  {
    #region Controls

    private Infragistics.Win.Misc.UltraGroupBox grpDefault;
    private System.Windows.Forms.Label lblLineDistance;
    private Infragistics.Win.UltraWinEditors.UltraOptionSet optDefaultRepresentation;
    private Brivelin.CyGUI.Controls.NumericEditor numJambWidth;
    private Brivelin.CyGUI.Controls.NumericEditor numLineDistance;
    private System.Windows.Forms.Label lblJambWidth;
    private Infragistics.Win.UltraWinEditors.UltraOptionSet optRepresentationType;
    private Infragistics.Win.Misc.UltraGroupBox grpScaling;
    private System.Windows.Forms.Label lblScaleDepth;
    private Infragistics.Win.UltraWinEditors.UltraOptionSet optScaleDepth;
    private System.Windows.Forms.Label lblScaleWidth;
    private Infragistics.Win.UltraWinEditors.UltraOptionSet optScaleWidth;
    private Brivelin.CyGUI.Controls.NumericEditor numScaleDepth;
    private Brivelin.CyGUI.Controls.NumericEditor numScaleWidth;
    /// <summary>
    /// The two previews are the only controls this page fills from the bound data. The numeric
    /// editors keep their designer values of Value 1 and MaxValue 1.
    /// </summary>
    private Brivelin.CyGUI.Drawing.FillPropertiesPreview prvTopViewFillProps;
    private System.Windows.Forms.Label lblTopViewFillProps;
    private Brivelin.CyGUI.Drawing.LinePropertiesPreview prvTopViewLineProps;
    private System.Windows.Forms.Label lblTopViewLineProps;

    #endregion

    /// <summary>
    /// Holds designer-created components; Dispose releases it when it is not null.
    /// </summary>
    private System.ComponentModel.IContainer components;

    #region Constructors and Destructor

    public RoofWindowRepTopViewPage ()
    {
      // This call is required by the Windows Form Designer.
      InitializeComponent ();
    }

    #endregion

    #region Overrides

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose (bool disposing)
    {
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose (disposing);
    }

    #endregion Overrides

    #region CyUserDialogPage Members

    /// <summary>
    /// Initializes the dialog page with the current element data.
    /// </summary>
    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e_)
    {
      // The "as" cast gives null for any other data type, so the previews then keep their designer
      // state, with FillProperties null for the fill preview.
      RoofWindowRepresentationProperties repProps = Data as RoofWindowRepresentationProperties;
      if (repProps != null)
      {
        prvTopViewLineProps.LineProperties = repProps.TopViewLineProps;
        prvTopViewFillProps.FillProperties = repProps.TopViewFillProps;
      }

      // The base call runs after the previews are filled.
      base.OnInitDialogPage (sender, e_);
    }

    /// <summary>
    /// Updates the dialog page with the current element data.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData (bool updateDialogData_)
    {
      // A nested call made while the flag is set returns Invalid and does not touch the data.
      if (updatingDialogData)
        return UpdateDialogDataResult.Invalid;
      
      RoofWindowRepresentationProperties repProps = Data as RoofWindowRepresentationProperties;
      // Returns Failure when Data is not a RoofWindowRepresentationProperties. The flag has not
      // been set yet at this point.
      if (repProps == null)
        return UpdateDialogDataResult.Failure;

      updatingDialogData = true;

      UpdateDialogDataResult result;

      // True gives Transfer and false gives Valid. Neither case reads or writes a control value.
      if (updateDialogData_)
        result = UpdateDialogDataResult.Transfer;
      else
        result = UpdateDialogDataResult.Valid;

      // The flag is cleared before returning, so the next call is not treated as nested.
      updatingDialogData = false;

      return result;
    }

    #endregion

    private void OnPreviewPropertiesChanged (object sender, PropertiesPreviewEventArgs e_)
    {
      // Passes the preview event on unchanged, so a line or fill change is reported the same way
      // as an editor change.
      OnNonVisualParamChanged (sender, e_);
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RoofWindowRepTopViewPage));
      Infragistics.Win.Appearance appearance77 = new Infragistics.Win.Appearance();
      Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.Appearance appearance79 = new Infragistics.Win.Appearance();
      Infragistics.Win.ValueListItem valueListItem5 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem6 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem7 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.Appearance appearance103 = new Infragistics.Win.Appearance();
      Infragistics.Win.ValueListItem valueListItem8 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem9 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem10 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.Appearance appearance105 = new Infragistics.Win.Appearance();
      Infragistics.Win.ValueListItem valueListItem11 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem12 = new Infragistics.Win.ValueListItem();
      Infragistics.Win.ValueListItem valueListItem13 = new Infragistics.Win.ValueListItem();
      this.grpDefault = new Infragistics.Win.Misc.UltraGroupBox();
      this.lblLineDistance = new System.Windows.Forms.Label();
      this.optDefaultRepresentation = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.numJambWidth = new Brivelin.CyGUI.Controls.NumericEditor();
      this.numLineDistance = new Brivelin.CyGUI.Controls.NumericEditor();
      this.lblJambWidth = new System.Windows.Forms.Label();
      this.optRepresentationType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.grpScaling = new Infragistics.Win.Misc.UltraGroupBox();
      this.lblScaleDepth = new System.Windows.Forms.Label();
      this.optScaleDepth = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.lblScaleWidth = new System.Windows.Forms.Label();
      this.optScaleWidth = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
      this.numScaleDepth = new Brivelin.CyGUI.Controls.NumericEditor();
      this.numScaleWidth = new Brivelin.CyGUI.Controls.NumericEditor();
      this.prvTopViewFillProps = new Brivelin.CyGUI.Drawing.FillPropertiesPreview();
      this.lblTopViewFillProps = new System.Windows.Forms.Label();
      this.prvTopViewLineProps = new Brivelin.CyGUI.Drawing.LinePropertiesPreview();
      this.lblTopViewLineProps = new System.Windows.Forms.Label();
      this.grpDefault.BeginInit();
      this.grpDefault.SuspendLayout();
      this.optDefaultRepresentation.BeginInit();
      this.numJambWidth.BeginInit();
      this.numLineDistance.BeginInit();
      this.optRepresentationType.BeginInit();
      this.grpScaling.BeginInit();
      this.grpScaling.SuspendLayout();
      this.optScaleDepth.BeginInit();
      this.optScaleWidth.BeginInit();
      this.numScaleDepth.BeginInit();
      this.numScaleWidth.BeginInit();
      this.BeginInit();
      this.SuspendLayout();
      // 
      // grpDefault
      // 
      this.grpDefault.AccessibleDescription = resources.GetString("grpDefault.AccessibleDescription");
      this.grpDefault.AccessibleName = resources.GetString("grpDefault.AccessibleName");
      this.grpDefault.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("grpDefault.Anchor")));
      this.grpDefault.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("grpDefault.BackgroundImage")));
      this.grpDefault.Controls.Add(this.lblLineDistance);
      this.grpDefault.Controls.Add(this.optDefaultRepresentation);
      this.grpDefault.Controls.Add(this.numJambWidth);
      this.grpDefault.Controls.Add(this.numLineDistance);
      this.grpDefault.Controls.Add(this.lblJambWidth);
      this.grpDefault.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("grpDefault.Dock")));
      this.grpDefault.Enabled = ((bool)(resources.GetObject("grpDefault.Enabled")));
      this.grpDefault.Font = ((System.Drawing.Font)(resources.GetObject("grpDefault.Font")));
      this.grpDefault.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("grpDefault.ImeMode")));
      this.grpDefault.Location = ((System.Drawing.Point)(resources.GetObject("grpDefault.Location")));
      this.grpDefault.Name = "grpDefault";
      this.grpDefault.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("grpDefault.RightToLeft")));
      this.grpDefault.Size = ((System.Drawing.Size)(resources.GetObject("grpDefault.Size")));
      this.grpDefault.SupportThemes = false;
      this.grpDefault.TabIndex = ((int)(resources.GetObject("grpDefault.TabIndex")));
      this.grpDefault.Text = resources.GetString("grpDefault.Text");
      this.grpDefault.Visible = ((bool)(resources.GetObject("grpDefault.Visible")));
      // 
      // lblLineDistance
      // 
      this.lblLineDistance.AccessibleDescription = resources.GetString("lblLineDistance.AccessibleDescription");
      this.lblLineDistance.AccessibleName = resources.GetString("lblLineDistance.AccessibleName");
      this.lblLineDistance.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblLineDistance.Anchor")));
      this.lblLineDistance.AutoSize = ((bool)(resources.GetObject("lblLineDistance.AutoSize")));
      this.lblLineDistance.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblLineDistance.Dock")));
      this.lblLineDistance.Enabled = ((bool)(resources.GetObject("lblLineDistance.Enabled")));
      this.lblLineDistance.Font = ((System.Drawing.Font)(resources.GetObject("lblLineDistance.Font")));
      this.lblLineDistance.Image = ((System.Drawing.Image)(resources.GetObject("lblLineDistance.Image")));
      this.lblLineDistance.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblLineDistance.ImageAlign")));
      this.lblLineDistance.ImageIndex = ((int)(resources.GetObject("lblLineDistance.ImageIndex")));
      this.lblLineDistance.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblLineDistance.ImeMode")));
      this.lblLineDistance.Location = ((System.Drawing.Point)(resources.GetObject("lblLineDistance.Location")));
      this.lblLineDistance.Name = "lblLineDistance";
      this.lblLineDistance.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblLineDistance.RightToLeft")));
      this.lblLineDistance.Size = ((System.Drawing.Size)(resources.GetObject("lblLineDistance.Size")));
      this.lblLineDistance.TabIndex = ((int)(resources.GetObject("lblLineDistance.TabIndex")));
      this.lblLineDistance.Text = resources.GetString("lblLineDistance.Text");
      this.lblLineDistance.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblLineDistance.TextAlign")));
      this.lblLineDistance.Visible = ((bool)(resources.GetObject("lblLineDistance.Visible")));
      // 
      // optDefaultRepresentation
      // 
      this.optDefaultRepresentation.AccessibleDescription = resources.GetString("optDefaultRepresentation.AccessibleDescription");
      this.optDefaultRepresentation.AccessibleName = resources.GetString("optDefaultRepresentation.AccessibleName");
      this.optDefaultRepresentation.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("optDefaultRepresentation.Anchor")));
      this.optDefaultRepresentation.BackColor = System.Drawing.Color.Transparent;
      this.optDefaultRepresentation.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("optDefaultRepresentation.BackgroundImage")));
      this.optDefaultRepresentation.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      this.optDefaultRepresentation.CheckedIndex = 0;
      this.optDefaultRepresentation.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("optDefaultRepresentation.Dock")));
      this.optDefaultRepresentation.Enabled = ((bool)(resources.GetObject("optDefaultRepresentation.Enabled")));
      this.optDefaultRepresentation.Font = ((System.Drawing.Font)(resources.GetObject("optDefaultRepresentation.Font")));
      this.optDefaultRepresentation.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("optDefaultRepresentation.ImeMode")));
      this.optDefaultRepresentation.ItemAppearance = appearance77;
      valueListItem1.DataValue = ((int)(0));
      valueListItem1.DisplayText = resources.GetString("valueListItem1.DisplayText");
      valueListItem2.DataValue = ((int)(1));
      valueListItem2.DisplayText = resources.GetString("valueListItem2.DisplayText");
      valueListItem3.DataValue = ((int)(2));
      valueListItem3.DisplayText = resources.GetString("valueListItem3.DisplayText");
      valueListItem4.DataValue = ((int)(3));
      valueListItem4.DisplayText = resources.GetString("valueListItem4.DisplayText");
      this.optDefaultRepresentation.Items.AddRange(new Infragistics.Win.ValueListItem[] {
																						valueListItem1,
																						valueListItem2,
																						valueListItem3,
																						valueListItem4});
      this.optDefaultRepresentation.ItemSpacingHorizontal = 2;
      this.optDefaultRepresentation.ItemSpacingVertical = 2;
      this.optDefaultRepresentation.Location = ((System.Drawing.Point)(resources.GetObject("optDefaultRepresentation.Location")));
      this.optDefaultRepresentation.Name = "optDefaultRepresentation";
      this.optDefaultRepresentation.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("optDefaultRepresentation.RightToLeft")));
      this.optDefaultRepresentation.Size = ((System.Drawing.Size)(resources.GetObject("optDefaultRepresentation.Size")));
      this.optDefaultRepresentation.TabIndex = ((int)(resources.GetObject("optDefaultRepresentation.TabIndex")));
      this.optDefaultRepresentation.Text = resources.GetString("optDefaultRepresentation.Text");
      this.optDefaultRepresentation.TextIndentation = 2;
      this.optDefaultRepresentation.Visible = ((bool)(resources.GetObject("optDefaultRepresentation.Visible")));
      this.optDefaultRepresentation.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // numJambWidth
      // 
      this.numJambWidth.AccessibleDescription = resources.GetString("numJambWidth.AccessibleDescription");
      this.numJambWidth.AccessibleName = resources.GetString("numJambWidth.AccessibleName");
      this.numJambWidth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numJambWidth.Anchor")));
      this.numJambWidth.AutoScroll = ((bool)(resources.GetObject("numJambWidth.AutoScroll")));
      this.numJambWidth.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numJambWidth.AutoScrollMargin")));
      this.numJambWidth.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numJambWidth.AutoScrollMinSize")));
      this.numJambWidth.BackColor = System.Drawing.Color.Transparent;
      this.numJambWidth.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numJambWidth.BackgroundImage")));
      this.numJambWidth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numJambWidth.Dock")));
      this.numJambWidth.Enabled = ((bool)(resources.GetObject("numJambWidth.Enabled")));
      this.numJambWidth.Font = ((System.Drawing.Font)(resources.GetObject("numJambWidth.Font")));
      this.numJambWidth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numJambWidth.ImeMode")));
      this.numJambWidth.LabelWidth = 24;
      this.numJambWidth.Location = ((System.Drawing.Point)(resources.GetObject("numJambWidth.Location")));
      this.numJambWidth.MaxValue = 1;
      this.numJambWidth.Name = "numJambWidth";
      this.numJambWidth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numJambWidth.RightToLeft")));
      this.numJambWidth.Size = ((System.Drawing.Size)(resources.GetObject("numJambWidth.Size")));
      this.numJambWidth.TabIndex = ((int)(resources.GetObject("numJambWidth.TabIndex")));
      this.numJambWidth.Value = 1;
      this.numJambWidth.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
      this.numJambWidth.Visible = ((bool)(resources.GetObject("numJambWidth.Visible")));
      this.numJambWidth.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // numLineDistance
      // 
      this.numLineDistance.AccessibleDescription = resources.GetString("numLineDistance.AccessibleDescription");
      this.numLineDistance.AccessibleName = resources.GetString("numLineDistance.AccessibleName");
      this.numLineDistance.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numLineDistance.Anchor")));
      this.numLineDistance.AutoScroll = ((bool)(resources.GetObject("numLineDistance.AutoScroll")));
      this.numLineDistance.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numLineDistance.AutoScrollMargin")));
      this.numLineDistance.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numLineDistance.AutoScrollMinSize")));
      this.numLineDistance.BackColor = System.Drawing.Color.Transparent;
      this.numLineDistance.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numLineDistance.BackgroundImage")));
      this.numLineDistance.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numLineDistance.Dock")));
      this.numLineDistance.Enabled = ((bool)(resources.GetObject("numLineDistance.Enabled")));
      this.numLineDistance.Font = ((System.Drawing.Font)(resources.GetObject("numLineDistance.Font")));
      this.numLineDistance.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numLineDistance.ImeMode")));
      this.numLineDistance.LabelWidth = 24;
      this.numLineDistance.Location = ((System.Drawing.Point)(resources.GetObject("numLineDistance.Location")));
      this.numLineDistance.MaxValue = 1;
      this.numLineDistance.Name = "numLineDistance";
      this.numLineDistance.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numLineDistance.RightToLeft")));
      this.numLineDistance.Size = ((System.Drawing.Size)(resources.GetObject("numLineDistance.Size")));
      this.numLineDistance.TabIndex = ((int)(resources.GetObject("numLineDistance.TabIndex")));
      this.numLineDistance.Value = 1;
      this.numLineDistance.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
      this.numLineDistance.Visible = ((bool)(resources.GetObject("numLineDistance.Visible")));
      this.numLineDistance.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // lblJambWidth
      // 
      this.lblJambWidth.AccessibleDescription = resources.GetString("lblJambWidth.AccessibleDescription");
      this.lblJambWidth.AccessibleName = resources.GetString("lblJambWidth.AccessibleName");
      this.lblJambWidth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblJambWidth.Anchor")));
      this.lblJambWidth.AutoSize = ((bool)(resources.GetObject("lblJambWidth.AutoSize")));
      this.lblJambWidth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblJambWidth.Dock")));
      this.lblJambWidth.Enabled = ((bool)(resources.GetObject("lblJambWidth.Enabled")));
      this.lblJambWidth.Font = ((System.Drawing.Font)(resources.GetObject("lblJambWidth.Font")));
      this.lblJambWidth.Image = ((System.Drawing.Image)(resources.GetObject("lblJambWidth.Image")));
      this.lblJambWidth.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblJambWidth.ImageAlign")));
      this.lblJambWidth.ImageIndex = ((int)(resources.GetObject("lblJambWidth.ImageIndex")));
      this.lblJambWidth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblJambWidth.ImeMode")));
      this.lblJambWidth.Location = ((System.Drawing.Point)(resources.GetObject("lblJambWidth.Location")));
      this.lblJambWidth.Name = "lblJambWidth";
      this.lblJambWidth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblJambWidth.RightToLeft")));
      this.lblJambWidth.Size = ((System.Drawing.Size)(resources.GetObject("lblJambWidth.Size")));
      this.lblJambWidth.TabIndex = ((int)(resources.GetObject("lblJambWidth.TabIndex")));
      this.lblJambWidth.Text = resources.GetString("lblJambWidth.Text");
      this.lblJambWidth.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblJambWidth.TextAlign")));
      this.lblJambWidth.Visible = ((bool)(resources.GetObject("lblJambWidth.Visible")));
      // 
      // optRepresentationType
      // 
      this.optRepresentationType.AccessibleDescription = resources.GetString("optRepresentationType.AccessibleDescription");
      this.optRepresentationType.AccessibleName = resources.GetString("optRepresentationType.AccessibleName");
      this.optRepresentationType.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("optRepresentationType.Anchor")));
      this.optRepresentationType.BackColor = System.Drawing.Color.Transparent;
      this.optRepresentationType.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("optRepresentationType.BackgroundImage")));
      this.optRepresentationType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      this.optRepresentationType.CheckedIndex = 0;
      this.optRepresentationType.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("optRepresentationType.Dock")));
      this.optRepresentationType.Enabled = ((bool)(resources.GetObject("optRepresentationType.Enabled")));
      this.optRepresentationType.Font = ((System.Drawing.Font)(resources.GetObject("optRepresentationType.Font")));
      this.optRepresentationType.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("optRepresentationType.ImeMode")));
      this.optRepresentationType.ItemAppearance = appearance79;
      valueListItem5.DataValue = ((int)(0));
      valueListItem5.DisplayText = resources.GetString("valueListItem5.DisplayText");
      valueListItem6.DataValue = ((int)(1));
      valueListItem6.DisplayText = resources.GetString("valueListItem6.DisplayText");
      valueListItem7.DataValue = ((int)(2));
      valueListItem7.DisplayText = resources.GetString("valueListItem7.DisplayText");
      this.optRepresentationType.Items.AddRange(new Infragistics.Win.ValueListItem[] {
																						valueListItem5,
																						valueListItem6,
																						valueListItem7});
      this.optRepresentationType.ItemSpacingHorizontal = 2;
      this.optRepresentationType.ItemSpacingVertical = 2;
      this.optRepresentationType.Location = ((System.Drawing.Point)(resources.GetObject("optRepresentationType.Location")));
      this.optRepresentationType.Name = "optRepresentationType";
      this.optRepresentationType.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("optRepresentationType.RightToLeft")));
      this.optRepresentationType.Size = ((System.Drawing.Size)(resources.GetObject("optRepresentationType.Size")));
      this.optRepresentationType.TabIndex = ((int)(resources.GetObject("optRepresentationType.TabIndex")));
      this.optRepresentationType.Text = resources.GetString("optRepresentationType.Text");
      this.optRepresentationType.TextIndentation = 2;
      this.optRepresentationType.Visible = ((bool)(resources.GetObject("optRepresentationType.Visible")));
      this.optRepresentationType.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // grpScaling
      // 
      this.grpScaling.AccessibleDescription = resources.GetString("grpScaling.AccessibleDescription");
      this.grpScaling.AccessibleName = resources.GetString("grpScaling.AccessibleName");
      this.grpScaling.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("grpScaling.Anchor")));
      this.grpScaling.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("grpScaling.BackgroundImage")));
      this.grpScaling.Controls.Add(this.lblScaleDepth);
      this.grpScaling.Controls.Add(this.optScaleDepth);
      this.grpScaling.Controls.Add(this.lblScaleWidth);
      this.grpScaling.Controls.Add(this.optScaleWidth);
      this.grpScaling.Controls.Add(this.numScaleDepth);
      this.grpScaling.Controls.Add(this.numScaleWidth);
      this.grpScaling.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("grpScaling.Dock")));
      this.grpScaling.Enabled = ((bool)(resources.GetObject("grpScaling.Enabled")));
      this.grpScaling.Font = ((System.Drawing.Font)(resources.GetObject("grpScaling.Font")));
      this.grpScaling.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("grpScaling.ImeMode")));
      this.grpScaling.Location = ((System.Drawing.Point)(resources.GetObject("grpScaling.Location")));
      this.grpScaling.Name = "grpScaling";
      this.grpScaling.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("grpScaling.RightToLeft")));
      this.grpScaling.Size = ((System.Drawing.Size)(resources.GetObject("grpScaling.Size")));
      this.grpScaling.SupportThemes = false;
      this.grpScaling.TabIndex = ((int)(resources.GetObject("grpScaling.TabIndex")));
      this.grpScaling.Text = resources.GetString("grpScaling.Text");
      this.grpScaling.Visible = ((bool)(resources.GetObject("grpScaling.Visible")));
      // 
      // lblScaleDepth
      // 
      this.lblScaleDepth.AccessibleDescription = resources.GetString("lblScaleDepth.AccessibleDescription");
      this.lblScaleDepth.AccessibleName = resources.GetString("lblScaleDepth.AccessibleName");
      this.lblScaleDepth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblScaleDepth.Anchor")));
      this.lblScaleDepth.AutoSize = ((bool)(resources.GetObject("lblScaleDepth.AutoSize")));
      this.lblScaleDepth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblScaleDepth.Dock")));
      this.lblScaleDepth.Enabled = ((bool)(resources.GetObject("lblScaleDepth.Enabled")));
      this.lblScaleDepth.Font = ((System.Drawing.Font)(resources.GetObject("lblScaleDepth.Font")));
      this.lblScaleDepth.Image = ((System.Drawing.Image)(resources.GetObject("lblScaleDepth.Image")));
      this.lblScaleDepth.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblScaleDepth.ImageAlign")));
      this.lblScaleDepth.ImageIndex = ((int)(resources.GetObject("lblScaleDepth.ImageIndex")));
      this.lblScaleDepth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblScaleDepth.ImeMode")));
      this.lblScaleDepth.Location = ((System.Drawing.Point)(resources.GetObject("lblScaleDepth.Location")));
      this.lblScaleDepth.Name = "lblScaleDepth";
      this.lblScaleDepth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblScaleDepth.RightToLeft")));
      this.lblScaleDepth.Size = ((System.Drawing.Size)(resources.GetObject("lblScaleDepth.Size")));
      this.lblScaleDepth.TabIndex = ((int)(resources.GetObject("lblScaleDepth.TabIndex")));
      this.lblScaleDepth.Text = resources.GetString("lblScaleDepth.Text");
      this.lblScaleDepth.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblScaleDepth.TextAlign")));
      this.lblScaleDepth.Visible = ((bool)(resources.GetObject("lblScaleDepth.Visible")));
      // 
      // optScaleDepth
      // 
      this.optScaleDepth.AccessibleDescription = resources.GetString("optScaleDepth.AccessibleDescription");
      this.optScaleDepth.AccessibleName = resources.GetString("optScaleDepth.AccessibleName");
      this.optScaleDepth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("optScaleDepth.Anchor")));
      this.optScaleDepth.BackColor = System.Drawing.Color.Transparent;
      this.optScaleDepth.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("optScaleDepth.BackgroundImage")));
      this.optScaleDepth.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      this.optScaleDepth.CheckedIndex = 0;
      this.optScaleDepth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("optScaleDepth.Dock")));
      this.optScaleDepth.Enabled = ((bool)(resources.GetObject("optScaleDepth.Enabled")));
      this.optScaleDepth.Font = ((System.Drawing.Font)(resources.GetObject("optScaleDepth.Font")));
      this.optScaleDepth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("optScaleDepth.ImeMode")));
      this.optScaleDepth.ItemAppearance = appearance103;
      valueListItem8.DataValue = ((int)(0));
      valueListItem8.DisplayText = resources.GetString("valueListItem8.DisplayText");
      valueListItem9.DataValue = ((int)(1));
      valueListItem9.DisplayText = resources.GetString("valueListItem9.DisplayText");
      valueListItem10.DataValue = ((int)(2));
      valueListItem10.DisplayText = resources.GetString("valueListItem10.DisplayText");
      this.optScaleDepth.Items.AddRange(new Infragistics.Win.ValueListItem[] {
																				  valueListItem8,
																				  valueListItem9,
																				  valueListItem10});
      this.optScaleDepth.ItemSpacingVertical = 2;
      this.optScaleDepth.Location = ((System.Drawing.Point)(resources.GetObject("optScaleDepth.Location")));
      this.optScaleDepth.Name = "optScaleDepth";
      this.optScaleDepth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("optScaleDepth.RightToLeft")));
      this.optScaleDepth.Size = ((System.Drawing.Size)(resources.GetObject("optScaleDepth.Size")));
      this.optScaleDepth.TabIndex = ((int)(resources.GetObject("optScaleDepth.TabIndex")));
      this.optScaleDepth.Text = resources.GetString("optScaleDepth.Text");
      this.optScaleDepth.TextIndentation = 2;
      this.optScaleDepth.Visible = ((bool)(resources.GetObject("optScaleDepth.Visible")));
      this.optScaleDepth.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // lblScaleWidth
      // 
      this.lblScaleWidth.AccessibleDescription = resources.GetString("lblScaleWidth.AccessibleDescription");
      this.lblScaleWidth.AccessibleName = resources.GetString("lblScaleWidth.AccessibleName");
      this.lblScaleWidth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblScaleWidth.Anchor")));
      this.lblScaleWidth.AutoSize = ((bool)(resources.GetObject("lblScaleWidth.AutoSize")));
      this.lblScaleWidth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblScaleWidth.Dock")));
      this.lblScaleWidth.Enabled = ((bool)(resources.GetObject("lblScaleWidth.Enabled")));
      this.lblScaleWidth.Font = ((System.Drawing.Font)(resources.GetObject("lblScaleWidth.Font")));
      this.lblScaleWidth.Image = ((System.Drawing.Image)(resources.GetObject("lblScaleWidth.Image")));
      this.lblScaleWidth.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblScaleWidth.ImageAlign")));
      this.lblScaleWidth.ImageIndex = ((int)(resources.GetObject("lblScaleWidth.ImageIndex")));
      this.lblScaleWidth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblScaleWidth.ImeMode")));
      this.lblScaleWidth.Location = ((System.Drawing.Point)(resources.GetObject("lblScaleWidth.Location")));
      this.lblScaleWidth.Name = "lblScaleWidth";
      this.lblScaleWidth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblScaleWidth.RightToLeft")));
      this.lblScaleWidth.Size = ((System.Drawing.Size)(resources.GetObject("lblScaleWidth.Size")));
      this.lblScaleWidth.TabIndex = ((int)(resources.GetObject("lblScaleWidth.TabIndex")));
      this.lblScaleWidth.Text = resources.GetString("lblScaleWidth.Text");
      this.lblScaleWidth.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblScaleWidth.TextAlign")));
      this.lblScaleWidth.Visible = ((bool)(resources.GetObject("lblScaleWidth.Visible")));
      // 
      // optScaleWidth
      // 
      this.optScaleWidth.AccessibleDescription = resources.GetString("optScaleWidth.AccessibleDescription");
      this.optScaleWidth.AccessibleName = resources.GetString("optScaleWidth.AccessibleName");
      this.optScaleWidth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("optScaleWidth.Anchor")));
      this.optScaleWidth.BackColor = System.Drawing.Color.Transparent;
      this.optScaleWidth.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("optScaleWidth.BackgroundImage")));
      this.optScaleWidth.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
      this.optScaleWidth.CheckedIndex = 0;
      this.optScaleWidth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("optScaleWidth.Dock")));
      this.optScaleWidth.Enabled = ((bool)(resources.GetObject("optScaleWidth.Enabled")));
      this.optScaleWidth.Font = ((System.Drawing.Font)(resources.GetObject("optScaleWidth.Font")));
      this.optScaleWidth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("optScaleWidth.ImeMode")));
      this.optScaleWidth.ItemAppearance = appearance105;
      valueListItem11.DataValue = ((int)(0));
      valueListItem11.DisplayText = resources.GetString("valueListItem11.DisplayText");
      valueListItem12.DataValue = ((int)(1));
      valueListItem12.DisplayText = resources.GetString("valueListItem12.DisplayText");
      valueListItem13.DataValue = ((int)(2));
      valueListItem13.DisplayText = resources.GetString("valueListItem13.DisplayText");
      this.optScaleWidth.Items.AddRange(new Infragistics.Win.ValueListItem[] {
																				 valueListItem11,
																				 valueListItem12,
																				 valueListItem13});
      this.optScaleWidth.ItemSpacingVertical = 2;
      this.optScaleWidth.Location = ((System.Drawing.Point)(resources.GetObject("optScaleWidth.Location")));
      this.optScaleWidth.Name = "optScaleWidth";
      this.optScaleWidth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("optScaleWidth.RightToLeft")));
      this.optScaleWidth.Size = ((System.Drawing.Size)(resources.GetObject("optScaleWidth.Size")));
      this.optScaleWidth.TabIndex = ((int)(resources.GetObject("optScaleWidth.TabIndex")));
      this.optScaleWidth.Text = resources.GetString("optScaleWidth.Text");
      this.optScaleWidth.TextIndentation = 2;
      this.optScaleWidth.Visible = ((bool)(resources.GetObject("optScaleWidth.Visible")));
      this.optScaleWidth.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // numScaleDepth
      // 
      this.numScaleDepth.AccessibleDescription = resources.GetString("numScaleDepth.AccessibleDescription");
      this.numScaleDepth.AccessibleName = resources.GetString("numScaleDepth.AccessibleName");
      this.numScaleDepth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numScaleDepth.Anchor")));
      this.numScaleDepth.AutoScroll = ((bool)(resources.GetObject("numScaleDepth.AutoScroll")));
      this.numScaleDepth.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numScaleDepth.AutoScrollMargin")));
      this.numScaleDepth.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numScaleDepth.AutoScrollMinSize")));
      this.numScaleDepth.BackColor = System.Drawing.Color.Transparent;
      this.numScaleDepth.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numScaleDepth.BackgroundImage")));
      this.numScaleDepth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numScaleDepth.Dock")));
      this.numScaleDepth.Enabled = ((bool)(resources.GetObject("numScaleDepth.Enabled")));
      this.numScaleDepth.Font = ((System.Drawing.Font)(resources.GetObject("numScaleDepth.Font")));
      this.numScaleDepth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numScaleDepth.ImeMode")));
      this.numScaleDepth.LabelWidth = 24;
      this.numScaleDepth.Location = ((System.Drawing.Point)(resources.GetObject("numScaleDepth.Location")));
      this.numScaleDepth.MaxValue = 1;
      this.numScaleDepth.Name = "numScaleDepth";
      this.numScaleDepth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numScaleDepth.RightToLeft")));
      this.numScaleDepth.Size = ((System.Drawing.Size)(resources.GetObject("numScaleDepth.Size")));
      this.numScaleDepth.TabIndex = ((int)(resources.GetObject("numScaleDepth.TabIndex")));
      this.numScaleDepth.Value = 1;
      this.numScaleDepth.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
      this.numScaleDepth.Visible = ((bool)(resources.GetObject("numScaleDepth.Visible")));
      this.numScaleDepth.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // numScaleWidth
      // 
      this.numScaleWidth.AccessibleDescription = resources.GetString("numScaleWidth.AccessibleDescription");
      this.numScaleWidth.AccessibleName = resources.GetString("numScaleWidth.AccessibleName");
      this.numScaleWidth.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("numScaleWidth.Anchor")));
      this.numScaleWidth.AutoScroll = ((bool)(resources.GetObject("numScaleWidth.AutoScroll")));
      this.numScaleWidth.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("numScaleWidth.AutoScrollMargin")));
      this.numScaleWidth.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("numScaleWidth.AutoScrollMinSize")));
      this.numScaleWidth.BackColor = System.Drawing.Color.Transparent;
      this.numScaleWidth.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("numScaleWidth.BackgroundImage")));
      this.numScaleWidth.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("numScaleWidth.Dock")));
      this.numScaleWidth.Enabled = ((bool)(resources.GetObject("numScaleWidth.Enabled")));
      this.numScaleWidth.Font = ((System.Drawing.Font)(resources.GetObject("numScaleWidth.Font")));
      this.numScaleWidth.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("numScaleWidth.ImeMode")));
      this.numScaleWidth.LabelWidth = 24;
      this.numScaleWidth.Location = ((System.Drawing.Point)(resources.GetObject("numScaleWidth.Location")));
      this.numScaleWidth.MaxValue = 1;
      this.numScaleWidth.Name = "numScaleWidth";
      this.numScaleWidth.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("numScaleWidth.RightToLeft")));
      this.numScaleWidth.Size = ((System.Drawing.Size)(resources.GetObject("numScaleWidth.Size")));
      this.numScaleWidth.TabIndex = ((int)(resources.GetObject("numScaleWidth.TabIndex")));
      this.numScaleWidth.Value = 1;
      this.numScaleWidth.ValueType = Brivelin.CyGUI.Controls.NumericValueType.Length;
      this.numScaleWidth.Visible = ((bool)(resources.GetObject("numScaleWidth.Visible")));
      this.numScaleWidth.ValueChanged += new System.EventHandler(this.OnNonVisualParamChanged);
      // 
      // prvTopViewFillProps
      // 
      this.prvTopViewFillProps.AccessibleDescription = resources.GetString("prvTopViewFillProps.AccessibleDescription");
      this.prvTopViewFillProps.AccessibleName = resources.GetString("prvTopViewFillProps.AccessibleName");
      this.prvTopViewFillProps.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("prvTopViewFillProps.Anchor")));
      this.prvTopViewFillProps.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("prvTopViewFillProps.BackgroundImage")));
      this.prvTopViewFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
      this.prvTopViewFillProps.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("prvTopViewFillProps.Dock")));
      this.prvTopViewFillProps.Enabled = ((bool)(resources.GetObject("prvTopViewFillProps.Enabled")));
      this.prvTopViewFillProps.FillProperties = null;
      this.prvTopViewFillProps.Font = ((System.Drawing.Font)(resources.GetObject("prvTopViewFillProps.Font")));
      this.prvTopViewFillProps.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("prvTopViewFillProps.ImeMode")));
      this.prvTopViewFillProps.Location = ((System.Drawing.Point)(resources.GetObject("prvTopViewFillProps.Location")));
      this.prvTopViewFillProps.Name = "prvTopViewFillProps";
      this.prvTopViewFillProps.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("prvTopViewFillProps.RightToLeft")));
      this.prvTopViewFillProps.Size = ((System.Drawing.Size)(resources.GetObject("prvTopViewFillProps.Size")));
      this.prvTopViewFillProps.TabIndex = ((int)(resources.GetObject("prvTopViewFillProps.TabIndex")));
      this.prvTopViewFillProps.Text = resources.GetString("prvTopViewFillProps.Text");
      this.prvTopViewFillProps.Visible = ((bool)(resources.GetObject("prvTopViewFillProps.Visible")));
      this.prvTopViewFillProps.PropertiesChanged += new Brivelin.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnPreviewPropertiesChanged);
      // 
      // lblTopViewFillProps
      // 
      this.lblTopViewFillProps.AccessibleDescription = resources.GetString("lblTopViewFillProps.AccessibleDescription");
      this.lblTopViewFillProps.AccessibleName = resources.GetString("lblTopViewFillProps.AccessibleName");
      this.lblTopViewFillProps.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblTopViewFillProps.Anchor")));
      this.lblTopViewFillProps.AutoSize = ((bool)(resources.GetObject("lblTopViewFillProps.AutoSize")));
      this.lblTopViewFillProps.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblTopViewFillProps.Dock")));
      this.lblTopViewFillProps.Enabled = ((bool)(resources.GetObject("lblTopViewFillProps.Enabled")));
      this.lblTopViewFillProps.Font = ((System.Drawing.Font)(resources.GetObject("lblTopViewFillProps.Font")));
      this.lblTopViewFillProps.Image = ((System.Drawing.Image)(resources.GetObject("lblTopViewFillProps.Image")));
      this.lblTopViewFillProps.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblTopViewFillProps.ImageAlign")));
      this.lblTopViewFillProps.ImageIndex = ((int)(resources.GetObject("lblTopViewFillProps.ImageIndex")));
      this.lblTopViewFillProps.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblTopViewFillProps.ImeMode")));
      this.lblTopViewFillProps.Location = ((System.Drawing.Point)(resources.GetObject("lblTopViewFillProps.Location")));
      this.lblTopViewFillProps.Name = "lblTopViewFillProps";
      this.lblTopViewFillProps.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblTopViewFillProps.RightToLeft")));
      this.lblTopViewFillProps.Size = ((System.Drawing.Size)(resources.GetObject("lblTopViewFillProps.Size")));
      this.lblTopViewFillProps.TabIndex = ((int)(resources.GetObject("lblTopViewFillProps.TabIndex")));
      this.lblTopViewFillProps.Text = resources.GetString("lblTopViewFillProps.Text");
      this.lblTopViewFillProps.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblTopViewFillProps.TextAlign")));
      this.lblTopViewFillProps.Visible = ((bool)(resources.GetObject("lblTopViewFillProps.Visible")));
      // 
      // prvTopViewLineProps
      // 
      this.prvTopViewLineProps.AccessibleDescription = resources.GetString("prvTopViewLineProps.AccessibleDescription");
      this.prvTopViewLineProps.AccessibleName = resources.GetString("prvTopViewLineProps.AccessibleName");
      this.prvTopViewLineProps.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("prvTopViewLineProps.Anchor")));
      this.prvTopViewLineProps.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("prvTopViewLineProps.BackgroundImage")));
      this.prvTopViewLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
      this.prvTopViewLineProps.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("prvTopViewLineProps.Dock")));
      this.prvTopViewLineProps.Enabled = ((bool)(resources.GetObject("prvTopViewLineProps.Enabled")));
      this.prvTopViewLineProps.Font = ((System.Drawing.Font)(resources.GetObject("prvTopViewLineProps.Font")));
      this.prvTopViewLineProps.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("prvTopViewLineProps.ImeMode")));
      this.prvTopViewLineProps.Location = ((System.Drawing.Point)(resources.GetObject("prvTopViewLineProps.Location")));
      this.prvTopViewLineProps.Name = "prvTopViewLineProps";
      this.prvTopViewLineProps.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("prvTopViewLineProps.RightToLeft")));
      this.prvTopViewLineProps.Size = ((System.Drawing.Size)(resources.GetObject("prvTopViewLineProps.Size")));
      this.prvTopViewLineProps.TabIndex = ((int)(resources.GetObject("prvTopViewLineProps.TabIndex")));
      this.prvTopViewLineProps.Text = resources.GetString("prvTopViewLineProps.Text");
      this.prvTopViewLineProps.Visible = ((bool)(resources.GetObject("prvTopViewLineProps.Visible")));
      this.prvTopViewLineProps.PropertiesChanged += new Brivelin.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnPreviewPropertiesChanged);
      // 
      // lblTopViewLineProps
      // 
      this.lblTopViewLineProps.AccessibleDescription = resources.GetString("lblTopViewLineProps.AccessibleDescription");
      this.lblTopViewLineProps.AccessibleName = resources.GetString("lblTopViewLineProps.AccessibleName");
      this.lblTopViewLineProps.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblTopViewLineProps.Anchor")));
      this.lblTopViewLineProps.AutoSize = ((bool)(resources.GetObject("lblTopViewLineProps.AutoSize")));
      this.lblTopViewLineProps.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblTopViewLineProps.Dock")));
      this.lblTopViewLineProps.Enabled = ((bool)(resources.GetObject("lblTopViewLineProps.Enabled")));
      this.lblTopViewLineProps.Font = ((System.Drawing.Font)(resources.GetObject("lblTopViewLineProps.Font")));
      this.lblTopViewLineProps.Image = ((System.Drawing.Image)(resources.GetObject("lblTopViewLineProps.Image")));
      this.lblTopViewLineProps.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblTopViewLineProps.ImageAlign")));
      this.lblTopViewLineProps.ImageIndex = ((int)(resources.GetObject("lblTopViewLineProps.ImageIndex")));
      this.lblTopViewLineProps.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblTopViewLineProps.ImeMode")));
      this.lblTopViewLineProps.Location = ((System.Drawing.Point)(resources.GetObject("lblTopViewLineProps.Location")));
      this.lblTopViewLineProps.Name = "lblTopViewLineProps";
      this.lblTopViewLineProps.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblTopViewLineProps.RightToLeft")));
      this.lblTopViewLineProps.Size = ((System.Drawing.Size)(resources.GetObject("lblTopViewLineProps.Size")));
      this.lblTopViewLineProps.TabIndex = ((int)(resources.GetObject("lblTopViewLineProps.TabIndex")));
      this.lblTopViewLineProps.Text = resources.GetString("lblTopViewLineProps.Text");
      this.lblTopViewLineProps.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblTopViewLineProps.TextAlign")));
      this.lblTopViewLineProps.Visible = ((bool)(resources.GetObject("lblTopViewLineProps.Visible")));
      // 
      // RoofWindowRepTopViewPage
      // 
      this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
      this.AccessibleName = resources.GetString("$this.AccessibleName");
      this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
      this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
      this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
      this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
      this.Controls.Add(this.lblTopViewLineProps);
      this.Controls.Add(this.prvTopViewLineProps);
      this.Controls.Add(this.lblTopViewFillProps);
      this.Controls.Add(this.prvTopViewFillProps);
      this.Controls.Add(this.grpScaling);
      this.Controls.Add(this.grpDefault);
      this.Controls.Add(this.optRepresentationType);
      this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
      this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
      this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
      this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
      this.Name = "RoofWindowRepTopViewPage";
      this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
      this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
      this.Text = resources.GetString("$this.Text");
      this.grpDefault.EndInit();
      this.grpDefault.ResumeLayout(false);
      this.optDefaultRepresentation.EndInit();
      this.numJambWidth.EndInit();
      this.numLineDistance.EndInit();
      this.optRepresentationType.EndInit();
      this.grpScaling.EndInit();
      this.grpScaling.ResumeLayout(false);
      this.optScaleDepth.EndInit();
      this.optScaleWidth.EndInit();
      this.numScaleDepth.EndInit();
      this.numScaleWidth.EndInit();
      this.EndInit();
      this.ResumeLayout(false);

    }
    #endregion
  }
}
