using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition;
using Torvolio.PlugIns.PlanComposition.Plan;
using Torvolio.PlugIns.PlanComposition.PlanChild;

#region AddRectTool
/// <summary>
/// This tool adds a rectangle.
/// </summary>
internal class PlanChildRectangleTool : ToolRectangle
{
  #region Member
  /// <summary>
  /// <c>true</c> if the rectangle should be inserted into the document as plan child,
  /// <c>false</c> if just the points should be collected.
  /// </summary>
  private bool insertPlanChild;
  /// <summary>
  /// The optional view map given on construction.
  /// </summary>
  private IViewMap viewMap;
  #endregion

  #region Construction and Destruction
  /// <summary>
  /// The standard constructor.
  /// </summary>
  internal PlanChildRectangleTool(Document doc, BFoil foil, string undoText, bool insertPlanChild) :
    this(doc, foil, undoText, insertPlanChild, null)
  { }

  /// <summary>
  /// The alternate constructor.
  /// </summary>
  internal PlanChildRectangleTool(Document doc, BFoil foil, string undoText, bool insertPlanChild,
    IViewMap viewMap) :
    base(doc, foil, undoText, null, ExclusiveMode.Off, 2, RectType.Corners)
  {
    // The start map must be a plan map.
    if(!(this.StartViewMap is ViewMapPlan))
    {
      throw new BaseInvalidOperationException("This tool is expected to be started in a Plan-View!");
    }

    this.viewMap = viewMap;
    this.insertPlanChild = insertPlanChild;

    // The standard ToolDirector delete the old cursor wires, so we always have to create the cursor wires
    // in the derived constructor:
    this.CreateDefaultCursor(false);
  }
  #endregion

  #region Public members
  /// <inheritdoc cref="Tool.IsContextValid(IViewMapGeo)"/>
  public override bool IsContextValid(IViewMapGeo candidateViewMap)
  {
    if (candidateViewMap != null && candidateViewMap == this.startViewMap)
    {
      return true;
    }

    return false;
  }

  /// <inheritdoc cref="ToolOnePoint.TransferPoint(Vector3)"/>
  protected override Result TransferPoint(Vector3 point)
  {
    // First transfer the point:
    Result ret = base.TransferPoint(point);

    // The last point has been received, ending?
    if (this.Count == this.numberOfPoints)
    {
      // Get the corners of the rectangle:
      Vector3 start = this.Points[0];
      Vector3 end = this.CurrentPoint;
      // Corners are normalised per axis, whatever the drag direction. Example: start (10,50) and
      // end (30,20) give min (10,20) and max (30,50).
      Vector3 minPoint = new Vector3(Util.Min(start.x, end.x), Util.Min(start.y, end.y), Util.Min(start.z, end.z));
      Vector3 maxPoint = new Vector3(Util.Max(start.x, end.x), Util.Max(start.y, end.y), Util.Max(start.z, end.z));

      // When false, the points are only collected and nothing is inserted, yet the tool still
      // completes.
      if (this.insertPlanChild)
      {
        // Create the item
        BPlanChild2D planChild = new BPlanChild2D(this.document, minPoint, maxPoint, this.startViewMap as ViewMapPlan);

        // Insert the object.
        this.document.InsertExclusively(planChild, this.StartViewMap, this.undoText);
      }

      return Result.Completed;
    }

    // Before the last point, the base result is passed through unchanged.
    return ret;
  }
  #endregion
}
#endregion
#region AdjustPlanChildRectTool
/// <summary>
/// This tool resizes the rectangle of a plan child.
/// </summary>
internal class PlanChildResizeTool : ToolRectangle, ISnapableTool
{
  #region Member
  private BPlanChild planChild;
  #endregion

  #region Construction and Destruction
  /// <summary>
  /// The standard constructor.
  /// </summary>
  public PlanChildResizeTool(Document doc, BFoil foil, string undoText, BPlanChild planChild, Vector3 fixedPoint) :
    base(doc, foil, "", null, ExclusiveMode.Off, 2, RectType.Corners)
  {
    if (planChild == null)
    {
      throw new BaseArgumentNullException("planChild");
    }
    this.planChild = planChild;

    // A fixed corner is required because it becomes the first rectangle point.
    if (fixedPoint == null)
    {
      throw new BaseArgumentNullException("fixedPoint");
    }

    // The standard ToolDirector delete the old cursor wires, so we always have to create the cursor wires
    // in the derived constructor:
    this.CreateDefaultCursor(false);

    // Do not show the mouse wireframe only the graphic.
    CursorStandard cursorStandard = cursor as CursorStandard;
    if (cursorStandard != null)
    {
      cursorStandard.DrawCrossWireAlways = false;
    }

    // allow snapping at:
    this.adjustAtObjectFlags = SnapOnObjectFlags.PolygonPoint;

    // The fixed corner is transferred after the cursor setup, so the user supplies only the
    // opposite corner.
    base.TransferPoint(fixedPoint);
  }
  #endregion

  #region Public members
  /// <inheritdoc cref="Tool.IsContextValid(IViewMapGeo)"/>
  public override bool IsContextValid(IViewMapGeo candidateViewMap)
  {
    // Only the view the tool was started in is accepted.
    if (candidateViewMap != null && candidateViewMap == this.startViewMap)
    {
      return true;
    }

    return false;
  }

  /// <inheritdoc cref="ToolOnePoint.TransferPoint(Vector3)"/>
  protected override Result TransferPoint(Vector3 point)
  {
    // First transfer the point:
    base.TransferPoint(point);

    // create undo entry - as we're modifying the object, we MUST take care of the undo system,
    // at least if this shouldn't happen during the drawing of a polygon.
    this.document.DocUndoManager.OpenEntry(UndoManager.UndoType.Changed, Torvolio.PlugIns.PlanComposition.ResourceHelper.GetString("strUndoPlanChildSize"));

    // Get the view
    ViewMan view = planChild.PlanViewMap.ViewMan;

    // Disable:
    view.Disable(true);

    // Remove the representation:
    planChild.RemoveRepresentation(view, false);

    // update the corners
    planChild.UpdateContent(this.Points[0], this.CurrentPoint, true);

    // Insert the new representation:
    planChild.Insert2DRep(view as ViewMan2D);

    // Enable
    view.Enable(true);

    // Active planChild
    planChild.PlanViewMap.ActivePlanChild = this.planChild;

    // Closes the entry opened before the change, so removing, resizing and reinserting the
    // representation undo as one step.
    this.document.DocUndoManager.CloseEntry();

    // Every point completes the tool, since the first corner came from the constructor.
    return Result.Completed;
  }

  /// <inheritdoc cref="ISnapableTool.SnapSource"/>
  public ISnapable SnapSource
  {
    // The frame being resized serves as the snap source.
    get { return planChild as ISnapable; }
  }

  /// <inheritdoc cref="ISnapableTool.RestrictedDir"/>
  public Vector3 RestrictedDir
  {
    get { return null; }
  }

  //<inheritdoc cref="ISnapableTool.SnapSnapOptions"/>
  public ToolSnapOptions SnapSnapOptions
  {
    get { return ToolSnapOptions.Normal; }
  }
  #endregion
}
#endregion
