/*
 * Chooses which toolbars, toolbar tools and tree context menu are shown for the node active in the
 * document tree. UpdateToolbarsForSelection hides every toolbar except "Actions", then tests the
 * active node's Tag against a series of model types and calls the updater for each type it
 * matches. Each updater shows its own tools, docks its extra toolbar beside "Default", and ends by
 * binding a popup menu to the tree with SetContextMenuUltra. The toolbarsManager tool collection
 * is shared by all updaters: a tool is registered there before it is added to a popup, and some
 * updaters remove and rebuild tools on every call. customTaskButtons caches one button per custom
 * task across calls, so a task's button is built once and later only shown or hidden.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.ViewCategories;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinTree;

namespace Torvolio.DalbeNia
{
    public partial class DocumentViewer : UserControl, ISupportInitialize
    {
        /// <summary>
        /// Sets the toolbars and the "ultraContextFoil" menu for a selected foil; story is the story
        /// that holds it, or null.
        /// </summary>
        void UpdateFoilToolbars(BStory story)
        {
            // Hides every cached custom task button first; the provider loop below shows again
            // only those the current node lists, so buttons from a previously selected foil
            // disappear.
            foreach (KeyValuePair<CustomTask, ButtonTool> i in customTaskButtons)
                ((ToolBase)i.Value).SharedProps.Visible = false;

            // isFoilAllowed stays true for nodes whose Tag is not an IRestrictedFoil; for one that
            // is, it holds only if the active view's ViewMan type is listed in AllowedViewMans.
            bool isFoilAllowed = true;
            if (tree.SelectedNodes.Count > 0 && tree.SelectedNodes[0].Tag != null)
            {
                IRestrictedFoil curview = tree.SelectedNodes[0].Tag as Torvolio.CyCore.IRestrictedFoil;
                isFoilAllowed = (curview == null) ? true : curview.AllowedViewMans.Contains(Torvolio.CyCore.Application.ActiveView.ViewMap.ViewMan.GetType());
            }

            // Only a ViewMapGeo active view map can clear the flag, and only when its foil is
            // static; other view map types leave it unchanged.
            Torvolio.CyCore.ViewMapGeo actviv = Torvolio.CyCore.Application.ActiveViewMap as Torvolio.CyCore.ViewMapGeo;
            if (actviv != null && isFoilAllowed)
                isFoilAllowed = !actviv.StaticFoil;
         
            // Reordering needs a sibling to move past: true for a story holding more than one
            // foil, or for a BFoilSubShell node with at least one sibling. A story with 3 foils
            // gives true; a story with 1 foil and a node that is not a sub shell gives false.
            Boolean canReorder = ((story != null && story.Foils.BaseObjectList.Count > 1) ||
                (tree.SelectedNodes[0].Tag is BFoilSubShell && tree.SelectedNodes[0].Parent.Nodes.Count > 1));

            // Pins "Default" at column 0, row 0 so the "Foil" toolbar docked at column 1 below
            // sits beside it.
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].DockedRow = 0;
            toolbarsManager.Toolbars["Default"].Tools["SetCurrent"].SharedProps.Visible = isFoilAllowed;
            toolbarsManager.Toolbars["Default"].Tools["Properties"].SharedProps.Visible = true;
            // A story's only foil shows no Delete button unless the active node is a BSubFoil.
            toolbarsManager.Toolbars["Default"].Tools["Delete"].SharedProps.Visible = canReorder || tree.ActiveNode.Tag is Torvolio.CyCore.BSubFoil;
            // InstanceProps changes only this toolbar's instance of NewFoil; the context menu's
            // instance is set separately near the end of this method.
            toolbarsManager.Toolbars["Default"].Tools["NewFoil"].InstanceProps.Visible = tree.SelectedNodes[0].Tag is BFoilShell ? DefaultableBoolean.True : DefaultableBoolean.False;

            // True when at least one of the document's selected objects belongs to the active
            // foil; the scan stops at the first match.
            bool selectionOnFoil = false;
            if (tree.ActiveNode != null)
            {
                BFoil foil = tree.ActiveNode.Tag as BFoil;
                if (foil != null) {
                    foreach (IBaseObject selectedObject in foil.Document.SelectedObjects) {
                        if (selectedObject.Foil == foil)
                        {
                            selectionOnFoil = true;
                            break;
                        }
                    }
                }
            }

            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Visible = story != null;
            // Visible for any foil in a story, but enabled only when something on that foil is
            // selected.
            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Enabled = (story != null & selectionOnFoil);
            
            toolbarsManager.Toolbars["Default"].Tools["CopyFoil"].SharedProps.Visible = story != null;
            
            toolbarsManager.Toolbars["Default"].Tools["Color2DRep"].SharedProps.Visible = story != null;
            // Enabled only while the active ViewMan is a ViewManTopView.
            toolbarsManager.Toolbars["Default"].Tools["Color2DRep"].SharedProps.Enabled = story != null && Torvolio.CyCore.Application.ActiveViewMan is ViewManTopView;

            toolbarsManager.Toolbars["Default"].Visible = true;

            // Otherwise the "Foil" toolbar keeps the hidden state set by
            // UpdateToolbarsForSelection.
            if (canReorder)
            {
                toolbarsManager.Toolbars["Foil"].DockedColumn = 1;
                toolbarsManager.Toolbars["Foil"].DockedRow = 0;
                toolbarsManager.Toolbars["Foil"].Tools["FoilMoveUp"].SharedProps.Visible = true;
                toolbarsManager.Toolbars["Foil"].Tools["FoilMoveDown"].SharedProps.Visible = true;
                toolbarsManager.Toolbars["Foil"].Tools["FoilSortAscending"].SharedProps.Visible = true;
                toolbarsManager.Toolbars["Foil"].Tools["FoilSortDescending"].SharedProps.Visible = true;
                toolbarsManager.Toolbars["Foil"].Visible = true;
            }

            if (tree.SelectedNodes.Count > 0 && tree.SelectedNodes[0].Tag != null)
            {
                PopupMenuTool context = (toolbarsManager.Tools["ultraContextFoil"] as PopupMenuTool);
                
                // Nodes whose Tag supplies custom tasks get one context menu button per task that
                // has a ButtonDescription.
                ICustomTaskProvider provider = (ICustomTaskProvider)(tree.SelectedNodes[0].Tag as ICustomTaskProvider);
                if (provider != null)
                {
                    CustomTaskList l = new CustomTaskList();
                    provider.AddCustomTasks(l);
                    for (int j= 0; j < l.Count; j++)
                    {
                        
                            ButtonTool foundTool = null;
                            // TryGetValue leaves foundTool null when the task has no cached
                            // button; a cached one is simply shown again and no new one is built.
                            customTaskButtons.TryGetValue(l[j], out foundTool);
                            if (foundTool != null)
                            {
                                foundTool.SharedProps.Visible = true;
                                continue;
                            }

                            // Tasks without a ButtonDescription get no button at all.
                            if (l[j].ButtonDescription == null) continue;

                        
                        // The tool key is the description's ButtonGuid as text, with caption from
                        // the task text and image from the description.
                        ButtonTool button = new ButtonTool(l[j].ButtonDescription.ButtonGuid.ToString());
                        button.SharedProps.AppearancesSmall.Appearance = new Infragistics.Win.Appearance();
                        button.SharedProps.Caption = l[j].Text;
                        button.SharedProps.AppearancesSmall.Appearance.Image = l[j].ButtonDescription.ButtonImage;

                        // The provider is cast to BaseObject to reach its Document, whose
                        // DocumentGuid is kept in the button's Tag.
                        BaseObject ob = (BaseObject)provider;

                        button.Tag = (ob.Document).DocumentGuid;

                        // The button is registered in the manager's tool collection before the
                        // popup takes it, then cached so later selections reuse it.
                        toolbarsManager.Tools.Add(button);
                        context.Tools.Add(button);
                        customTaskButtons.Add(l[j], button);

                        
                    }
                }

                // Color2DRep is added to the foil context menu once and kept for later calls.
                if (!context.Tools.Exists("Color2DRep"))
                    context.Tools.AddTool("Color2DRep");
            }

            
            // For a BFoilShell the menu's NewFoil is visible when the menu contains it; for any
            // other tag it is hidden.
            if (tree.SelectedNodes[0].Tag is BFoilShell)
                (toolbarsManager.Tools["ultraContextFoil"] as PopupMenuTool).Tools["NewFoil"].SharedProps.Visible = ((PopupMenuTool)toolbarsManager.Tools["ultraContextFoil"]).Tools.IndexOf("NewFoil") > -1;
            else
                (toolbarsManager.Tools["ultraContextFoil"] as PopupMenuTool).Tools["NewFoil"].SharedProps.Visible = false;

            toolbarsManager.SetContextMenuUltra(tree, "ultraContextFoil");
        }
        /// <summary>
        /// Used for a ViewCollList node: shows the "Default" toolbar with only Rename, and binds
        /// the "ultraContextViews" menu.
        /// </summary>
        private void UpdateCollectionToolbars()
        {
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;

            // Every tool on "Default" is hidden first, so Rename is the only one left visible.
            foreach (ToolBase tool in toolbarsManager.Toolbars["Default"].Tools)
                tool.SharedProps.Visible = false;

            toolbarsManager.Toolbars["Default"].Tools["Rename"].SharedProps.Visible = true;

            PopupMenuTool pop = (toolbarsManager.Tools["ultraContextViews"] as PopupMenuTool);
            // NewCategory is created once, as a text-only item; the Exists check stops repeated
            // selections from adding it again.
            if (pop != null && !pop.Tools.Exists("NewCategory"))
            {
                ToolBase button = (new ButtonTool("NewCategory"));
                button.SharedProps.Caption = Resources.Strings.strNewViewCategory;
                button.SharedProps.AppearancesSmall.Appearance = new Infragistics.Win.Appearance { Image = null };
                button.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                toolbarsManager.Tools.Add(button);
                pop.Tools.AddTool(button.Key);
            }

            toolbarsManager.SetContextMenuUltra(tree, "ultraContextViews");
        }
        /// <summary>
        /// Used for a ViewCategory node: shows Rename and Delete, and the "Category" toolbar only
        /// when there is another category to move past.
        /// </summary>
        private void UpdateCategoryToolbars(UltraTreeNode node)
        {
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].DockedRow = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["Rename"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["Delete"].SharedProps.Visible = true;
            // Counts siblings with a non-zero bounds width, i.e. nodes taking up room in the tree.
            // With 3 siblings of which one has width 0, the count is 2 and the move buttons are
            // shown; a count of 1 hides them.
            if (node.Parent.Nodes.Cast<UltraTreeNode>().Count(i => i.Bounds.Width != 0) > 1)
            {
                toolbarsManager.Toolbars["Category"].DockedColumn = 1;
                toolbarsManager.Toolbars["Category"].DockedRow = 0;
                toolbarsManager.Toolbars["Category"].Visible = true;
                toolbarsManager.Toolbars["Category"].Tools["CategoryMoveUp"].SharedProps.Visible = true;
                toolbarsManager.Toolbars["Category"].Tools["CategoryMoveDown"].SharedProps.Visible = true;
            }
            else
            {
                toolbarsManager.Toolbars["Category"].Visible = false;
                toolbarsManager.Toolbars["Category"].Tools["CategoryMoveUp"].SharedProps.Visible = false;
                toolbarsManager.Toolbars["Category"].Tools["CategoryMoveDown"].SharedProps.Visible = false;
            }
            toolbarsManager.SetContextMenuUltra(tree, "ultraContextViewCategory");
        }
        /// <summary>
        /// Used for an IView node: shows SetCurrent only among the "Default" foil tools, the "View"
        /// toolbar when the view has a sibling, and rebuilds the category items of
        /// "ultraContextView".
        /// </summary>
        private void UpdateViewToolbars(UltraTreeNode node)
        {
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["SetCurrent"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["Properties"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["Delete"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoil"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["Color2DRep"].SharedProps.Visible = false;
            // document is null when the Tag is not an IView; the lifted comparison null > 0 is
            // then false and the else branch runs.
            Document document = (node.Tag as IView)?.Document;
            if (node.Parent.Nodes.Cast<UltraTreeNode>().Count(i => i.Bounds.Width != 0) > 1)
            {
                toolbarsManager.Toolbars["View"].DockedColumn = 1;
                toolbarsManager.Toolbars["View"].DockedRow = 0;
                toolbarsManager.Toolbars["View"].Visible = true;
                toolbarsManager.Toolbars["View"].Tools["ViewMoveUp"].SharedProps.Visible = true;
                toolbarsManager.Toolbars["View"].Tools["ViewMoveDown"].SharedProps.Visible = true;
            }
            else
            {
                toolbarsManager.Toolbars["View"].Visible = false;
                toolbarsManager.Toolbars["View"].Tools["ViewMoveUp"].SharedProps.Visible = false;
                toolbarsManager.Toolbars["View"].Tools["ViewMoveDown"].SharedProps.Visible = false;
            }
            if (document?.ViewCategories.Count > 0)
            {
                PopupMenuTool pop = (toolbarsManager.Tools["ultraContextView"] as PopupMenuTool);
                if (pop != null)
                {
                    // RemoveFromCategory is dropped on every call and rebuilt only when the view's
                    // parent node is a ViewCategory, so the item follows where the selected view
                    // sits.
                    int removeTools = toolbarsManager.Tools.IndexOf("RemoveFromCategory");
                    if (removeTools >= 0) 
                        toolbarsManager.Tools.RemoveAt(removeTools);
                    if (node.Parent.Tag is Torvolio.CyCore.ViewCategories.ViewCategory)
                    {
                        var button = new ButtonTool("RemoveFromCategory");
                        button.SharedProps.Caption = Resources.Strings.strRemoveViewFromCategory;
                        button.SharedProps.AppearancesSmall.Appearance = new Infragistics.Win.Appearance { Image = null };
                        button.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                        toolbarsManager.Tools.Add(button);
                        pop.Tools.AddTool(button.Key);
                    }
                    // The MoveToCategory submenu itself is created once; only its items are
                    // rebuilt below.
                    if (!pop.Tools.Exists("MoveToCategory"))
                    {
                        var subMenu = new PopupMenuTool("MoveToCategory");
                        subMenu.SharedProps.Caption = Resources.Strings.strMoveTo;
                        subMenu.SharedProps.AppearancesSmall.Appearance = new Infragistics.Win.Appearance { Image = null };
                        subMenu.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                        toolbarsManager.Tools.Add(subMenu);
                        pop.Tools.AddTool(subMenu.Key);
                    }
                    PopupMenuTool subMenuTool = (toolbarsManager.Tools["MoveToCategory"] as PopupMenuTool);
                    if (subMenuTool != null)
                    {
                        // The item keys are copied into a list before removal, so the submenu's
                        // collection is not enumerated while tools are removed from the manager.
                        foreach(var it in subMenuTool.Tools.Cast<ToolBase>().Select(i=>i.Key).ToList())
                        {
                            if(toolbarsManager.Tools.Exists(it))
                            {
                                removeTools = toolbarsManager.Tools.IndexOf(it);
                                if (removeTools >= 0)
                                    toolbarsManager.Tools.RemoveAt(removeTools);
                            }
                        }
                        subMenuTool.Tools.Clear();

                        // One text-only item per category, keyed and captioned by its name; a name
                        // already in use as a tool key is skipped, so that category gets no item.
                        foreach (ViewCategory category in document.ViewCategories)
                        {
                            if (toolbarsManager.Tools.Exists(category.ViewCategoryName)) continue;
                            ButtonTool button = new ButtonTool(category.ViewCategoryName);
                            button.SharedProps.Caption = category.ViewCategoryName;
                            button.SharedProps.AppearancesSmall.Appearance = new Infragistics.Win.Appearance { Image = null };
                            button.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                            toolbarsManager.Tools.Add(button);
                            subMenuTool.Tools.AddTool(button.Key);
                        }
                    }
                }
            }
            else if (toolbarsManager.Tools["ultraContextView"] is PopupMenuTool)
            {
                int removeTools = toolbarsManager.Tools.IndexOf("RemoveFromCategory");
                if (removeTools >= 0)
                    toolbarsManager.Tools.RemoveAt(removeTools);
                removeTools = toolbarsManager.Tools.IndexOf("MoveToCategory");
                if (removeTools >= 0)
                {
                    PopupMenuTool subMenuTool = (toolbarsManager.Tools["MoveToCategory"] as PopupMenuTool);
                    if(subMenuTool!=null)
                    {
                        foreach (var it in subMenuTool.Tools.Cast<ToolBase>().Select(i => i.Key).ToList())
                        {
                            if (toolbarsManager.Tools.Exists(it))
                            {
                                removeTools = toolbarsManager.Tools.IndexOf(it);
                                if (removeTools >= 0)
                                    toolbarsManager.Tools.RemoveAt(removeTools);
                            }
                        }
                    }
                    // The index is read again because removing the submenu items can shift
                    // positions in the collection.
                    removeTools = toolbarsManager.Tools.IndexOf("MoveToCategory");
                    toolbarsManager.Tools.RemoveAt(removeTools);
                }
            }
            toolbarsManager.SetContextMenuUltra(tree, "ultraContextView");
        }
        /// <summary>
        /// Entry point for a selection change; it resets toolbar visibility and hands the active
        /// node to the updater for its Tag type.
        /// </summary>
        private void UpdateToolbarsForSelection()
        {
            // Hides every toolbar except "Actions"; each updater then shows only what it needs.
            foreach (UltraToolbar i in toolbarsManager.Toolbars)
                if (i.Key != "Actions") i.Visible = false;
            var w = tree.ActiveNode;
            if (w != null)
            {
                // The checks are separate ifs, not else-ifs, so a Tag matching several types runs
                // each matching updater in this order.
                if (w.Tag is Document)
                    ConfigureProjectToolbars();
                
                                
                if (w.Tag is BBuilding)
                {
                    // The parent is cast with as, so a parent that is not a BEnvironment is passed
                    // on as null.
                    BEnvironment env = (w.Tag as BBuilding).Parent as BEnvironment;
                    ConfigureEnvironmentToolbars(env);
                }

                if (w.Tag is BStory)
                {
                    BBuilding build = (w.Tag as BStory).Parent as BBuilding;
                    ConfigureBuildingToolbars(build);
                }

                if (w.Tag is BApartment)
                {
                    BBuilding build = (w.Tag as BApartment).Parent as BBuilding;
                    ConfigureApartmentToolbars(build);
                }
                if (w.Tag is BFoil)
                {
                    // The story comes from the parent node's Tag; it is null when the parent node
                    // holds no BStory, which hides the story-only tools.
                    BStory story = (w.Parent.Tag as BStory);
                    UpdateFoilToolbars(story);
                }
                if (w.Tag is ViewCollList)
                {
                    UpdateCollectionToolbars();
                }
                if (w.Tag is ViewCategory)
                {
                    UpdateCategoryToolbars(w);
                }
                if (w.Tag is ApartmentList)
                {
                    ConfigureApartmentsToolbars();
                }
                if (w.Tag is IView)
                {
                    UpdateViewToolbars(w);
                }
            }
        }
        /// <summary>
        /// Searches only the top-level tree nodes, comparing Tag to doc by reference; returns null
        /// when none matches.
        /// </summary>
        private UltraTreeNode FindDocumentNode(Document doc)
        {
            foreach (UltraTreeNode node in tree.Nodes)
                if (node.Tag == doc) return node;

            return null;
        }
    }
}
