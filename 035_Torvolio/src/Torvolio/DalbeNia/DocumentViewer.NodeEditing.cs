using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa.Model;

using Torvolio.CyCore;
using Torvolio.CyCore.ViewCategories;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CyGUI;

using Torvolio.PrilaZo;

using Torvolio.DalbeNia.Misc;
using Torvolio.DalbeNia.Resources;

using Infragistics.Win;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;

using Application = Torvolio.CyCore.Application;

namespace Torvolio.DalbeNia
{
	public partial class DocumentViewer : UserControl, ISupportInitialize
	{
        #region Private Methods

        /// <summary>
        /// Applies an edited node label to whatever the node's Tag holds. Every non-document tag
        /// type is tested separately, so several of them can act on the same edit.
        /// </summary>
        private void NodeTextEdited(object sender, NodeEventArgs e)
        {
            //If the tag is a document then adjust the name of views accordingly
            Document doc = e.TreeNode.Tag as Document;
            if (doc != null)
            {
                // Each view name is rebuilt as the new document name, the separator, then the
                // foil's own view name. For example, renaming to "Block A" with a foil named
                // "Ground" gives "Block A", separator, "Ground".
                doc.DocumentName = e.TreeNode.Text;

                //Adjust the views if nessary
                foreach (IView view in doc.Views)
                {
                    // Check the view for the title reference
                    string viewname = view.ViewMap.ViewFoil.ViewName;

                    //Now create a new name
                    string newName = e.TreeNode.Text + Document.docNameViewNameSeperator + viewname;

                    //Set the new view
                    view.ViewName = newName;

                    //Update all views/maps
                    view.ViewMap.UpdateView(ViewUpdateReason.ViewNameChanged, view.ViewMap);
                }

                //Update the title bar
                Application.MDIParent.UpdateTitleBar();

                //Default view category update
                RefreshDocumentNode(doc);

            }
            else
            {
                //if the tag ('tagged data') is an IView interface then adjust the view
                IView view = e.TreeNode.Tag as IView;
                if (view != null)
                {
                    Document viewDocument = view.Document;
                    BView view_foil = view.ViewMap.ViewFoil;

                    // An undo entry is opened only when none is current, so this rename joins an
                    // edit already in progress instead of starting a second entry.
                    if (viewDocument.DocUndoManager.CurrentEntry == null)
                        viewDocument.DocUndoManager.AddOneEntry(UndoManager.UndoType.Edit, view_foil);

                    // Get the new view names
                    string newViewName;
                    // Only the first separator splits the label. Text before it becomes the
                    // document name and text after it the view name.
                    int charPos = e.TreeNode.Text.IndexOf(Document.docNameViewNameSeperator);
                    // With no separator the whole label is the view name, and the node text is
                    // rewritten with the document name in front. The full view name set below then
                    // uses this rewritten text.
                    if (charPos < 0)
                    {
                        // COULD NOT FIND THE SEPERATOR - JUST UPDATE THE VIEW NAME
                        newViewName = e.TreeNode.Text;

                        // Create a new name from the document name
                        e.TreeNode.Text = viewDocument.DocumentName + Document.docNameViewNameSeperator + newViewName;

                    }
                    else
                    {
                        // FOUND THE SEPERATOR - NOW SEPERATE A DOCUMENT NAME
                        newViewName = e.TreeNode.Text.Substring(charPos + Document.docNameViewNameSeperator.Length);

                        // Set document name
                        viewDocument.DocumentName = e.TreeNode.Text.Substring(0, charPos);
                    }

                    // SET THE VIEW NAMES
                    view_foil.ViewName = newViewName;
                    // The view carries the full "document + separator + view" label, while its
                    // foil holds only the view part.
                    view.ViewName = e.TreeNode.Text;

                    // Update view maps
                    view.ViewMap.UpdateView(ViewUpdateReason.ViewNameChanged, view.ViewMap);

                    //Default view category update
                    RefreshDocumentNode(viewDocument);
                }

                //STORY
                BStory story = e.TreeNode.Tag as BStory;

                if (story != null)
                {
                    story.Props.ObjectName = e.TreeNode.Text;
                }


                //FOIL
                BFoil foil = e.TreeNode.Tag as BFoil;

                if (foil != null)
                {
                    // Same rule as for views: the rename joins an open undo entry if one exists.
                    if (foil.Document.DocUndoManager.CurrentEntry == null)
                        foil.Document.DocUndoManager.AddOneEntry(UndoManager.UndoType.Edit, foil);

                    foil.Name = e.TreeNode.Text;
                }

                //BUILDING
                BBuilding bulding = e.TreeNode.Tag as BBuilding;

                if (bulding != null)
                {
                    bulding.Props.ObjectName = e.TreeNode.Text;
                }

                //APARTMENT
                BApartment apartment = e.TreeNode.Tag as BApartment;

                if (apartment != null)
                {
                    apartment.Props.ObjectName = e.TreeNode.Text;

                    // Notify the rooms of the name change
                    foreach (BRoom room in apartment.Props.Rooms)
                    {
                        room.FireChangedEvent(false);
                    }
                }

                //If this is a view category then fire the event
                ViewCategory viewCategory = e.TreeNode.Tag as ViewCategory;

                if (viewCategory != null)
                {
                    // The owning document is taken from two levels above the category node. If
                    // that tag is not a Document, nothing is renamed.
                    Document categoryDocument = e.TreeNode.Parent.Parent.Tag as Document;

                    if (categoryDocument != null)
                        categoryDocument.ViewCategories.Find(delegate(ViewCategory vc) { return vc == viewCategory; }).ViewCategoryName = e.TreeNode.Text;
                }
            }
        }

        private void HandleNodeChecked(object sender, NodeEventArgs e)
        {
            // The code here sets CheckedState itself, which raises this event again; while either
            // flag is set, those nested events return at once.
            if (isUpdating || forceFoilSelection)
                return;

            // The active view map takes precedence; the node's own view map is used only when
            // nothing is active.
            IViewMap vm = Application.ActiveViewMap;

            if (vm == null)
                vm = GetViewMap(e.TreeNode);           //Am I a view?

            //Do we have a view map?
            if (vm == null)
                return;

            bool bUpdateViews = true;
            ViewMan vMan = vm.ViewMan;

            //Check if this is a category
            if (e.TreeNode.Tag is ViewCategory)
            {
                // Runs before the visible views are counted, so the count below already reflects
                // the views the category change hid.
                ApplyCategoryCheck(vMan, e.TreeNode);
            }

            //Count the number if visible views
            IView iView = e.TreeNode.Tag as IView;

            int visibleViews = 0;

            foreach (IView view in vMan.ViewManDoc.Views)
                if (view.ViewMap.ViewForm.Visible)
                    visibleViews++;


            // Unchecking the only view, or the last visible one, is refused. For example, with
            // three views and one visible, unchecking that one re-checks it under isUpdating and
            // skips the visibility update.
            if (e.TreeNode.CheckedState == CheckState.Unchecked && iView != null)
            {
                //Are we the last remaining visible view
                if (vMan.ViewManDoc.Views.Count <= 1 || visibleViews <= 1)
                {
                    isUpdating = true;
                    e.TreeNode.CheckedState = CheckState.Checked;     //do not allow
                    bUpdateViews = false;
                    isUpdating = false;
                }
            }
            else if (iView != null)            // We are checking a view - stop the view category control
                forceFoilSelection = false;


            if (bUpdateViews)
            {
                // Held true across SetViewVisibility and UpdateCheckedStates so the check changes
                // they make do not re-enter this handler.
                forceFoilSelection = true;

                //From here we update the rest of the tree
                SetViewVisibility(vMan, e.TreeNode, e.TreeNode.CheckedState == CheckState.Checked);

                // Update all nodes (i.e. buildings and apartments) based on information from the view maps...
                UltraTreeNode viewManNode = FindDocumentNode(vMan.ViewManDoc);

                // Check states are refreshed from the active view's manager when there is one,
                // while the node being refreshed still belongs to the original document.
                vMan = (Application.ActiveView != null && Application.ActiveView.ViewMap != null ? Application.ActiveView.ViewMap.ViewMan : vMan);

                UpdateCheckedStates(vMan, viewManNode);

                vMan.AdjustVisibility();
                forceFoilSelection = false;

            }
        }

        /// <summary>
        /// Pushes a category's checkbox down to its view nodes. Both flags are set so each child's
        /// CheckedState change is ignored by HandleNodeChecked.
        /// </summary>
        private void ApplyCategoryCheck(ViewMan vm, UltraTreeNode treeNode)
        {
            forceFoilSelection = true;
            isUpdating = true;

            //See if this is a category
            if (treeNode.Tag is ViewCategory)
            {
                foreach (UltraTreeNode tn in treeNode.Nodes)
                {
                    //If the category is made visible then make all the views visible
                    if (treeNode.CheckedState == CheckState.Checked)
                    {
                        tn.CheckedState = treeNode.CheckedState;
                        SetViewVisibility(null, tn, treeNode.CheckedState == CheckState.Checked);
                    }
                    else
                    {
                        //Count the number of visible views
                        int visibleViews = vm.ViewManDoc.Views.Cast<IView>().Count(a=>a.ViewMap.ViewForm.Visible);

                        // The visible count is taken again for every child, so hiding stops once
                        // one visible view is left. That view stays checked.
                        if (vm.ViewManDoc.Views.Count > 1 && visibleViews > 1)
                        {
                            tn.CheckedState = treeNode.CheckedState;
                            SetViewVisibility(null, tn, treeNode.CheckedState == CheckState.Checked);
                        }
                    }
                }
            }

            isUpdating = false;
            forceFoilSelection = false;
        }

        // CHANGE OBJECT LAYER(S)
        private void PromptChangeSelectedFoil(IView view, Guid cmd)
        {
            // Get the document (as these methods can come from a context menu)
            Document doc = view.Document;

            // With no document or an empty selection, no dialog is shown.
            if (doc == null)
                return;

            // Make sure there are objects to work with
            if (doc.SelectedObjects.Count < 1)
                return;

            // Get the foil 'we from'
            BFoil srcFoil = doc.SelectedObjects[0].Foil;

            // Get the new object layer
            // Open the change foil dialog
            ChangeFoilDialog cfDlg = new Torvolio.DalbeNia.Misc.ChangeFoilDialog();

            // Initialize
            cfDlg.Initialize(srcFoil);

            // Open the dialog box
            if (cfDlg.ShowDialog() == DialogResult.OK)
            {
                // Change the foil to the new layer...
                doc.ChangeObjectFoil(doc.SelectedObjects, cfDlg.DestinationFoil, true);
            }
            cfDlg.Dispose();
        }

        // APARTMENT VIEW - CHANGE OBJECT LAYER(S)
        private void PromptChangeSelectedFoilCopy(IView view, Guid cmd)
        {
            // Get the document (as these methods can come from a context menu)
            Document doc = view.Document;

            // Same flow as PromptChangeSelectedFoil: a null document or empty selection returns
            // before the dialog.
            if (doc == null)
                return;

            // Make sure there are objects to work with
            if (doc.SelectedObjects.Count < 1)
                return;

            // Get the foil 'we from'
            BFoil srcFoil = doc.SelectedObjects[0].Foil;

            // Get the new object layer
            // Open the change foil dialog
            ChangeFoilDialog cfDlg = new Torvolio.DalbeNia.Misc.ChangeFoilDialog();

            // Initialize
            cfDlg.Initialize(srcFoil);

            // Open the dialog box
            if (cfDlg.ShowDialog() == DialogResult.OK)
            {
                // Change the foil to the new layer...
                doc.ChangeObjectFoil(doc.SelectedObjects, cfDlg.DestinationFoil, true);
            }
            cfDlg.Dispose();
        }

        /// <summary>
        ///  UI Setters where necessary
        /// </summary>

        private void ConfigureProjectToolbars()
        {
            // Each Configure method sets only the tools it names; any other tool keeps the state
            // left by the previous call. The Default toolbar takes column 0 and the toolbar for
            // the item kind takes column 1.
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["SetCurrent"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["Properties"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["NewFoil"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["Color2DRep"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Project"].DockedColumn = 1;
            toolbarsManager.Toolbars["Project"].DockedRow = 0;
            toolbarsManager.Toolbars["Project"].Visible = true;

            toolbarsManager.Toolbars["Project"].Tools["NewBuilding"].SharedProps.Visible = true;

            toolbarsManager.Toolbars["Default"].Tools["CopyFoil"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Visible = false;

            // The tree's context menu is swapped to match the kind of item selected.
            toolbarsManager.SetContextMenuUltra(tree, "ultraContextProject");
        }
        private void ConfigureEnvironmentToolbars(BEnvironment enviro)
        {
            // 'Default ToolBar'
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["SetCurrent"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["Properties"].SharedProps.Visible = true;
            // Delete is offered only while the environment has more than one building.
            toolbarsManager.Toolbars["Default"].Tools["Delete"].SharedProps.Visible = (enviro.Buildings.Count > 1);
            toolbarsManager.Toolbars["Default"].Tools["NewFoil"].SharedProps.Visible = false;

            toolbarsManager.Toolbars["Default"].Tools["CopyFoil"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Visible = false;

            // 'Building ToolBar'
            toolbarsManager.Toolbars["Building"].DockedColumn = 1;
            toolbarsManager.Toolbars["Building"].DockedRow = 0;
            toolbarsManager.Toolbars["Building"].Visible = true;
            toolbarsManager.Toolbars["Building"].Tools["NewStoryAbove"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Building"].Tools["NewStoryBelow"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Building"].Tools["NewApartment"].SharedProps.Visible = true;
            // Moving and sorting need at least two buildings, so these tools are hidden for one.
            toolbarsManager.Toolbars["Building"].Tools["BuildingMoveUp"].SharedProps.Visible = (enviro.Buildings.Count > 1);
            toolbarsManager.Toolbars["Building"].Tools["BuildingMoveDown"].SharedProps.Visible = (enviro.Buildings.Count > 1);
            toolbarsManager.Toolbars["Building"].Tools["BuildingSortAscending"].SharedProps.Visible = (enviro.Buildings.Count > 1);
            toolbarsManager.Toolbars["Building"].Tools["BuildingSortDescending"].SharedProps.Visible = (enviro.Buildings.Count > 1);

            toolbarsManager.SetContextMenuUltra(tree, "ultraContextBuilding");
        }
        private void ConfigureBuildingToolbars(BBuilding bldg)
        {
            // 'Default ToolBar'
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["SetCurrent"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["Properties"].SharedProps.Visible = true;
            // Delete is offered only while the building has more than one story.
            toolbarsManager.Toolbars["Default"].Tools["Delete"].SharedProps.Visible = (bldg.Stories.Count > 1);
            // Set through InstanceProps, so only the Default toolbar's NewFoil is hidden. The
            // Story toolbar's NewFoil, made visible through SharedProps below, still shows.
            toolbarsManager.Toolbars["Default"].Tools["NewFoil"].InstanceProps.Visible = DefaultableBoolean.False;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoil"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["Color2DRep"].SharedProps.Visible = false;

            // 'Story ToolBar'
            toolbarsManager.Toolbars["Story"].DockedColumn = 1;
            toolbarsManager.Toolbars["Story"].DockedRow = 0;
            toolbarsManager.Toolbars["Story"].Visible = true;
            toolbarsManager.Toolbars["Story"].Tools["NewFoil"].SharedProps.Visible = true;

            toolbarsManager.SetContextMenuUltra(tree, "ultraContextStory");
        }
        private void ConfigureApartmentsToolbars()
        {
            // 'Default ToolBar'
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["SetCurrent"].SharedProps.Visible = false;   // only for views/foils

            toolbarsManager.Toolbars["Default"].Tools["Properties"].SharedProps.Visible = false;   // only for views

            toolbarsManager.Toolbars["Default"].Tools["Rename"].SharedProps.Visible = true;   // show for all but project level

            toolbarsManager.Toolbars["Default"].Tools["Delete"].SharedProps.Visible = false;   // only for apartments and foils
            toolbarsManager.Toolbars["Default"].Tools["NewFoil"].SharedProps.Visible = false;

            toolbarsManager.Toolbars["Default"].Tools["CopyFoil"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Visible = false;

            toolbarsManager.SetContextMenuUltra(tree, "ultraContextApartments");
        }

        private void ConfigureApartmentToolbars(BBuilding bldg)
        {
            // 'Default ToolBar'
            toolbarsManager.Toolbars["Default"].DockedColumn = 0;
            toolbarsManager.Toolbars["Default"].Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["SetCurrent"].SharedProps.Visible = false;   // only for views/foils

            toolbarsManager.Toolbars["Default"].Tools["Properties"].SharedProps.Visible = true;

            // Enable Delete to Delete Apartments
            toolbarsManager.Toolbars["Default"].Tools["Delete"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Default"].Tools["NewFoil"].SharedProps.Visible = false;

            toolbarsManager.Toolbars["Default"].Tools["CopyFoil"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["CopyFoilSelected"].SharedProps.Visible = false;
            toolbarsManager.Toolbars["Default"].Tools["Color2DRep"].SharedProps.Visible = false;

            // 'Apartment ToolBar'
            toolbarsManager.Toolbars["Apartment"].DockedColumn = 1;
            toolbarsManager.Toolbars["Apartment"].Visible = true;
            toolbarsManager.Toolbars["Apartment"].Tools["ApartmentMoveUp"].SharedProps.Visible = true;
            toolbarsManager.Toolbars["Apartment"].Tools["ApartmentMoveDown"].SharedProps.Visible = true;

            // Create a menu item 'New Apartment View' in the apartment context menu
            PopupMenuTool apartmentContextMenu = toolbarsManager.Tools["ultraContextApartment"] as PopupMenuTool;

            // The button is created once. Later calls find it by key and skip adding it, so it is
            // never duplicated.
            if (apartmentContextMenu != null && apartmentContextMenu.Tools.Exists("NewApartmentView") == false)
            {
                // Add a new button tool
                ButtonTool newAptViewButton = new ButtonTool("NewApartmentView");

                newAptViewButton.SharedProps.Caption = Strings.strNewApartmentView;
                // An empty appearance gives the button no image. With ImageOnlyOnToolbars the menu
                // entry shows its caption.
                Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
                appearance.Image = null;
                newAptViewButton.SharedProps.AppearancesSmall.Appearance = appearance;

                newAptViewButton.SharedProps.DisplayStyle = ToolDisplayStyle.ImageOnlyOnToolbars;

                // Add to the tools collection
                toolbarsManager.Tools.Add(newAptViewButton);

                // The tool is registered on the manager first, because the menu adds it by key.
                apartmentContextMenu.Tools.AddTool(newAptViewButton.Key);
            }

            toolbarsManager.SetContextMenuUltra(tree, "ultraContextApartment");
        }
        #endregion
    }
}
