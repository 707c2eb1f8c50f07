/*
 * Inserts a point object at each picked position straight away and returns Continue, so the tool
 * stays active for the next point. Its properties are the shared set registered for BasePoint, or
 * a fresh set when none is registered.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;

namespace Torvolio.PlugIns.Graphics2D
{
  public class PointTool : ToolOnePoint
  {
    private readonly Point2DProperties properties;

    public PointTool(Document doc, BFoil foil, string undoText)
      : base(doc, foil, undoText, (Cursor) null, Tool.ExclusiveMode.Normal)
    {
      this.restrictToWorkingPlane = false;
      this.properties = (Point2DProperties) Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof (BasePoint), 0);
      // When registered properties are found, they are kept and the fallback is skipped.
      if (this.properties != null)
        return;
      this.properties = new Point2DProperties(typeof (BasePoint), 0);
    }

    protected override Tool.Result TransferPoint(Torvolio.CyMath.Vector3 point)
    {
      // The base result is ignored, so every transferred point leads to an insert.
      base.TransferPoint(point);
      this.InsertPoint();
      return Tool.Result.Continue;
    }

    public override BasePropertiesCollList Properties
    {
      get
      {
        return new BasePropertiesCollList()
        {
          (BaseProperties) this.properties
        };
      }
    }

    private void InsertPoint()
    {
      this.UpdateAllViews(ViewUpdateReason.Normal);
      // Outside a 2D view, the point is created without preferring view-specific storage.
      bool PreferVS = false;
      ViewMan2D viewMan = this.startViewMap.ViewMan as ViewMan2D;
      if (viewMan != null)
        PreferVS = viewMan.PrefersViewSpecific;
      BasePoint pObjToInsert = new BasePoint(this.document, PreferVS, new Torvolio.CyMath.Vector3(this.CurrentPoint), this.properties);
      // A view-specific point goes into the start view map and any other goes onto the foil, both
      // under the tool's undo text.
      if (pObjToInsert.IsViewSpecific)
        this.document.InsertExclusively((BaseObject) pObjToInsert, this.startViewMap, this.undoText);
      else
        this.document.Insert((BaseObject) pObjToInsert, this.foil, this.undoText);
    }
  }
}
