/*
 * Lets the user pick two opposite corners and inserts a BaseCeiling with the axis-aligned
 * rectangle between them. Property loading and the working-plane offset work as in the polygon
 * ceiling tool, and snapping is set to vertices and edges. When the base rectangle tool reports a
 * finish, the private Finish builds the outline and inserts the ceiling. The points and the count
 * are then reset so a new rectangle can be drawn.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Application = Torvolio.CyCore.Application;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Model;

namespace Torvolio.PlugIns.ConstructionalParts.Ceiling
{
  public class CeilingToolRectangle: ToolRectangle
  {
    private readonly BasePropertiesCollList baseProps;

    public CeilingToolRectangle(Document doc,
                                BFoil foil,
                                string undoText,
                                CyCore.Cursors.Cursor cursor,
                                CyCore.Tools.Tool.ExclusiveMode exclusiveMode):
      base(doc, foil, undoText, cursor, exclusiveMode, 2, ToolRectangle.RectType.Coord)
    {
      // Picked corners snap to the vertices and edges of existing objects.
      this.adjustAtObjectFlags = SnapOnObjectFlags.Vertex | SnapOnObjectFlags.Edge;
      baseProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseCeiling), 0);
      if(baseProps.Count == 0)
      {
        Logging.Log(this, "CeilingToolRectangle", "No base properties registered!", LoggingType.Warning);
        baseProps.Add(new BaseCeilingProperties(true));
        baseProps.Add(new BaseLayoutProperties(typeof(BaseCeiling), 0, true));
      }
      foreach(BaseProperties baseProp in baseProps)
        ((AECProperties)baseProp).Materials.InstantiateVisuMaterials(true);

      var story = AECManager.GetStoryFromFoil(document, this.foil);
      var data = baseProps.GetTypedObject(typeof(BaseCeilingProperties)) as BaseCeilingProperties;
      if(story != null && data != null)
        this.workingPlaneOffset = story.Height - data.Thickness;

      if(cursor == null)
        CreateDefaultCursor(true);

      if(cursor == null)
        CreateDefaultCursor(true);
    }

    public override BasePropertiesCollList Properties
    {
      get
      {
        return baseProps;
      }
    }

    protected override Result TransferPoint(Vector3 point)
    {
      var rslt = base.TransferPoint(point);
      // Kinds are compared, so any finish-type result counts, not only Result.Finish itself.
      if(ToolStack.Kind(rslt) == ToolStack.Kind(Result.Finish))
      {
        Finish();
        this.Points.Clear();
        // Resets the collected point count together with the points, so the next click starts a
        // new rectangle.
        this.Count = 0;
        return Result.OK;
      }
      return rslt;
    }

    private void Finish()
    {
      var s = document.DisableAllViewMans((ViewManEnableToggleFlags.SetPropertiesDataVisibility | ViewManEnableToggleFlags.SetCurrentListCtrlCursorAdditionalPlace));
      try
      {
        // Corners are added in the order (x0,y0), (x1,y0), (x1,y1), (x0,y1); corners (0,0) and
        // (4,3) give (0,0), (4,0), (4,3), (0,3). The winding reverses when the second corner lies
        // left of or below the first.
        var profile = new Poly2();
        profile.Closed = true;
        profile.Points.Add(new Vector2(Points[0]));
        profile.Points.Add(new Vector2(Points[1].x, Points[0].y));
        profile.Points.Add(new Vector2(Points[1]));
        profile.Points.Add(new Vector2(Points[0].x, Points[1].y));
        var c = new BaseCeiling(document, foil, profile, null, baseProps);
        document.Insert(c, foil, undoText);
      }
      catch (Exception ex)
      {
        // Exceptions are logged rather than rethrown, and the caller still resets the points.
        Logging.Log(this, ex);
      }
      finally
      {
        // Views are re-enabled only if this call disabled them.
        if (s) document.EnableAllViewMans(true);
      }
    }
  }
}
