/*
 * Lets the user draw a closed polygon on a foil and inserts a BaseCeiling with that outline. The
 * constructor loads the registered ceiling properties, adding ceiling and layout defaults when
 * none exist. It also lowers the working plane by the ceiling thickness below the story height.
 * Each way the base polygon tool can end (finishing, a final point or a key) runs the private
 * Finish, which inserts the ceiling. The points are then cleared so drawing can start again, and
 * OK is returned.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Application = Torvolio.CyCore.Application;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

using static Torvolio.CyMath.Util;
namespace Torvolio.PlugIns.ConstructionalParts.Ceiling
{
  public class CeilingToolPolygon: ToolPolygon
  {
    /// <summary>
    /// Property list handed to every inserted ceiling and exposed through Properties.
    /// </summary>
    private readonly BasePropertiesCollList baseProps;
    
    public CeilingToolPolygon(Document doc,
                              BFoil foil,
                              string undoText,
                              CyCore.Cursors.Cursor cursor,
                              CyCore.Tools.Tool.ExclusiveMode exclusiveMode):
      base(doc, foil, undoText, cursor, exclusiveMode, ToolPolygon.PolyType.Closed)
    {
      baseProps = Application.BaseProps.FindBasePropertiesList(typeof(BaseCeiling), 0);
      if(baseProps.Count == 0)
      {
        Logging.Log(this, "CeilingToolPolygon", "No base properties registered!", LoggingType.Warning);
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
    }

    public override BasePropertiesCollList Properties
    {
      get { return baseProps; }
    }

    public override Result Finish(bool aborted)
    {
      var rslt = base.Finish(aborted);
      // On an aborted finish the base result is returned unchanged and no ceiling is inserted.
      if(!aborted)
      {
        Finish();
        Poly.Points.Clear();
        return Result.OK;
      }
      return rslt;
    }

    protected override Result TransferPoint(Vector3 point)
    {
      var rslt = base.TransferPoint(point);
      if(ToolStack.Kind(rslt) == ToolStack.Kind(Result.Finish))
      {
        // Duplicate points are removed only on this path, before the outline is built.
        Poly.RemoveDuplicates();
        Finish();
        Poly.Points.Clear();
        return Result.OK;
      }
      return rslt;
    }

    public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
    {
      var rslt = base.OnKeyDown(sender, e, viewMap);
      if(ToolStack.Kind(rslt) == ToolStack.Kind(Result.Finish))
      {
        Finish();
        Poly.Points.Clear();
        return Result.OK;
      }
      return rslt;
    }

    private void Finish()
    {
      // View managers are disabled during insertion and re-enabled in finally only if this call
      // disabled them, including when creation throws.
      var s = document.DisableAllViewMans((ViewManEnableToggleFlags.SetPropertiesDataVisibility | ViewManEnableToggleFlags.SetCurrentListCtrlCursorAdditionalPlace));
      try
      {
        // Copies the drawn points into an XY polygon and forces it closed.
        var poly = new Poly2(Poly, AxisType.XY);
        poly.Closed = true;
        var c = new BaseCeiling(document, foil, poly, null, baseProps);
        document.Insert(c, foil, undoText);
      }
      catch (Exception ex)
      {
        // Exceptions are logged rather than rethrown, so the caller still clears the points and
        // returns OK.
        Logging.Log(this, ex);
      }
      finally
      {
        if (s) document.EnableAllViewMans(true);
      }
    }
  }
}
