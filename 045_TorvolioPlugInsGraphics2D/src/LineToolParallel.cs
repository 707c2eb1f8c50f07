/*
 * Draws a line offset by a set distance from the two points the user picks. Clicks go through
 * TransferPoint, which calls InsertParallelLine once the base reports the pick done. Between the
 * clicks, ModifyCursorOnReplace keeps parallelLine in view coordinates, matched to the start point
 * and the cursor. InsertParallelLine maps that stored line back to world coordinates, so the line
 * inserted is the last preview computed. The offset is read from the tool's config category and
 * can be changed through Distance.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using System.Windows.Forms;

namespace Torvolio.PlugIns.Graphics2D
{
  public class LineToolParallel : ToolTwoPoints
  {
    /// <summary>
    /// Shared line properties registered for BaseLine, or a fresh set when none is registered;
    /// InsertParallelLine passes them to each line it creates.
    /// </summary>
    private readonly Line2DProperties properties;
    private const double DefaultDistance = 0.25;
    private double distance = 0.25;
    /// <summary>
    /// Preview line in view-manager coordinates. InsertParallelLine inserts it as it stands, so
    /// ModifyCursorOnReplace must have refreshed it before the pick completes.
    /// </summary>
    private Line2 parallelLine = new Line2();

    public LineToolParallel(Document doc, BFoil foil)
      : base(doc, foil, ResourceHelper.GetString("strLine"), (Torvolio.CyCore.Cursors.Cursor) null, Tool.ExclusiveMode.Normal, false)
    {
      this.restrictToWorkingPlane = false;
      this.properties = (Line2DProperties) Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof (BaseLine), 0);
      if (this.properties == null)
        this.properties = new Line2DProperties(typeof (BaseLine), 0);
      string categoryName = GlobalConfig.GetCategoryName(CyConfigCategoryType.TorvolioTool, (object) this);
      CyConfigCategory category = GlobalConfig.Categories[categoryName];
      // Without a config category the field's initial 0.25 stays; with one, a missing Distance
      // entry also gives 0.25.
      if (category != null)
        this.distance = category.GetValue<double>("Distance", 0.25);
      this.cursor = (Torvolio.CyCore.Cursors.Cursor) new CursorParallel((Tool) this);
    }

    protected override Tool.Result TransferPoint(Torvolio.CyMath.Vector3 point)
    {
      // On Done the line is inserted and count is reset, so the next click starts a new line.
      if (ToolStack.Kind(base.TransferPoint(point)) == Tool.Result.Done)
      {
        this.InsertParallelLine();
        this.count = 0;
      }
      else if (this.count == 1 && this.optionsControl == null)
        this.optionsControl = (ToolOptionsControl) new DistanceOptionsControl((Tool) this);
      // Whatever the base returned, Continue keeps the tool active. When the pick is not done, the
      // distance options control is created once count reaches 1 and is then kept.
      return Tool.Result.Continue;
    }

    public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
    {
      if (viewMap != this.currentViewMap)
        return;
      ViewMan2D viewMan = viewMap.ViewMan as ViewMan2D;
      // A preview is drawn only in the current 2D view while exactly one point is placed.
      if (viewMan == null || this.count != 1 || this.startPoint == (Torvolio.CyMath.Vector3) null)
        return;
      Torvolio.CyMath.Vector2 p1 = new Torvolio.CyMath.Vector2(viewMan.WCtoViewManC(this.startPoint));
      Torvolio.CyMath.Vector2 p2 = new Torvolio.CyMath.Vector2(viewMan.WCtoViewManC(this.currentPoint));
      Line2 line = new Line2(p1, p2);
      // Two coincident points give no direction to offset, so the preview is the zero-length line
      // itself. For example, with the start point and the cursor both at (3,4), parallelLine stays
      // (3,4)-(3,4).
      if (line.p1.NearEqual(line.p2))
        this.parallelLine.CopyValuesFrom(line);
      else
        this.parallelLine = line.CreateParallel(this.distance);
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

    public double Distance
    {
      get
      {
        return this.distance;
      }
      set
      {
        // A near-equal value is ignored and triggers no redraw; any other value refreshes the
        // views so the preview shows the new offset.
        if (Torvolio.CyMath.Util.NearEqual(this.distance, value))
          return;
        this.distance = value;
        this.UpdateAllViews(ViewUpdateReason.UpdateMisc);
      }
    }

    public Line2 ParallelLine
    {
      get
      {
        return this.parallelLine;
      }
    }

    private void InsertParallelLine()
    {
      this.UpdateAllViews(ViewUpdateReason.Normal);
      ViewMan2D viewMan = this.startViewMap.ViewMan as ViewMan2D;
      if (viewMan == null)
        return;
      // The preview lives in the start view's coordinates, so it is mapped back to world
      // coordinates before the BaseLine is built.
      Line3 line3 = viewMan.ViewManCtoWC(new Line3(this.parallelLine));
      BaseLine pObjToInsert = new BaseLine(this.document, viewMan.PrefersViewSpecific, line3.p1, line3.p2, this.properties);
      // A view-specific line is inserted into the start view map, any other onto the tool's foil,
      // both under the tool's undo text.
      if (pObjToInsert.IsViewSpecific)
        this.document.InsertExclusively((BaseObject) pObjToInsert, this.startViewMap, this.undoText);
      else
        this.document.Insert((BaseObject) pObjToInsert, this.foil, this.undoText);
    }
  }
}
