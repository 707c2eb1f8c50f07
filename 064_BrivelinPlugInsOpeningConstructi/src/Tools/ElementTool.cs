/*
 * Lets the user pick two points on a construction view and, when accepted, sets a frame element's
 * two nodes to the raster nodes under those points and inserts an element object. The constructor
 * pushes a raster snapping constraint and sets the default cursor, either by creating one or by
 * switching an existing standard cursor. TransferPoint delegates to the two-point base tool. On an
 * accepted result it inserts the element and then resets the start point and count for the next
 * element.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Brivelin.PlugIns.OpeningConstruction.Objects;

namespace Brivelin.PlugIns.OpeningConstruction.Tools;

/// <summary>
/// Summary description for ElementTool.
/// </summary>
public class ElementTool : ToolTwoPoints {
  readonly ElementProperties _frameElementProperties;

  public ElementTool (Document doc, BViewConstruction viewFoil, int subType)
    : base (doc, viewFoil, ResourceHelper.GetString ("strElementObject"), null, ExclusiveMode.ActiveToolExclusive) {
    if (viewFoil == null)
      throw new BaseArgumentNullException ("viewFoil");
    _frameElementProperties = new (viewFoil.Construction, subType);
    ToolConstraintStack.Push (new ConstructionRasterToolConstraint (viewFoil));
    if (cursor == null) {
      cursor = new CursorStandard (this, CursorStandard.CursorType.Default);
    }else {
      if (cursor is CursorStandard cursorStandard)
        cursorStandard.TypeOfCursor = CursorStandard.CursorType.Default;
    }
  }

  public override BasePropertiesCollList Properties {
    get {
      BasePropertiesCollList props = new ();
      props.Add (_frameElementProperties);
      return props;
    }
  }

  protected override Result TransferPoint (Vector3 point) {
    Result result = base.TransferPoint (point);
    if (ToolStack.Kind(result) == ToolStack.Kind(Result.DoneAccepted)) {
      EnsureNodeCoordinates ();
      // This reset must come after EnsureNodeCoordinates, because insertion reads startPoint and
      // currentPoint.
      startPoint = null;
      count = 0;
    }
    return Result.Done;
  }

  void EnsureNodeCoordinates () {
    if (currentViewMap.ViewMan is not ViewMan2D viewMan || !viewMan.PrefersViewSpecific)
      return;
    if (foil is not BViewConstruction viewFoil)
      return;
    // Only frame elements get their nodes set and inserted; other element kinds leave nothing
    // inserted.
    if (_frameElementProperties.Element is not ElementFrame element)
      return;
    RasterObject rasterObject = null;
    foreach (IBaseObject obj in viewFoil.BaseObjectList) {
      rasterObject = obj as RasterObject;
      if (rasterObject != null)
        break;
    }
    if (rasterObject == null)
      return;
    if (startPoint == null || currentPoint == null)
      return;
    RasterNode n1 = rasterObject.RasterReference.GetRasterNode (new Vector2 (startPoint));
    RasterNode n2 = rasterObject.RasterReference.GetRasterNode (new Vector2 (currentPoint));
    if (n1 == null || n2 == null)
      return;
    // Nodes are copied in pick order, with no min/max ordering and no check that they differ.
    element.Node1.CopyValuesFrom (n1);
    element.Node2.CopyValuesFrom (n2);
    ElementObject elementObject = new (document, _frameElementProperties);
    // View manager procs are re-enabled only if this call disabled them, and the finally block
    // does so even when insertion throws.
    bool disabled = document.DisableAllViewMans (ViewManEnableToggleFlags.Procs);
    try {
      document.InsertExclusively (elementObject, currentViewMap, undoText);
    } finally {
      if (disabled)
        document.EnableAllViewMans (true);
    }
  }
}
