/*
 * Lets the user drag a horizontal rectangle on a construction view and, when it is accepted, turns
 * its two corners into raster nodes and inserts a casement object built from the tool's
 * properties. The constructor pushes a raster snapping constraint, so picked points land on grid
 * intersections. TransferPoint hands each point to the base rectangle tool. Once the base reports
 * an accepted result, it calls EnsureNodeCoordinates and then clears the collected points so the
 * next rectangle starts fresh. Insertion only happens in a 2D view that prefers view-specific
 * input and whose foil holds a raster object.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.OpeningConstruction.Objects;
using Brivelin.PlugIns.OpeningConstruction.Tools;

namespace Brivelin.PlugIns.OpeningConstruction;

/// <summary>
/// Summary description for CasementTool.
/// </summary>
internal class CasementTool : ToolRectangle {
  readonly CasementProperties _casementProperties;

  public CasementTool (Document doc, BViewConstruction viewFoil, int subType)
    : base (doc, viewFoil, ResourceHelper.GetString ("strCasementObject"), null,
            ExclusiveMode.ActiveToolExclusive, 2, RectType.Horizontal) {
    if (viewFoil == null)
      throw new BaseArgumentNullException ("viewFoil");
    // The same properties instance feeds every casement this tool inserts, and its two nodes are
    // overwritten before each insertion.
    _casementProperties = new (viewFoil.Construction, subType);
    ToolConstraintStack.Push (new ConstructionRasterToolConstraint (viewFoil));
    CreateDefaultCursor (false);
  }

  public override BasePropertiesCollList Properties {
    get {
      BasePropertiesCollList props = new ();
      props.Add (_casementProperties);
      return props;
    }
  }

  protected override Result TransferPoint (Vector3 point) {
    Result result = base.TransferPoint (point);
    // Kind compares result categories, so any accepted variant triggers insertion; Done is
    // returned whatever the base produced.
    if (ToolStack.Kind(result) == ToolStack.Kind(Result.DoneAccepted)) {
      EnsureNodeCoordinates ();
      Points.Clear ();
      Count = 0;
    }
    return Result.Done;
  }

  void EnsureNodeCoordinates () {
    if (currentViewMap.ViewMan is not ViewMan2D viewMan || !viewMan.PrefersViewSpecific)
      return;
    if (foil is not BViewConstruction viewConstruction)
      return;
    RasterObject rasterObject = null;
    foreach (IBaseObject obj in viewConstruction.BaseObjectList) {
      rasterObject = obj as RasterObject;
      if (rasterObject != null)
        break;
    }
    if (rasterObject == null)
      return;
    // Fewer than two points means no rectangle was completed.
    if (Points.Count < 2)
      return;
    RasterNode n1 = rasterObject.RasterReference.GetRasterNode (new Vector2 (Points[0]));
    RasterNode n2 = rasterObject.RasterReference.GetRasterNode (new Vector2 (Points[1]));
    if (n1 == null || n2 == null)
      return;
    // Taking min and max per axis orders the corners whatever direction was dragged: picked nodes
    // (3,1) and (1,2) give left-bottom (1,1) and right-top (3,2).
    RasterNode node1 = new (rasterObject.RasterReference, Util.Min (n1.NodeX, n2.NodeX), Util.Min (n1.NodeY, n2.NodeY));
    RasterNode node2 = new (rasterObject.RasterReference, Util.Max (n1.NodeX, n2.NodeX), Util.Max (n1.NodeY, n2.NodeY));
    // A rectangle with zero width or height in grid units is not inserted.
    if (node1.NodeX == node2.NodeX || node1.NodeY == node2.NodeY)
      return;
    _casementProperties.Casement.NodeLeftBottom.CopyValuesFrom (node1);
    _casementProperties.Casement.NodeRightTop.CopyValuesFrom (node2);
    CasementObject casementObject = new (document, _casementProperties);
    // View manager procs are re-enabled only if this call disabled them, and the finally block
    // does so even when insertion throws.
    bool disabled = document.DisableAllViewMans (ViewManEnableToggleFlags.Procs);
    try {
      document.InsertExclusively (casementObject, currentViewMap, undoText);
    } finally {
      if (disabled)
        document.EnableAllViewMans (true);
    }
  }
}
