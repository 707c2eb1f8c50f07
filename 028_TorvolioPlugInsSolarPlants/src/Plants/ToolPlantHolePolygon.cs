using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Plants
{
  /// <summary>
  /// Polygon-tool for drawing a solar module hole in a plant
  /// </summary>
  public class ToolPlantHolePolygon : ToolPolygon, IPolyAreaTool
  {
    /// <summary>
    /// Set only once OnDataReceived gets a BaseSolarPlant; until then CreateNewSolarHole always
    /// fails.
    /// </summary>
    private BaseSolarPlant Solar;

    #region COnstructors

    public ToolPlantHolePolygon(Document doc, BFoil foil) :
      base(doc, foil, Torvolio.PlugIns.SolarPlants.Resources.Strings.strSolarPlantHoleToolName, null, ExclusiveMode.Document, PolyType.Endless)
    {
      restrictToWorkingPlane = false;
    }

    #endregion

    #region Tool Interface

    /// <summary>
    /// The base Finish runs first, so its result is returned only on abort; otherwise the hole
    /// attempt decides the result.
    /// </summary>
    public override Result Finish(bool aborted)
    {
      var result = base.Finish(aborted);

      //if we got aborted we don't need to do anything
      if (!aborted)
      {
        //try creating the hole
        if (this.CreateNewSolarHole())
          return Tool.Result.Success;
        else
        {//nope, probably bad polygon
          // A rejected polygon is dropped completely, and Repeat keeps the tool running so the
          // user can draw again.
          this.Poly.Points.Clear();
          return Tool.Result.Repeat;
        }
      }


      return result;
    }

    protected override Result TransferPoint(Vector3 point)
    {
      //if we recieved a valid point, then check for the resulting polygon for closure,
      //closes the poly when the points are identical
      if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Tool.Result.Success) && this.Poly.IsValid)
      {
        //try creating the hole
        if (this.CreateNewSolarHole())
          return Tool.Result.Success;
        else
        {//nope, probably bad polygon
          this.Poly.Points.Clear();
          return Tool.Result.Repeat;
        }
      }

      return Result.Repeat;
    }

    public override void OnDataReceived(Result result)
    {
      //get the solar plant from the selection
      if (this.resultingObject is BaseSolarPlant)
      {
        Solar = this.resultingObject as BaseSolarPlant;

        // The plant's reference plane doubles as the drawing plane, so the hole lies in the plane
        // of the panels.
        referencePlane = Solar.GetRefPlane();

        //push a plane tool constraint so we are drawing on the right plane
        this.ToolConstraintStack.Clear();
        this.ToolConstraintStack.Push(new ToolConstraintPlane(referencePlane));

        //set a cursor that leaves axes visible
        cursor = new CursorPlantHole(this, true);
      }

      base.OnDataReceived(result);
    }

    public override Result OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e, IViewMapGeo viewMap)
    {
      var retval = base.OnKeyDown(sender, e, viewMap);

      //if ENTER/Return key was pressed, we are closing the polygon for a hole, if all prerequisites are met
      if (ToolStack.Kind(retval) == ToolStack.Kind(Tool.Result.Success))
      {
        //try creating the hole
        if (this.CreateNewSolarHole())
          return Tool.Result.Success;
        else
        {//nope, probably bad polygon
          this.Poly.Points.Clear();
          return Tool.Result.Repeat;
        }
      }

      return retval;
    }

    #endregion

    #region IPolyAreaTool Interface

    /// <summary>
    /// Gives the rubber-band preview: the points drawn so far plus the cursor point, or null before
    /// the first click.
    /// </summary>
    public Poly3 CreatePolygon(Vector3 point)
    {
      if (this.Poly.PointCount > 0)
      {
        Poly3 poly = new Poly3(this.Poly);

        if (point != null)
          poly.Points.Add(new Vector3(point));

        return poly;
      }

      return null;
    }

    #endregion

    /// <summary>
    /// The hole goes on a copy, so clearing Poly after a failure never touches stored holes.
    /// </summary>
    private bool CreateNewSolarHole()
    {
      // Without a plant the caller clears the drawn points and repeats.
      if (this.Solar == null) return false;

      if ( referencePlane == null)
      {
        referencePlane = Solar.GetRefPlane();
      }

      Poly3 poly = new Poly3(this.Poly);

      //run some optimizations to the poly
      poly.RemoveUnnecessaryPoints();

      //bad polygon
      if ((poly.IsValid == false) || poly.IsSelfIntersecting)
        return false;
      
      // A failure during the update is logged, the hole is taken out again, the update is
      // finalized and false is returned.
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
        return false;
      }
      finally
      {
        this.Solar.FinalizeUpdate(initState);
      }

      SolarPlants.UpdatePartsList(this.Solar);
      return true;
    }
  }
}
