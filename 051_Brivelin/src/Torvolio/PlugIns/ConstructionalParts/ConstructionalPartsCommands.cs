/*
 * Starts the plug-in's interactive foundation and railing tools by pushing tool objects onto the
 * active document's tool stack, and handles two requests raised by a wall's layout properties. The
 * transfer handler lets the user pick target walls in a dialog, filters them by foil, story or
 * building, and passes them to ApplyCenterlineAdjustment. That method copies the source wall's
 * adjustment type, layout values and thickness onto each target and shifts geometry by the
 * resulting centerline offset. The 2D-representation handler copies edited layer fill styles onto
 * walls that pass type, layout and layer checks. Both handlers disable the document's view
 * managers first and re-enable them at the end. They group the changes into one undo entry and
 * take each wall out of the top view while it is changed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using Torvolio.PlugIns.ConstructionalParts.Foundation;
using Torvolio.PlugIns.ConstructionalParts.Properties;
using Torvolio.PlugIns.ConstructionalParts.Railings;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.CommandLine;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base.Frames;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Panels;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyPlugIn;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Utilities.Extensions.Properties;

using System.Windows.Input;
using Torvolio.CyMath.SubDivSurface;
using Torvolio.CaltaRa.Elements.Slab;
using Torvolio.CaltaRa;
using Torvolio.PlugIns.ConstructionalParts.Slab;
using Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard;
using Torvolio.CyRoof.Elements;
using Torvolio.PlugIns.ConstructionalParts.Properties.Roof;
using Torvolio.CyGUI.Dialogs;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.PrilaZo;


namespace Torvolio.PlugIns.ConstructionalParts
{
    public partial class ConstructionalParts : Torvolio.CyPlugIn.IPlugIn 
    {
        #region foundation

        /// <summary>
        /// Starts the polygon foundation tool, creating slab-on-ground foundations in non-exclusive
        /// mode. The objectGuid parameter is not used.
        /// </summary>
        private static void StartFoundationPolygonTool(Torvolio.CyCore.IView theView, System.Guid objectGuid)
        {
            // A view or active foil that fails validation gets an error message and no tool.
            // isViewValid gets false here, while both stripe commands pass true.
            if (!isViewValid(theView, false) || !isFoilValid(theView.ActiveFoil))
            {
                showSelectCorrectFoilError();
                return;
            }

            // A view that is not graphic or has no document returns without any message.
            if (theView == null || !theView.IsGraphicView || theView.Document == null)
              return;
            
            // The tool is bound to the view's document and active foil and uses the shared
            // foundation tool name as its label.
            Tool tool = new FoundationToolPolygon(theView.Document, theView.ActiveFoil, Resources.Strings.strFoundationToolName, FoundationType.SlabGround, Tool.ExclusiveMode.NonExclusive);
            theView.Document.ToolStack.Push(tool, true);
        }

        /// <summary>
        /// Starts the strip foundation tool, where each strip is drawn from two clicked points.
        /// </summary>
        private static void StartFoundationStripesTool(Torvolio.CyCore.IView theView, System.Guid objectGuid)
        {
            // Validation runs only for a non-null view, so a null view skips the error message and
            // returns silently at the next check.
            if(theView != null)
            {
                if (!isViewValid(theView, true) || !isFoilValid(theView.ActiveFoil))
                {
                    showSelectCorrectFoilError();
                    return;
                }
            }
            if (theView == null || !theView.IsGraphicView || theView.Document == null)
                return;

            // The null argument and the two false flags are the same for both stripe commands.
            // Only the cursor type differs from the sequenced variant below.
            Tool tool = new FoundationToolStripes(theView.Document, theView.ActiveFoil, Resources.Strings.strFoundationToolName, null, Wall.WallTool.CursorType.TwoPoints, Tool.ExclusiveMode.NonExclusive, false, false);
            theView.Document.ToolStack.Push(tool, true);
        }

        /// <summary>
        /// Same as StartFoundationStripesTool except that it uses the TwoPointsSequenced cursor
        /// type.
        /// </summary>
        private static void StartFoundationStripesSequencedTool(Torvolio.CyCore.IView theView, System.Guid objectGuid)
        {
            if (theView != null)
            {
                if (!isViewValid(theView, true) || !isFoilValid(theView.ActiveFoil))
                {
                    showSelectCorrectFoilError();
                    return;
                }
            }
            if (theView == null || !theView.IsGraphicView || theView.Document == null)
                return;

            Tool tool = new FoundationToolStripes(theView.Document, theView.ActiveFoil, Resources.Strings.strFoundationToolName, null, Wall.WallTool.CursorType.TwoPointsSequenced, Tool.ExclusiveMode.NonExclusive, false, false);
            theView.Document.ToolStack.Push(tool, true);
        }

        #endregion

        #region railings

        /// <summary>
        /// Starts a railing whose contour comes from a plane the user picks in 3D.
        /// </summary>
        private static void StartRailingToolWithPlane(Torvolio.CyCore.IView theView, System.Guid objectGuid)
        {
            // Passing chooseContour as true makes PushRailingTool also push the plane chooser.
            PushRailingTool(theView, false, true);            
        }

        /// <summary>
        /// Starts a plain railing tool without the plane-picking step.
        /// </summary>
        private static void StartRailingTool(Torvolio.CyCore.IView theView, System.Guid objectGuid)
        {
            PushRailingTool(theView, false, false);
        }

        /// <summary>
        /// Unlike the foundation commands, this does no view or foil validation and shows no error
        /// message. Both callers shown pass isPolyRailing as false.
        /// </summary>
        private static void PushRailingTool(Torvolio.CyCore.IView theView, bool isPolyRailing, bool chooseContour)
        {

            // A missing view or document, or a non-graphic view, pushes nothing.
            if (theView == null || theView.Document == null || !theView.IsGraphicView)
                return;
            RailingToolPolygon railingToolPolygon = new RailingToolPolygon(theView.Document, theView.ActiveFoil, isPolyRailing);
            // The railing tool is pushed with false, while the plane chooser and every foundation
            // tool are pushed with true.
            theView.Document.ToolStack.Push(railingToolPolygon, false);

            // The plane chooser is pushed after the railing tool, so it sits above it on the tool
            // stack.
            if(chooseContour == true)
            {
                // The plane tool gets an empty label and the same document and foil as the railing
                // tool.
                Tool tool = new ToolChoosePlane3D(theView.Document, theView.ActiveFoil, string.Empty, true);
                theView.Document.ToolStack.Push(tool, true);
            }
        }

        #endregion

        /// <summary>
        /// Event handler that transfers the sending wall's centerline adjustment and layout to
        /// other walls of a chosen type. It does nothing unless the sender is a
        /// BaseLayoutProperties whose Parent is a BaseWall.
        /// </summary>
        private static void OnTransferWallLayoutRequested(object sender, System.EventArgs e)
        {
            BaseLayoutProperties layoutProperties = sender as BaseLayoutProperties;
            if(layoutProperties != null)
            {
                BaseWall wall = layoutProperties.Parent as BaseWall;
                if (wall != null)
                {
                    TransferWallLayoutDialog transferWallDialog = new TransferWallLayoutDialog();
                    // The dialog is filled from the source layout properties before it is shown. A
                    // result other than OK ends the handler with no change.
                    transferWallDialog.Initialize(layoutProperties);
                    if (transferWallDialog.ShowDialog() == DialogResult.OK)
                    {
                        // A scope of None means nothing is transferred, even after OK.
                        ItemListSearchOptions transferPartsOptions = transferWallDialog.Transfer2DRepOptions;
                        if (transferPartsOptions != ItemListSearchOptions.None)
                        {
                            BaseObjectCollList updateList = new BaseObjectCollList();

                            // The candidates are the walls of the type picked in the dialog, not
                            // every wall in the document.
                            for (int i = 0; i < transferWallDialog.TargetType.Walls.Count; ++i)
                            {
                                BaseWall tmpWall = transferWallDialog.TargetType.Walls[i];
                                // The source wall is skipped so it is never adjusted against
                                // itself.
                                if (tmpWall != wall)
                                {
                                    // Inside this switch, continue moves on to the next wall of
                                    // the for loop. Scope values not listed here add the wall
                                    // without any location check.
                                    switch (transferPartsOptions)
                                    {
                                        case ItemListSearchOptions.CurrentFoil:
                                            if (tmpWall.Foil != wall.Foil)
                                                continue;
                                            break;
                                        // Walls are compared by their parent story object, so
                                        // walls on another story of the same building are skipped.
                                        case ItemListSearchOptions.CurrentStory:
                                            if (tmpWall.ParentStory != wall.ParentStory)
                                                continue;
                                            break;
                                        // This compares buildings through ParentStory, so it
                                        // expects both walls to have a parent story.
                                        case ItemListSearchOptions.CurrentBuilding:
                                            if (tmpWall.ParentStory.Building != wall.ParentStory.Building)
                                                continue;
                                            break;
                                    }

                                    updateList.Add(tmpWall);
                                }
                            }

                            // An empty target list skips the update entirely, so no undo entry is
                            // opened.
                            if (updateList.Count > 0)
                                ApplyCenterlineAdjustment(wall, updateList, transferWallDialog.CenterLineAdjustment);
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Applies the source wall's adjustment type, layout values and thickness to every wall in
        /// updateList, then moves the changed geometry by the resulting offset. All edits share one
        /// undo entry, and the document update events are fired once for the whole batch. It works
        /// on the application's active document, not on a document taken from the wall.
        /// </summary>
        private static void ApplyCenterlineAdjustment(BaseWall wall, BaseObjectCollList updateList, CyAEC.Elements.Wall.CenterlineAdjustmentType changedAdjustmentType)
        {
            Document doc = CyCore.Application.ActiveDocument;

            // View updates stay off until EnableAllViewMans at the end, so the views are not
            // refreshed after each wall.
            doc.DisableAllViewMans(ViewManEnableToggleFlags.Update);
            doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Standard, Resources.Strings.strWall);

            // Collects each distinct wall that meets any updated wall, across all iterations, so
            // that it can be refreshed and included in the final update.
            BaseObjectCollList intersectedWalls = new BaseObjectCollList();

            for (int i = 0; i < updateList.Count; i++)
            {
                // Tracks whether the wall is currently out of the top view, so the catch block can
                // put it back.
                bool removedFromTopView = false;
                try
                {
                    BaseWall selectedWall = updateList[i] as BaseWall;

                    Vector3List oldPoints = new Vector3List();

                    // The wall is registered with the undo entry before any property changes.
                    doc.DocUndoManager.AddElement(selectedWall);
                    doc.ViewManRemove(selectedWall, false, typeof(ViewManTopView));
                    removedFromTopView = true;

                    // The adjustment type is set before layout, side and thickness are copied. The
                    // offset is read from Props only after all of these.
                    selectedWall.Props.CenterLineAdjustmentType = changedAdjustmentType;

                    selectedWall.LayoutProps.CopyValuesFrom(wall.LayoutProps);

                    var xxx = changedAdjustmentType;
                    // Walls that are not outer walls always get Both. For an outer wall,
                    // LeftAligned gives Right, RightAligned gives Left, and any other type gives
                    // Both.
                    selectedWall.Props.RelatedWallSide = !selectedWall.IsOuterWall() ? RelatedWallSideType.Both :
                                                         xxx == CenterlineAdjustmentType.LeftAligned ? RelatedWallSideType.Right :
                                                         xxx == CenterlineAdjustmentType.RightAligned ? RelatedWallSideType.Left :
                                                         RelatedWallSideType.Both;

                    selectedWall.Thickness = wall.Thickness;

                    // The pending offset is copied before the stored adjustment is reset to zero
                    // below. This lets openings and the collected endpoints move by the same
                    // amount afterwards.
                    Vector3 adjustmentMove = new Vector3(selectedWall.Props.CenterLineAdjustment);

                    // A zero offset leaves the centerline alone. A non-zero offset, for example
                    // (0.1, 0, 0), shifts the centerline by 0.1 along x and clears the stored
                    // adjustment, so it cannot be applied a second time.
                    if (!selectedWall.Props.CenterLineAdjustment.NearEqual(Vector3.zeroVector))
                    {
                        selectedWall.CenterLine.Translate(selectedWall.Props.CenterLineAdjustment);
                        selectedWall.Props.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
                    }

                    // Each intersection entry is resolved to a wall through its GUID. Entries
                    // whose wall is not found are skipped.
                    for (int j = 0; j < selectedWall.intersectedWalls.Count; j++)
                    {
                        CyAEC.Elements.Wall.IntersectionWall intWall = (CyAEC.Elements.Wall.IntersectionWall)selectedWall.intersectedWalls[j];
                        BaseWall intersectedWall = doc.FindBaseObjectByGuid(intWall.WallGuid) as BaseWall;

                        if (intersectedWall != null)
                        {
                            doc.DocUndoManager.AddElement(intersectedWall);

                            // Both endpoints of the intersecting wall are measured against the
                            // updated wall's centerline in 2D. The closer endpoint is collected,
                            // and a tie picks p1.
                            Line2 centerLine2D = new Line2(selectedWall.CenterLine);
                            double dist = new Vector2(intersectedWall.CenterLine.p1).GetDistanceTo(centerLine2D);
                            double dist2 = new Vector2(intersectedWall.CenterLine.p2).GetDistanceTo(centerLine2D);
                            oldPoints.Add(dist > dist2 ? intersectedWall.CenterLine.p2 : intersectedWall.CenterLine.p1);

                            // The Contains check keeps a wall that meets several updated walls
                            // from being listed twice.
                            if (!intersectedWalls.Contains(intersectedWall))
                            {
                                intersectedWalls.Add(intersectedWall);
                            }
                        }
                    }
                    // Openings are moved by the same offset as the centerline.
                    for (int j = 0; j < selectedWall.Openings.Count; j++)
                        selectedWall.Openings[j].Move(adjustmentMove, true);

                    // The endpoints collected above are translated by the offset.
                    for (int j = 0; j < oldPoints.Count; j++)
                        oldPoints[j].Translate(adjustmentMove);

                    doc.ViewManInsert(selectedWall, false, typeof(ViewManTopView));
                    removedFromTopView = false;

                    // Every intersected wall gathered so far, including those from earlier
                    // iterations, is reinserted into the top view.
                    for (int j = 0; j < intersectedWalls.Count; j++)
                        doc.ViewManInsert((BaseWall)intersectedWalls[j], false, typeof(ViewManTopView));
                }
                catch (Exception ex)
                {
                    // After a failure, a wall that was taken out of the top view is put back. The
                    // error is logged and the loop goes on with the next wall.
                    if (removedFromTopView)
                        doc.ViewManInsert((BaseWall)updateList[i], false, typeof(ViewManTopView));
                    Logging.Log(null, "ApplyCenterlineAdjustment", ex);
                }
            }

            // The undo entry is closed once, after all walls, including those whose update failed.
            doc.DocUndoManager.CloseEntry();

            // InitializeUpdate gets only the directly updated walls. Its result is handed back to
            // FinalizeUpdate.
            BaseObjectCollList originalList = doc.InitializeUpdate(updateList, ResourceHelper.GetString("strAssignPropertiesUndo"), false);

            // Intersected walls are appended after InitializeUpdate, so they also receive the
            // AppliedData events and the objects-changed notification.
            for (int i = 0; i < intersectedWalls.Count; i++)
            {
                BaseWall childWall = (BaseWall)intersectedWalls[i];
                if (!updateList.Contains(childWall))
                    updateList.Add(childWall);
            }

            for(int i=0; i<updateList.Count; ++i)
            {
                var e = (BaseWall)updateList[i];
                // Every wall in the list, directly updated or intersecting, fires AppliedData with
                // its own properties.
                e.FireAppliedData(new AppliedDataEventArgs(e.Properties, null));
            }

            doc.FinalizeUpdate(updateList, originalList);

            ChangeObjectsEventArgs evt = new ChangeObjectsEventArgs(doc, updateList);

            doc.FireObjectsChangedEvent(evt);

            // Re-enables the view managers that were disabled at the start.
            doc.EnableAllViewMans(true);
        }


        /// <summary>
        /// Event handler that lets the user edit a wall's 2D layout representation in a dialog and
        /// optionally copy its layer fill styles to other walls. The view managers are disabled
        /// before the dialog opens and re-enabled at the end, even when the dialog is cancelled.
        /// </summary>
        public static void ConstructionalParts_Editing2DRep(object sender, System.EventArgs e)
        {
            BaseLayoutProperties layoutProperties = sender as BaseLayoutProperties;
            if (layoutProperties != null)
            {
                BaseWall wall = layoutProperties.Parent as BaseWall;
                if (wall != null)
                {
                    CyCore.Document doc = CyCore.Application.ActiveDocument;

                    doc.DisableAllViewMans(CyCore.ViewManEnableToggleFlags.Update);

                    EditLayoutRepDialog editLayoutRepDialog = new EditLayoutRepDialog();
                    editLayoutRepDialog.Initialize(layoutProperties);
                    if (editLayoutRepDialog.ShowDialog() == DialogResult.OK)
                    {
                        // The wall is removed from the top view while its layout values are
                        // replaced, then inserted again.
                        doc.ViewManRemove(wall, true, typeof(ViewManTopView));
                        layoutProperties.CopyValuesFrom(editLayoutRepDialog.LayoutProps);
                        doc.ViewManInsert(wall, true, typeof(ViewManTopView));

                        ItemListSearchOptions transfer2DOptions = editLayoutRepDialog.Transfer2DRepOptions;
                        // A scope of None means only the edited wall changes.
                        if (transfer2DOptions != ItemListSearchOptions.None)
                        {
                            List<BaseWall> updateList = new List<BaseWall>();

                            // Unlike the transfer handler, candidates come from all walls of the
                            // document.
                            List<BaseWall> walls = doc.FindBaseObjectsByType<BaseWall>(false, null, true);
                            for (int i = 0; i < walls.Count; i++)
                            {
                                BaseWall tmpWall = walls[i];
                                if (tmpWall != wall)
                                {
                                    // When OnlySameType is off, walls of any type pass this check.
                                    if (tmpWall.Props.WallType == wall.Props.WallType || !editLayoutRepDialog.OnlySameType)
                                    { //WallType equal
                                        // When OnlyIdentical is off, the layout does not need to
                                        // be equal.
                                        if (WallLayoutType.WallLayoutEquals(tmpWall, wall) || !editLayoutRepDialog.OnlyIdentical)
                                        { //Walllayout correct
                                            // The layer similarity check applies whatever the
                                            // dialog options are.
                                            if (WallLayoutType.WallLayoutLayerSimilar(tmpWall, wall, true))
                                            { //Layersimilar
                                                bool removed = false;
                                                try
                                                {
                                                    // A continue inside this switch skips the wall
                                                    // before it is registered or removed from the view.
                                                    switch (transfer2DOptions)
                                                    {
                                                        case ItemListSearchOptions.CurrentFoil:
                                                            if (tmpWall.Foil != wall.Foil)
                                                                continue;
                                                            break;
                                                        case ItemListSearchOptions.CurrentStory:
                                                            if (tmpWall.ParentStory != wall.ParentStory)
                                                                continue;
                                                            break;
                                                        case ItemListSearchOptions.CurrentBuilding:
                                                            if (tmpWall.ParentStory.Building != wall.ParentStory.Building)
                                                                continue;
                                                            break;
                                                    }

                                                    // The undo entry is opened only for the first
                                                    // matching wall, so nothing is opened when no wall
                                                    // qualifies. The entry is closed only when
                                                    // updateList is not empty.
                                                    if (updateList.Count == 0)
                                                        doc.DocUndoManager.OpenEntry(UndoManager.UndoType.Standard, Resources.Strings.strWall);
                                                    updateList.Add(tmpWall);
                                                    // A wall is added to updateList and registered for
                                                    // undo before its change is attempted. It stays in
                                                    // both even if the copy below fails.
                                                    doc.DocUndoManager.AddElement(tmpWall);

                                                    doc.ViewManRemove(tmpWall, true, typeof(ViewManTopView));
                                                    removed = true;

                                                    // Loops over the dialog's layers but copies only
                                                    // indices that exist in both material lists. For
                                                    // example, with 3 dialog layers and a target with 2
                                                    // materials, indices 0 and 1 are copied and index 2
                                                    // is skipped.
                                                    for (int j = 0; j < editLayoutRepDialog.LayoutProps.Layers.Count; j++) //highLoop
                                                    {
                                                        if (j < tmpWall.LayoutProps.Materials.Count && j < editLayoutRepDialog.LayoutProps.Materials.Count)
                                                        { //jumps over different thicknessed layers
                                                            if (editLayoutRepDialog.LayoutProps.Materials[j]?.FillStyle != null && tmpWall.LayoutProps.Materials[j]?.FillStyle != null) //Übernahme nur wenn nicht NULL (Übernahme hätte im Grundriss sonst keine FillPattern & Layerdicken mehr!!!)
                                                                tmpWall.LayoutProps.Materials[j].FillStyle.CopyValuesFrom(editLayoutRepDialog.LayoutProps.Materials[j].FillStyle);
                                                        }
                                                    }

                                                    // The flag is cleared before reinsertion, so a
                                                    // failure inside ViewManInsert does not trigger a
                                                    // second insert in the catch block.
                                                    removed = false;
                                                    doc.ViewManInsert(tmpWall, true, typeof(ViewManTopView));
                                                }
                                                catch (Exception ex)
                                                {
                                                    // A failed wall is put back into the top view. The
                                                    // exception is swallowed without logging.
                                                    if (removed)
                                                        doc.ViewManInsert(tmpWall, true, typeof(ViewManTopView));
                                                }
                                            }
                                        }
                                    }
                                }
                            }

                            if (updateList.Count > 0)
                            {
                                // Only AppliedData and one objects-changed event are fired here.
                                // There is no InitializeUpdate and FinalizeUpdate pair as in
                                // ApplyCenterlineAdjustment.
                                doc.DocUndoManager.CloseEntry();
                                BaseObjectCollList changedWalls = new BaseObjectCollList();
                                for (int i = 0; i < updateList.Count; i++)
                                {
                                    updateList[i].FireAppliedData(new AppliedDataEventArgs(updateList[i].Properties, null));
                                    changedWalls.Add(updateList[i]);
                                }
                                doc.FireObjectsChangedEvent(new ChangeObjectsEventArgs(doc, changedWalls));
                            }
                        }
                    }
                    // Runs whatever the dialog result was, undoing the disable done before the
                    // dialog opened.
                    doc.EnableAllViewMans(true);
                }
            }
        }
    }
}
