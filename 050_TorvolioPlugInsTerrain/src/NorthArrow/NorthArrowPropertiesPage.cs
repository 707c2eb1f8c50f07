using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Infragistics.Win;
using Font = System.Drawing.Font;
using Application = Torvolio.CyCore.Application;
using Color = System.Drawing.Color;
using Point = System.Drawing.Point;
using Size = System.Drawing.Size;

namespace Torvolio.PlugIns.Terrain.NorthArrow
{
  public partial class NorthArrowPropertiesPage : Torvolio.CyGUI.Base.CyUserDialogPage
  {
    private GroupBox groupRotation;
    private Label lbX;
    private Label lbY;
    private Label lbRotation;
    private NumericEditor numX;
    private NumericEditor numY;
    private GroupBox groupSize;
    private NumericEditor numZScale;
    private NumericEditor numHeight;
    private NumericEditor numWidth;
    private Label label21;
    private Label label23;
    private Label label24;
    private View2DControl torvolio;
    private GroupBox groupPosBoxStep;
    private NumericEditor numMoveStepSize;
    private Label label1;
    private Button btnDown;
    private Button btnRight;
    private Button btnLeft;
    private Button btnUp;
    private NumericEditor numRotation;
    private ComboBox cboRot;
    private V2DObjectCollList objectList;
    private RadioButton radNorthFixed;
    private RadioButton radNothFixedList;
    private Panel pnlNorthFixed;
    private Button btnLeft90;
    private Button btnRight45;
    private Button btnLeft30;
    private Button btnRight30;
    private Button btnRight90;
    private Button btnLeft45;
    private Label lblNorth;
    private GroupBox grpNorth;
    private Label lblPercent;
    private NorthArrowProperties northArrowProperties;
    private BSymbol symbol;
    private V2DObjectList backgroundObjects;
    private V2DObjectList northArrowObjects;
    private Matrix4 transformation;
    private CheckBox checkProportional;
    private double[] originalSize;
    private Color originalLineColor;

    public NorthArrowPropertiesPage()
    {
      InitializeComponent();
      // Set the initially focused control.
      initiallyFocusedControl = numX;
    }

    /// <summary>
    /// Gets and sets data to and from the contents of the page controls.
    /// </summary>
    /// <param name="updateDialogData">If <b>true</b> data is set from the page,
    /// if <b>false</b> data is retrieved and set to the page controls.</param>
    /// <returns>A result code: <b>UpdateDialogDataOK</b> if page is updated when setting data from page,
    /// <b>UpdateDialogDataSetPageControls</b> if page controls are updated from data,
    /// <b>UpdateDialogDataNotAvailable</b> if no dialog data is available to the page, 
    /// <b>UpdateDialogDataCanceled</b> if updating was canceled.</returns>
    protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
    {
      // Prevent from event processing.
      if (updatingDialogData) return UpdateDialogDataResult.UpdateDialogDataCanceled;
      // Check if dialog is available.
      if (northArrowProperties == null) return UpdateDialogDataResult.UpdateDialogDataNotAvailable;
      // Set flag for updating dialog data.
      updatingDialogData = true;
      UpdateDialogDataResult result;
      try
      {
        // 1.: User selected values from page.
        //     Set data from page: 
        //     Retrieve all data from the page and store the values to the property structure.
        if (updateDialogData)
        {
          // X and Y.
          northArrowProperties.Position.x = numX.Value;
          northArrowProperties.Position.y = numY.Value;

          // With a fixed direction chosen, the combo index overrides the typed rotation; each
          // entry is 5 degrees, so index 18 gives 90 degrees.
          if (radNorthFixed.Checked)
          {
            // Calculate rotation in radians.
            double angle = Util.DegreesToRadians(cboRot.SelectedIndex * 5d);
            // Set the fixed rotation.
            numRotation.Value = angle;
          }

          // Set the rotation.
          northArrowProperties.Rotation = numRotation.Value;

          // Width and hight.
          double unproportingWidth = northArrowProperties.Size.x / northArrowProperties.Scale.x;
          double unproportingHight = northArrowProperties.Size.y / northArrowProperties.Scale.y;

          northArrowProperties.Size.x = numWidth.Value;
          northArrowProperties.Size.y = numHeight.Value;
          northArrowProperties.Scale.x = numWidth.Value / unproportingWidth;
          northArrowProperties.Scale.y = numHeight.Value / unproportingHight;

          // Z scale not yet used.

          // Indicate that the dialog controls were updated with respect to the data.
          result = UpdateDialogDataResult.UpdateDialogDataOK;
        }
        else
        {
          // 2.: Set data to page: 
          //     Retrieve from the structure and set all data to the page controls.
          numX.Value = northArrowProperties.Position.x;
          numY.Value = northArrowProperties.Position.y;
          numWidth.Value = northArrowProperties.Size.x;
          numHeight.Value = northArrowProperties.Size.y;
          numRotation.Value = northArrowProperties.Rotation;

          // Indicate that the dialog controls were set with respect to the data.
          result = UpdateDialogDataResult.UpdateDialogDataSetPageControls;
        }
      }
      finally
      {
        updatingDialogData = false;
      }
      // Update the preview.
      UpdatePreview();
      return result;
    }

    /// <summary>
    /// Called when the page is to be initialized; initializes the dialog controls and other data.
    /// If the response parameter is Cancel, the Cancel method is called (thus the base class
    /// method must also be called).
    /// </summary>
    protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
    {
      northArrowProperties = Data as NorthArrowProperties;
      if (northArrowProperties != null)
      {
        originalSize = new double[]{northArrowProperties.Size.x, 
          northArrowProperties.Size.y};

        // Working copy of the arrow's matrix; the preview undoes it before applying a new one, so
        // it must start as the transformation the preview objects already carry.
        transformation = (Matrix4) (northArrowProperties.Parent as BNorthArrow).Transformation.Matrix.Clone();
        // Blocks UpdateDialogData while the combo and radio buttons are set, since their events
        // would otherwise write half-initialized values back.
        updatingDialogData = true;
        Vector3 scaling = new Vector3();
        Vector3 rotation = new Vector3();
        Vector3 translation = new Vector3();
        Vector3 perspective = new Vector3();

        Matrix4.Decompose(transformation, scaling, rotation, translation, perspective);

        int iRot = 0;
        var bFixed = false;

        for (int i = 0; i < 360; i += 5)
        {
          // Add the combo items.
          cboRot.Items.Add(NorthArrowProperties.GetFormattedDirection(Util.DegreesToRadians(i), true));

          // Any direction within 5 degrees selects the combo entry; later entries win, so 7
          // degrees picks the 10 degree entry rather than 5.
          if (Math.Abs(Util.RadiansToDegrees(northArrowProperties.Rotation) - i) < 5)
          {
            // Find the corresponding index.
            iRot = cboRot.Items.Count - 1;
          }
          // Only an exact multiple of 5 degrees counts as a fixed direction.
          if (Math.Abs(Util.RadiansToDegrees(northArrowProperties.Rotation) - i) < 0.00001)
          {
            // The rotation matches one of the fixed directions.
            bFixed = true;
          }
        }
        cboRot.SelectedIndex = iRot;
        radNorthFixed.Checked = bFixed;
        radNothFixedList.Checked = !bFixed;
        UpdatePreview();
        updatingDialogData = false;
      }
      base.OnInitDialogPage(sender, e);
    }

    private void NorthArrowPropertiesPage_Load(object sender, EventArgs e)
    {
      torvolio.DisableUpdate();
      torvolio.ClearView();

      // The cloned view manager receives the active view maps and visibility changes, so the
      // document's own view settings stay untouched.
      ViewMan2D viewMan = Application.ActiveViewMan.Clone() as ViewMan2D;
      if (viewMan == null)
        return;

      foreach (IViewMap viewMap in (ViewMapCollList) Application.ActiveViewMan)
      {
        ((ViewMapCollList) viewMan).Add(viewMap);
      }

      // Make sure that north arrows are visible in the preview.
      foreach (IBaseObject baseObject in Application.ActiveDocument.FoilShell.BaseObjectList)
      {
        // North arrows are made visible only if the foil shell holds at least one; otherwise the
        // exclusions stay as they are.
        if (baseObject is BNorthArrow)
        {
          if (viewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(typeof(BNorthArrow)))
            viewMan.ViewVisibilities.ExcludedBaseObjectTypes.Remove(typeof(BNorthArrow));

          if (viewMan.ViewVisibilities.ExcludedFoils.Contains(Application.ActiveDocument.FoilShell))
            viewMan.ViewVisibilities.ExcludedFoils.Remove(Application.ActiveDocument.FoilShell);
        }
      }

      viewMan.InsertAllObjects();
      backgroundObjects = new V2DObjectList();

      foreach (BaseObjectV2DObjectListPair pair in viewMan.ObjectV2DDictionary)
      {
        // Terrain objects and excluded types never enter the preview.
        if (viewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(pair.Key.GetType()) || pair.Key is BaseTerrain)
          continue;

        V2DObjectCollList objects = pair.Value;
        V2DObjectCollList containers = null;
        foreach (V2DObject v2DObject in objects)
        {
          if (v2DObject is IV2DObjectContainer)
          {
            if (containers == null)
              containers = new V2DObjectList();
            containers.Add(v2DObject);
          }
        }

        // Containers are replaced by copies of their contents moved by the container
        // transformation, so every object can be transformed and recoloured individually.
        if (containers != null)
        {
          // Replace the containers by their transformed contents.
          objects = new V2DObjectCollList(pair.Value);
          foreach (V2DObject container in containers)
          {
            IV2DObjectContainer objectContainer = container as IV2DObjectContainer;
            if (objectContainer != null)
            {
              objects.Remove(container);
              V2DObjectCollList contents = ((V2DObjectCollList) objectContainer.V2DObjects).Copy();
              contents.Transform(objectContainer.Transformation);
              objects.AddRange(contents);
            }
          }
        }

        if (pair.Key is BNorthArrow)
        {
          // Show the north arrow highlighted.
          northArrowObjects = new V2DObjectList();
          foreach (V2DObject v2DObject in objects)
          {
            // Clones get their own line properties, so turning them green leaves the document's
            // objects and their shared properties unchanged.
            V2DObject clone = (V2DObject) v2DObject.Clone();
            originalLineColor = clone.LineProps.LineColor;
            clone.LineProps = new LineProperties(clone.LineProps);
            clone.LineProps.LineColor = Color.Green;
            northArrowObjects.Add(clone);
          }
          torvolio.Add(northArrowObjects, false, false);
        }
        else if (!(pair.Key is BGridRectangular))
        {
          objects = (V2DObjectCollList) objects.Clone();
          backgroundObjects.AddRange(objects);
        }
      }

      torvolio.Add(backgroundObjects, true, false);
      torvolio.EnableUpdate(false);
      torvolio.ZoomAll();
    }

    /// <summary>
    /// Rebuilds the preview: the old arrow transformation is removed, then scale, rotation and
    /// translation are applied afresh. Does nothing before the load handler has filled the
    /// background.
    /// </summary>
    private void UpdatePreview()
    {
      pnlNorthFixed.Enabled = radNothFixedList.Checked;
      cboRot.Enabled = radNorthFixed.Checked;

      if (backgroundObjects != null)
      {
        // General preview.	
        torvolio.Hide();
        torvolio.DisableUpdate();
        torvolio.ClearView();
        torvolio.Add(backgroundObjects, false, false);

        // Undo the previous transformation first; otherwise each update would stack on the last
        // one.
        northArrowObjects.Transform(transformation.Inverse());

        // Get new transformation data.
        transformation.InitIdentity();

        // Order matters: scale in the arrow's own axes, then rotate about the origin, then move to
        // the position. Rotating before the scale would skew the arrow for unequal scales.
        Matrix4 matrix5 = new Matrix4();
        matrix5.InitZRotated(northArrowProperties.Rotation);

        transformation.PostConcat(matrix5);

        Matrix4 matrix6 = new Matrix4();
        matrix6.InitScaled(northArrowProperties.Scale.x,
          northArrowProperties.Scale.y,
          1);

        transformation.PreConcat(matrix6);

        transformation.PostTranslate(new Vector3(northArrowProperties.Position));

        // Update preview.
        northArrowObjects.Transform(transformation);

        torvolio.Add(northArrowObjects, false, false);

        torvolio.EnableUpdate(false);
        torvolio.ZoomAll();

        torvolio.Refresh();
        torvolio.Show();
      }
    }

    private void btnUpLeft_Click(object sender, EventArgs e)
    {
      // Restores the caller's flag afterwards instead of clearing it, so a move started during an
      // update does not end that update early.
      bool bUpdating = updatingDialogData;	// Save in order not to call this module.
      try
      {
        // Ready for limit update.
        updatingDialogData = true;
        double sizeX = numMoveStepSize.Value;
        // Screen-style offsets: Up subtracts from Y and Down adds, each by one step size.
        Vector2 moveOffset = new Vector2(sender == btnRight ? sizeX : sender == btnLeft ? -sizeX : 0.0f,
          sender == btnUp ? -sizeX : sender == btnDown ? sizeX : 0.0f);

        numX.Value += moveOffset.x;
        numY.Value += moveOffset.y;
      }
      finally
      {
        updatingDialogData = bUpdating;
        this.OnDialogPageChanged(sender, e);
      }
    }

    private void btnRotate_Click(object sender, EventArgs e)
    {
      // Ready for limit update.
      updatingDialogData = true;
      try
      {
        double angle = numRotation.Value;

        if (sender == btnLeft30)
          angle -= Util.DegreesToRadians(30);
        else if (sender == btnLeft45)
          angle -= Util.DegreesToRadians(45);
        else if (sender == btnLeft90)
          angle -= Math.PI / 2;
        else if (sender == btnRight30)
          angle += Util.DegreesToRadians(30);
        else if (sender == btnRight45)
          angle += Util.DegreesToRadians(45);
        else if (sender == btnRight90)
          angle += Math.PI / 2;

        // Keeps the angle in the range 0 to 2π; one correction is enough because a single step is
        // at most 90 degrees.
        if (angle >= Math.PI * 2)
          angle -= Math.PI * 2;

        if (angle < 0)
          angle += Math.PI * 2;

        numRotation.Value = angle;

      }
      finally
      {
        updatingDialogData = false;
      }
      // Writes the new rotation back and redraws the preview.
      UpdateDialogData(true);
    }

    /// <summary>
    /// Called when the enabled condition of the page is changed. Call
    /// <see cref="CyDialogPage.EnableWizardButtonNext"/> and 
    /// <see cref="CyDialogPage.EnableWizardButtonPrevious"/> to set the
    /// enabled conditions of respective wizard buttons.
    /// </summary>
    protected override void OnDialogPageChanged(object sender, EventArgs e)
    {
      base.OnDialogPageChanged(sender, e);

    }

    // Invoked when the dialog is closed.
    private void DialogClosed(object sender, CyFinishDialogEventArgs e)
    {
    }

    /// <summary>
    /// Keeps width and height proportional using the current stored aspect ratio; e.g. size 4 by 2
    /// gives ratio 2, so a width of 6 sets height 3. A zero stored height divides by zero.
    /// </summary>
    private void chkProp_CheckedChanged(object sender, EventArgs e)
    {
      bool bUpdating = updatingDialogData;	// Save in order not to call this module.
      updatingDialogData = true;
      // Ready for limit update.
      double dAspectRatio = northArrowProperties.Size.x/northArrowProperties.Size.y;
      if (sender == numWidth && checkProportional.Checked)
        numHeight.Value = numWidth.Value/dAspectRatio;
      else if (sender == numHeight && checkProportional.Checked)
        numWidth.Value = numHeight.Value*dAspectRatio;
      updatingDialogData = bUpdating;
      this.OnDialogPageChanged(sender, e);
    }
  }
}
