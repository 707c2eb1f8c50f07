/*
 * Builds a sweep solid along a path that is either drawn point by point or received as a polygon
 * from another tool. The tool keeps one plane per path point in planes, and OnDataReceived,
 * TransferPoint and Create keep that list in step with the path. SweepCursor reads the list
 * through Planes to preview the solid. Create copies path and planes into the sweep node of the
 * shared properties, builds the solid and inserts it into the document.
 */
using System.Collections.Generic;

using Torvolio.CyCore.Collections;
using Torvolio.CyMath;

using Torvolio.CyMath.Geo3D;

using Torvolio.CySolid.Csg;
using Torvolio.CaltaRa.Elements.SolidConstruction;


namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  public class SolidToolSweep : Torvolio.CyCore.Tools.ToolPolygon
  {
    private readonly BasePropertiesCollList propsList;
    private Poly3 pathMarkerResult;
    /// <summary>
    /// Plane per path point, passed to the sweep node as its planes.
    /// </summary>
    private readonly List<Plane> planes;

    public SolidToolSweep (Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, bool closedPoly)
      : base (doc, foil, SolidConstruction.GetString (PrimitiveType.Sweep), null,
              Torvolio.CyCore.Tools.Tool.ExclusiveMode.NoExclusivity,
              closedPoly ? PolyType.Half : PolyType.Whole)
    {
      this.adjustAtObjectFlags = Torvolio.CyCore.Tools.Tool.SnapOnObjectFlags.SpecialSnapOnGeometry;
      this.restrictToWorkingPlane = false;

      // Größentauchkörper entreißen oder ggf. erzeugen.
      this.propsList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList (
        typeof (Torvolio.CaltaRa.Elements.BaseSolidConstruction), (int) PrimitiveType.Sweep);

      if (0 == this.propsList.Count)
        this.propsList.Add (new SolidConstructionProperties (PrimitiveType.Sweep));

      this.planes = new List<Plane> ();

      // The preview cursor gets the same property list to take its sweep settings from.
      this.cursor = new SweepCursor (this, this.propsList);
    }

    public override BasePropertiesCollList Properties
    {
      get { return this.propsList; }
    }

    public List<Plane> Planes
    {
      get { return this.planes; }
    }

    public override Torvolio.CyCore.Tools.Tool.Result Finish (bool aborted)
    {
      Torvolio.CyCore.Tools.Tool.Result result = base.Finish (aborted);

      if (false == aborted)
      {
        this.Create ();
        return Torvolio.CyCore.Tools.Tool.Result.Finished;
      }

      return result;
    }

    public override void OnDataReceived (Torvolio.CyCore.Tools.Tool.Result result)
    {
      if (this.resultingObject is Plane)
      {
        // A received plane becomes the reference plane and replaces all constraints, so later
        // points are held to that plane.
        this.referencePlane = this.resultingObject as Plane;
        base.ToolConstraintStack.Clear ();
        base.ToolConstraintStack.Push (
          new Torvolio.CyCore.Tools.ToolConstraintPlane (this.referencePlane));
      }
      else if (this.resultingObject is Poly3)
      {
        this.pathMarkerResult = this.resultingObject as Poly3;
        if (null != this.pathMarkerResult)
        {
          this.Poly.CopyValuesFrom (this.pathMarkerResult);
          // The received path is copied and cleaned before the planes are counted, so there is one
          // plane per remaining point, each set to the plane from the path's Tag.
          this.Poly.RemoveUnnecessaryPoints ();

          this.referencePlane = this.pathMarkerResult.Tag as Plane;

          this.planes.Clear ();
          while (this.planes.Count < this.Poly.PointCount)
            this.planes.Add (this.referencePlane);

          this.Create ();
        }
      }

      base.OnDataReceived (result);
    }

    protected override Torvolio.CyCore.Tools.Tool.Result TransferPoint (Torvolio.CyMath.Vector3 point)
    {
      Torvolio.CyCore.Tools.Tool.Result result = base.TransferPoint (point);

      // Alle Ebenen mit der Zuweisung der Referenzebene
      // mit Punkten synchronisieren.
      if (this.planes.Count > this.Poly.PointCount)
        this.planes.Clear ();

      // Without a chosen plane (Escape at the plane step) a point takes the XY plane, as the
      // sweep node pads its planes.
      while (this.Poly.PointCount > this.planes.Count)
        this.planes.Add (this.referencePlane ?? Plane.planeXY);

      // A finished path that isn't valid is not built, and the tool keeps processing mouse input.
      if (Torvolio.CyCore.Tools.ToolStack.Kind(Torvolio.CyCore.Tools.Tool.Result.Finished) == Torvolio.CyCore.Tools.ToolStack.Kind(result) && this.Poly.IsValid)
      {
        this.Create ();
        return Torvolio.CyCore.Tools.Tool.Result.Finished;
      }

      return Torvolio.CyCore.Tools.Tool.Result.ProcessMouse;
    }

    public override Torvolio.CyCore.Tools.Tool.Result TransferObject ()
    {
      // A received path ends the tool without picking an object.
      if (null != this.pathMarkerResult)
        return Torvolio.CyCore.Tools.Tool.Result.Finished;

      return base.TransferObject ();
    }

    public override void UpdateAllViews (Torvolio.CyCore.ViewUpdateReason reason)
    {
      // Pointer moves rebuild the preview solid before the views redraw.
      if (Torvolio.CyCore.ViewUpdateReason.PointerMove == reason)
      {
        SweepCursor sweepCursor = this.cursor as SweepCursor;
        if (null != sweepCursor)
          sweepCursor.Update ();
      }

      base.UpdateAllViews (reason);
    }

    public override Torvolio.CyCore.Tools.Tool.Result OnKeyDown (
      object sender, System.Windows.Forms.KeyEventArgs e, Torvolio.CyCore.IViewMapGeo viewMap)
    {
      Torvolio.CyCore.Tools.Tool.Result toolResult = base.OnKeyDown (sender, e, viewMap);
      if (Torvolio.CyCore.Tools.ToolStack.Kind(Torvolio.CyCore.Tools.Tool.Result.Finished) == Torvolio.CyCore.Tools.ToolStack.Kind(toolResult))
      {
        this.Create ();
        return Torvolio.CyCore.Tools.Tool.Result.Finished;
      }

      return toolResult;
    }

    // Anhand der gewählten Eigenschaften und den erzeugten Polylinien
    // einen Solid für anschließenden Operationen erzeugen.
    private void Create ()
    {
      SolidConstructionProperties props =
        this.propsList.GetTypedObject (typeof (SolidConstructionProperties))
        as SolidConstructionProperties;

      if (null == props)
        return;

      CsgNodeSweep csgNodeSweep = props.SolidTree.Root as CsgNodeSweep;
      if (null == csgNodeSweep)
        return;

      // At least two points are needed, and the first two must differ; a shorter or degenerate
      // path builds nothing.
      if (null == this.Poly || 2 > this.Poly.PointCount || this.Poly.Points[0].NearEqual (this.Poly.Points[1]))
        return;

      csgNodeSweep.Path.CopyValuesFrom (this.Poly);

      csgNodeSweep.ValidatePath ();

      csgNodeSweep.Planes.Clear ();
      csgNodeSweep.Planes.AddRange (this.planes);


      Torvolio.CaltaRa.Elements.BaseSolidConstruction sckObject =
        new Torvolio.CaltaRa.Elements.BaseSolidConstruction (this.document, this.propsList, false);

      sckObject.ConstructSolidGeometry ();
      this.document.Insert (sckObject, this.foil, this.undoText);
    }
  }
}
