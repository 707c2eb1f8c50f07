/*
 * Places a new 2D plan child in a plan view, sized to match what a given 2D view map currently
 * shows. The constructor requires the tool to start in a plan view. It measures the given map's
 * viewport in manager coordinates, converts it to the plan view's scale and builds a centered
 * rectangle cursor whose corners are also toggle offsets. Activation adds plan-related types to
 * the snap settings. The transferred point becomes the rectangle's center, and the new child is
 * inserted under the tool's undo text.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition.Plan;
using Torvolio.PlugIns.PlanComposition.PlanChild;
using System;

namespace Torvolio.PlugIns.PlanComposition.Tools
{
  public class PlanChildPlaceTool : ToolOnePoint
  {
    #region Member
    /// <summary>
    /// The source map whose region the new child shows; width and height hold its viewport size
    /// converted to the start view's scale.
    /// </summary>
    private readonly IViewMap viewMap;
    private readonly double width;
    private readonly double height;
    #endregion

    #region Construction and Destruction
    /// <summary>
    /// The standard constructor.
    /// </summary>
    public PlanChildPlaceTool(Document doc,
      BFoil foil,
      string undoText,
      ViewMap2D viewMap)
      : base(doc, foil, undoText, null, ExclusiveMode.Off)
    {
      if (viewMap == null)
      {
        throw new BaseArgumentNullException("viewMap");
      }

      // Checked after the base constructor has set StartViewMap; the scale lookup below also casts
      // the start view's manager to ViewMan2D.
      if (!(this.StartViewMap is ViewMapPlan))
      {
        throw new BaseInvalidOperationException("This tool is expected to be started in a Plan-View!");
      }

      this.viewMap = viewMap;

      // Get the rectangle of the ViewMan in ViewMan coordinates:
      Vector2 devViewManC1, devViewManC2;
      viewMap.ViewPortViewManC(out devViewManC1, out devViewManC2);

      this.width = Util.Abs(devViewManC2.x - devViewManC1.x);
      this.height = Util.Abs(devViewManC2.y - devViewManC1.y);

      // ensure corresponding cursor size with regards to shown scale
      double scaleViewMap2D = viewMap.ViewMan2D.Scale;
      double scaleStartView = ((ViewMan2D)this.StartViewMap.ViewMan).Scale;
      // Example: a 100x50 viewport with source scale 2 and start scale 1 becomes a 50x25
      // rectangle.
      this.width = this.width / scaleViewMap2D * scaleStartView;
      this.height = this.height / scaleViewMap2D * scaleStartView;

      Vector3 wireP1 = new Vector3(-this.width * 0.5, -this.height * 0.5, 0.0);
      Vector3 wireP2 = new Vector3( this.width * 0.5, -this.height * 0.5, 0.0);
      Vector3 wireP3 = new Vector3( this.width * 0.5,  this.height * 0.5, 0.0);
      Vector3 wireP4 = new Vector3(-this.width * 0.5,  this.height * 0.5, 0.0);

      // The standard ToolDirector delete the old cursor wires, so we always have to create the cursor wires
      // in the derived constructor:
      Cursor.Lines3DAddLine(new Line3(wireP1, wireP2));
      Cursor.Lines3DAddLine(new Line3(wireP2, wireP3));
      Cursor.Lines3DAddLine(new Line3(wireP3, wireP4));
      Cursor.Lines3DAddLine(new Line3(wireP4, wireP1));

      // The corners double as selectable offsets, so the picked point can be tied to the center
      // shifted by any one of them.
      base.ToggleOffsets.Add(wireP1);
      base.ToggleOffsets.Add(wireP2);
      base.ToggleOffsets.Add(wireP3);
      base.ToggleOffsets.Add(wireP4);

      // allow snapping of foils:
      this.adjustAtObjectFlags = SnapOnObjectFlags.PolygonPoint;
    }
    #endregion

    #region Public members
    /// <inheritdoc cref="Tool.OnActivate"/>
    public override void OnActivate()
    {
      base.OnActivate();

      // The snap list is shared through the application-wide settings; Contains keeps each type
      // from being added twice, and nothing is added while snapping is disabled.
      SnapSettings snapSettings = Torvolio.CyCore.Application.Settings.Snap;

      //  Make sure this tool can snap to child
      if (snapSettings.Enabled)
      {
        if (!snapSettings.SnapableObjects.Contains(typeof(BViewPlan)))
        {
          snapSettings.SnapableObjects.Add(typeof(BViewPlan));
        }
        if (!snapSettings.SnapableObjects.Contains(typeof(PlanChild.BPlanChild2D)))
        {
          snapSettings.SnapableObjects.Add(typeof(PlanChild.BPlanChild2D));
        }
      }
    }

    /// <inheritdoc cref="ToolOnePoint.TransferPoint(Vector3)"/>
    protected override Result TransferPoint(Vector3 point)
    {
      base.TransferPoint(point);

      // Get the current position:
      Vector3 currentPoint = point + ToggleOffset;

      // The rectangle is centered on the pointer plus the selected offset and lies at that z.
      // Example: center (10,10) and size 50x25 give corners (-15,-2.5) and (35,22.5).
      Vector3 lower = new Vector3(currentPoint.x - this.width * 0.5,
        currentPoint.y - this.height * 0.5,
        currentPoint.z);

      Vector3 upper = new Vector3(currentPoint.x + this.width * 0.5,
        currentPoint.y + this.height * 0.5,
        currentPoint.z);

      // Create the item
      BPlanChild2D o = new BPlanChild2D(this.document, lower, upper, this.viewMap, this.startViewMap as ViewMapPlan);

      // Insert the object.
      this.document.InsertExclusively(o, this.StartViewMap, this.undoText);
      
      return Result.Completed;
    }

    /// <inheritdoc cref="Tool.IsContextValid(IViewMapGeo)"/>
    public override bool IsContextValid(IViewMapGeo candidateViewMap)
    {
      if (candidateViewMap != null && candidateViewMap == this.startViewMap)
      {
        return true;
      }

      return false;
    }
    #endregion
  }
}
