/*
 * Moves an existing plan child by showing a rectangle outline of its size at the pointer and
 * placing it with one point. The constructor caches the child's extent and center and builds a
 * four-edge cursor centered on the pointer, registering the same corners as toggle offsets. When
 * the point arrives, the pointer plus the chosen offset becomes the new center, the document moves
 * the child by the difference to the cached center, and the child becomes the active plan child of
 * its plan view map.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PlanComposition.PlanChild;

namespace Torvolio.PlugIns.PlanComposition.Tools
{
  /// <summary>
  /// This tool moves a <see cref="BPlanChild"/> instance.
  /// </summary>
  public class PlanChildMoveTool : ToolOnePoint, ISnapableTool
  {
    #region Member
    private readonly BPlanChild planChild;
    private readonly double width;
    private readonly double height;
    private readonly Vector3 lastPoint;
    #endregion

    #region Construction and Destruction
    /// <summary>
    /// The standard constructor.
    /// </summary>
    public PlanChildMoveTool(Document doc,
      BFoil foil,
      string undoText,
      BPlanChild planChild)
      : base(doc, foil, undoText, null, ExclusiveMode.Off)
    {
      if (planChild == null)
      {
        throw new BaseArgumentNullException("planChild");
      }
      this.planChild = planChild;

      // Cache boundaries:
      Vector3 min = planChild.Corner1;
      Vector3 max = planChild.Corner2;
      // Extent and center come from Corner1 and Corner2, with the center keeping Corner1's z.
      // Example: corners (0,0) and (4,2) give width 4, height 2 and center (2,1).
      this.width = Util.Abs(max.x - min.x);
      this.height = Util.Abs(max.y - min.y);
      this.lastPoint = new Vector3(min.x + this.width * 0.5, min.y + this.height * 0.5, min.z);

      // Outline corners relative to the pointer, so the drawn rectangle is centered on it.
      Vector3 wireP1 = new Vector3(-this.width * 0.5, -this.height * 0.5, min.z);
      Vector3 wireP2 = new Vector3( this.width * 0.5, -this.height * 0.5, min.z);
      Vector3 wireP3 = new Vector3( this.width * 0.5,  this.height * 0.5, min.z);
      Vector3 wireP4 = new Vector3(-this.width * 0.5,  this.height * 0.5, min.z);

      // The standard ToolDirector delete the old cursor wires, so we always have to create the cursor wires
      // in the derived constructor:
      Cursor.Lines3DAddLine(new Line3(wireP1, wireP2));
      Cursor.Lines3DAddLine(new Line3(wireP2, wireP3));
      Cursor.Lines3DAddLine(new Line3(wireP3, wireP4));
      Cursor.Lines3DAddLine(new Line3(wireP4, wireP1));

      // Each corner is a selectable offset that ToggleOffset later adds to the point; with offset
      // (-2,-1) and point (10,10) the new center is (8,9).
      base.ToggleOffsets.Add(wireP1);
      base.ToggleOffsets.Add(wireP2);
      base.ToggleOffsets.Add(wireP3);
      base.ToggleOffsets.Add(wireP4);

      // Do not show the mouse wireframe only the planChild outline.
      CursorStandard cursorStandard = cursor as CursorStandard;
      if (cursorStandard != null)
      {
        cursorStandard.DrawCrossWireAlways = false;
      }

      // allow snapping of foils:
      this.adjustAtObjectFlags = SnapOnObjectFlags.PolygonPoint;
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
      // The move delta is measured from the center cached at construction; with center (2,1) and
      // new center (8,9) the child moves by (6,8).
      base.TransferPoint(point);

      // Get the current position:
      Vector3 currentPoint = point + ToggleOffset;

      // Move the planChild
      this.document.MoveObject(this.planChild, currentPoint - lastPoint, true);

      // Makes the moved child the active one in its plan view map.
      this.planChild.PlanViewMap.ActivePlanChild = this.planChild;

      return Result.Completed;
    }

    /// <inheritdoc cref="ISnapableTool.SnapSource"/>
    public ISnapable SnapSource
    {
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
}
