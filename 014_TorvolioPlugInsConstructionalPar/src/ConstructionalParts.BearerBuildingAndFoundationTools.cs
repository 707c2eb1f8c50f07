/*
 * Static command handlers for the plug-in's cut-out, chimney, bearer, wall, building, story and
 * foundation commands, each taking the current view and a command GUID. Most handlers check that
 * the view is a graphic view with a document, build a tool bound to that document and its active
 * foil, and push it onto the document's tool stack, where it takes over user input. The wall
 * layout handlers instead run a wizard and then change the chosen walls directly, opening an undo
 * entry in the transfer and edit cases. The copy building and copy story handlers first show a
 * settings form, which may create a new document or switch the active view before the tool is
 * pushed. The foundation handlers first ask CanUseView and CanUseFoil, and call
 * NotifyToolUnavailable instead of pushing a tool when either refuses.
 */
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyPlugIn;
using Torvolio.PlugIns.ConstructionalParts.Building;
using Torvolio.PlugIns.ConstructionalParts.Bearer;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using System;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PlugIns.ConstructionalParts.Openings;
using Torvolio.PlugIns.ConstructionalParts.Chimney;
using Torvolio.PlugIns.ConstructionalParts.Foundation;
using Torvolio.CaltaRa.Model;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.ConstructionalParts
{
    public partial class ConstructionalParts : IPlugIn
    {
        /// <summary>
        /// Starts the cut-out tool, but only when the GUID matches the "CutOutTool" resource GUID;
        /// any other GUID leaves the tool stack unchanged.
        /// </summary>
        static void toolNewCutOut(IView v, Guid guid)
        {
            // The same guard opens most handlers below: a null view, a non-graphic view or a view
            // without a document does nothing.
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                if (guid == ResourceHelper.GetGuid("CutOutTool"))
                {
                    Tool tool = new CutOutTool(v.Document, v.ActiveFoil, Strings.strCutOut, null, Tool.ExclusiveMode.Exclusive);
                    // Pushing an Exclusive tool hands the document's input to it until it finishes
                    // or is aborted.
                    v.Document.ToolStack.Push(tool, true);
                }
            }
        }

        /// <summary>
        /// Starts the chimney tool for the "ChimneyTool" GUID and also for Guid.Empty, so a call
        /// that carries no GUID still opens it; any other GUID does nothing.
        /// </summary>
        static void toolNewChimney(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {

                if (guid == ResourceHelper.GetGuid("ChimneyTool"))
                {
                    Tool tool = new ChimneyTool(v.Document, v.ActiveFoil, Strings.strSupport, null, Tool.ExclusiveMode.Exclusive);
                    v.Document.ToolStack.Push(tool, true);
                }
                else if (guid == System.Guid.Empty)
                {
                    Tool tool = new ChimneyTool(v.Document, v.ActiveFoil, Strings.strSupport, null, Tool.ExclusiveMode.Exclusive);
                    v.Document.ToolStack.Push(tool, true);
                }
            }
        }

        /// <summary>
        /// Starts the relative chimney tool for every GUID, because the guid argument is never read
        /// here.
        /// </summary>
        static void toolNewChimneyRelative(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new ChimneyToolRelative(v.Document, v.ActiveFoil, Strings.strSupport, null, Tool.ExclusiveMode.Exclusive);
                v.Document.ToolStack.Push(tool, true);
            }
        }


        /// <summary>
        /// Picks the bearer type from the GUID: "BearerUnderBeam" gives WallType.Bearer and
        /// "BearerUpstandBeam" gives WallType.BearerUpstand, both with the TwoPointsSequenced
        /// cursor.
        /// </summary>
        static void toolNewBearer(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                if (guid == ResourceHelper.GetGuid("BearerUnderBeam"))
                {
                    Tool tool = new BearerTool(v.Document, v.ActiveFoil, Strings.strBearerUnderBeam, null, Tool.ExclusiveMode.Exclusive, WallTool.CursorType.TwoPointsSequenced, CaltaRa.Elements.WallType.Bearer, false, false);
                    v.Document.ToolStack.Push(tool, true);
                }
                else if (guid == ResourceHelper.GetGuid("BearerUpstandBeam"))
                {
                    Tool tool = new BearerTool(v.Document, v.ActiveFoil, Strings.strBearerUpstandBeam, null, Tool.ExclusiveMode.Exclusive, WallTool.CursorType.TwoPointsSequenced, CaltaRa.Elements.WallType.BearerUpstand, false, false);
                    v.Document.ToolStack.Push(tool, true);
                }
                else
                {
                    // An unknown GUID aborts every tool on the stack instead of being ignored, so
                    // any running tool ends as well.
                    v.Document.ToolStack.AbortAllTools();
                }
            }
        }

        /// <summary>
        /// Same GUID mapping and abort path as toolNewBearer; the only difference is the TwoPoints
        /// cursor type in place of TwoPointsSequenced.
        /// </summary>
        static void toolNewBearerAbsolute(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                if (guid == ResourceHelper.GetGuid("BearerUnderBeam"))
                {
                    Tool tool = new BearerTool(v.Document, v.ActiveFoil, Strings.strBearerUnderBeam, null, Tool.ExclusiveMode.Exclusive, WallTool.CursorType.TwoPoints, CaltaRa.Elements.WallType.Bearer, false, false);
                    v.Document.ToolStack.Push(tool, true);
                }
                else if (guid == ResourceHelper.GetGuid("BearerUpstandBeam"))
                {
                    Tool tool = new BearerTool(v.Document, v.ActiveFoil, Strings.strBearerUpstandBeam, null, Tool.ExclusiveMode.Exclusive, WallTool.CursorType.TwoPoints, CaltaRa.Elements.WallType.BearerUpstand, false, false);
                    v.Document.ToolStack.Push(tool, true);
                }
                else
                {
                    v.Document.ToolStack.AbortAllTools();
                }
            }
        }


        /// <summary>
        /// The five wall editing handlers from here on (extend, trim, direction, split, intersect)
        /// ignore the GUID and differ only in the tool class they push; extend alone passes an
        /// extra true flag to its constructor.
        /// </summary>
        static void toolNewExtendWall(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new ExtendWallTool(v.Document, v.ActiveFoil, Strings.strWall,true);
                v.Document.ToolStack.Push(tool,true);

                return;
            }
        }

        static void toolNewTrimWall(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new TrimWallTool(v.Document, v.ActiveFoil, Strings.strWall);
                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        static void toolNewDirectionWall(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new DirectionWallTool(v.Document, v.ActiveFoil, Strings.strWall);
                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }


        static void toolNewSplitWall(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new SplitWallTool(v.Document, v.ActiveFoil, Strings.strWall);
                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        static void toolNewIntersectWall(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new IntersectWallTool(v.Document, v.ActiveFoil, Strings.strWall);
                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        /// <summary>
        /// Applies layout properties chosen in the wizard to walls in building mode. For each
        /// layout type the wizard returns, that type's LayoutProps are copied onto every wall
        /// listed in it.
        /// </summary>
        static void newWallLayoutBuildings(IView v, Guid guid)
        {
            CyWizard wizard = new CyWizard();

            CyDialogDataList list = new CyDialogDataList();

            Wall.WallLayoutWizard.WallLayoutData new_data = new Wall.WallLayoutWizard.WallLayoutData(Wall.WallLayoutWizard.ItemListSearchOptions.Buildings);

            list.Add(new_data);

            // Walls are changed only when the wizard ends with OK; a cancelled wizard leaves the
            // document untouched.
            if (wizard.ShowDialog(Application.MDIWindow, list) == DialogResult.OK)
            {
                foreach (Wall.WallLayoutWizard.WallLayoutType type in new_data.WallLayoutTypes)
                {
                    foreach (CaltaRa.Elements.BaseWall wall in type.Walls)
                    {
                        wall.LayoutProps.CopyValuesFrom(type.LayoutProps);
                    }
                }
                // After the copy, all views repaint, and both the active foil and the document are
                // flagged as modified.
                v.Document.UpdateAllViews(ViewUpdateReason.RepaintNeeded, null);

                v.ActiveFoil.Modified = true;
                v.Document.IsModified = true;
            }
        }

        /// <summary>
        /// Moves the layout of one wall onto the walls of another layout type chosen in the
        /// transfer wizard. After OK it opens an undo entry, gathers the walls of the type at
        /// CurrentIndex, and calls TransferWallLayouts.
        /// </summary>
        static void WallLayoutTransferBuildings(IView v, Guid guid)
        {
            CyWizard wizard = new CyWizard();

            CyDialogDataList list = new CyDialogDataList();

            Wall.WallLayoutWizard.TransferWallLayoutData new_data = new Wall.WallLayoutWizard.TransferWallLayoutData(Wall.WallLayoutWizard.ItemListSearchOptions.Buildings);

            list.Add(new_data);

            if (wizard.ShowDialog(Application.MDIWindow, list) == DialogResult.OK)
            {
                Application.ActiveDocument.DocUndoManager.OpenEntry(CyCore.UndoRedo.UndoManager.UndoType.Object, Strings.strWall);

                // CurrentIndex selects the target type and SourceIndex the source type; the two
                // are separate indexes into the same WallLayoutTypes list.
                Wall.WallLayoutWizard.WallLayoutType type = new_data.WallLayoutTypes[new_data.CurrentIndex];

                BaseObjectCollList old_list = new BaseObjectCollList();

                // The target walls are copied one by one into a BaseObjectCollList, because that
                // is the list type TransferWallLayouts takes.
                for (int q = 0; q < type.Walls.Count; q++)
                {
                    CaltaRa.Elements.BaseWall wall = type.Walls[q];

                    old_list.Add(wall);
                }

                // Only the first wall of the source type is passed as the layout to copy from, so
                // the source type must contain at least one wall; the target type's AdjustmentType
                // decides how the centre lines are adjusted.
                TransferWallLayouts(new_data.WallLayoutTypes[new_data.SourceIndex].Walls[0], old_list, type.AdjustmentType);
            }
        }

        /// <summary>
        /// Rewrites the layer layout of all walls in the layout type picked in the edit wizard. It
        /// also moves each wall's centre line and openings to match the chosen adjustment, then
        /// runs the document's update and change notifications.
        /// </summary>
        static void EditWallLayoutBuildings(IView v, Guid guid)
        {
            Document doc = Application.ActiveDocument;

            CyWizard wizard = new CyWizard();

            CyDialogDataList list = new CyDialogDataList();

            Wall.WallLayoutWizard.EditWallLayoutData new_wizard_data = new Wall.WallLayoutWizard.EditWallLayoutData(Wall.WallLayoutWizard.ItemListSearchOptions.Buildings);

            list.Add(new_wizard_data);

            if (wizard.ShowDialog(Application.MDIWindow, list) == DialogResult.OK)
            {
                // One undo entry holds the changes to every wall; it is closed only after the loop
                // over the walls.
                doc.DocUndoManager.OpenEntry(CyCore.UndoRedo.UndoManager.UndoType.Object, Strings.strWall);

                // Views stop updating during the batch; the returned state is kept so
                // EnableAllViewMans can restore it at the end.
                bool views_enabled = doc.DisableAllViewMans(ViewManEnableToggleFlags.UpdateProcessLocation);

                Wall.WallLayoutWizard.WallLayoutType type = new_wizard_data.WallLayoutTypes[new_wizard_data.CurrentIndex];                
                CaltaRa.Elements.Layer.BaseLayoutProperties new_layer_props = new_wizard_data.WallLayoutTypes[new_wizard_data.CurrentIndex].LayoutProps;

                // Each wall has its own try block, so an exception on one wall does not stop the
                // remaining walls from being processed.
                for (int w = 0; w < type.Walls.Count; w++)
                {
                    CaltaRa.Elements.BaseWall wall = type.Walls[w];

                    try
                    {
                        // When a layer is locked, the offset is the sum of the widths of all
                        // layers after LockedLayerNewIndex. For example, widths 0.1, 0.2 and 0.05
                        // with a new locked index of 0 give 0.2 + 0.05 = 0.25; with no locked
                        // layer (index -1) the offset stays 0.
                        double current_layer_offset = 0;

                        if (type.LockedLayerIndex > -1)
                        {
                            for (int j = 0; j < type.LayoutProps.Layers.Count; j++)
                            {
                                CaltaRa.Elements.BaseLayer layer = type.LayoutProps.Layers[j];

                                if (j > type.LockedLayerNewIndex)
                                {
                                    current_layer_offset += layer.Width;
                                }
                            }
                        }

                        Wall.WallLayoutWizard.WallLayoutType wall_type = type;

                        CaltaRa.Elements.Wall.CenterlineAdjustmentType adjustment_type = wall_type.AdjustmentType;
                        // RelatedWallSide starts at 1 and is changed only by sides 0 and 2, and
                        // only when that side is outside and the adjustment is not Axis. Sides 1
                        // and 3 are never checked.
                        wall.Props.RelatedWallSide = 1;

                        for (int i = 0; i < 4; i++)
                        {
                            if (wall.WallSides[i].IsOutside() && adjustment_type != CaltaRa.Elements.Wall.CenterlineAdjustmentType.Axis)
                            {
                                if (i == 0)
                                {
                                    // Outside on side 0 gives 2 for an Inside adjustment and 0
                                    // otherwise. For example, side 0 outside with Inside
                                    // adjustment sets the related side to 2.
                                    wall.Props.RelatedWallSide = (adjustment_type == CaltaRa.Elements.Wall.CenterlineAdjustmentType.Inside ? 2 : 0);
                                }
                                else if (i == 2)
                                {
                                    // Outside on side 2 gives 0 for an Outside adjustment and 2
                                    // otherwise; if sides 0 and 2 are both outside, this later
                                    // assignment is the one that stays.
                                    wall.Props.RelatedWallSide = (adjustment_type == CaltaRa.Elements.Wall.CenterlineAdjustmentType.Outside ? 0 : 2);
                                }
                            }
                        }

                        // The wall is registered with the open undo entry before any of its
                        // properties below are changed.
                        doc.DocUndoManager.AddElement(wall);

                        wall.Props.CenterLineAdjustmentType = type.AdjustmentType;

                        // The new layout is copied before AdjustCenterLineAndThickness runs, so
                        // the adjustment works from the new total thickness and the locked layer
                        // offset.
                        wall.LayoutProps.CopyValuesFrom(new_layer_props);

                        wall.Props.AdjustCenterLineAndThickness(type.LayoutProps.Thickness, current_layer_offset);

                        // The offset for the openings is built from CenterLineAdjustment before
                        // that value is reset to zero below, so the openings can still be moved by
                        // the same amount.
                        Vector3 openings_offset = new Vector3(wall.Props.CenterLineAdjustment);

                        // A non-zero adjustment is applied to the centre line and then cleared, so
                        // it is not stored on the wall as a pending offset.
                        if (!wall.Props.CenterLineAdjustment.NearEqual(Vector3.zeroVector))
                        {
                            wall.CenterLine.Translate(wall.Props.CenterLineAdjustment);

                            wall.Props.CenterLineAdjustment.CopyValuesFrom(Vector3.zeroVector);
                        }

                        // Openings follow the centre line only for Inside or Outside adjustment;
                        // with Axis they keep their position.
                        if (type.AdjustmentType != CaltaRa.Elements.Wall.CenterlineAdjustmentType.Axis)
                        {
                            foreach (CaltaRa.Elements.BaseOpening opening in wall.Openings)
                            {
                                opening.Move(openings_offset, true);
                            }
                        }

                        // The changed wall is inserted into the view managers again so the views
                        // take up its new geometry.
                        doc.ViewManInsert(wall, false);
                    }
                    catch (Exception ex)
                    {

                    }
                }

                // The undo entry is closed once all walls have been processed, including any that
                // threw, so one undo step covers the whole edit.
                doc.DocUndoManager.CloseEntry();

                BaseObjectCollList list1 = new BaseObjectCollList(type.Walls.ToArray());
                // InitializeUpdate and FinalizeUpdate enclose the AppliedData events fired on each
                // wall, and that update runs under the "strAssignPropertiesUndo" label.
                BaseObjectCollList new_list = doc.InitializeUpdate(list1, CaltaRa.ResourceHelper.GetString("strAssignPropertiesUndo"), false);

                foreach (CaltaRa.Elements.BaseWall wall in type.Walls)
                {
                    CyCore.BaseObject aec_element = (CyCore.BaseObject)wall;

                    aec_element.FireAppliedData(new CyCore.AppliedDataEventArgs(aec_element.Properties, null));
                }

                doc.FinalizeUpdate(list1, new_list);

                ChangeObjectsEventArgs e = new ChangeObjectsEventArgs(doc, list1);
                // The objects-changed event covers all walls of the type, and only after it fires
                // are the views enabled again with their saved state.
                doc.FireObjectsChangedEvent(e);

                doc.EnableAllViewMans(views_enabled);
            }
        }

        /// <summary>
        /// The three extend building handlers differ only in the ChooseType passed: CurrentStory
        /// here, CurrentBuilding for "AllStories" and AllBuildings for "AllFloors". The rectangle
        /// type, the 5 and the true flag are the same in all three.
        /// </summary>
        static void toolNewExtendBuilding(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new Building.ExtendBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, 5, ToolRectangle.RectType.Rectangle, true, ExtendBuildingTool.ChooseType.CurrentStory);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        static void toolNewExtendBuildingAllStories(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new Building.ExtendBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, 5, ToolRectangle.RectType.Rectangle, true, ExtendBuildingTool.ChooseType.CurrentBuilding);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        static void toolNewExtendBuildingAllFloors(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new Building.ExtendBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, 5, ToolRectangle.RectType.Rectangle, true, ExtendBuildingTool.ChooseType.AllBuildings);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// The two rotate handlers, and likewise the two mirror handlers below, differ only in the
        /// final boolean passed to the tool: false for the first variant, true for the one ending
        /// in 2.
        /// </summary>
        static void toolNewRotateBuilding(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new RotateBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, false);

                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        static void toolNewRotateBuilding2(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new RotateBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, true);

                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        static void toolNewMirrorBuilding(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new MirrorBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, false);

                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        static void toolNewMirrorBuilding2(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new MirrorBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, true);

                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        /// <summary>
        /// Pushes the move building tool with true as its last argument; the GUID is not read.
        /// </summary>
        static void toolNewMoveBuilding(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new MoveBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, true);

                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        /// <summary>
        /// Copies the current building. A settings form is filled with the source document and the
        /// current building's name, and a cancelled form ends the command before any tool is
        /// created.
        /// </summary>
        static void toolNewCopyBuilding(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                CaltaRa.Model.BEnvironment env = CaltaRa.AECManager.GetEnvironment(v.Document);

                Building.CopyBuildingSettings form = new CopyBuildingSettings(v.Document,v);

                form.SourceDoc = v.Document;

                form.BuildingName = env.CurrentBuilding.Props.ObjectName;

                if (form.ShowDialog() != DialogResult.OK)
                {
                    return;
                }

                // When the copy goes to a new project, a new document is created and the form's
                // target view and document, and the local view, are all set to the new active
                // view.
                if (form.NewProject)
                {
                    Application.DocManager.NewDocument();

                    form.TargetView = Application.ActiveView;

                    form.TargetDoc = Application.ActiveDocument;

                    v = Application.ActiveView;
                }
                else if (Application.ActiveView != form.TargetView)
                {
                    Application.ActivateView(form.TargetView);

                    ((DocumentManager)Application.DocManager).FireActiveViewChanged(new ViewEventArgs(form.TargetView));

                    v = Application.ActiveView;

                    Form actual = v.ViewMap.ViewForm as Form;

                    if (actual != null && form.MaximizeView)
                    {
                        actual.WindowState = FormWindowState.Maximized;
                    }
                }

                // v may now belong to the target document, so the copy tool is pushed onto that
                // document's tool stack with the form that holds the chosen settings.
                Tool tool = new CopyBuildingTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, false, form);
                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        /// <summary>
        /// Pushes the move story tool with false as its last argument; the GUID is not read.
        /// </summary>
        static void toolNewMoveStory(IView v, Guid guid)
        {
            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new MoveStoryTool(v.ViewMap, v.Document, v.ActiveFoil, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, false);

                v.Document.ToolStack.Push(tool, true);

                return;
            }
        }

        /// <summary>
        /// Copies the current story of the current building, with the same new-project and
        /// target-view handling as toolNewCopyBuilding.
        /// </summary>
        static void toolNewCopyStory(IView v, Guid guid)
        {
            BEnvironment env = CaltaRa.AECManager.GetEnvironment(v.Document);

            // The null-conditional gives null when there is no current building, and the command
            // then returns before any form is shown.
            StoryProperties props = env.CurrentBuilding?.CurrentStory.Props;

            if (props == null)
            {
                return;
            }

            // The source foil is stored before the view may be switched, so the copy tool still
            // gets the foil of the original view.
            BFoil old_foil = v.ActiveFoil;

            // The form is given the level of the current story, and its StoryName starts as that
            // story's name.
            Building.CopyStorySettings form = new CopyStorySettings(v.Document,v, env.CurrentBuilding.CurrentStory.Level);

            form.StoryName = props.ObjectName;

            if (form.ShowDialog() != DialogResult.OK)
            {
                return;
            }

            if (form.NewProject)
            {
                Application.DocManager.NewDocument();

                form.TargetView = Application.ActiveView;

                form.TargetDoc = Application.ActiveDocument;

                v = Application.ActiveView;
            }
            else if (Application.ActiveView != form.TargetView)
            {
                Application.ActivateView(form.TargetView);

                ((DocumentManager)Application.DocManager).FireActiveViewChanged(new ViewEventArgs(form.TargetView));

                v = Application.ActiveView;

                Form actual = v.ViewMap.ViewForm as Form;

                if (actual != null && form.MaximizeView)
                {
                    actual.WindowState = FormWindowState.Maximized;
                }
            }

            // The graphic view and document check comes only after the view may have changed, so
            // it tests the target view rather than the view the command started from.
            if (v.IsGraphicView && v.Document != null)
            {
                Tool tool = new CopyStoryTool(form, Strings.strBuilding, null, Tool.ExclusiveMode.Exclusive, false, env.CurrentBuilding.CurrentStory, old_foil);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// Starts the rectangular foundation tool. If CanUseView or CanUseFoil refuses the view or
        /// its active foil, the user is notified and no tool is pushed.
        /// </summary>
        static void toolNewFoundationRect(IView v, Guid guid)
        {
            if(!CanUseView(v, false) || !CanUseFoil(v.ActiveFoil))
            {
                NotifyToolUnavailable();
                return;
            }

            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new FoundationToolRectangle(v.Document, v.ActiveFoil, Strings.strFoundationToolName, CaltaRa.Elements.Foundation.FoundationType.Foundation, Tool.ExclusiveMode.Exclusive);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// Starts the circle foundation tool in 2-point radius mode with its final flag set to
        /// true. The simple circle handler below uses the same arguments with false and a different
        /// label.
        /// </summary>
        static void toolNewDrippingConus(IView v, Guid guid)
        {
            if (!CanUseView(v, false) || !CanUseFoil(v.ActiveFoil))
            {
                NotifyToolUnavailable();
                return;
            }

            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new FoundationToolCircle(v.Document, v.ActiveFoil, Strings.strConus, null, Tool.ExclusiveMode.Exclusive, 2, ToolCircle.CircleType.Radius2Points, false, CaltaRa.Elements.Foundation.FoundationType.Foundation, true);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// Starts the polygon foundation tool, after the same CanUseView and CanUseFoil check as
        /// the other foundation handlers.
        /// </summary>
        static void toolNewFoundationPolygon(IView v, Guid guid)
        {
            if (!CanUseView(v, false) || !CanUseFoil(v.ActiveFoil))
            {
                NotifyToolUnavailable();
                return;
            }

            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new FoundationToolPolygon(v.Document, v.ActiveFoil, Strings.strFoundationToolName, CaltaRa.Elements.Foundation.FoundationType.Foundation, Tool.ExclusiveMode.Exclusive);

                v.Document.ToolStack.Push(tool, true);

            }
        }

        /// <summary>
        /// Starts the circle tool with a radius defined by two points, the last flag false, and the
        /// "strCircleSingular" resource label.
        /// </summary>
        static void toolNewSimpleCircle(IView v, Guid guid)
        {
            if (!CanUseView(v, false) || !CanUseFoil(v.ActiveFoil))
            {
                NotifyToolUnavailable();
                return;
            }

            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new FoundationToolCircle(v.Document, v.ActiveFoil, CyCore.ResourceHelper.GetString("strCircleSingular"), null, Tool.ExclusiveMode.Exclusive, 2, ToolCircle.CircleType.Radius2Points, false, CaltaRa.Elements.Foundation.FoundationType.Foundation, false);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// Same as toolNewSimpleCircle except that the two points define the diameter instead of
        /// the radius.
        /// </summary>
        static void toolNewCircle(IView v, Guid guid)
        {
            if (!CanUseView(v, false) || !CanUseFoil(v.ActiveFoil))
            {
                NotifyToolUnavailable();
                return;
            }

            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new FoundationToolCircle(v.Document, v.ActiveFoil, CyCore.ResourceHelper.GetString("strCircleSingular"), null, Tool.ExclusiveMode.Exclusive, 2, ToolCircle.CircleType.Diameter2Points, false, CaltaRa.Elements.Foundation.FoundationType.Foundation,false);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// The usability check runs only when a view is present; a section view then ends the
        /// command silently, with no notification.
        /// </summary>
        static void toolCurvedCircle(IView v, Guid guid)
        {
            if (v != null)
            {
                if (!CanUseView(v, false) || !CanUseFoil(v.ActiveFoil))
                {
                    NotifyToolUnavailable();
                    return;
                }
            }

            if (v != null && v.ViewMap.ViewMan is ViewManSection)
            {
                return;
            }

            if (v != null && v.IsGraphicView && v.Document != null)
            {
                // This variant asks for three points (Radius3Points) instead of two.
                Tool tool = new FoundationToolCircle(v.Document, v.ActiveFoil, CyCore.ResourceHelper.GetString("strCircleSingular"), null, Tool.ExclusiveMode.Exclusive, 3, ToolCircle.CircleType.Radius3Points, false, CaltaRa.Elements.Foundation.FoundationType.Foundation,false);

                v.Document.ToolStack.Push(tool, true);
            }
        }

        /// <summary>
        /// Builds the same FoundationToolRectangle with the same arguments as
        /// toolNewFoundationRect.
        /// </summary>
        static void toolNewFoundationStrip(IView v, Guid guid)
        {
            if (!CanUseView(v, false) || !CanUseFoil(v.ActiveFoil))
            {
                NotifyToolUnavailable();
                return;
            }

            if (v != null && v.IsGraphicView && v.Document != null)
            {
                Tool tool = new FoundationToolRectangle(v.Document, v.ActiveFoil, Strings.strFoundationToolName, CaltaRa.Elements.Foundation.FoundationType.Foundation, Tool.ExclusiveMode.Exclusive);

                v.Document.ToolStack.Push(tool, true);
            }
        }



    }
}
