using System;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

namespace Torvolio.PlugIns.ConstructionalParts.Foundation
{


  /// <summary>
  /// Strip footings reuse the wall tool's input handling; the footing is a wall-like element whose
  /// top lies at the top of the current storey.
  /// </summary>
  public class FoundationToolStripes : WallTool
  {
    readonly BStory story;
    
    public FoundationToolStripes (Document doc,
      BFoil foil,
      string undoText,
      Cursor cursor,
      CursorType cursorType,
      Torvolio.CyCore.Tools.Tool.ExclusiveMode exclusiveMode,
      bool numericRefinish,
      bool freezeInput) :
      base(doc, foil, undoText, cursor, exclusiveMode, freezeInput)
    {
      
      // The strip properties are looked up with key 10; when none are registered, new ones are
      // created and filled from the configured defaults.
      this.wallProps = (BaseStripFoundationProperties)Application.BaseProps.FindBaseProperties(typeof(BaseStripFoundation), 10,
        typeof (BaseStripFoundationProperties));

      // create new properties if none are registered
      if (this.wallProps == null)
      {
        this.wallProps = new BaseStripFoundationProperties(typeof (BaseStripFoundation), 10, true);

        CyDialogDefaultsEventArgs e = new CyDialogDefaultsEventArgs();
        e.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.UNDEFINED, wallProps)];
        wallProps.ReadDefaults(e);
      }

  
      // Fallback materials are made only when the property set has none, so user-chosen materials
      // are kept.
      if (wallProps.Materials.Count == 0)
        wallProps.CreateDefaultMaterials();
    
      wallProps.Materials.InstantiateVisuMaterials(true);
      
      // The layout properties are looked up and, when missing, created under BaseStripFoundation.
      this.layoutProps = (BaseLayoutProperties)Application.BaseProps.FindBaseProperties(typeof(BaseStripFoundation), 10,
       typeof(BaseLayoutProperties));

      // create new properties if none are registered
      if (this.layoutProps == null)
      {
        this.layoutProps = new BaseLayoutProperties(typeof (BaseStripFoundation), 10, true);

        CyDialogDefaultsEventArgs e = new CyDialogDefaultsEventArgs();
        e.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.UNDEFINED, layoutProps)];
        layoutProps.ReadDefaults(e);
      }
      // Instantiate PerVisuMaterials
      layoutProps.Materials.InstantiateVisuMaterials(true);

      theCursorType = cursorType;
      this.numericRefinish = numericRefinish;

      // The storey is read once here; Add and the cursor use it for the footing level.
      story = AECManager.GetStoryFromFoil(doc, foil);
    
      workingPlaneOffset = this.StoryHeight;

      this.cursor = new FoundationCursor(this);
    }

    protected override void CreateWallAndInsert(Vector3 endPoint)
    {
      // View updates are switched off while the element is built and inserted, and the finally
      // block switches them back on only if this call turned them off.
      bool viewsDisabled = document.DisableAllViewMans(ViewManEnableToggleFlags.UPDATE_VIEWS);

      try
      {
        // the 2 points represent the axis of the wall, so we have to transform them to the left, right, or central
        // axis of the wall
        Vector2 pt1 = new Vector2(StartPoint);
        Vector2 pt2 = new Vector2(endPoint);
        switch (mode)
        {
          case InputMode.Left:
            // In Left mode the picked line is an edge, so both ends move half the thickness to the
            // right to reach the axis. A thickness of 0.4 gives a shift of 0.2.
            Vector2 a1 = pt2.Subtracted(pt1).Normalized().PerpendicularedRight();
            pt1.AddToPoint(0.5*wallProps.Thickness, a1);
            pt2.AddToPoint(0.5*wallProps.Thickness, a1);
            break;
          case InputMode.Right:              
            Vector2 a2 = pt2.Subtracted(pt1).Normalized().Perpendiculared();
            pt1.AddToPoint(0.5 * wallProps.Thickness, a2);
            pt2.AddToPoint(0.5 * wallProps.Thickness, a2);
            break;
        }

        // use the foil where the wall starts
        BFoil targetFoil = this.CurrentViewMap.ActiveFoil;
        // The footing goes onto the foil where the first point was picked, even if the second
        // point was picked in another view.
        if (this.StartViewMap != null)
          targetFoil = this.StartViewMap.ActiveFoil;

        BasePropertiesCollList propList = new BasePropertiesCollList();
        propList.Add(wallProps);
        propList.Add(layoutProps);
        
        // The bottom level is the storey top minus the footing height. With level 0, storey height
        // 3 and footing height 0.5, the footing spans 2.5 to 3.
        double level = story.Level + storyHeight - wallProps.Height;
        double columnTopLevel = story.Level + storyHeight;

        BaseStripFoundation wall = new BaseStripFoundation ( document,story, 
          new Vector3(pt1, level),
          new Vector3(pt2, level),
          level,
          columnTopLevel,
          propList
          );

  
        // A failed insert removes the last undo entry and the element. In sequenced mode the chain
        // restarts from this end point, so input can continue.
        try
        {
          document.Insert(wall, targetFoil, undoText);
        }
        catch (Exception insertEx)
        {
          Logging.Log(this, insertEx);
          // Something fails during insertion, so we need to undo whatever has been done
          document.DocUndoManager.RemoveOneEntry();
          document.Remove(wall, Document.UndoMode.CONTINUE_UNDO);
          if (theCursorType == CursorType.TwoPointsSequenced)
          {
            // reset the last point
            this.Count = 1;
            this.StartPoint = endPoint;
          }
        }
        return;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex);
      }
      finally
      {
        // restore states changed during the execution even in the case of exception
        if (viewsDisabled)
          document.EnableAllViewMans(true);
      }
    }
 
    protected override Result TransferPoint(Vector3 point)
    {
      // put points to top of wall even if pick point is lower
      point.z = StoryLevel + StoryHeight - wallProps.Height;

      base.TransferPoint(point);

      // After two points one footing is added. TwoPoints starts over; TwoPointsSequenced makes the
      // end point the start of the next segment.
      if (Count == 2)
      {
        CreateWallAndInsert(point);
        
        // reset ptCnt for next run to fix local coordinate origin
        if (theCursorType == CursorType.TwoPoints)
        {
          Count = 0;
        }

        if (theCursorType == CursorType.TwoPointsSequenced)
        {
          // reset the last point
          this.Count = 1;
          this.StartPoint = point;
        }
      }

      return Result.CONTINUE;
    }

    internal BStory Story
    {
      get { return story; }
    }

    internal InputMode InputMode
    {
      get { return this.mode; }
    }
  }
}
