/*
 * Lets the user drag a free two-point rectangle and inserts a rectangular foundation into the
 * document. Setup matches the polygon tool: it fetches or defaults the foundation property list,
 * applies the foundation type, prepares visual materials and sets the working plane to story
 * height minus thickness. When the second point finishes the rectangle, InsertFoundation turns the
 * two corners into a closed four-point outline, and the points and count are then reset.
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

namespace Torvolio.PlugIns.ConstructionalParts.Foundation
{
  public class FoundationToolRectangle : ToolRectangle
  {
    /// <summary>
    /// The same list Properties returns; inserted foundations are built from it.
    /// </summary>
    private readonly BasePropertiesCollList basePropertiesList;

    public FoundationToolRectangle(
      Torvolio.CyCore.Document doc,
      BFoil foil,
      string undoText,
      FoundationType type,
      Tool.ExclusiveMode exclusiveMode)
      : base(doc, foil, undoText, (Torvolio.CyCore.Cursors.Cursor) null, exclusiveMode, 2, ToolRectangle.RectType.Free)
    {
      // Snapping on objects covers both the inside and the border of boxes.
      this.adjustAtObjectFlags = Tool.SnapOnObjectFlags.BoxInterior | Tool.SnapOnObjectFlags.BoxRim;
      this.basePropertiesList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof (BaseFoundation), 0);
      if (this.basePropertiesList.Count == 0)
      {
        Logging.Log((object) this, nameof (FoundationToolRectangle), "No base properties registered!", LoggingType.Error);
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
      this.cursor = new Torvolio.CyCore.Cursors.CursorRectangle(this, true);
    }

    public override BasePropertiesCollList Properties
    {
      get
      {
        return this.basePropertiesList;
      }
    }

    /// <summary>
    /// After insertion both Points and Count are reset, so the next rectangle starts with no
    /// points.
    /// </summary>
    protected override Tool.Result TransferPoint(Vector3 point)
    {
      Tool.Result result = base.TransferPoint(point);
      if (ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.Finished))
      {
        this.InsertFoundation();
        this.Points.Clear();
        this.Count = 0;
        return Tool.Result.Success;
      }
      return result;
    }

    /// <summary>
    /// Builds the outline from corners P0 and P1 as P0, (P1.x, P0.y), P1, (P0.x, P1.y). Example:
    /// corners (0,0) and (4,2) give (0,0), (4,0), (4,2), (0,2). Errors are logged, and view
    /// managers are re-enabled only if this call disabled them.
    /// </summary>
    private void InsertFoundation()
    {
      bool manEnableToggleFlags = this.document.DisableAllViewMans(ViewManEnableToggleFlags.UserInterface);
      try
      {
        Poly2 polyData = new Poly2();
        polyData.Closed = true;
        polyData.Points.Add(new Vector2(this.Points[0]));
        polyData.Points.Add(new Vector2(this.Points[1].x, this.Points[0].y));
        polyData.Points.Add(new Vector2(this.Points[1]));
        polyData.Points.Add(new Vector2(this.Points[0].x, this.Points[1].y));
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
