using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.OpeningConstruction.Objects;

namespace Brivelin.PlugIns.OpeningConstruction.Tools;

/// <summary>
/// Places a parameter (a dimension of the construction) in a construction view: the raster nodes it
/// measures between are picked first (snapped to the raster), then a last point gives the distance of the
/// dimension line from them. The number of points counts all of them: 3 for a parameter between two nodes,
/// 4 for one centred on a third node. A frame parameter measures the frame, a raster parameter the raster.
/// </summary>
public class ParameterTool : ToolRectangle {
  readonly BViewConstruction _viewFoil;
  readonly bool _frame;
  readonly ConstructionRasterToolConstraint _nodeConstraint;

  public ParameterTool (Document doc, BViewConstruction viewFoil, int numberOfPoints, bool frame)
    : base (doc, viewFoil, ResourceHelper.GetString ("strParameterObject"), null,
            ExclusiveMode.Exclusive, numberOfPoints, RectType.Unconstrained) {
    if (viewFoil == null)
      throw new BaseArgumentNullException ("viewFoil");
    _viewFoil = viewFoil;
    _frame = frame;
    _nodeConstraint = new ConstructionRasterToolConstraint (viewFoil);
    ToolConstraintStack.Push (_nodeConstraint);
    if (frame)
      cursor = new CursorPickFrame (this);
    else
      cursor = new CursorStandard (this, CursorStandard.CursorType.CrossWire);
  }

  /// <summary>
  /// Takes a point; once the nodes are picked the distance point follows free of the raster, and with the
  /// last point the parameter is placed.
  /// </summary>
  protected override Result TransferPoint (Vector3 point) {
    Result result = base.TransferPoint (point);
    if (Count == numberOfPoints - 1) {
      if (ToolConstraintStack.Count > 0 && ReferenceEquals (ToolConstraintStack.Peek (), _nodeConstraint))
        ToolConstraintStack.Pop ();
      cursor = new CursorPlaceParameter (this);
    }
    if (result != Result.Done)
      return result;
    PlaceParameter ();
    return Result.Done;
  }

  void PlaceParameter () {
    Construction construction = _viewFoil.Construction;
    if (construction == null || Count < 3)
      return;
    Raster raster = construction.Raster;
    RasterNode n0 = raster.GetRasterNode (new Vector2 (Points[0]));
    RasterNode n1 = raster.GetRasterNode (new Vector2 (Points[1]));
    if (n0 == null || n1 == null)
      return;
    RasterNode n2 = null;
    if (numberOfPoints > 3) {
      n2 = raster.GetRasterNode (new Vector2 (Points[2]));
      if (n2 == null)
        return;
    }
    // The distance is the offset of the last point from the line through the first two, on the side
    // where it was picked.
    Vector2 p0 = raster.GetRasterPoint (n0);
    Vector2 p1 = raster.GetRasterPoint (n1);
    Line2 line = new (p0, p1);
    if (line.Length <= 0)
      return;
    Vector2 last = new (Points[Count - 1]);
    Vector2 normal = p1.SubtractNormalized (p0).Perpendiculared ();
    double distance = line.GetDistanceTo (last);
    if ((last - p0).DotProduct (normal) < 0)
      distance = -distance;

    string name = ResourceHelper.GetString ("strParameterObject") + " " + (construction.Parameters.Count + 1);
    Parameter parameter;
    if (_frame)
      parameter = n2 == null
        ? new ParameterFrame (construction, name, n0.NodeX, n0.NodeY, n1.NodeX, n1.NodeY, line.Length, distance)
        : new ParameterFrame (construction, name, n0.NodeX, n0.NodeY, n1.NodeX, n1.NodeY, n2.NodeX, n2.NodeY, line.Length, distance);
    else
      parameter = n2 == null
        ? new ParameterRaster (construction, name, n0.NodeX, n0.NodeY, n1.NodeX, n1.NodeY, line.Length, distance)
        : new ParameterRaster (construction, name, n0.NodeX, n0.NodeY, n1.NodeX, n1.NodeY, n2.NodeX, n2.NodeY, line.Length, distance);

    ParameterObject parameterObject = new (document, parameter);
    // View procs are suspended during the insert and re-enabled only if this call disabled them.
    bool disabled = document.DisableAllViewMans (ViewManEnableToggleFlags.Procs);
    try {
      document.InsertExclusively (parameterObject, currentViewMap, undoText);
    } finally {
      if (disabled)
        document.EnableAllViewMans (true);
    }
  }
}
