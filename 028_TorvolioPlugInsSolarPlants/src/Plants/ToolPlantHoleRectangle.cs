using System.Diagnostics;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
  /// <summary>
  /// Polygon-tool for drawing a solar module hole in a plant
  /// </summary>
  public class ToolPlantHoleRectangle : ToolRectangle, IPolyAreaTool
  {
    /// <summary>
    /// In spite of its name this holds the plant's reference plane; its normal sets the rectangle's
    /// orientation.
    /// </summary>
    private Plane hole;
    private BaseSolarPlant Solar;

    #region Constructors

    public ToolPlantHoleRectangle(Document doc, BFoil foil)
      : base(doc, foil, Torvolio.PlugIns.SolarPlants.Resources.Strings.strSolarPlantHoleToolName, null, ExclusiveMode.Document, 2, RectType.Rectangle2Point)
    {
      restrictToWorkingPlane = false;
    }

    #endregion

    #region Properties

    public Plane ReferencePlane { get { return this.hole; } }

    #endregion

    protected override Result TransferPoint(Vector3 point)
    {
      //if we recieved a valid point, then check for the resulting polygon for closure,
      //closes the poly when the points are identical
      if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.Success) && Points.Count >= 2 && this.Solar != null)
      {
        //lets try getting a valid reference plane
        if (hole == null)
        {
          // Fetched again here because OnDataReceived may not have set it.
          hole = this.Solar.GetRefPlane();
        }

        Debug.Assert(hole != null);

        //first create the polygon
        Poly3 poly = Poly3.CreateShapeRectangular(new Vector3(this.Points[0]),
                                                  new Vector3(this.Points[1]),
                                                  hole.Normal);

        //bad polygon
        if ((poly.IsValid == false) || poly.IsSelfIntersecting)
        {
          // Count is reset along with Points so the base tool starts over at the first corner.
          this.Points.Clear();
          this.Count = 0;
          return Result.Repeat;
        }
        
        // As in the polygon tool, a failure during the update is logged, the hole is taken out
        // again, the update is finalized and the rectangle starts over.
        //collect old properties and others
        var initState = this.Solar.InitializeUpdate();
        try
        {
          this.Solar.UserPlantHoles.Add(poly);

          this.Solar.UpdateSolarPlant(false, false, true, false);
        }
        catch(System.Exception ex)
        {
          Logging.Log(this, ex);
          this.Solar.UserPlantHoles.Remove(poly);
          this.Points.Clear();
          this.Count = 0;
          return Result.Repeat;
        }
        finally
        {
          this.Solar.FinalizeUpdate(initState);
        }

        SolarPlants.UpdatePartsList(this.Solar);
        return Result.Success;
      }

      return Result.Repeat;
    }

    public override void OnDataReceived(Result result)
    {
      //get the solar plant from the selection
      if (this.resultingObject is BaseSolarPlant)
      {
        Solar = this.resultingObject as BaseSolarPlant;

        //lets try getting a valid reference plane
        hole = this.Solar.GetRefPlane();

        Debug.Assert(hole != null);

        //push a plane tool constraint so we are drawing on the right plane
        this.ToolConstraintStack.Clear();
        this.ToolConstraintStack.Push(new ToolConstraintPlane(hole));

        //set a cursor that leaves axes visible
        cursor = new CursorPlantHole(this, true);
      }

      base.OnDataReceived(result);
    }

    #region IPolyAreaTool Interface

    /// <summary>
    /// Gives the preview only after the first corner, and only when the cursor differs from it, to
    /// avoid a zero-size rectangle.
    /// </summary>
    public Poly3 CreatePolygon(Vector3 point)
    {
      if (this.Points.Count == 1 && point != null && !this.Points[0].NearEqual(point))
      {
        if (hole == null)
          hole = Plane.planeXY;
        return Poly3.CreateShapeRectangular(new Vector3(this.Points[0]),
                                            new Vector3(point),
                                            hole.Normal);
      }

      return null;
    }

    #endregion
  }
}
