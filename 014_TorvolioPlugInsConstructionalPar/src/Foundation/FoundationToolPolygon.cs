/*
 * Lets the user draw a closed polygon and inserts a foundation with that outline into the
 * document. The constructor fetches the foundation property list and fills it with default
 * foundation and layout properties if none are registered. It then applies the foundation type,
 * prepares visual materials and lowers the working plane to story height minus foundation
 * thickness. Whenever drawing finishes, through a point, a key or Finish, InsertFoundation builds
 * the element and the points are cleared for the next outline.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using System;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts.Foundation
{
  public class FoundationToolPolygon : ToolPolygon
  {
    private readonly BasePropertiesCollList basePropertiesList;

    public FoundationToolPolygon(
      Torvolio.CyCore.Document doc,
      BFoil foil,
      string undoText,
      FoundationType type,
      Tool.ExclusiveMode exclusiveMode)
      : base(doc, foil, undoText, (Torvolio.CyCore.Cursors.Cursor) null, exclusiveMode, ToolPolygon.PolyType.Polygon)
    {
      // Properties returns this same list, so edits made through it shape every foundation this
      // tool inserts.
      this.basePropertiesList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof (BaseFoundation), 0);
      if (this.basePropertiesList.Count == 0)
      {
        Logging.Log((object) this, nameof (FoundationToolPolygon), "No base properties registered!", LoggingType.Error);
        // Defaults so drawing can proceed: one foundation and one layout properties object.
        this.basePropertiesList.Add((BaseProperties) new BaseFoundationProperties(type, true));
        this.basePropertiesList.Add((BaseProperties) new BaseLayoutProperties(typeof (BaseFoundation), 0, true));
      }
      BaseFoundationProperties data = this.basePropertiesList.GetTypedObject(typeof (BaseFoundationProperties)) as BaseFoundationProperties;
      data?.InitType(type, false);
      foreach (BaseProperties baseProperties in this.basePropertiesList)
        (baseProperties as AECProperties).Materials.InstantiateVisuMaterials(true);
      BStory storyFromFoil = AECManager.GetStoryFromFoil(this.document, this.foil);
      if (storyFromFoil != null && data != null)
        this.workingPlaneOffset = storyFromFoil.Height - data.Thickness;
      this.cursor = new Torvolio.CyCore.Cursors.CursorPolygon((Tool) this, true);
    }

    public override BasePropertiesCollList Properties
    {
      get
      {
        return this.basePropertiesList;
      }
    }

    /// <summary>
    /// When not aborted, the points drawn so far become a foundation and Success replaces the base
    /// result; an aborted run inserts nothing.
    /// </summary>
    public override Tool.Result Finish(bool aborted)
    {
      Tool.Result result = base.Finish(aborted);
      if (!aborted)
      {
        this.InsertFoundation();
        this.Poly.Points.Clear();
        return Tool.Result.Success;
      }
      return result;
    }

    protected override Tool.Result TransferPoint(Vector3 point)
    {
      Tool.Result result = base.TransferPoint(point);
      // Only the result's kind is compared, so any result of the Finished kind triggers insertion,
      // after duplicate points are removed.
      if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Finished))
      {
        this.Poly.RemoveDuplicates();
        this.InsertFoundation();
        this.Poly.Points.Clear();
        return Tool.Result.Success;
      }
      return result;
    }

    public override Tool.Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
    {
      Tool.Result result = base.OnKeyDown(sender, e, viewMap);
      // A finishing key inserts the polygon like the last point does, but without removing
      // duplicate points first.
      if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Finished))
      {
        this.InsertFoundation();
        this.Poly.Points.Clear();
        return Tool.Result.Success;
      }
      return result;
    }

    /// <summary>
    /// View managers are re-enabled in finally only if this call disabled them. The outline is
    /// taken on the XY plane and closed, and an exception is logged instead of inserting.
    /// </summary>
    private void InsertFoundation()
    {
      bool manEnableToggleFlags = this.document.DisableAllViewMans(ViewManEnableToggleFlags.UserInterface);
      try
      {
        Poly2 polyData = new Poly2(this.Poly, AxisType.XY);
        polyData.Closed = true;
        BaseFoundation foundation = new BaseFoundation(this.document, this.foil, polyData, this.basePropertiesList);
        this.document.Insert((BaseObject) foundation, this.foil, this.undoText);
      }
      catch (Exception ex)
      {
        Logging.Log((object) this, ex);
      }
      finally
      {
        if (manEnableToggleFlags)
          this.document.EnableAllViewMans(true);
      }
    }
  }
}
