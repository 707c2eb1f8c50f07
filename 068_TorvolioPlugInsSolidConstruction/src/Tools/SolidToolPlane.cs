/*
 * Builds a plane-bounded subtraction solid either from points the user clicks or from a plane
 * handed in by another tool. Clicks go through TransferPoint into the inherited polygon, while a
 * received plane, with its position in the Tag, is stored by OnDataReceived. Create turns
 * whichever is present into the plane of the CSG root node of the shared subtraction properties,
 * moves the solid to the chosen position and inserts it into the document. Once cuttingPlane is
 * set, it wins over the polygon in every later Create.
 */
using Torvolio.CyCore.Collections;


namespace Torvolio.PlugIns.SolidConstruction.Tools
{
  public class SolidToolPlane : Torvolio.CyCore.Tools.ToolPolygon
  {
    /// <summary>
    /// Property list shared through the application's base properties, found by subtraction type
    /// and plane primitive; Create writes the plane into its root node.
    /// </summary>
    private readonly BasePropertiesCollList propsList;
    /// <summary>
    /// When true, the second polygon point is generated from the first along the view-plane normal,
    /// so the plane contains that normal.
    /// </summary>
    private readonly bool verticalToViewPlane;
    private Torvolio.CyMath.Plane cuttingPlane;
    /// <summary>
    /// Where the solid is moved to; taken from the received plane's Tag or, failing that, from the
    /// polygon centre.
    /// </summary>
    private Torvolio.CyMath.Vector3 planePosition;

    public SolidToolPlane (Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, bool verticalToViewPlane)
      : base (doc, foil, SolidConstruction.GetString (Torvolio.CySolid.Csg.PrimitiveType.Plane), null,
              Torvolio.CyCore.Tools.Tool.ExclusiveMode.NoExclusivity, Torvolio.CyCore.Tools.ToolPolygon.PolyType.Half)
    {
      this.restrictToWorkingPlane = false;
      this.verticalToViewPlane = verticalToViewPlane;


      //  Größentauchkörper entreißen oder ggf. erzeugen.

      this.propsList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList (
        typeof (Torvolio.CaltaRa.Elements.BaseSolidSubtraction), (int) Torvolio.CySolid.Csg.PrimitiveType.Plane);

      // An empty list gets a default plane subtraction, so Create has properties to fill.
      if (0 == this.propsList.Count)
        this.propsList.Add (new Torvolio.CaltaRa.Elements.SolidConstruction.SolidSubtractionProperties (
                             Torvolio.CySolid.Csg.PrimitiveType.Plane));


      this.CreateDefaultCursor (true);
    }

    public Torvolio.CyMath.Plane ResultingPlane
    {
      get { return this.cuttingPlane; }
    }

    public override BasePropertiesCollList Properties
    {
      get { return this.propsList; }
    }

    public override Torvolio.CyCore.Tools.Tool.Result Finish (bool aborted)
    {
      Torvolio.CyCore.Tools.Tool.Result result = base.Finish (aborted);

      // A finish that isn't aborted builds the solid and reports Finished, even when Create
      // returns early for lack of a valid plane.
      if (false == aborted)
      {
        this.Create ();
        return Torvolio.CyCore.Tools.Tool.Result.Finished;
      }

      return result;
    }

    protected override Torvolio.CyCore.Tools.Tool.Result TransferPoint (Torvolio.CyMath.Vector3 point)
    {
      base.TransferPoint (point);

      // Example: a first click at (0,0,0) in a 2D view with normal (0,0,1) adds (0,0,1); a second
      // click at (5,0,0) gives three points, and the plane through them stands perpendicular to
      // the view plane. Other views use the Z axis.
      if (this.verticalToViewPlane && 1 == this.Poly.PointCount)
      {
        Torvolio.CyCore.ViewMap2D viewMap2D = this.currentViewMap as Torvolio.CyCore.ViewMap2D;
        Torvolio.CyMath.Vector3 viewPlaneNormal =
          null != viewMap2D ? viewMap2D.ViewMan2D.ViewPlane.Normal : Torvolio.CyMath.Vector3.unitZ;

        this.Poly.Points.Add (this.Poly.Points [0] + viewPlaneNormal);
      }

      if (3 == this.Poly.PointCount)
      {
        this.Create ();
        return Torvolio.CyCore.Tools.Tool.Result.Finished;
      }

      return Torvolio.CyCore.Tools.Tool.Result.ProcessMouse;
    }

    public override void OnDataReceived (Torvolio.CyCore.Tools.Tool.Result result)
    {
      if (this.resultingObject is Torvolio.CyMath.Plane)
      {
        this.cuttingPlane = this.resultingObject as Torvolio.CyMath.Plane;
        this.planePosition = this.cuttingPlane.Tag as Torvolio.CyMath.Vector3;
        this.Create ();
      }

      base.OnDataReceived (result);
    }

    public override Torvolio.CyCore.Tools.Tool.Result TransferObject ()
    {
      // A plane received earlier ends the tool without asking for an object.
      if (null != this.cuttingPlane)
        return Torvolio.CyCore.Tools.Tool.Result.Finished;

      return base.TransferObject ();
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

    private void Create ()
    {
      // Without a received plane the polygon must be valid, otherwise nothing is built.
      if (null == this.cuttingPlane)
      {
        if (false == this.Poly.IsValid)
          return;

        this.cuttingPlane = this.Poly.GetPolygonPlane ();
      }

      if (null == this.planePosition && this.Poly.IsValid)
        this.planePosition = this.Poly.GetCenter ();

      Torvolio.CaltaRa.Elements.SolidConstruction.SolidSubtractionProperties props = 
        this.propsList.GetTypedObject (typeof (Torvolio.CaltaRa.Elements.SolidConstruction.SolidSubtractionProperties))
        as Torvolio.CaltaRa.Elements.SolidConstruction.SolidSubtractionProperties;

      if (null == props)
        return;

      Torvolio.CySolid.Csg.CsgNodePlane sckCsgNodePlane =
        props.SolidTree.Root as Torvolio.CySolid.Csg.CsgNodePlane;
      if (null == sckCsgNodePlane)
        return;

      sckCsgNodePlane.Plane.CopyValuesFrom (this.cuttingPlane);

      Torvolio.CyMath.Matrix4 matPosition = null;
      // Translation from the plane's own point to the target position; for example, in-plane point
      // (0,0,0) and position (2,3,0) move the solid by (2,3,0).
      if (null != this.planePosition)
        matPosition = Torvolio.CyMath.Matrix4.Translation (
          this.planePosition - this.cuttingPlane.GetPointInPlane ());

      // Größentauchkörper erzeugen.
      Torvolio.CaltaRa.Elements.BaseSolidSubtraction sckSolidSubtr =
        new Torvolio.CaltaRa.Elements.BaseSolidSubtraction (this.document, this.propsList, false);

      if (null != matPosition)
        sckSolidSubtr.Transform (matPosition, false);

      sckSolidSubtr.ConstructSolidGeometry ();
      this.document.Insert (sckSolidSubtr, this.foil, this.undoText);
    }
  }
}
