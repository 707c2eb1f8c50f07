/*
 * Runs the interactive parallel-copy command for a line or polyline in a 2D view. The source
 * object comes from the constructor or later from OnDataReceived. Either path checks its type,
 * builds the CursorCopyParallel preview and creates an options control given the shared options
 * instance. When the tool finishes normally, CreateObjectsOrPreview inserts the copies into the
 * document as one undo entry, using the same distance sequence as the preview, and the tool stack
 * is popped one step.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.Configuration;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
  [tool: FactoryCreatableClass("ToolCopyParallel")]
  public class ToolCopyParallel : Tool
  {
    #region fields

    /// <summary>
    /// Compared by exact type in UpdateToolForSourceObject, so subclasses of these types are
    /// rejected.
    /// </summary>
    public static Type[] SupportedObjectTypes = new Type[]{
      typeof(BaseLine),
      typeof(BasePoly)
    };

    private BaseObject sourceObject;

    private ViewMan2D viewMan;

    /// <summary>
    /// One instance shared by the preview cursor, the options control and object creation.
    /// </summary>
    private readonly ToolCopyParallelOptions options = new ToolCopyParallelOptions();

    #endregion fields

    #region ctor

    public ToolCopyParallel(Document doc, BFoil foil, BaseObject sourceObject)
      : base(doc, foil, null, null, ExclusiveMode.None)
    {
      restrictToWorkingPlane = false;
      restrictToStartViewMap = true;

      // Options are loaded before the source object is handled, so the first preview uses the
      // configured values.
      LoadConfig();

      viewMan = startViewMap.ViewMan as ViewMan2D;
      if (viewMan == null)
      {
        throw new Torvolio.PrilaZo.BaseNotSupportedException("The parallel copy tool only supports 2D-views.");
      }

      if (sourceObject != null)
      {
        this.sourceObject = sourceObject;

        // An object that cannot be moved is dropped without error, and the tool waits for another
        // selection.
        if (!this.sourceObject.IsMutableBy(Modifications.Location))
        {
          this.sourceObject = null;
          return;
        }

        this.UpdateToolForSourceObject();
      }
    }

    #endregion ctor

    #region methods

    public override void OnActivate()
    {
      base.OnActivate();

      // The start view map is re-read on activation, so copies are computed in the view that is
      // active at that moment.
      startViewMap = Application.ActiveViewMap;
      currentViewMap = startViewMap;

      viewMan = startViewMap.ViewMan as ViewMan2D;

      // Init display
      UpdateAllViews(ViewUpdateReason.ViewSettings);
    }

    public override void OnDataReceived(Result result)
    {
      // The new source is taken from the tool's resultingObject. If that is not a BaseObject, the
      // current source stays before the base handling runs.
      BaseObject obj = resultingObject as BaseObject;
      if (obj != null)
      {
        this.sourceObject = obj;
        UpdateToolForSourceObject();
        UpdateAllViews(ViewUpdateReason.ViewSettings);
      }

      base.OnDataReceived(result);
    }

    public override Result Finish(bool aborted)
    {
      Result ret = base.Finish(aborted);

      // Objects are created only when the tool was not aborted and the base result has the same
      // kind as DataReceivedAbortCurrActionAndFinish. Any other result passes through unchanged.
      if (!aborted && ToolStack.Kind(ret) == ToolStack.Kind(Result.DataReceivedAbortCurrActionAndFinish))
      {
        // Without a source object, or with zero copies, the tool ends without creating anything.
        if (this.sourceObject == null || this.options.NumberOfCopies == 0)
        {
          return Result.DataReceivedAbortCurrActionAndFinish;
        }

        CreateObjectsOrPreview();

        // Go one step back, i.e. the last actual construction step
        document.ToolStack.Pop(Result.DataReceivedAbortCurrActionAndFinish);

        return Result.DataReceivedAbortCurrActionAndFinish;
      }

      return ret;
    }

    #region BaseTool

    protected override Result TransferPoint(Vector3 point)
    {
      currentPoint = point;
      // Clicks only record the point and keep input going; the copies are made when the tool
      // finishes.
      return MouseDownResult();
    }

    public override void SetStatusbarText()
    {
      Application.StatusbarText = ResourceHelper.GetString("strToolCopyParallel");
    }

    public override Result OnMouseEnter(Object sender, EventArgs e, IViewMapGeo viewMap)
    {
      return Result.ContinueInput;
    }

    public override Result OnMouseLeave(Object sender, EventArgs e, IViewMapGeo viewMap)
    {
      return Result.ContinueInput;
    }

    public override Result OnMouseMove(Object sender, MouseEventArgs e, IViewMapGeo viewMap)
    {
      // Mouse moves update the snapped, constrained current point, the coordinate display and the
      // status text. The preview is not recomputed here.
      UpdateCurrentFields(viewMap, e.X, e.Y);
      UpdateSnapInfo();
      if (ToolConstraintStack != null)
      {
        ToolConstraintStack.ConstrainPoint(this, ref currentPoint);
      }
      Application.SetCurrentCoordinates(currentPoint);

      SetStatusbarText();

      return Result.ContinueInput;
    }

    public override Result MouseDownResult()
    {
      return Result.ContinueInput;
    }

    #endregion BaseTool

    /// <summary>
    /// Rebuilds the preview from the current options between two view refreshes. If the cursor is
    /// not a CursorCopyParallel, only the refreshes happen.
    /// </summary>
    public void UpdateCursor()
    {
      UpdateAllViews(ViewUpdateReason.Settings);

      var copyParallelCursor = cursor as CursorCopyParallel;
      if (copyParallelCursor != null)
      {
        copyParallelCursor.Update(viewMan, options);
      }

      UpdateAllViews(ViewUpdateReason.ViewSettings);
    }

    #region private methods

    private void LoadConfig()
    {
      string categoryName = Torvolio.PrilaZo.GlobalConfig.GetCategoryName(CyConfigCategoryType.Core, this);
      CyConfigCategory category = Torvolio.PrilaZo.GlobalConfig.Categories[categoryName];
      // A missing configuration category leaves the constructor defaults, which equal the fallback
      // values used here.
      if (category != null)
      {
        options.NumberOfCopies = category.GetValue("NumberOfCopies", 1);
        options.Distance = category.GetValue("Distance", 0.2);
        options.IncreaseDistance = category.GetValue("IncreaseDistance", 0.0);
      }
    }

    private void UpdateToolForSourceObject()
    {
      Type objType = sourceObject.GetType();
      bool found = false;
      // Exact type comparison: only objects whose runtime type is BaseLine or BasePoly pass.
      foreach (Type type in SupportedObjectTypes)
      {
        if (objType == type)
        {
          found = true;
          break;
        }
      }

      if (!found)
      {
        throw new Torvolio.PrilaZo.BaseNotSupportedException("Selected object is not supported by the parallel copy tool.");
      }

      // Initialize cursor
      CursorCopyParallel newCursor = new CursorCopyParallel(this, sourceObject);
      // The preview is computed before the cursor is installed, so it shows at once.
      newCursor.Update(viewMan, options);
      cursor = newCursor;

      // The control receives the same options instance that the preview and CreateObjectsOrPreview
      // read.
      optionsControl = new ToolCopyParallelOptionsControl(this, options);
    }

    private void CreateObjectsOrPreview()
    {
      if (sourceObject == null || options.NumberOfCopies == 0)
      {
        return;
      }

      // Preview objects and highlighting are switched off during insertion. The finally block
      // re-enables them only if this call disabled them.
      bool viewsDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.ToolPreviewObjects |
                                              ViewManEnableToggleFlags.Highlighting);

      try
      {
        // One undo entry covers all copies; each insert joins it through AddToInternalEntry.
        document.DocUndoManager.OpenEntry(UndoManager.UndoType.ObjectCreation, ResourceHelper.GetString("strToolCopyParallel"));

        BaseLine line = sourceObject as BaseLine;
        if (line != null)
        {
          // Offsets are computed in view-manager coordinates and mapped back to world coordinates
          // for each new line, so distances are measured in the view's plane.
          Line2 lineGeo = new Line2(new Vector2(viewMan.WCtoViewManC(line.StartPoint)),
                                 new Vector2(viewMan.WCtoViewManC(line.EndPoint)));

          double dist = options.Distance;
          for (int k = 0; k < options.NumberOfCopies; k++)
          {
            Line2 lineGeoPara = lineGeo.CreateParallel(dist);
            BaseLine bl = new BaseLine(
                document,
                sourceObject.IsViewSpecific,
                viewMan.ViewManCtoWC(new Vector3(lineGeoPara.p1)),
                viewMan.ViewManCtoWC(new Vector3(lineGeoPara.p2)),
                line.LineProps);

            // A view-specific source yields copies bound exclusively to the start view map; other
            // copies go into the tool's foil.
            if (sourceObject.IsViewSpecific)
            {
              document.InsertExclusively(bl, startViewMap, Document.UndoMode.AddToInternalEntry);
            }
            else
            {
              document.Insert(bl, foil, Document.UndoMode.AddToInternalEntry);
            }

            // Same progression as the preview, so the created copies match what was shown.
            dist += options.Distance + (k + 1) * options.IncreaseDistance;
          }
        }

        BasePoly poly = sourceObject as BasePoly;
        if (poly != null)
        {
          Poly2 polyGeo = new Poly2(viewMan.WCtoViewManC(poly.Polygon), Util.AxisType.Z);

          double dist = options.Distance;
          for (int k = 0; k < options.NumberOfCopies; k++)
          {
            Poly2 polyGeoCopy = (Poly2)polyGeo.Clone();
            // A copy whose edges cannot be moved is skipped, but dist still advances, so later
            // copies keep their spacing.
            if (polyGeoCopy.MoveEdgesParallel(dist))
            {
              BasePoly bp = new BasePoly(
                 document,
                 sourceObject.IsViewSpecific,
                 viewMan.ViewManCtoWC(new Torvolio.CyMath.Geo3D.Poly3(polyGeoCopy)),
                 poly.Props2D);

              if (sourceObject.IsViewSpecific)
              {
                document.InsertExclusively(bp, startViewMap, Document.UndoMode.AddToInternalEntry);
              }
              else
              {
                document.Insert(bp, foil, Document.UndoMode.AddToInternalEntry);
              }
            }

            dist += options.Distance + (k + 1) * options.IncreaseDistance;
          }
        }

        // Reached only when every insertion succeeds; an exception skips it, while the finally
        // block still restores the views.
        document.DocUndoManager.CloseEntry();
      }
      finally
      {
        if (viewsDisabled)
        {
          document.EnableAllViewMans(true);
        }
      }
    }

    #endregion private methods

    #endregion methods
  }
}
