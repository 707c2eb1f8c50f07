/*
 * Provides a property page for a sweep solid node. It edits the node's name, its three materials,
 * its transformation and its 2D profile. The profile can be loaded from a catalog file, rotated,
 * scaled through the width and height fields, and given a new origin by clicking the sketch's hot
 * spot. It can also flip the sweep path's direction. UpdateDialogData moves values in either
 * direction depending on its flag, while the profile handlers change the node at once and then
 * report a page change. The shared updatingDialogData flag makes those handlers ignore control
 * changes that the page makes itself.
 */
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using Torvolio.CySolid.Csg;

using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;

using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Sketches;
using Torvolio.CaltaRa.Elements.Profile;

using System;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
  public partial class SweepPropertiesPage : CsgNodeDialogPage
  {

    private TextBox txtName;
    private Label lblName;
    private GroupBox grpProfile;
    /// <summary>
    /// Handed to the base class through the TransformSelector property rather than being read only
    /// here.
    /// </summary>
    private Torvolio.CyGUI.Controls.TransformSelector transformSelector;
    private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterial;
    private Label lblMaterial;
    private Label lblTransformation;
    private Label lblMaterialBottom;
    private Label lblMaterialTop;
    private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialBottom;
    private Torvolio.CyGUI.Controls.MaterialComboBox cboMaterialTop;
    private Label lblBounds;
    private Torvolio.CyGUI.Controls.BoundsSelector boundsSelector;
    private Torvolio.CyGUI.Controls.CatalogFileSelector catalogFileSelector;
    private Label lblFileSelector;
    /// <summary>
    /// Preview of the node's profile, reassigned after every UpdateDialogData pass; its
    /// HotSpotClicked event feeds the origin fields.
    /// </summary>
    private SketchProfile sketchProfile;
    private Button btnRotRight45;
    private Button btnRotRight30;
    private Button btnRotLeft45;
    private Button btnRotRight90;
    private Button btnRotLeft30;
    private Button btnRotLeft90;
    /// <summary>
    /// Origin fields are written back into the profile's origin only when UpdateDialogData runs
    /// with true.
    /// </summary>
    private Torvolio.CyGUI.Controls.NumericEditor numOriginX;
    private Torvolio.CyGUI.Controls.NumericEditor numOriginY;
    private Label lblWidthHeight;
    /// <summary>
    /// Width and height show the profile's bounding box size; they are never copied back in
    /// UpdateDialogData, because resizing goes through the scaling handlers instead.
    /// </summary>
    private Torvolio.CyGUI.Controls.NumericEditor numHeight;
    private Torvolio.CyGUI.Controls.NumericEditor numWidth;
    private Label lblOrigin;
    private Label lblRotate;
    private Button btnInvertDirection;
    private Label lblInvertDirection;
    private GroupBox grpCommon;

    public SweepPropertiesPage () : this (false)
    {
    }

    /// <summary>
    /// With preInitialize true, only the page size and title are read from resources and no
    /// controls are created, so PostInitialize must run before the page is used.
    /// </summary>
    public SweepPropertiesPage (bool preInitialize)
    {
      if (preInitialize)
      {
        this.preInitialized = true;

        // The "$this" resource keys are the same ones that InitializeComponent applies to the page
        // itself.
        System.Resources.ResourceManager resources = new System.Resources.ResourceManager (typeof (SweepPropertiesPage));
        this.preInitSize = (System.Drawing.Size) resources.GetObject ("$this.Size");
        this.preInitText = resources.GetString ("$this.Text");

        return;
      }

      // Without pre-initialization the controls are built here.
      this.InitializeComponent ();
    }

    public override void PostInitialize()
    {
      base.PostInitialize();
      
      // Complete component initialization
      this.InitializeComponent ();
    }

    // This is called everytime the dialog page is activated
    protected override void OnInitDialogPage (
      System.Object sender, CyInitDialogEventArgs e)
    {
      // The page data must be solid-construction properties, because the material lists come from
      // them.
      this.solidProps = this.Data as Torvolio.CaltaRa.Elements.SolidConstruction.SolidProperties;
      if (this.solidProps == null)
      {
        throw new BaseInvalidOperationException ("This page is intended for 'SolidConstructionProperties' only!");
      }
      // The combos are filled before the base call, so their item lists exist when the base class
      // and UpdateDialogData set selected indices.
      this.UpdateMaterialCombos();
      // Limits the catalog file picker to the category registered for profiles.
      this.catalogFileSelector.FileTypeCategory = IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.Profiles];

      // Call base class method as last operation as Transformation fields 
      // need to be populated first!
      base.OnInitDialogPage (sender, e);
    }

    /// <summary>
    /// With false, fills the controls from the sweep node and returns DataFilled; with true, copies
    /// the controls into the node and returns DataUpdated.
    /// </summary>
    protected override UpdateDialogDataResult UpdateDialogData (bool updateDialogData)
    {
      // Assigning control values below can raise change events that re-enter this method; the flag
      // makes such calls report Unchanged.
      if (this.updatingDialogData)
      {
        return UpdateDialogDataResult.Unchanged;
      }

      CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

      // NoData covers both missing solid properties and a tree node that is not a sweep.
      if (this.solidProps == null || treeNode == null)
      {
        return UpdateDialogDataResult.NoData;
      }

      this.updatingDialogData = true;

      UpdateDialogDataResult result;
      try
      {
        if (!updateDialogData)
        {
          // Init dialog text
          this.txtName.Text = treeNode.Name;

          // Init the drop down list box entries
          this.cboMaterial.SelectedIndex = treeNode.MaterialIndex;
          this.cboMaterialTop.SelectedIndex = treeNode.TopMatIndex;
          this.cboMaterialBottom.SelectedIndex = treeNode.BottomMatIndex;

          // Initialize the transformation page
          this.transformSelector.TransformationMatrix = treeNode.Transformation;

          // The flag is still set here, so the handlers that check it ignore these assignments and
          // the profile is not rescaled while it is being displayed.
          this.numOriginX.Value = treeNode.Profile.origin.x;
          this.numOriginY.Value = treeNode.Profile.origin.y;
          BBox2 bounds = treeNode.Profile.GetBBox();
          this.numWidth.Value = bounds.Width;
          this.numHeight.Value = bounds.Height;

          result = UpdateDialogDataResult.DataFilled;
        }
        else
        {
          // From here we are updating our data from the dialog
          treeNode.Name = this.txtName.Text;
          // Keeps the page's own tree entry label in step with the node name.
          this.PageNode.Text = this.txtName.Text;

          treeNode.MaterialIndex = this.cboMaterial.SelectedIndex;
          treeNode.TopMatIndex = this.cboMaterialTop.SelectedIndex;
          treeNode.BottomMatIndex = this.cboMaterialBottom.SelectedIndex;

          // Copies into the node's existing matrix instead of replacing it, so other holders of
          // that matrix see the change.
          treeNode.Transformation.CopyValuesFrom (this.transformSelector.TransformationMatrix);
          treeNode.Profile.origin.x = this.numOriginX.Value;
          treeNode.Profile.origin.y = this.numOriginY.Value;

          result = UpdateDialogDataResult.DataUpdated;
        }

        // Runs in both directions, so the sketch always shows the node's current profile object.
        this.sketchProfile.Profile = treeNode.Profile;
      }
      finally
      {
        // Always reset the update dialog data flag
        this.updatingDialogData = false;
      }

      return result;
    }

    public override CsgTreeNode TreeNode
    {
      get
      {
        return (this.treeNode);
      }
      set
      {
        // The type check runs on the node after the base setter has stored it.
        base.TreeNode = value;

        if (this.treeNode is CsgNodeSweep == false)
        {
          throw new BaseInvalidOperationException ("This page needs a node of type 'CsgNodeSweep'!");
        }
      }

    }

    /// <summary>
    /// Gives the base class access to this page's bounds control.
    /// </summary>
    protected override Torvolio.CyGUI.Controls.BoundsSelector BoundsSelector
    {
      get { return(boundsSelector);}
    }

    /// <summary>
    /// Gives the base class this page's transformation control, which it fills during
    /// OnInitDialogPage.
    /// </summary>
    protected override Torvolio.CyGUI.Controls.TransformSelector TransformSelector
    {
      get { return (transformSelector); }
    }


    // Make this page capable of updating its combo boxes with the current
    // list of new (or deleted) materials
    public override void UpdateMaterialCombos()
    {
      // Nothing can be listed before OnInitDialogPage has stored the solid properties.
      if (this.solidProps == null)
      {
        return;
      }

      // Refilling a combo changes its selection; the flag makes flag-checking handlers ignore
      // that.
      this.updatingDialogData = true;

      try
      {
        CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

        this.solidProps.PopulateMaterialComboBox (this.cboMaterial);
        if (treeNode != null)
        {
          // Restores the node's choice after the list was rebuilt.
          this.cboMaterial.SelectedIndex = treeNode.MaterialIndex;
        }
        else
        {
          // Without a sweep node, the first entry is selected.
          this.cboMaterial.SelectedIndex = 0;
        }

        this.solidProps.PopulateMaterialComboBox (this.cboMaterialTop);
        if (treeNode != null)
        {
          this.cboMaterialTop.SelectedIndex = treeNode.TopMatIndex;
        }
        else
        {
          this.cboMaterialTop.SelectedIndex = 0;
        }

        this.solidProps.PopulateMaterialComboBox (this.cboMaterialBottom);
        if (treeNode != null)
        {
          this.cboMaterialBottom.SelectedIndex = treeNode.BottomMatIndex;
        }
        else
        {
          this.cboMaterialBottom.SelectedIndex = 0;
        }
      }
      finally
      {
        // Cleared in finally so that an exception while populating cannot leave the page ignoring
        // all further edits.
        this.updatingDialogData = false;
      }
    }

    /// <summary>
    /// Event handler called when a profile file has been changed
    /// </summary>
    /// <param name="sender">Sender of the event</param>
    /// <param name="e">The generic event argument</param>
    private void OnProfileFileChanged (System.Object sender, CyGUI.Controls.FileChangedEventArgs e)
    {
      CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

      if (this.updatingDialogData || treeNode == null)
      {
        return;
      }

      // The profile category may be absent, and a loader is picked by file extension; when there
      // is no category or no ProfileLoader, the file change is silently ignored.
      IFileTypeCategory profiles = IOManager.IOCategories[Torvolio.CaltaRa.AECCategoryType.Profiles];
      if (profiles != null)
      {
        ProfileLoader loader = profiles.IORegister.FindLoaderByExtension (e.FileName) as ProfileLoader;
        if (loader != null)
        {
          // Copies the loaded values into the existing profile object, so the node and the sketch
          // keep sharing one instance.
          treeNode.Profile.CopyValuesFrom (loader.Load (e.FileName) as Profile2);
          this.numOriginX.Value = treeNode.Profile.origin.x;
          this.numOriginY.Value = treeNode.Profile.origin.y;
          BBox2 bounds = treeNode.Profile.GetBBox();
          this.numWidth.Value = bounds.Width;
          this.numHeight.Value = bounds.Height;
          // Signals that the node was already changed, since the new profile is applied
          // immediately rather than on the next UpdateDialogData.
          this.OnDialogPageChanged (sender, e);
        }
      }
    }

    /// <summary>
    /// Event handler called when the the 'hot spot' on the sketch profile was clicked.
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnHotSpotClicked (System.Object sender, EventArgs e)
    {
      CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

      if (this.updatingDialogData || treeNode == null)
      {
        return;
      }

      // Only the origin fields change here; the profile's origin itself is set when
      // UpdateDialogData later runs with true.
      this.numOriginX.Value = this.sketchProfile.HotSpot.x;
      this.numOriginY.Value = this.sketchProfile.HotSpot.y;
      this.OnDialogPageChanged (sender, e);
    }

    //// <summary>
    /// Event handler called when the left 90 rotate button was pressed.
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnRot90LeftClicked (System.Object sender, EventArgs e)
    {
      // A positive angle turns left and a negative one turns right; PI / 2 is 90 degrees.
      this.RotateProfile (System.Math.PI / 2.0);
    }

    //// <summary>
    /// Event handler called when the left 45 rotate button was pressed.
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnRot45LeftClicked (System.Object sender, EventArgs e)
    {
      this.RotateProfile (System.Math.PI / 4.0);
    }

    //// <summary>
    /// Event handler called when the left 30 rotate button was pressed.
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnRot30LeftClicked (System.Object sender, EventArgs e)
    {
      this.RotateProfile (System.Math.PI / 6.0);
    }

    //// <summary>
    /// Event handler called when the right 90 rotate button was pressed.
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnRot90RightClicked (System.Object sender, EventArgs e)
    {
      this.RotateProfile (-System.Math.PI / 2.0);
    }

    //// <summary>
    /// Event handler called when the right 45 rotate button was pressed.
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnRot45RightClicked (System.Object sender, EventArgs e)
    {
      this.RotateProfile (-System.Math.PI / 4.0);
    }

    //// <summary>
    /// Event handler called when the right 30 rotate button was pressed.
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnRot30RightClicked (System.Object sender, EventArgs e)
    {
      this.RotateProfile (-System.Math.PI / 6.0);
    }

    /// <summary>
    /// Rotate the profile around its 2D bounds center by the specified angle, 
    /// stored in radians.
    /// </summary>
    /// <param name="angleRad">The angle stored in radians.</param>
    private void RotateProfile (double angleRad)
    {
      CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

      if (this.updatingDialogData || treeNode == null)
      {
        return;
      }

      // The centre is taken from the bounds before the turn.
      BBox2 bounds = treeNode.Profile.GetBBox();

      // The turn is made around the centre of the profile's 2D bounds, so the profile stays in
      // place while its origin point moves with it. The origin and size fields are then refreshed.
      treeNode.Profile.Rotate (bounds.GetCenter(), angleRad);
      this.numOriginX.Value = treeNode.Profile.origin.x;
      this.numOriginY.Value = treeNode.Profile.origin.y;
      // Bounds are measured again because a turn changes the extents; a 40 by 10 profile turned 90
      // degrees becomes 10 by 40, and turned 45 degrees becomes about 35.36 by 35.36.
      bounds = treeNode.Profile.GetBBox();
      this.numWidth.Value = bounds.Width;
      this.numHeight.Value = bounds.Height;
      // This page is passed as the sender, with no event arguments.
      this.OnDialogPageChanged (this, null);
    }

    /// <summary>
    /// Event handler called when the "Invert direction" button was pressed
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnInvertPathDir (System.Object sender, EventArgs e)
    {
      CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

      if (this.updatingDialogData || treeNode == null)
      {
        return;
      }

      // Only a Poly3 path is reversed; for any other path type nothing changes, but a page change
      // is still reported.
      Poly3 path = treeNode.Path as Poly3;
      if (path != null)
      {
        path.Revert();
      }

      this.OnDialogPageChanged (sender, e);
    }

    /// <summary>
    /// Event handler called when the width numeric editor control has changed its content
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnWidthChanged (System.Object sender, EventArgs e)
    {
      CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

      if (this.updatingDialogData || treeNode == null)
      {
        return;
      }

      // A width of about zero is ignored, so the profile is never squashed to a zero scale.
      if (Util.NearZero (this.numWidth.Value))
      {
        return;
      }
      BBox2 bounds = treeNode.Profile.GetBBox();
      // The scale factor is the requested width over the current width; for a current width of 50
      // and an entry of 100, the factor is 2 and only X is stretched.
      double x_ratio = this.numWidth.Value / bounds.Width;

      treeNode.Profile.Scale (x_ratio, 1.0);
      // Scaling can move the origin, so both origin fields are refreshed; the height field is left
      // as it is because Y is scaled by 1.
      this.numOriginX.Value = treeNode.Profile.origin.x;
      this.numOriginY.Value = treeNode.Profile.origin.y;
      this.OnDialogPageChanged (sender, e);
    }

    /// <summary>
    /// Event handler called when the height numeric editor control has changed its content
    /// </summary>
    /// <param name="sender">Sender of the event.</param>
    /// <param name="e">The event argument.</param>
    private void OnHeightChanged (System.Object sender, EventArgs e)
    {
      CsgNodeSweep treeNode = this.treeNode as CsgNodeSweep;

      if (this.updatingDialogData || treeNode == null)
      {
        return;
      }

      // As with the width, an entry of about zero is ignored.
      if (Util.NearZero (this.numHeight.Value))
      {
        return;
      }
      BBox2 bounds = treeNode.Profile.GetBBox();
      // For a current height of 60 and an entry of 30, the factor is 0.5 and only Y is halved.
      double y_ratio = this.numHeight.Value / bounds.Height;

      treeNode.Profile.Scale (1.0, y_ratio);
      // The origin is refreshed after scaling, since scaling can move it.
      this.numOriginX.Value = treeNode.Profile.origin.x;
      this.numOriginY.Value = treeNode.Profile.origin.y;
      this.OnDialogPageChanged (sender, e);
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SweepPropertiesPage));
      this.txtName = new System.Windows.Forms.TextBox();
      this.lblName = new System.Windows.Forms.Label();
      this.grpProfile = new System.Windows.Forms.GroupBox();
      this.lblInvertDirection = new System.Windows.Forms.Label();
      this.btnInvertDirection = new System.Windows.Forms.Button();
      this.lblWidthHeight = new System.Windows.Forms.Label();
      this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
      this.lblOrigin = new System.Windows.Forms.Label();
      this.lblRotate = new System.Windows.Forms.Label();
      this.numOriginY = new Torvolio.CyGUI.Controls.NumericEditor();
      this.numOriginX = new Torvolio.CyGUI.Controls.NumericEditor();
      this.btnRotRight45 = new System.Windows.Forms.Button();
      this.btnRotRight30 = new System.Windows.Forms.Button();
      this.btnRotLeft45 = new System.Windows.Forms.Button();
      this.btnRotRight90 = new System.Windows.Forms.Button();
      this.btnRotLeft30 = new System.Windows.Forms.Button();
      this.btnRotLeft90 = new System.Windows.Forms.Button();
      this.sketchProfile = new Torvolio.CyGUI.Sketches.SketchProfile();
      this.lblFileSelector = new System.Windows.Forms.Label();
      this.catalogFileSelector = new Torvolio.CyGUI.Controls.CatalogFileSelector();
      this.grpCommon = new System.Windows.Forms.GroupBox();
      this.lblBounds = new System.Windows.Forms.Label();
      this.boundsSelector = new Torvolio.CyGUI.Controls.BoundsSelector();
      this.lblMaterialBottom = new System.Windows.Forms.Label();
      this.lblMaterialTop = new System.Windows.Forms.Label();
      this.cboMaterialBottom = new Torvolio.CyGUI.Controls.MaterialComboBox();
      this.cboMaterialTop = new Torvolio.CyGUI.Controls.MaterialComboBox();
      this.transformSelector = new Torvolio.CyGUI.Controls.TransformSelector();
      this.cboMaterial = new Torvolio.CyGUI.Controls.MaterialComboBox();
      this.lblMaterial = new System.Windows.Forms.Label();
      this.lblTransformation = new System.Windows.Forms.Label();
      this.grpProfile.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numOriginY)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.numOriginX)).BeginInit();
      this.grpCommon.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
      this.SuspendLayout();
      // 
      // txtName
      // 
      resources.ApplyResources(this.txtName, "txtName");
      this.txtName.Name = "txtName";
      // 
      // lblName
      // 
      resources.ApplyResources(this.lblName, "lblName");
      this.lblName.Name = "lblName";
      // 
      // grpProfile
      // 
      this.grpProfile.Controls.Add(this.lblInvertDirection);
      this.grpProfile.Controls.Add(this.btnInvertDirection);
      this.grpProfile.Controls.Add(this.lblWidthHeight);
      this.grpProfile.Controls.Add(this.numHeight);
      this.grpProfile.Controls.Add(this.numWidth);
      this.grpProfile.Controls.Add(this.lblOrigin);
      this.grpProfile.Controls.Add(this.lblRotate);
      this.grpProfile.Controls.Add(this.numOriginY);
      this.grpProfile.Controls.Add(this.numOriginX);
      this.grpProfile.Controls.Add(this.btnRotRight45);
      this.grpProfile.Controls.Add(this.btnRotRight30);
      this.grpProfile.Controls.Add(this.btnRotLeft45);
      this.grpProfile.Controls.Add(this.btnRotRight90);
      this.grpProfile.Controls.Add(this.btnRotLeft30);
      this.grpProfile.Controls.Add(this.btnRotLeft90);
      this.grpProfile.Controls.Add(this.sketchProfile);
      this.grpProfile.Controls.Add(this.lblFileSelector);
      this.grpProfile.Controls.Add(this.catalogFileSelector);
      resources.ApplyResources(this.grpProfile, "grpProfile");
      this.grpProfile.Name = "grpProfile";
      this.grpProfile.TabStop = false;
      // 
      // lblInvertDirection
      // 
      resources.ApplyResources(this.lblInvertDirection, "lblInvertDirection");
      this.lblInvertDirection.Name = "lblInvertDirection";
      // 
      // btnInvertDirection
      // 
      resources.ApplyResources(this.btnInvertDirection, "btnInvertDirection");
      this.btnInvertDirection.Name = "btnInvertDirection";
      this.btnInvertDirection.UseVisualStyleBackColor = true;
      this.btnInvertDirection.Click += new System.EventHandler(this.OnInvertPathDir);
      // 
      // lblWidthHeight
      // 
      resources.ApplyResources(this.lblWidthHeight, "lblWidthHeight");
      this.lblWidthHeight.Name = "lblWidthHeight";
      // 
      // numHeight
      // 
      this.numHeight.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numHeight, "numHeight");
      this.numHeight.MinValue = 0.001D;
      this.numHeight.Name = "numHeight";
      this.numHeight.ShowNumericDropDown = false;
      this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
      // 
      // numWidth
      // 
      this.numWidth.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numWidth, "numWidth");
      this.numWidth.MinValue = 0.001D;
      this.numWidth.Name = "numWidth";
      this.numWidth.ShowNumericDropDown = false;
      this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
      // 
      // lblOrigin
      // 
      resources.ApplyResources(this.lblOrigin, "lblOrigin");
      this.lblOrigin.Name = "lblOrigin";
      // 
      // lblRotate
      // 
      resources.ApplyResources(this.lblRotate, "lblRotate");
      this.lblRotate.Name = "lblRotate";
      // 
      // numOriginY
      // 
      this.numOriginY.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numOriginY, "numOriginY");
      this.numOriginY.MinValue = -100D;
      this.numOriginY.Name = "numOriginY";
      this.numOriginY.ShowNumericDropDown = false;
      this.numOriginY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
      // 
      // numOriginX
      // 
      this.numOriginX.BackColor = System.Drawing.Color.Transparent;
      resources.ApplyResources(this.numOriginX, "numOriginX");
      this.numOriginX.MinValue = -100D;
      this.numOriginX.Name = "numOriginX";
      this.numOriginX.ShowNumericDropDown = false;
      this.numOriginX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
      // 
      // btnRotRight45
      // 
      resources.ApplyResources(this.btnRotRight45, "btnRotRight45");
      this.btnRotRight45.Name = "btnRotRight45";
      this.btnRotRight45.UseVisualStyleBackColor = true;
      this.btnRotRight45.Click += new System.EventHandler(this.OnRot45RightClicked);
      // 
      // btnRotRight30
      // 
      resources.ApplyResources(this.btnRotRight30, "btnRotRight30");
      this.btnRotRight30.Name = "btnRotRight30";
      this.btnRotRight30.UseVisualStyleBackColor = true;
      this.btnRotRight30.Click += new System.EventHandler(this.OnRot30RightClicked);
      // 
      // btnRotLeft45
      // 
      resources.ApplyResources(this.btnRotLeft45, "btnRotLeft45");
      this.btnRotLeft45.Name = "btnRotLeft45";
      this.btnRotLeft45.UseVisualStyleBackColor = true;
      this.btnRotLeft45.Click += new System.EventHandler(this.OnRot45LeftClicked);
      // 
      // btnRotRight90
      // 
      resources.ApplyResources(this.btnRotRight90, "btnRotRight90");
      this.btnRotRight90.Name = "btnRotRight90";
      this.btnRotRight90.UseVisualStyleBackColor = true;
      this.btnRotRight90.Click += new System.EventHandler(this.OnRot90RightClicked);
      // 
      // btnRotLeft30
      // 
      resources.ApplyResources(this.btnRotLeft30, "btnRotLeft30");
      this.btnRotLeft30.Name = "btnRotLeft30";
      this.btnRotLeft30.UseVisualStyleBackColor = true;
      this.btnRotLeft30.Click += new System.EventHandler(this.OnRot30LeftClicked);
      // 
      // btnRotLeft90
      // 
      resources.ApplyResources(this.btnRotLeft90, "btnRotLeft90");
      this.btnRotLeft90.Name = "btnRotLeft90";
      this.btnRotLeft90.UseVisualStyleBackColor = true;
      this.btnRotLeft90.Click += new System.EventHandler(this.OnRot90LeftClicked);
      // 
      // sketchProfile
      // 
      resources.ApplyResources(this.sketchProfile, "sketchProfile");
      this.sketchProfile.BackColor = System.Drawing.Color.White;
      this.sketchProfile.DecimalPlaces = 0;
      this.sketchProfile.Name = "sketchProfile";
      this.sketchProfile.VirtualSize = new System.Drawing.Size(188, 188);
      this.sketchProfile.HotSpotClicked += new System.EventHandler(this.OnHotSpotClicked);
      // 
      // lblFileSelector
      // 
      resources.ApplyResources(this.lblFileSelector, "lblFileSelector");
      this.lblFileSelector.Name = "lblFileSelector";
      // 
      // catalogFileSelector
      // 
      resources.ApplyResources(this.catalogFileSelector, "catalogFileSelector");
      this.catalogFileSelector.Name = "catalogFileSelector";
      this.catalogFileSelector.SplitButton = false;
      this.catalogFileSelector.UseVisualStyleBackColor = true;
      this.catalogFileSelector.FileChanged += new Torvolio.CyGUI.Controls.FileChangedEventHandler(this.OnProfileFileChanged);
      // 
      // grpCommon
      // 
      this.grpCommon.Controls.Add(this.lblBounds);
      this.grpCommon.Controls.Add(this.boundsSelector);
      this.grpCommon.Controls.Add(this.lblMaterialBottom);
      this.grpCommon.Controls.Add(this.lblMaterialTop);
      this.grpCommon.Controls.Add(this.cboMaterialBottom);
      this.grpCommon.Controls.Add(this.cboMaterialTop);
      this.grpCommon.Controls.Add(this.transformSelector);
      this.grpCommon.Controls.Add(this.cboMaterial);
      this.grpCommon.Controls.Add(this.lblMaterial);
      this.grpCommon.Controls.Add(this.lblTransformation);
      this.grpCommon.Controls.Add(this.txtName);
      this.grpCommon.Controls.Add(this.lblName);
      resources.ApplyResources(this.grpCommon, "grpCommon");
      this.grpCommon.Name = "grpCommon";
      this.grpCommon.TabStop = false;
      // 
      // lblBounds
      // 
      resources.ApplyResources(this.lblBounds, "lblBounds");
      this.lblBounds.Name = "lblBounds";
      // 
      // boundsSelector
      // 
      resources.ApplyResources(this.boundsSelector, "boundsSelector");
      this.boundsSelector.Name = "boundsSelector";
      this.boundsSelector.SplitButton = false;
      this.boundsSelector.UseVisualStyleBackColor = true;
      // 
      // lblMaterialBottom
      // 
      resources.ApplyResources(this.lblMaterialBottom, "lblMaterialBottom");
      this.lblMaterialBottom.Name = "lblMaterialBottom";
      // 
      // lblMaterialTop
      // 
      resources.ApplyResources(this.lblMaterialTop, "lblMaterialTop");
      this.lblMaterialTop.Name = "lblMaterialTop";
      // 
      // cboMaterialBottom
      // 
      this.cboMaterialBottom.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
      this.cboMaterialBottom.DropDownHeight = 274;
      this.cboMaterialBottom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboMaterialBottom.DropDownWidth = 180;
      resources.ApplyResources(this.cboMaterialBottom, "cboMaterialBottom");
      this.cboMaterialBottom.Name = "cboMaterialBottom";
      // 
      // cboMaterialTop
      // 
      this.cboMaterialTop.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
      this.cboMaterialTop.DropDownHeight = 274;
      this.cboMaterialTop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboMaterialTop.DropDownWidth = 180;
      resources.ApplyResources(this.cboMaterialTop, "cboMaterialTop");
      this.cboMaterialTop.Name = "cboMaterialTop";
      // 
      // transformSelector
      // 
      resources.ApplyResources(this.transformSelector, "transformSelector");
      this.transformSelector.Name = "transformSelector";
      this.transformSelector.SplitButton = false;
      this.transformSelector.UseVisualStyleBackColor = true;
      // 
      // cboMaterial
      // 
      this.cboMaterial.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
      this.cboMaterial.DropDownHeight = 274;
      this.cboMaterial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboMaterial.DropDownWidth = 180;
      resources.ApplyResources(this.cboMaterial, "cboMaterial");
      this.cboMaterial.Name = "cboMaterial";
      // 
      // lblMaterial
      // 
      resources.ApplyResources(this.lblMaterial, "lblMaterial");
      this.lblMaterial.Name = "lblMaterial";
      // 
      // lblTransformation
      // 
      resources.ApplyResources(this.lblTransformation, "lblTransformation");
      this.lblTransformation.Name = "lblTransformation";
      // 
      // SweepPropertiesPage
      // 
      this.Controls.Add(this.grpProfile);
      this.Controls.Add(this.grpCommon);
      this.Name = "SweepPropertiesPage";
      resources.ApplyResources(this, "$this");
      this.grpProfile.ResumeLayout(false);
      this.grpProfile.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numOriginY)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.numOriginX)).EndInit();
      this.grpCommon.ResumeLayout(false);
      this.grpCommon.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
      this.ResumeLayout(false);

    }
    #endregion
  }

}
