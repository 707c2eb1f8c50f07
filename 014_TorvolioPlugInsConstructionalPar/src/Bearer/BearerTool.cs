/*
 * Places a bearer element from two picked points. The constructor gets the shared wall and layout
 * properties for the bearer type, or creates them from configured defaults, and makes sure
 * materials exist. TransferPoint waits for the second point and then calls CreateWallAndInsert.
 * That method shifts the picked line according to the input mode, sets heights from the storey and
 * inserts the element, undoing a failed insert.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using System;

namespace Torvolio.PlugIns.ConstructionalParts.Bearer
{
  public class BearerTool : WallTool
  {
    /// <summary>
    /// Storey of the foil passed to the constructor; it supplies the levels used when placing
    /// bearers.
    /// </summary>
    private readonly BStory storey;

    public BStory Story
    {
      get
      {
        return storey;
      }
    }

    public BearerTool(Document doc, BFoil foil, string undoText, CyCore.Cursors.Cursor cursor, CyCore.Tools.Tool.ExclusiveMode exclusiveMode, WallTool.CursorType cursorType, WallType wallType, bool numericRefinish, bool freezeInput) : base(doc, foil, undoText, cursor, exclusiveMode, freezeInput)
    {
      // Property sets are looked up per bearer class and wall type, so tools of the same type
      // share and keep the same settings.
      wallProps = (BaseWallProperties)Application.BaseProps.FindBaseProperties(typeof(BaseBearer), (int)wallType, typeof(BaseWallProperties));
      if (wallProps == null)
      {
        wallProps = new BaseWallProperties(typeof(BaseBearer), (int)wallType, true);
        CyDialogDefaultsEventArgs wallDefaultsArgs = new CyDialogDefaultsEventArgs();
        wallDefaultsArgs.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.DefaultDialogValues, wallProps)];
        wallProps.ReadDefaults(wallDefaultsArgs);
      }
      // A bearer needs at least one material, because the property page and material selectors
      // index into this list.
      if (wallProps.Materials.Count == 0)
      {
        wallProps.CreateDefaultMaterials();
      }
      wallProps.Materials.InstantiateVisuMaterials(true);
      layoutProps = (BaseLayoutProperties)Application.BaseProps.FindBaseProperties(typeof(BaseBearer), (int)wallType, typeof(BaseLayoutProperties));
      if (layoutProps == null)
      {
        layoutProps = new BaseLayoutProperties(typeof(BaseBearer), (int)wallType, true);
        CyDialogDefaultsEventArgs layoutDefaultsArgs = new CyDialogDefaultsEventArgs();
        layoutDefaultsArgs.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.DefaultDialogValues, layoutProps)];
        layoutProps.ReadDefaults(layoutDefaultsArgs);
      }
      layoutProps.Materials.InstantiateVisuMaterials(true);
      theCursorType = cursorType;
      this.numericRefinish = numericRefinish;
      storey = AECManager.GetStoryFromFoil(doc, foil);
      this.cursor = new BearerCursor(this);
    }

    protected override void CreateWallAndInsert(Vector3 endPoint)
    {
      // Redraw is enabled again in the finally block only if this call reported that it disabled
      // it.
      bool flag = document.DisableAllViewMans(ViewManEnableToggleFlags.Redraw);
      try
      {
        Vector2 vector = new Vector2(StartPoint);
        Vector2 vector2 = new Vector2(endPoint);
        switch (mode)
        {
        case WallTool.InputMode.Left:
        {
          // The picked line is moved half the thickness along the perpendicular. For example,
          // points (0,0) to (4,0) with thickness 0.2 give an axis 0.1 to that side, so the picked
          // line lies on one face. Any other mode keeps the picked line as the axis.
          Vector2 vector3 = vector2.Subtracted(vector).Normalized().PerpendicularedRight();
          vector.AddToPoint(0.5 * wallProps.Thickness, vector3);
          vector2.AddToPoint(0.5 * wallProps.Thickness, vector3);
          break;
        }
        case WallTool.InputMode.Right:
        {
          Vector2 vector4 = vector2.Subtracted(vector).Normalized().Perpendiculared();
          vector.AddToPoint(0.5 * wallProps.Thickness, vector4);
          vector2.AddToPoint(0.5 * wallProps.Thickness, vector4);
          break;
        }
        }
        // Uses the foil of the view where input started, if there is one, and otherwise the
        // current view's foil.
        BFoil bfoil = CurrentViewMap.ActiveFoil;
        if (StartViewMap != null)
        {
          bfoil = StartViewMap.ActiveFoil;
        }
        BasePropertiesCollList basePropertiesCollList = new BasePropertiesCollList();
        basePropertiesCollList.Add(wallProps);
        basePropertiesCollList.Add(layoutProps);
        // By default the bearer sits on the storey level, rising by Height. For example, level 3.0
        // and height 0.2 give 3.0 to 3.2.
        double val = storey.Level;
        double val2 = val + WallProps.Height;
        if (WallProps.WallType == WallType.BearerBottomBoard)
        {
          // A bottom board hangs below the storey level at the start point. With level 3.0 and
          // height 0.2 it spans 2.8 to 3.0. Both end points take the lower value as their z.
          val = storey.LevelAtPos(vector, StoryLevelType.Current, false) - WallProps.Height;
          val2 = val + WallProps.Height;
        }
        BaseBearer baseBearer = new BaseBearer(document, storey, new Vector3(vector, val), new Vector3(vector2, val), val, val2, basePropertiesCollList);
        try
        {
          document.Insert(baseBearer, bfoil, undoText);
        }
        catch
        {
          // A failed insert leaves no undo entry or element behind. In sequenced mode the next
          // bearer starts from the failed end point.
          document.DocUndoManager.RemoveOneEntry();
          document.Remove(baseBearer, Document.UndoMode.NoUndo);
          if (theCursorType == WallTool.CursorType.TwoPointsSequenced)
          {
            Count = 1;
            StartPoint = endPoint;
          }
        }
      }
      catch (Exception e)
      {
        // Any other error is logged and not passed on, so the tool stays active.
        Logging.Log(this, e);
      }
      finally
      {
        if (flag)
        {
          document.EnableAllViewMans(true);
        }
      }
    }

    /// <summary>
    /// Always builds a BearerCursor; the guideLine argument is not used.
    /// </summary>
    protected override void CreateCursor(bool guideLine)
    {
      cursor = new BearerCursor(this);
    }

    protected override CyCore.Tools.Tool.Result TransferPoint(Vector3 point)
    {
      base.TransferPoint(point);
      // When Count reaches 2, both ends are known. TwoPoints starts over from zero, and
      // TwoPointsSequenced chains, reusing this point as the next start.
      if (Count == 2)
      {
        CreateWallAndInsert(point);
        if (theCursorType == WallTool.CursorType.TwoPoints)
        {
          Count = 0;
        }
        if (theCursorType == WallTool.CursorType.TwoPointsSequenced)
        {
          Count = 1;
          StartPoint = point;
        }
      }
      return CyCore.Tools.Tool.Result.None;
    }
  }
}
