/*
 * Runs the plug-in commands that start the foundation and railing drawing tools, and handles the
 * events that carry a wall's layout over to other walls. Each command checks the view and its
 * active foil, then pushes one or more tools onto the document's tool stack. A layout transfer
 * goes from a dialog through a filter by foil, story or building to TransferWallLayouts. That
 * method copies layout, thickness and centre-line adjustment under one undo entry, then runs the
 * document update and change events. ConstructionalParts_Editing2DRep edits one wall's layout and
 * can copy its material fill styles to similar walls.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyPlugIn;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.UndoRedo;
using Torvolio.PlugIns.ConstructionalParts.Foundation;
using Torvolio.PlugIns.ConstructionalParts.Railings;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ConstructionalParts
{
  public partial class ConstructionalParts : IPlugIn
  {
    #region Commands

    #region Foundation

    private static void CmdCreateFoundation(IView view, Guid id)
    {
      // When either check fails the user is notified and no tool is pushed; this command passes
      // false to CanUseView, while both strip commands pass true.
      if (!CanUseView(view, false) || !CanUseFoil(view.ActiveFoil))
      {
        NotifyToolUnavailable();
        return;
      }

      // Tools are only built for a graphic view that has a document.
      if (view != null && view.IsGraphicView && view.Document != null)
      {
        // A polygon tool creating FoundationType.Foundation in exclusive mode, drawn on the view's
        // active foil.
        FoundationToolPolygon tool = new FoundationToolPolygon(view.Document, view.ActiveFoil, Resources.Strings.strFoundationToolName,
                                                               CaltaRa.Elements.Foundation.FoundationType.Foundation, Tool.ExclusiveMode.Exclusive);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    private static void CmdCreateStripFoundation(IView view, Guid id)
    {
      // A null view skips the availability checks and then falls through the graphic-view check
      // below, so nothing happens.
      if (view != null)
      {
        if (!CanUseView(view, true) || !CanUseFoil(view.ActiveFoil))
        {
          NotifyToolUnavailable();
          return;
        }
      }

      if (view != null && view.IsGraphicView && view.Document != null)
      {
        // Differs from CmdCreateStripFoundationSequence only in the cursor type: TwoPoints here,
        // TwoPointsSequenced there.
        FoundationToolStripes tool = new FoundationToolStripes(view.Document, view.ActiveFoil, Resources.Strings.strFoundationToolName,
                                                               null, WallTool.CursorType.TwoPoints,
                                                               Tool.ExclusiveMode.Foundation, false, false);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    private static void CmdCreateStripFoundationSequence(IView view, Guid id)
    {
      if (view != null)
      {
        if (!CanUseView(view, true) || !CanUseFoil(view.ActiveFoil))
        {
          NotifyToolUnavailable();
          return;
        }
      }

      if (view != null && view.IsGraphicView && view.Document != null)
      {
        FoundationToolStripes tool = new FoundationToolStripes(view.Document, view.ActiveFoil, Resources.Strings.strFoundationToolName,
                                                               null, WallTool.CursorType.TwoPointsSequenced, Tool.ExclusiveMode.Foundation,
                                                               false,
                                                               false);
        view.Document.ToolStack.Push(tool, true);
      }
    }

    #endregion // Foundation

    #region Railing

    private static void CmdCreateRailing(IView view, Guid id)
    {
      // Neither a dialog nor the rectangle step is requested.
      CreateRailing(view, false, false);
    }

    private static void CmdCreateRailingRect(IView view, Guid id)
    {
      // Same railing tool, followed by the plane-choosing step.
      CreateRailing(view, false, true);
    }

    private static void CreateRailing(IView view, bool useDlg, bool drawAsRectAfterPlaneChoose)
    {
      if (view == null || view.Document == null || !view.IsGraphicView)
        return;

      RailingToolPolygon tool = new RailingToolPolygon(view.Document, view.ActiveFoil, useDlg);
      // The railing tool is pushed with false; the plane tool below is pushed with true after it,
      // so it ends up above the railing tool on the stack.
      view.Document.ToolStack.Push(tool, false);

      if (drawAsRectAfterPlaneChoose)
      {
        Tool toolChoosePlane = new ToolChoosePlane3D(view.Document, view.ActiveFoil, string.Empty, true);
        view.Document.ToolStack.Push(toolChoosePlane, true);
      }
    }

    #endregion // Railing

    /// <summary>
    /// Acts only when the sender is a BaseLayoutProperties whose Parent is a BaseWall; that wall is
    /// the source of the transfer.
    /// </summary>
    private static void OnWallLayout2DRepTransfer(object sender, EventArgs e)
    {
      BaseLayoutProperties layoutProps = sender as BaseLayoutProperties;

      if (layoutProps != null && layoutProps.Parent is BaseWall parent)
      {
        TransferWallLayoutDialog dlg = new TransferWallLayoutDialog();
        dlg.Initialize(layoutProps);
        // Cancelling the dialog or choosing the None scope ends the handler without changes.
        if (dlg.ShowDialog() == DialogResult.OK &&
            dlg.Transfer2DRepOptions != ItemListSearchOptions.None)
        {
          BaseObjectCollList allItems = new BaseObjectCollList();

          // Candidates come from the chosen target type's wall list, and the source wall is always
          // skipped.
          for (int i = 0; i < dlg.TargetType.Walls.Count; i++)
          {
            BaseWall item = dlg.TargetType.Walls[i];
            if (item != parent)
            {
              // A scope value not listed here adds every remaining wall of the target type.
              switch (dlg.Transfer2DRepOptions)
              {
                case ItemListSearchOptions.CurrentFoil:
                  if (item.Foil != parent.Foil)
                    continue;
                  break;

                case ItemListSearchOptions.CurrentStory:
                  if (item.ParentStory != parent.ParentStory)
                    continue;
                  break;

                case ItemListSearchOptions.CurrentBuilding:
                  if (item.ParentStory.Building != parent.ParentStory.Building)
                    continue;
                  break;
              }

              allItems.Add(item);
            }
          }
        
          // With no matching walls the transfer is not started, so no undo entry is opened.
          if (allItems.Count > 0)
          {
            TransferWallLayouts(parent, allItems, dlg.CenterLineAdjustment);
          }
        }
      }
    }

    private static void TransferWallLayouts(BaseWall source, BaseObjectCollList walls, CenterlineAdjustmentType adjustment)
    {
      // View managers stay disabled for the whole transfer and are enabled again at the end.
      Document doc = Application.ActiveDocument;
      doc.DisableAllViewMans(ViewManEnableToggleFlags.None);
      // A single undo entry covers every changed wall and every connected wall, each once with its
      // state before the transfer, so one undo reverts the whole transfer. It must be closed before
      // InitializeUpdate runs.
      doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Modify, Resources.Strings.strWall);

      // Collects, without duplicates, every wall intersecting a changed wall, so it can be
      // re-inserted, updated and reported together with the changed walls.
      BaseObjectCollList connectedWalls = new BaseObjectCollList();
      for (int i = 0; i < walls.Count; i++)
      {
        // An exception on one wall is swallowed and the loop goes on with the next wall.
        try
        {
          BaseWall wall = (BaseWall)walls[i];
          Vector3List endPoints = new Vector3List();
          // The Contains check keeps each wall in the open undo entry only once, even when it was
          // already added as a connected wall.
          if (!doc.DocUndoManager.CurrentEntry.ObjStack.Contains(wall))
            doc.DocUndoManager.AddElement(wall);
          // The wall stays out of the top-view manager while its data changes and is inserted
          // again after the geometry moves.
          doc.ViewManRemove(wall, false, typeof(ViewManTopView));

          wall.Props.CenterLineAdjustmentType = adjustment;
          wall.LayoutProps.CopyValuesFrom(source.LayoutProps);
          // Uses 1 when there is no centre-line adjustment or the wall is not an outer wall;
          // otherwise Inside gives 2 (the inner face stays) and any other adjustment gives 0 (the
          // outer face stays).
          wall.Props.RelatedWallSide = adjustment == CenterlineAdjustmentType.None || !wall.IsOuterWall()
                                         ? 1
                                         : adjustment == CenterlineAdjustmentType.Inside ? 2 : 0;
          wall.Thickness = source.Thickness;

          // The adjustment is copied before it is reset to zero below, so openings and end points
          // can still be moved by it; for an adjustment of (0.1, 0, 0) the centre line, openings
          // and end points all shift 0.1 in x.
          Vector3 offset = new Vector3(wall.Props.CenterLineAdjustment);
          if (!wall.Props.CenterLineAdjustment.NearEqual(Vector3.zeroVector))
          {
            // Moves the adjustment into the centre line itself and leaves the stored adjustment at
            // zero.
            wall.CenterLine.Translate(wall.Props.CenterLineAdjustment);
            wall.Props.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
          }

          // Each intersecting wall found by its Guid is added to the undo entry, and its end point
          // nearer to this wall's centre line is chosen; for distances 0.02 and 3.5, p1 is chosen,
          // and on a tie p1 is also chosen.
          for (int j = 0; j < wall.intersectedWalls.Count; j++)
          {
            IntersectionWall intersection = (IntersectionWall)wall.intersectedWalls[j];
            BaseWall other = doc.FindBaseObjectByGuid(intersection.WallGuid) as BaseWall;
            if (other != null)
            {
              if (!doc.DocUndoManager.CurrentEntry.ObjStack.Contains(other))
                doc.DocUndoManager.AddElement(other);
              Line2 centerLine = new Line2(wall.CenterLine);
              double distance1 = new Vector2(other.CenterLine.p1).GetDistanceTo(centerLine);
              double distance2 = new Vector2(other.CenterLine.p2).GetDistanceTo(centerLine);
              endPoints.Add(distance1 > distance2 ? other.CenterLine.p2 : other.CenterLine.p1);
              if (!connectedWalls.Contains(other))
                connectedWalls.Add(other);
            }
          }

          // Openings follow the wall by the same offset as the centre line.
          for (int j = 0; j < wall.Openings.Count; j++)
            ((BaseObject)wall.Openings[j]).Move(offset, true);

          // The end points chosen above get the same translation as the wall.
          for (int j = 0; j < endPoints.Count; j++)
            endPoints[j].Translate(offset);

          doc.ViewManInsert(wall, false, typeof(ViewManTopView));
          // Re-inserts every connected wall gathered so far, including those from earlier walls in
          // the loop.
          for (int j = 0; j < connectedWalls.Count; j++)
            doc.ViewManInsert((BaseObject)connectedWalls[j], false, typeof(ViewManTopView));
        }
        catch (Exception)
        {
        }
      }
      doc.DocUndoManager.CloseEntry();

      // InitializeUpdate receives only the changed walls; connected walls are appended afterwards
      // to the caller's list, so AppliedData, FinalizeUpdate and the change event cover both.
      BaseObjectCollList updateList = doc.InitializeUpdate(walls, ResourceHelper.GetString("strAssignPropertiesUndo"), false);
      for (int i = 0; i < connectedWalls.Count; i++)
      {
        BaseWall connected = (BaseWall)connectedWalls[i];
        if (!walls.Contains(connected))
          walls.Add(connected);
      }

      for (int i = 0; i < walls.Count; i++)
      {
        BaseWall item = (BaseWall)walls[i];
        // Each wall, changed or connected, fires AppliedData with its own Properties.
        item.FireAppliedData(new AppliedDataEventArgs(item.Properties, null));
      }

      // Pairs with the InitializeUpdate call above, using the extended list and the list that call
      // returned.
      doc.FinalizeUpdate(walls, updateList);
      ChangeObjectsEventArgs changeArgs = new ChangeObjectsEventArgs(doc, walls);
      doc.FireObjectsChangedEvent(changeArgs);
      doc.EnableAllViewMans();
    }

    /// <summary>
    /// Edits the parent wall's layout through a dialog and can then copy material fill styles to
    /// other walls in the document.
    /// </summary>
    public static void ConstructionalParts_Editing2DRep(object sender, EventArgs e)
    {
      BaseLayoutProperties layoutProps = sender as BaseLayoutProperties;

      if (layoutProps != null && layoutProps.Parent is BaseWall parent)
      {
        Document doc = Application.ActiveDocument;
        doc.DisableAllViewMans(ViewManEnableToggleFlags.None);

        // The finally block enables the view managers again even if the dialog or the copying
        // throws.
        try
        {
          EditLayoutRepDialog dlg = new EditLayoutRepDialog();
          dlg.Initialize(layoutProps);
          if (dlg.ShowDialog() == DialogResult.OK)
          {
            // The parent is taken out of the top view while its layout is replaced by the dialog's
            // values.
            doc.ViewManRemove(parent, true, typeof(ViewManTopView));
            layoutProps.CopyValuesFrom(dlg.LayoutProps);
            doc.ViewManInsert(parent, true, typeof(ViewManTopView));
            if (dlg.Transfer2DRepOptions != ItemListSearchOptions.None)
            {
                List<BaseWall> changedList = new List<BaseWall>();
                // Candidates are all walls in the document, not a target type's list as in the
                // transfer dialog.
                List<BaseWall> allItems = doc.FindBaseObjectsByType<BaseWall>();
                for (int i = 0; i < allItems.Count; i++)
                {
                  BaseWall item = allItems[i];
                  if (item != parent)
                  {
                    // OnlySameType keeps only walls of the parent's wall type, and OnlyIdentical
                    // below keeps only walls whose layout equals the parent's.
                    if (item.Props.WallType != parent.Props.WallType && dlg.OnlySameType)
                      continue;

                    if (!WallLayoutType.WallLayoutEquals(item, parent) && dlg.OnlyIdentical)
                      continue;

                    // Only walls whose layers WallLayoutLayerSimilar accepts are changed at all.
                    if (WallLayoutType.WallLayoutLayerSimilar(item, parent, true))
                    {
                      // Tracks whether the wall is currently out of the top-view manager, so the
                      // catch re-inserts it only in that case.
                      bool removed = false;
                      try
                      {
                        switch (dlg.Transfer2DRepOptions)
                        {
                          case ItemListSearchOptions.CurrentFoil:
                            if (item.Foil != parent.Foil)
                              continue;
                            break;

                          case ItemListSearchOptions.CurrentStory:
                            if (item.ParentStory != parent.ParentStory)
                              continue;
                            break;

                          case ItemListSearchOptions.CurrentBuilding:
                            if (item.ParentStory.Building != parent.ParentStory.Building)
                              continue;
                            break;
                        }

                        // The undo entry is opened on the first matching wall only, so nothing is
                        // recorded when no wall matches; it is closed below only in that case.
                        if (changedList.Count == 0)
                          doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Modify, Resources.Strings.strWall);
                        changedList.Add(item);
                        doc.DocUndoManager.AddElement(item);

                        doc.ViewManRemove(item, true, typeof(ViewManTopView));
                        removed = true;
                        // Only fill styles are copied, index by index, and only where the dialog
                        // material has one; with 3 dialog layers and 2 materials on the wall,
                        // indices 0 and 1 are copied and 2 is skipped.
                        for (int j = 0; j < dlg.LayoutProps.Layers.Count; j++)
                        {
                          if (j < item.LayoutProps.Materials.Count)
                            if (((IMaterialInfo)dlg.LayoutProps.Materials[j])?.FillStyle != null)
                              ((IMaterialInfo)item.LayoutProps.Materials[j]).FillStyle.CopyValuesFrom(((IMaterialInfo)dlg.LayoutProps.Materials[j]).FillStyle);
                        }
                        // Cleared before the insert so that a failure in ViewManInsert itself does
                        // not lead to a second insert in the catch.
                        removed = false;
                        doc.ViewManInsert(item, true, typeof(ViewManTopView));
                      }
                      catch
                      {
                        if (removed)
                          doc.ViewManInsert(item, true, typeof(ViewManTopView));
                      }
                    }
                  }
                }

                // Changed walls fire AppliedData one by one, then a single ObjectsChanged event
                // reports them all.
                if (changedList.Count > 0)
                {
                  doc.DocUndoManager.CloseEntry();
                  BaseObjectCollList changedWalls = new BaseObjectCollList();
                  for (int i = 0; i < changedList.Count; i++)
                  {
                    changedList[i].FireAppliedData(new AppliedDataEventArgs(changedList[i].Properties, null));
                    changedWalls.Add(changedList[i]);
                  }
                  doc.FireObjectsChangedEvent(new ChangeObjectsEventArgs(doc, changedWalls));
                }
            }

          }
        }
        finally
        {
          // Runs on every path, including a cancelled dialog.
          doc.EnableAllViewMans();
        }
      }
    }

    #endregion
  }
}
