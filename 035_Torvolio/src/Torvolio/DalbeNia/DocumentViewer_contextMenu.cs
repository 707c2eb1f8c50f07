/*
 * Context-menu handlers for the document tree. Each reads the Tag of the clicked UltraTreeNode, or
 * of its parent, to find a Document, building, story, foil shell, view category, view or
 * apartment, and changes that model object. Most of them then call RefreshDocumentNode so the tree
 * shows the new state. Where a dialog is shown, Cancel returns before the model is changed. The
 * move handlers shift a tree node and the matching model list entry by the same index. They
 * therefore depend on sibling order in the tree matching the order of the model list.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.DalbeNia.ApartmentViews;
using Torvolio.DalbeNia.Resources;
using Torvolio.DalbeNia.ViewCategories;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Infragistics.Shared;
using Infragistics.Win.UltraWinTree;
using System.CodeDom.Compiler;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Strings = Torvolio.DalbeNia.Resources.Strings;

namespace Torvolio.DalbeNia
{
    public partial class DocumentViewer : System.Windows.Forms.UserControl, System.ComponentModel.ISupportInitialize
    {
        /// <summary>
        /// Makes a new building from the environment's current building and lets the user edit its
        /// properties. On OK it inserts the building together with one default story. Nothing
        /// happens unless the node's Tag is a Document that has an environment and a current
        /// building.
        /// </summary>
        private void AddNewBuilding(global::Infragistics.Win.UltraWinTree.UltraTreeNode node)
        {
            if (((global::Infragistics.Shared.SubObjectBase)(node)).Tag is global::Torvolio.CyCore.Document)
            {
                global::Torvolio.CyCore.Document document = ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                    global::Torvolio.CyCore.Document;
                global::Torvolio.CaltaRa.Model.BEnvironment environment = global::Torvolio.CaltaRa.AECManager.GetEnvironment(document);
                if (environment == null)
                {
                    return;
                }
                // The current building is the template for the new building's properties. Without
                // one, no building can be seeded, so the method stops.
                global::Torvolio.CaltaRa.Model.BBuilding currentBuilding = environment.CurrentBuilding;
                if (currentBuilding == null)
                {
                    return;
                }
                global::Torvolio.CaltaRa.Model.BBuilding building = new global::Torvolio.CaltaRa.Model.BBuilding(document, (global::Torvolio.CaltaRa.Model.IAECModelNode)
                    environment);
                global::Torvolio.CyCore.Collections.BasePropertiesCollList propertiesList = new
                    global::Torvolio.CyCore.Collections.BasePropertiesCollList();
                // The new building's own ObjectName is saved before CopyValuesFrom and written
                // back afterwards. This keeps the copy from the current building from giving the
                // new building that building's name. Parent is pointed at the document, not left
                // as copied.
                string buildingName = (building.Props).ObjectName;
                (building.Props).CopyValuesFrom((CyDialogData) currentBuilding.Props);
                (building.Props).Parent = document;
                (building.Props).ObjectName = buildingName;
                propertiesList.Add((building.Props));
                // The dialog edits building.Props in place through propertiesList, so the values
                // confirmed with OK are the ones the building is inserted with.
                global::Torvolio.CyGUI.Base.CyListDialog dialog = new global::Torvolio.CyGUI.Base.CyListDialog(DialogCreateFlags.ResetToDefaults| DialogCreateFlags.Preview)
                {
                    CustomizedDialogTitle = ResourceHelper.GetString("strNewBuilding")
                };
                (dialog).DataEventHandling = PageEventHandlingType.Page | PageEventHandlingType.Dialog;
                (dialog).DefaultsEventHandling = PageEventHandlingType.Shared;
                // On Cancel the building object was created but is never inserted or added to the
                // environment.
                if ((dialog).ShowDialog((tree), (IList)propertiesList) == DialogResult.OK)
                {
                    document.Insert((building), (environment).Foil, Torvolio.CaltaRa.ResourceHelper.GetString("strDefaultBuildingName"));
                    // Every new building gets one first story placed at the building's BaseLevel.
                    // The story is inserted with NoUndo, so only the building insert above is
                    // given an undo entry name.
                    global::Torvolio.CaltaRa.Model.StoryProperties storyProps = new global::Torvolio.CaltaRa.Model.StoryProperties
                        ();
                    (storyProps).ObjectName = ResourceHelper.GetString("strDefaultStoryName");
                    global::Torvolio.CaltaRa.Model.BStory story = new global::Torvolio.CaltaRa.Model.BStory(document,
                        (global::Torvolio.CaltaRa.Model.IAECModelNode) building, storyProps, building.Props.BaseLevel, true);
                    document.Insert((story), (environment).Foil, Document.UndoMode.NoUndo);
                    // The building is registered with the environment and the story with the
                    // building before the active foil is switched. CurrentStory is read only after
                    // AddStory has run.
                    environment.AddBuilding(building);
                    building.AddStory(story);
                    global::Torvolio.CyCore.Application.ActiveView.ViewMap.ActiveFoil = building.CurrentStory.CurrentFoil;
                    RefreshDocumentNode(document);
                }
            }
        }
        /// <summary>
        /// Swaps a building node with its neighbour under the document node and makes the same swap
        /// in environment.Buildings. The tree index is used directly as the Buildings index. For
        /// example, with nodes [B0, B1, B2], moving B2 up gives [B0, B2, B1] in both lists.
        /// </summary>
        private void MoveBuilding(global::Infragistics.Win.UltraWinTree.UltraTreeNode node, bool up)
        {
            global::Infragistics.Win.UltraWinTree.UltraTreeNode parentNode = node.Parent;
            // The null-conditional covers a node with no parent. Only children of a Document node
            // are handled.
            if (((global::Infragistics.Shared.SubObjectBase)(parentNode))?.Tag is global::Torvolio.CyCore.Document)
            {
                global::Torvolio.CaltaRa.Model.BEnvironment environment = global::Torvolio.CaltaRa.AECManager.GetEnvironment
                    ((global::Torvolio.CyCore.Document) ((global::Infragistics.Shared.SubObjectBase)(parentNode)).Tag);
                if (environment == null)
                {
                    return;
                }
                if (up)
                {
                    int index = parentNode.Nodes.IndexOf((node));
                    // The neighbour must itself be a building, so a building never moves past
                    // sibling nodes of another kind. At the first position the request is ignored.
                    if (index > 0 && ((global::Infragistics.Shared.SubObjectBase)(parentNode.Nodes[index - 1])).Tag as
                        global::Torvolio.CaltaRa.Model.BBuilding != null)
                    {
                        parentNode.Nodes.RemoveAt(index);
                        parentNode.Nodes.Insert(index - 1, (node));
                        // The moved node is selected and made active so that the selection follows
                        // it.
                        parentNode.Nodes[index - 1].Selected = true;
                        tree.ActiveNode = parentNode.Nodes[index - 1];
                        environment.Buildings.RemoveAt(index);
                        environment.Buildings.Insert(index - 1, ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                            global::Torvolio.CaltaRa.Model.BBuilding);
                    }
                }
                else
                {
                    int index = parentNode.Nodes.IndexOf((node));
                    if (index < parentNode.Nodes.Count - 1 && ((global::Infragistics.Shared.SubObjectBase)(parentNode.Nodes[index +
                        1])).Tag as global::Torvolio.CaltaRa.Model.BBuilding != null)
                    {
                        parentNode.Nodes.RemoveAt(index);
                        parentNode.Nodes.Insert(index + 1, (node));
                        parentNode.Nodes[index + 1].Selected = true;
                        tree.ActiveNode = parentNode.Nodes[index + 1];
                        environment.Buildings.RemoveAt(index);
                        environment.Buildings.Insert(index + 1, ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                            global::Torvolio.CaltaRa.Model.BBuilding);
                    }
                }
                // Toolbars are refreshed whenever an environment exists, even if no swap took
                // place.
                UpdateToolbarsForSelection();
            }
        }
        /// <summary>
        /// Sorts environment.Buildings by CompareTo, or in reverse for descending, then rebuilds
        /// the document node. Afterwards it reselects the building the menu was opened on.
        /// </summary>
        private void SortBuildings(global::Infragistics.Win.UltraWinTree.UltraTreeNode node, bool ascending)
        {
            global::Infragistics.Win.UltraWinTree.UltraTreeNode parentNode = node.Parent;
            // The key is read before RefreshDocumentNode so that the same building's node can be
            // found again by key afterwards, rather than through the old node reference.
            string nodeKey = ((global::Infragistics.Shared.KeyedSubObjectBase)(node)).Key;
            if (((global::Infragistics.Shared.SubObjectBase)(parentNode))?.Tag is global::Torvolio.CyCore.Document)
            {
                global::Torvolio.CaltaRa.Model.BEnvironment environment = global::Torvolio.CaltaRa.AECManager.GetEnvironment
                    ((global::Torvolio.CyCore.Document) ((global::Infragistics.Shared.SubObjectBase)(parentNode)).Tag);
                if (environment == null)
                {
                    return;
                }
                // Descending order is made by swapping the arguments to CompareTo, not by
                // reversing the sorted list.
                environment.Buildings.Sort(ascending ? global::System.Collections.Generic.Comparer<global::Torvolio.CaltaRa.Model.BBuilding>.Create
                    ((first, second) => first.CompareTo(second)) : global::System.Collections.Generic.Comparer<global::Torvolio.CaltaRa.Model.BBuilding>.Create
                    ((first, second) => second.CompareTo(first)));
                RefreshDocumentNode(environment.Document);
                // GetNodeByKey is used without a null check, so the refreshed tree must contain a
                // node with the same key.
                global::Infragistics.Win.UltraWinTree.UltraTreeNode buildingNode = tree.GetNodeByKey(nodeKey);
                tree.ActiveNode = buildingNode;
                buildingNode.Selected = true;
            }
        }
        /// <summary>
        /// Adds a story above or below an existing story of the building on the node. The new
        /// story's properties start as a copy of a template story. Stories are ordered so that
        /// index 0 is the lowest and the last entry the highest, which is why "above" checks the
        /// last entry and "below" checks the first.
        /// </summary>
        private void InsertStory(global::Infragistics.Win.UltraWinTree.UltraTreeNode node, bool above)
        {
            // Without an active view map the method does nothing.
            if (global::Torvolio.CyCore.Application.ActiveViewMap == null)
            {
                return;
            }
            if (((global::Infragistics.Shared.SubObjectBase)(node)).Tag is global::Torvolio.CaltaRa.Model.BBuilding)
            {
                global::Torvolio.CaltaRa.Model.BBuilding building = ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                    global::Torvolio.CaltaRa.Model.BBuilding;
                global::Torvolio.CaltaRa.Model.BStory story = building.CurrentStory;
                if (story == null)
                {
                    return;
                }
                // The extra dialog appears only when the current story is not already at the end
                // being extended. Example: for "above" with the current story in the middle, the
                // user chooses between the current story and the topmost one. If it is already
                // topmost, no choice is asked for.
                if (above && story != building.Stories[building.Stories.Count - 1] || !above && story != building.Stories[0])
                {
                    InsertStoryDialog insertDialog = new InsertStoryDialog(above);
                    if ((insertDialog).ShowDialog() == DialogResult.Cancel)
                    {
                        return;
                    }
                    // If the user does not insert from the current story, the template becomes the
                    // topmost story for "above" or the bottommost story for "below".
                    if (!insertDialog.InsertFromCurrent)
                    {
                        story = above ? building.Stories[building.Stories.Count - 1] : building.Stories[0];
                    }
                }
                if (story == null)
                {
                    return;
                }
                global::Torvolio.CyCore.Collections.BasePropertiesCollList propertiesList = new global::Torvolio.CyCore.Collections.BasePropertiesCollList
                    ();
                global::Torvolio.CaltaRa.Model.StoryProperties storyProps = new global::Torvolio.CaltaRa.Model.StoryProperties();
                (storyProps).CopyValuesFrom((story.Props));
                (storyProps).Parent = building;
                // The copy gets a default name for its side and its level is moved by one story
                // height. Above: template level 300 and height 280 give 580. Below: level 0 minus
                // the copied height 280 gives -280.
                storyProps.SetDefaultName(above);
                storyProps.Level = above ? storyProps.Level + story.Height : storyProps.Level - storyProps.Height;
                propertiesList.Add((storyProps));
                // Transfer properties are built from the template story and have their stored
                // defaults read. They are then given the direction and the level just worked out,
                // so both dialog pages start from consistent values.
                global::Torvolio.CaltaRa.Model.StoryTransferProperties transferProps = new global::Torvolio.CaltaRa.Model.StoryTransferProperties
                    (story);
                transferProps.ReadDefaults(new CyDialogDefaultsEventArgs(transferProps, false));
                transferProps.Above = above;
                transferProps.StoryProps.Level = storyProps.Level;
                propertiesList.Add((transferProps));
                global::Torvolio.CyGUI.Base.CyListDialog listDialog = new global::Torvolio.CyGUI.Base.CyListDialog(DialogCreateFlags.ResetToDefaults| DialogCreateFlags.Preview);
                if (above)
                {
                    listDialog.CustomizedDialogTitle = ResourceHelper.GetString("strNewStoryAbove");
                }
                else
                {
                    listDialog.CustomizedDialogTitle = ResourceHelper.GetString("strNewStoryBelow");
                }
                (listDialog).DataEventHandling = PageEventHandlingType.Page | PageEventHandlingType.Dialog;
                (listDialog).DefaultsEventHandling = PageEventHandlingType.Shared;
                if ((listDialog).ShowDialog((tree), (IList)propertiesList) == DialogResult.OK)
                {
                    // View managers are switched off while the story is added. They are switched
                    // back on only if this call was the one that disabled them, so an outer
                    // disable stays in force.
                    bool viewMansDisabled = (building).Document.DisableAllViewMans(ViewManEnableToggleFlags.CauseRefresh);
                    (transferProps.StoryProps).CopyValuesFrom((storyProps));
                    building.AddStory(transferProps);
                    // Every view of the document is moved to the current foil of the building's
                    // current story after the insert.
                    foreach (global::Torvolio.CyCore.IView view in (building).Document.Views)
                    {
                        view.ViewMap.ActiveFoil = building.CurrentStory.CurrentFoil;
                    }
                    RefreshDocumentNode((building).Document);
                    if (viewMansDisabled)
                    {
                        (building).Document.EnableAllViewMans(true);
                    }
                }
            }
        }
        /// <summary>
        /// Shows the category-creation dialog for the document that owns the clicked node. On OK it
        /// rebuilds and activates the document node. It expects the node's parent Tag to be the
        /// Document.
        /// </summary>
        private void CreateViewCategory(global::Infragistics.Win.UltraWinTree.UltraTreeNode node)
        {
            global::Torvolio.CyCore.Document document = (((global::Infragistics.Shared.SubObjectBase)(node.Parent)).Tag as
                global::Torvolio.CyCore.Document);
            if (document != null)
            {
                if (new CategoryCreation(document).ShowDialog() == DialogResult.OK)
                {
                    RefreshDocumentNode(document);
                    global::Infragistics.Win.UltraWinTree.UltraTreeNode documentNode = FindDocumentNode(document);
                    ActivateNode(documentNode);
                }
            }
        }
        /// <summary>
        /// Deletes the view category on the node from its parent document's list, with no
        /// confirmation, and rebuilds the tree. The views themselves are not touched.
        /// </summary>
        private void RemoveViewCategory(global::Infragistics.Win.UltraWinTree.UltraTreeNode node)
        {
            global::Torvolio.CyCore.ViewCategories.ViewCategory category = (((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                global::Torvolio.CyCore.ViewCategories.ViewCategory);
            if (category != null)
            {
                global::Torvolio.CyCore.Document document = (((global::Infragistics.Shared.SubObjectBase)(node.Parent)).Tag as
                    global::Torvolio.CyCore.Document);
                if (document != null)
                {
                    document.ViewCategories.Remove((category));
                    RefreshDocumentNode(document);
                }
            }
        }
        private void RemoveViewFromCategory(global::Infragistics.Win.UltraWinTree.UltraTreeNode node)
        {
            global::Torvolio.CyCore.IView view = ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as global::Torvolio.CyCore.IView;
            // The lookup finds a category whose ViewGuidList holds this view's guid. If the Tag is
            // not a view, the null-conditional leaves category null and nothing happens.
            global::Torvolio.CyCore.ViewCategories.ViewCategory category = ((global::Torvolio.CyCore.IView) view)?.Document
                .ViewCategories.Find(viewCategory => (viewCategory).ViewGuidList.Contains(((global::Torvolio.CyCore.IView) view).ViewGuid));
            if (category != null)
            {
                (category).ViewGuidList.Remove((((global::Torvolio.CyCore.IView) view).ViewGuid));
                RefreshDocumentNode((((global::Torvolio.CyCore.IView) view).Document));
            }
        }
        /// <summary>
        /// Asks for new apartment properties on a building node. On OK it adds the apartment and
        /// makes it current.
        /// </summary>
        private void AddApartment(global::Infragistics.Win.UltraWinTree.UltraTreeNode node)
        {
            if (((global::Infragistics.Shared.SubObjectBase)(node)).Tag is global::Torvolio.CaltaRa.Model.BBuilding)
            {
                global::Torvolio.CaltaRa.Model.BBuilding building = ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                    global::Torvolio.CaltaRa.Model.BBuilding;
                global::Torvolio.CaltaRa.Model.ApartmentProperties apartmentProps = new global::Torvolio.CaltaRa.Model.ApartmentProperties
                    ();
                if ((apartmentProps).ShowDialog() != DialogResult.OK)
                {
                    return;
                }
                building.AddApartment(apartmentProps);
                // The last entry of Apartments is taken to be the apartment that was just added.
                building.CurrentApartment = building.Apartments[building.Apartments.Count - 1];
                RefreshDocumentNode((building).Document);
            }
        }
        /// <summary>
        /// Opens a top-view window for an apartment that shows only the foils of its rooms' floors.
        /// Apartments with no rooms get no view, because the code reads the first room and floor.
        /// </summary>
        private void CreateApartmentView(global::Infragistics.Win.UltraWinTree.UltraTreeNode node)
        {
            global::Torvolio.CaltaRa.Model.BApartment apartment = ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                global::Torvolio.CaltaRa.Model.BApartment;
            if (apartment != null && apartment.Props.Rooms.Count > 0)
            {
                global::Torvolio.DalbeNia.ApartmentViews.ApartmentViewManTopView viewMan = new global::Torvolio.DalbeNia.ApartmentViews
                    .ApartmentViewManTopView((apartment).Document, Matrix4.identityMatrix);
                (viewMan).ViewVisibilities.SetNoFoilsVisible((apartment).Document);
                bool differentStories = false;
                // Every entry of Rooms is cast to BRoom, so the list must hold only rooms.
                List<BaseFloor> floors = apartment.Props.Rooms.Cast<global::Torvolio.CaltaRa.Model.BRoom>().Select(room => room.Floor).ToList
                    ();
                global::Torvolio.CaltaRa.Model.BStory firstStory = floors[0].Room.Story;
                foreach (global::Torvolio.CaltaRa.Elements.BaseFloor floor in floors)
                {
                    // Any room whose story differs from the first room's story sets
                    // differentStories. The view name then uses the shared "different stories"
                    // text instead of one story name.
                    if (floor.Room.Story != firstStory)
                    {
                        differentStories = true;
                    }
                    if ((viewMan).ViewVisibilities.ExcludedFoils.Contains((floor.Foil)))
                    {
                        (viewMan).ViewVisibilities.ExcludedFoils.Remove((floor.Foil));
                    }
                }
                global::Torvolio.DalbeNia.ApartmentViews.ApartmentView2DProperties viewProps = new global::Torvolio.DalbeNia.ApartmentViews
                    .ApartmentView2DProperties(false);
                // The view is tied to the apartment by its ObjectGuid. The name joins apartment,
                // building and story, for example "A1 - House - Ground". The building is read from
                // the first room only.
                viewProps.ApartmentGuid = (apartment).ObjectGuid;
                (viewProps).ObjectName = (apartment.Props).ObjectName + " - " + (apartment.Props.Rooms[0].Building.Props).ObjectName + " - "
                    + (differentStories ? Strings.strDifferentStories : (apartment.Props.Rooms[0].Story.Props).ObjectName);
                global::Torvolio.DalbeNia.ApartmentViews.ApartmentView2D view = new global::Torvolio.DalbeNia.ApartmentViews.ApartmentView2D
                    ((null), (apartment).Document, "ApartmentViewForm", new global::Torvolio.CyCore.WorkingPlane("dummy"));
                (view).Properties.Add((viewProps));
                // The view is registered as a custom view before InsertAllObjects and
                // AdjustVisibility run. ZoomAll is applied only when the view map supports
                // IViewMapGeo.
                global::Torvolio.CyCore.Application.DocManager.NewCustomView((apartment).Document, (viewMan), (view), Icon.FromHandle
                    ((ResourceHelper.LoadBitmap("Apartment_16x16.bmp")).GetHicon()));
                (viewMan).InsertAllObjects();
                (viewMan).AdjustVisibility();
                ((viewMan).ViewMap as global::Torvolio.CyCore.IViewMapGeo)?.ZoomAll();
            }
        }
        /// <summary>
        /// Adds a foil under a story node, or a sub-shell under a foil-shell node. Both branches
        /// are checked in turn against the same node Tag. A foil passed in by the caller is added
        /// as it is, with no dialog and no change to its visibility settings.
        /// </summary>
        private void AddFoil(global::Infragistics.Win.UltraWinTree.UltraTreeNode node, global::Torvolio.CaltaRa.BFoilAEC foil = null)
        {
            global::Torvolio.CaltaRa.Model.BStory story = ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                global::Torvolio.CaltaRa.Model.BStory;
            if (story != null)
            {
                // A new foil copies the working plane of the story's current foil.
                global::Torvolio.CyCore.WorkingPlane workingPlane = new global::Torvolio.CyCore.WorkingPlane((story.CurrentFoil).WorkingPlane);
                bool isNewFoil = foil == null;
                if (foil == null)
                {
                    foil = new global::Torvolio.CaltaRa.BFoilAEC((story).Document, story, Torvolio.CaltaRa.ResourceHelper.GetString
                        ("strNewFoil"), workingPlane);
                }
                // Only a newly created foil is limited to the active view manager and shown in a
                // dialog. Cancel stops before anything is inserted.
                if (isNewFoil)
                {
                    foil.Props.OnlyInOneFoilVisible = true;
                    foil.Props.VisibleViewsGuids.Add(Torvolio.CyCore.Application.ActiveViewMan.ViewManGuid);
                    if ((foil).ShowDialog() != DialogResult.OK)
                    {
                        return;
                    }
                }
                // For a foil shown in selected views only, each view manager of the active
                // document is updated. A manager whose guid is listed has the foil removed from
                // ExcludedFoils; every other manager has it added. Each manager's visibility is
                // then adjusted and its view redrawn.
                if (foil.Props.OnlyInOneFoilVisible)
                {
                    foreach (global::Torvolio.CyCore.ViewMan viewMan in Torvolio.CyCore.Application.ActiveDocument.ViewManContainer)
                    {
                        if (foil.Props.VisibleViewsGuids.Contains(viewMan.ViewManGuid))
                        {
                            if (viewMan.ViewVisibilities.ExcludedFoils.Contains(foil))
                            {
                                viewMan.ViewVisibilities.ExcludedFoils.Remove(foil);
                            }
                        }
                        else if (!viewMan.ViewVisibilities.ExcludedFoils.Contains(foil))
                        {
                            viewMan.ViewVisibilities.ExcludedFoils.Add(foil);
                        }
                        viewMan.AdjustVisibility();
                        viewMan.ViewMap.UpdateView(ViewUpdateReason.ObjectDataModified, (viewMan.ViewMap));
                    }
                }
                (story).Document.Insert((foil), (null), Document.UndoMode.SelfUndo);
                story.AddFoil(foil);
                if (story.Parent is global::Torvolio.CaltaRa.Model.BBuilding)
                {
                    (((global::Torvolio.CaltaRa.Model.BBuilding) story.Parent)).CurrentStory = story;
                }
                // Every view of the document switches to the new foil as its active foil.
                foreach (global::Torvolio.CyCore.IView view in (story).Document.Views)
                {
                    view.ViewMap.ActiveFoil = (foil);
                }
                RefreshDocumentNode((story).Document);
            }
            global::Torvolio.CyCore.BFoilShell foilShell = ((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                global::Torvolio.CyCore.BFoilShell;
            if (foilShell != null)
            {
                // The sub-shell gets a fresh working plane named with the same new-foil text, not
                // a copy of an existing plane.
                global::Torvolio.CyCore.WorkingPlane subShellPlane = new global::Torvolio.CyCore.WorkingPlane(Torvolio.CaltaRa.ResourceHelper.GetString
                    ("strNewFoil"));
                Torvolio.CaltaRa.BFoilSubShell subShell = new global::Torvolio.CaltaRa.BFoilSubShell((foilShell).Document, Torvolio.CaltaRa.ResourceHelper.GetString
                    ("strNewFoil"), subShellPlane);
                // The shell is activated before the dialog is shown.
                ActivateFoil(foilShell);
                if ((subShell).ShowDialog() != DialogResult.OK)
                {
                    return;
                }
                (foilShell).Document.Insert((subShell), (null), Document.UndoMode.SelfUndo);
                // The contains check keeps the sub-shell from appearing twice in BaseObjectList if
                // it is already there after Insert.
                if (!(foilShell).BaseObjectList.Contains((subShell)))
                {
                    (foilShell).BaseObjectList.Add((subShell));
                }
                foreach (global::Torvolio.CyCore.IView view in (foilShell).Document.Views)
                {
                    view.ViewMap.ActiveFoil = (subShell);
                }
                RefreshDocumentNode((foilShell).Document);
            }
        }
        /// <summary>
        /// Moves a foil one place up or down among its siblings. The model list is kept in step
        /// with the tree.
        /// </summary>
        private void MoveFoil(global::Infragistics.Win.UltraWinTree.UltraTreeNode node, bool up)
        {
            global::Infragistics.Win.UltraWinTree.UltraTreeNode parentNode = node.Parent;
            if (((global::Infragistics.Shared.SubObjectBase)(parentNode))?.Tag is
                global::Torvolio.CaltaRa.Model.BStory)
            {
                // Under a story, the tree index is also the index in story.Foils.BaseObjectList.
                // No neighbour type check is made, so every sibling node must be a foil of that
                // story.
                if (up)
                {
                    int index = parentNode.Nodes.IndexOf((node));
                    if (index > 0)
                    {
                        parentNode.Nodes.RemoveAt(index);
                        parentNode.Nodes.Insert(index - 1, (node));
                        parentNode.Nodes[index - 1].Selected = true;
                        tree.ActiveNode = parentNode.Nodes[index - 1];
                        global::Torvolio.CyCore.Collections.BaseObjectCollList foils = ((global::Torvolio.CaltaRa.Model.BStory) (((global::Infragistics.Shared.SubObjectBase)(parentNode)).Tag)).Foils.BaseObjectList;
                        foils.RemoveAt(index);
                        foils.Insert(index - 1, ((((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                            global::Torvolio.CyCore.BFoil)));
                        return;
                    }
                }
                else
                {
                    int index = parentNode.Nodes.IndexOf((node));
                    if (index < parentNode.Nodes.Count - 1)
                    {
                        parentNode.Nodes.RemoveAt(index);
                        parentNode.Nodes.Insert(index + 1, (node));
                        parentNode.Nodes[index + 1].Selected = true;
                        tree.ActiveNode = parentNode.Nodes[index + 1];
                        global::Torvolio.CyCore.Collections.BaseObjectCollList foils = ((global::Torvolio.CaltaRa.Model.BStory) (((global::Infragistics.Shared.SubObjectBase)(parentNode)).Tag)).Foils.BaseObjectList;
                        foils.RemoveAt(index);
                        foils.Insert(index + 1, ((((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                            global::Torvolio.CyCore.BFoil)));
                        return;
                    }
                }
            }
            else if (((global::Infragistics.Shared.SubObjectBase)(node.Parent))?.Tag is
                global::Torvolio.CyCore.BFoilShell)
            {
                // Under a foil shell, BaseObjectList can hold other objects between sub-shells.
                // The list position therefore cannot be taken from the tree index and is worked
                // out below from a copy of the list.
                global::Torvolio.CyCore.BFoilShell foilShell = ((global::Torvolio.CyCore.BFoilShell) (((global::Infragistics.Shared.SubObjectBase)(parentNode)).Tag));
                global::Torvolio.CyCore.Collections.BaseObjectCollList objects = new
                    global::Torvolio.CyCore.Collections.BaseObjectCollList((foilShell).BaseObjectList);
                int currentIndex = 0;
                int previousSubShellIndex = 0;
                int nextSubShellIndex = 1;
                bool found = false;
                // The loop records the list index of the moved object and of the nearest sub-shell
                // before it. It also records the first sub-shell after it and stops there.
                // Example: in [X, S1, Y, S2, S3], moving S2 gives current 3, previous 1 and next
                // 4.
                for (int i = 0; i < objects.Count; i++)
                {
                    if (objects[i] == ((global::Infragistics.Shared.SubObjectBase)(node)).Tag)
                    {
                        currentIndex = i;
                        found = true;
                    }
                    else if (objects[i] as global::Torvolio.CaltaRa.BFoilSubShell != null)
                    {
                        if (!found)
                        {
                            previousSubShellIndex = i;
                        }
                        else
                        {
                            nextSubShellIndex = i;
                            break;
                        }
                    }
                }
                // Moving up puts the object at the previous sub-shell's index, ahead of it. In the
                // example, removing index 3 and inserting at 1 gives [X, S2, S1, Y, S3]. With no
                // earlier sub-shell the previous index stays 0 and the object goes to the front.
                if (up)
                {
                    int index = parentNode.Nodes.IndexOf((node));
                    if (index > 0)
                    {
                        parentNode.Nodes.RemoveAt(index);
                        parentNode.Nodes.Insert(index - 1, (node));
                        parentNode.Nodes[index - 1].Selected = true;
                        tree.ActiveNode = parentNode.Nodes[index - 1];
                        (foilShell).BaseObjectList.RemoveAt(currentIndex);
                        (foilShell).BaseObjectList.Insert(previousSubShellIndex, ((((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                            global::Torvolio.CyCore.BFoil)));
                        return;
                    }
                }
                else
                {
                    // Moving down removes the object first, which shifts later items left by one.
                    // Inserting at the next sub-shell's old index then places the object just
                    // after it. In the example, [X, S1, Y, S3] becomes [X, S1, Y, S3, S2].
                    int index = parentNode.Nodes.IndexOf((node));
                    if (index < parentNode.Nodes.Count - 1)
                    {
                        parentNode.Nodes.RemoveAt(index);
                        parentNode.Nodes.Insert(index + 1, (node));
                        parentNode.Nodes[index + 1].Selected = true;
                        tree.ActiveNode = parentNode.Nodes[index + 1];
                        (foilShell).BaseObjectList.RemoveAt(currentIndex);
                        (foilShell).BaseObjectList.Insert(nextSubShellIndex, ((((global::Infragistics.Shared.SubObjectBase)(node)).Tag as
                            global::Torvolio.CyCore.BFoil)));
                    }
                }
            }
        }
        /// <summary>
        /// Sorts the foils of a story, or the sub-shells of a foil shell, by CompareTo, ascending
        /// or descending. It then rebuilds the tree and reselects the clicked node by its key, as
        /// in SortBuildings.
        /// </summary>
        private void SortFoils(global::Infragistics.Win.UltraWinTree.UltraTreeNode node, bool ascending)
        {
            global::Infragistics.Win.UltraWinTree.UltraTreeNode parentNode = node.Parent;
            string nodeKey = ((global::Infragistics.Shared.KeyedSubObjectBase)(node)).Key;
            if (((global::Infragistics.Shared.SubObjectBase)(parentNode))?.Tag is
                global::Torvolio.CaltaRa.Model.BStory)
            {
                global::Torvolio.CaltaRa.Model.BStory story = ((global::Torvolio.CaltaRa.Model.BStory)
                    (((global::Infragistics.Shared.SubObjectBase)(parentNode)).Tag));
                (story).Foils.BaseObjectList.Sort(ascending ? global::System.Collections.Generic.Comparer<global::Torvolio.CyCore.BFoil>.Create
                    ((first, second) => first.CompareTo(second)) : global::System.Collections.Generic.Comparer<global::Torvolio.CyCore.BFoil>.Create
                    ((first, second) => second.CompareTo(first)));
                RefreshDocumentNode((story).Document);
                global::Infragistics.Win.UltraWinTree.UltraTreeNode foilNode = tree.GetNodeByKey(nodeKey);
                tree.ActiveNode = foilNode;
                foilNode.Selected = true;
            }
            global::Torvolio.CyCore.BFoilShell foilShell = ((((global::Infragistics.Shared.SubObjectBase)(parentNode))?.Tag as
                global::Torvolio.CyCore.BFoilShell));
            if (foilShell != null)
            {
                // Working on a copy, every sub-shell is removed from the shell's list and every
                // other object is dropped from the copy. The i-- makes the loop look again at the
                // item that moved into the removed slot.
                global::Torvolio.CyCore.Collections.BaseObjectCollList subShells = new global::Torvolio.CyCore.Collections.BaseObjectCollList
                    ((foilShell).BaseObjectList);
                for (int i = 0; i < subShells.Count; i++)
                {
                    if (subShells[i] as global::Torvolio.CaltaRa.BFoilSubShell != null)
                    {
                        (foilShell).BaseObjectList.Remove((subShells[i]));
                    }
                    else
                    {
                        subShells.RemoveAt(i--);
                    }
                }
                // The sorted sub-shells are appended after the remaining objects, so those objects
                // keep their order and come first. Example: [X, S2, Y, S1] ascending becomes [X,
                // Y, S1, S2].
                subShells.Sort(ascending ? global::System.Collections.Generic.Comparer<global::Torvolio.CaltaRa.BFoilSubShell>.Create
                    ((first, second) => first.CompareTo(second)) : global::System.Collections.Generic.Comparer<global::Torvolio.CaltaRa.BFoilSubShell>.Create
                    ((first, second) => second.CompareTo(first)));
                (foilShell).BaseObjectList.AddRange(subShells);
                RefreshDocumentNode((foilShell).Document);
                // As in the story branch, the node is looked up by its saved key after the refresh
                // and used without a null check.
                global::Infragistics.Win.UltraWinTree.UltraTreeNode subShellNode = tree.GetNodeByKey(nodeKey);
                tree.ActiveNode = subShellNode;
                subShellNode.Selected = true;
            }
        }
    }
}
