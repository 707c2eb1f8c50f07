/*
 * A dialog page where the user picks a target foil in a document, building, story and foil tree
 * and chooses which element categories take part. OnInitDialogPage reads a FoilTransferData from
 * Data, turns its stored exclusions into checked categories, and builds the tree through
 * IterateDocuments, AddBuilding, AddStory and AddFoil; UpdateDialogData later turns the checked
 * categories back into exclusions. Checking a foil node in Tree_AfterCheck makes it the only
 * checked node and the target, and btnNewFoil_Click can add a newly created foil.
 * CopyNextDialogPageFinishing validates the choice when the page closes with OK. The
 * updatingDialogData and m_UpdatingSelectionFromTree flags stop handlers from reacting while the
 * page changes its own controls.
 */
namespace Torvolio.DalbeNia.FoilTransfer {
   using System;
   using System.Collections.Generic;
   using System.ComponentModel;
   using System.Drawing;
   using System.Windows.Forms;

   using Torvolio.CyCore;
   using Torvolio.CyCore.Collections;
   using Torvolio.CyCore.Controls;
   using Torvolio.DalbeNia.Resources;
   using Torvolio.CyGUI.Base;
   using Torvolio.CyGUI.Controls;
   using Torvolio.PrilaZo.Collections;

   using Infragistics.Win;
   using Infragistics.Win.UltraWinToolbars;
   using Infragistics.Win.UltraWinTree;

   using Torvolio.CyCore.Undo;

   using Application = Torvolio.CyCore.Application;

   public class FoilTransferSettingsPage: CyUserDialogPage {
      #region Properties

      /// <summary>
      /// Set while Tree_AfterCheck unchecks the other nodes, so the AfterCheck events those changes
      /// raise return at once.
      /// </summary>
      bool                 m_UpdatingSelectionFromTree = false;
      BFoil                m_objSourceFoil             = null;
      /// <summary>
      /// Set by IterateDocuments when at least one selected object forbids BFoilAEC foils;
      /// CopyNextDialogPageFinishing then asks for confirmation.
      /// </summary>
      bool                 m_notCopyableObjects        = false;
      /// <summary>
      /// Set by IterateDocuments when at least one selected object does not forbid BFoilAEC foils.
      /// </summary>
      bool                 m_allCopyableObjects        = false;
      /// <summary>
      /// After OnInitDialogPage these two lists hold what the category tree shows as checked: all
      /// types minus the stored exclusions, and the stored sub-type flags inverted.
      /// </summary>
      TypeList             m_excludedTypes             = null;
      VisibilitySubTypeList m_excludedVisibilitySubTypes = null;

      public FoilTransferSettingsPage() {
         InitializeComponent();
      }

      FoilTransferData   m_Params     = null;
      Categories         m_Categories = null;
      /// <summary>
      /// Foils found in the document while the tree is built; Tree_AfterCheck uses it to tell an
      /// existing target foil from one added by btnNewFoil_Click.
      /// </summary>
      BaseList<BFoil>    m_foilList   = null;

      #endregion Properties

      #region Events

      /// <summary>
      /// Neuinitialisierung des Dialogs
      /// </summary>
      protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e) {
         // Set first so that UpdateDialogData and Tree_BeforeCheck ignore the events raised while
         // the controls are filled.
         this.updatingDialogData = true;
         m_Params = Data as FoilTransferData;

         if (m_Params != null) {
            // Categories given in the parameters take precedence and also limit the category tree;
            // without them, the application-wide categories are used and the tree keeps its own
            // set.
            if (m_Params.Categories.BaseObjectCategories.Count > 0) {
               m_Categories  = m_Params.Categories;
               treeVisibleCategories.SupportedCategories = m_Categories;
            } else {
               m_Categories  = Application.Categories;
            }
            m_excludedTypes               = m_Categories.CreateTypeList();
            m_excludedVisibilitySubTypes  = m_Categories.CreateSubTypeList();

            treeVisibleCategories.BeginTreeUpdate();
            try {
               // The parameters store exclusions while the tree shows inclusions, so each excluded
               // type is removed from the full list. With Wall, Door and Window and Door excluded,
               // Wall and Window end up checked.
               if (m_Params?.ExcludedTypes != null) {
                  foreach (Type eType in m_Params?.ExcludedTypes) {
                     m_excludedTypes.Remove(eType);
                  }
                  treeVisibleCategories.CheckedTypes = m_excludedTypes;

                  // Stored sub-types hold the excluded flags, so their flags are copied onto the
                  // matching sub-type and then inverted to give the flags to check. Sub-types with
                  // no match in the categories are ignored.
                  foreach (VisibilitySubType visibilitySubType in m_Params.ExcludedSubTypes) {
                     VisibilitySubType copySubType = m_excludedVisibilitySubTypes.GetVisibilitySubType(visibilitySubType.BaseObjectType);
                     if (copySubType != null) {
                        copySubType.CopyFlagValuesFrom(visibilitySubType);
                        copySubType.SelectionInvert();
                     }
                  }
               }
               treeVisibleCategories.CheckedSubTypes = m_excludedVisibilitySubTypes;
            } finally {
               treeVisibleCategories.EndTreeUpdate();
            }
            // Building the tree also selects the active foil's node; if a node is selected, its
            // text becomes the initial foil name and it becomes the active node.
            IterateDocuments(Application.ActiveDocument);
            if (uiTreeView.SelectedNodes.Count > 0) {
               m_Params.FoilName = uiTreeView.SelectedNodes[0].Text;
               uiTreeView.ActiveNode = uiTreeView.SelectedNodes[0];
            }
            // Keeps the selection visible when the tree loses focus.
            uiTreeView.HideSelection = false;
         }
         lblFoilName.Text = ((BFoil)m_Params.SourceFoil).NameExtended;
         updatingDialogData = false;
         base.OnInitDialogPage(sender, e);
      }

      /// <summary>
      /// With updateDialogData true, copies the controls into the parameters; with false, fills the
      /// controls from them. Returns UpdateAlreadyInProgress on re-entry and NoParam until
      /// OnInitDialogPage has found parameters.
      /// </summary>
      protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
         if (updatingDialogData) return UpdateDialogDataResult.UpdateAlreadyInProgress;

         if (m_Params == null) return UpdateDialogDataResult.NoParam;

         updatingDialogData = true;
         UpdateDialogDataResult result;
         if (updateDialogData) {
            m_Params.FoilName = txtCopyFoil.Text;
            m_Params.CopyOnlySelected = chkOnlySelected.Checked;
            // The inverse of OnInitDialogPage: refill the list with all types, then remove every
            // checked one, leaving the unchecked types as exclusions. With Wall, Door and Window
            // and only Door unchecked, ExcludedTypes becomes {Door}.
            m_Params.ExcludedTypes.Clear();
            m_Categories.FillTypeList(m_Params.ExcludedTypes);
            foreach (Type eType in treeVisibleCategories.CheckedTypes) {
               m_Params.ExcludedTypes.Remove(eType);
            }
            m_Params.ExcludedSubTypes.Clear();
            // Only sub-types with at least one unchecked flag are stored. Each is copied and
            // inverted so that the stored flags are the unchecked ones, and fully checked
            // sub-types leave no entry.
            foreach (VisibilitySubType visibilitySubType in treeVisibleCategories.CheckedSubTypes) {
               if (visibilitySubType.HasUncheckedFlags) {
                  VisibilitySubType copySubType = new VisibilitySubType(visibilitySubType.BaseObjectType, visibilitySubType.Flags.Length);
                  copySubType.CopyFlagValuesFrom(visibilitySubType);
                  copySubType.SelectionInvert();
                  m_Params.ExcludedSubTypes.Add(copySubType);
               }
            }
            result = UpdateDialogDataResult.Updated;
         } else {
            // Shows the target foil's name, or an empty box when no target exists yet.
            txtCopyFoil.Text       = (m_Params.TargetFoil != null ? ((BGroup)m_Params.TargetFoil).Name : string.Empty);
            chkOnlySelected.Checked = m_Params.CopyOnlySelected;
            result = UpdateDialogDataResult.UpdatedAfterShow;
         }
         updatingDialogData = false;
         return result;
      }

      /// <summary>
      /// IterateDocuments
      /// </summary>
      private void IterateDocuments(Document doc) {
         // Without a document the tree stays empty, and the list and both selection flags keep
         // their previous values.
         if (doc == null) return;

         // Reset on each call, so the list and flags describe only this document and the current
         // selection.
         m_foilList = new BaseList<BFoil>();
         m_notCopyableObjects = false;
         m_allCopyableObjects = false;

         //- gibt es Elemente die verboten für diese Verschiebung sind
         foreach (IBaseObject baseObj in Application.ActiveDocument.SelectedObjects) {
            // An object without IForbiddenFoilsProvider counts as movable; one that lists BFoilAEC
            // as forbidden sets m_notCopyableObjects. The selection is read from the active
            // document rather than from doc, and a mixed selection sets both flags.
            IForbiddenFoilsProvider forbidden = baseObj as IForbiddenFoilsProvider;
            if (forbidden == null || !forbidden.ForbiddenFoils.Contains(typeof(Torvolio.CaltaRa.BFoilAEC))) {
               m_allCopyableObjects = true;
            } else {
               m_notCopyableObjects = true;
            }
         }

         // The key is the document GUID, which child nodes also use as a prefix, so the same
         // object in two documents gets distinct keys.
         UltraTreeNode nodeDocument = uiTreeView.Nodes.Add(doc.DocumentGuid.ToString(), doc.DocumentName);
         nodeDocument.Override.LabelEdit = DefaultableBoolean.True;
         nodeDocument.Tag = doc;

         var env = Torvolio.CaltaRa.AECManager.GetEnvironment(doc);
         // Without an AEC environment the document node is left with no children.
         if (env == null) return;

         uiTreeView.BeginUpdate();
         nodeDocument.Nodes.Clear();
         foreach (Torvolio.CaltaRa.Model.BBuilding eBuilding in env.Buildings) {
            AddBuilding(nodeDocument, eBuilding);
         }
         nodeDocument.Expanded = true;
         uiTreeView.EndUpdate(true);
         uiTreeView.ExpandAll();
      }

      /// <summary>
      /// Hinzufügen eines Gebäudes
      /// </summary>
      private void AddBuilding(UltraTreeNode nodeDocument, Torvolio.CaltaRa.Model.BBuilding building) {
         // The key is the document GUID followed by the object GUID whenever the parent node
         // carries a Document.
         string nodeKey = building.ObjectGuid.ToString();
         Document nodeDoc = nodeDocument.Tag as Document; 
         if (nodeDoc != null) {
            nodeKey = nodeDoc.DocumentGuid.ToString() + nodeKey;
         }
         UltraTreeNode nodeBuilding;
         int idx = nodeDocument.Nodes.IndexOf(nodeKey);
         // An existing node with the same key is replaced at its old position, so adding a
         // building again keeps the tree order and drops its old children.
         if (idx >= 0) {
            nodeDocument.Nodes.RemoveAt(idx);
            nodeBuilding = nodeDocument.Nodes.Insert(idx, nodeKey, building.Props.ObjectName);
         } else {
            nodeBuilding = nodeDocument.Nodes.Add(nodeKey, building.Props.ObjectName);
         }

      // Buildings get no checkbox; only foil nodes can be checked as the target.
      SetNodeProperties(nodeBuilding, false, ResourceHelper.LoadBitmap("Building_16x16.bmp"), building, DefaultableBoolean.True);

         foreach (Torvolio.CaltaRa.Model.BStory eStory in building.Stories) {
            AddStory(nodeDocument, nodeBuilding, eStory);
         }
      }

      /// <summary>
      /// Hinzufügen eines Geschosses
      /// </summary>
      private void AddStory(UltraTreeNode nodeDocument, UltraTreeNode nodeBuilding, Torvolio.CaltaRa.Model.BStory story) {
         string nodeKey = story.ObjectGuid.ToString();
         Document nodeDoc = nodeDocument.Tag as Document;
         if (nodeDoc != null) {
            nodeKey = nodeDoc.DocumentGuid.ToString() + nodeKey;
         }
         UltraTreeNode nodeStory;
         int idx = nodeBuilding.Nodes.IndexOf(nodeKey);
         if (idx >= 0) {
            nodeBuilding.Nodes.RemoveAt(idx);
            nodeStory = nodeBuilding.Nodes.Insert(idx, nodeKey, story.Props.ObjectName);
         } else {
            nodeStory = nodeBuilding.Nodes.Add(nodeKey, story.Props.ObjectName);
         }
         SetNodeProperties(nodeStory, false, ResourceHelper.LoadBitmap("Story_16x16.bmp"), story, DefaultableBoolean.True);
         foreach (IBaseObject iObj in story.Foils.BaseObjectList) {
            BFoil foil = (BFoil)iObj;
            if (foil != null) {
               AddFoil(nodeDocument, nodeStory, foil);
            }
         }
         // Stories without any foil are removed, so only stories that offer a target appear.
         if (nodeStory.Nodes.Count == 0) {
            nodeBuilding.Nodes.Remove(nodeStory);
            return;
         }

         nodeStory.Expanded = true;
      }

      /// <summary>
      /// Hinzufügen eines Foils
      /// </summary>
      private UltraTreeNode AddFoil(UltraTreeNode nodeDocument, UltraTreeNode nodeStory, BFoil foil, bool skip = false) {
         // Foils added with skip, as btnNewFoil_Click does, stay out of m_foilList, and
         // Tree_AfterCheck then treats them as new foils.
         if (!skip) m_foilList.Add(foil);
         string nodeKey = foil.ObjectGuid.ToString();
         Document nodeDoc = nodeDocument.Tag as Document;
         UltraTreeNode nodeFoil = null;
         if (nodeDoc != null) {
            nodeKey = nodeDoc.DocumentGuid.ToString() + nodeKey;
         }
         // Any exception while the node is built is caught, and the node as far as it was created
         // is returned, or null if Add itself failed.
         try {

            nodeFoil = nodeStory.Nodes.Add(nodeKey, foil.Name);

            // SetNodeProperties checks the box, so it is cleared right after and no foil starts as
            // the target.
            SetNodeProperties(nodeFoil, true, ResourceHelper.LoadBitmap("imgFoil16"), foil, DefaultableBoolean.True);
            nodeFoil.CheckedState = CheckState.Unchecked;
            // The active foil starts selected, which OnInitDialogPage uses to prefill the foil
            // name.
            nodeFoil.Selected = foil == Application.ActiveFoil;
            IRestrictedFoil restFoil = foil as IRestrictedFoil;
            // A restricted foil is enabled only if the active view's view manager type is among
            // its allowed types; without an active view the node stays enabled.
            if (restFoil != null && Application.ActiveView != null) {
               nodeFoil.Enabled = restFoil.AllowedViewMans.Contains(Application.ActiveView.ViewMap.ViewMan.GetType());
            }
            // Nested foils are added recursively below their parent foil's node, and each one also
            // enters m_foilList.
            foreach (IBaseObject eFoil in foil.BaseObjectList) {
               BFoil subFoil = eFoil as BFoil;
               if (subFoil != null) {
                  AddFoil(nodeDocument, nodeFoil, subFoil);
               }
            }
         } catch { }
         return nodeFoil;
      }

      /// <summary>
      /// Setzen der Eigenschaften des Knotens
      /// </summary>
      static void SetNodeProperties(UltraTreeNode node, bool checkBox, Image image, object tag, DefaultableBoolean edit) {
         // Only foil nodes pass true; they get checkbox style and start checked until AddFoil
         // clears them.
         if (checkBox) {
            node.Override.NodeStyle = NodeStyle.CheckBox;
            node.CheckedState = CheckState.Checked;
         }
         node.LeftImages.Add(image);
         node.Override.LabelEdit = edit;
         node.Tag = tag;
      }

      /// <summary>
      /// check the TreeNode
      /// </summary>
      private void Tree_AfterCheck(object sender, NodeEventArgs e) {
         // Ignores the AfterCheck events raised by UncheckNodes and by checking the node again
         // below.
         if (m_UpdatingSelectionFromTree) {
            return;
         }

         // Checking a node makes it the only checked node: every node under the first root is
         // unchecked, then this one is checked again. Only BFoilAEC tags become the target, and
         // NewFoil is true when the foil was not found while the tree was built.
         if (e.TreeNode.CheckedState == CheckState.Checked) {
            m_UpdatingSelectionFromTree = true;
            if (uiTreeView.Nodes.Count > 0) {
               UncheckNodes(uiTreeView.Nodes[0]);
            }
            e.TreeNode.CheckedState = CheckState.Checked;
            Torvolio.CaltaRa.BFoilAEC foil = e.TreeNode.Tag as Torvolio.CaltaRa.BFoilAEC;
            if (foil != null) {
               m_Params.TargetFoil = foil;

               if (!m_foilList.Contains(foil)) {
                  m_Params.NewFoil = true;

               } else {
                  m_Params.NewFoil = false;
               }
               txtCopyFoil.Text    = ((BGroup)m_Params.TargetFoil).Name;
            }
            m_UpdatingSelectionFromTree = false;
         } else {
            // Unchecking the target clears it, so CopyNextDialogPageFinishing reports that no foil
            // is chosen.
            m_Params.TargetFoil = null;
         }
      }

      /// <summary>
      /// uncheck the Node
      /// </summary>
      private void UncheckNodes(UltraTreeNode nodeFoil) {
         // Walks the subtree depth-first, unchecking each child before its own children.
         if (nodeFoil == null) return;
         nodeFoil.CheckedState = CheckState.Unchecked;
         foreach (UltraTreeNode subNode in nodeFoil.Nodes) {
            subNode.CheckedState = CheckState.Unchecked;
            if (subNode.Nodes.Count > 0) {
               UncheckNodes(subNode);
            }
         }
      }

      public void Initialize(BFoil objFoil) {
         m_objSourceFoil = objFoil;
      }

      /// <summary>
      /// Abschliessen des Dialogs
      /// </summary>
      private void CopyNextDialogPageFinishing(object sender, CyFinishDialogEventArgs e) {
         // The checks run only when the page closes with OK, and setting e.Cancel keeps the page
         // open. The branches exclude one another: when the selection holds forbidden objects, the
         // same-foil warning is not reached.
         if (e.Result != DialogResult.OK) return;

         // no foil chosen yet
         if (m_Params.TargetFoil == null) {
            MessageBox.Show(Strings.strNoFoilChosen, Strings.strMoveTo, MessageBoxButtons.OK, MessageBoxIcon.Information);
            e.Cancel = true;
         } else if (m_Params.TargetFoil != null && m_notCopyableObjects) {
            // a target foil is chosen, but the selection contains elements that cannot be moved
            if (MessageBox.Show(Strings.msgNotCopyableObjects, Strings.strMoveObjects, MessageBoxButtons.OKCancel) == DialogResult.Cancel) {
               e.Cancel = true;
            }
         } else if (m_Params.TargetFoil == m_Params.SourceFoil) {
            // warning, if user want to copy from the source foil to the source foil
            if (MessageBox.Show(Strings.msgSameFoilNotAllowed, Strings.strCopyFoil, MessageBoxButtons.OKCancel) == DialogResult.Cancel) {
               e.Cancel = true;
            }
         }
      }

      #endregion Events

      private void treeView_AfterSelect(object sender, SelectEventArgs e) {

      }

      private void btnNewFoil_Click(object sender, EventArgs e) {
         // The story is taken from the selected node or, failing that, from its parent, so a foil
         // directly under a story also works; deeper selections show a message instead.
         if (uiTreeView.SelectedNodes.Count == 0) return;
         UltraTreeNode treeNode = uiTreeView.SelectedNodes[0];
         Torvolio.CaltaRa.Model.BStory selectedStory = treeNode.Tag as Torvolio.CaltaRa.Model.BStory;
         if (selectedStory == null) {
            treeNode = uiTreeView.SelectedNodes[0].Parent;
            selectedStory = treeNode?.Tag as Torvolio.CaltaRa.Model.BStory;
         }
         if (selectedStory == null) {
            MessageBox.Show("Kein Geschoss selektiert");
            return;
         }
         // The new foil copies the working plane of the story's current foil and is kept only if
         // its own dialog ends with OK.
         WorkingPlane wp = new WorkingPlane(selectedStory.CurrentFoil.WorkingPlane);
         var newFoil = new Torvolio.CaltaRa.BFoilAEC(selectedStory.Document, selectedStory, Torvolio.CaltaRa.ResourceHelper.GetString("strNewFoil"), wp);
         if (newFoil.ShowDialog() != DialogResult.OK) return;

         uiTreeView.BeginUpdate();
         // Added with skip so it stays out of m_foilList; the first root node supplies the
         // document GUID for the key.
         var nodeFoil = AddFoil(uiTreeView.Nodes[0], treeNode, newFoil, true);
         uiTreeView.EndUpdate();
         m_Params.TargetFoil = newFoil;
         uiTreeView.ExpandAll();
         nodeFoil.Selected = true;
         // Checking the node raises AfterCheck, which unchecks the others and sets NewFoil to true
         // because the foil is not in m_foilList.
         nodeFoil.CheckedState = CheckState.Checked;

         base.OnDialogPageChanged(sender, e);
      }

      /// <summary>
      /// Cancels any check change on the source foil's node, so that node can never become the
      /// target; the check is skipped while OnInitDialogPage fills the page.
      /// </summary>
      private void Tree_BeforeCheck(object sender, BeforeCheckEventArgs e) {
         if (updatingDialogData) return;
         if (e.TreeNode.Tag == m_Params.SourceFoil) {
            MessageBox.Show(Strings.msgSameFoilNotAllowed, Strings.strCopyFoil);
            e.Cancel = true;
         }
      }

      #region Designer

      private System.ComponentModel.IContainer components = null;
      private Infragistics.Win.UltraWinTree.UltraTree uiTreeView;
      private System.Windows.Forms.GroupBox grpCopyOptions;
      private System.Windows.Forms.Label lblElements;
      private Torvolio.CyCore.Controls.CategoriesTree treeVisibleCategories;
      private System.Windows.Forms.CheckBox chkOnlySelected;
      private System.Windows.Forms.GroupBox grpFoilTree;
      private System.Windows.Forms.Button btnNewFoil;
      private System.Windows.Forms.Label lblCopyTo;
      private System.Windows.Forms.TextBox txtCopyFoil;
      private System.Windows.Forms.Label lblFoilName;
      private System.Windows.Forms.Label lblSourceFoil;

      /// <summary>
      /// Disposes the component container together with the page.
      /// </summary>
      protected override void Dispose(bool disposing) {
         if (disposing && components != null) {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Besides the layout, this wires the tree's BeforeCheck, AfterCheck and AfterSelect
      /// handlers, the new-foil button, and the FinishingDialogPage validation.
      /// </summary>
      private void InitializeComponent() {
         this.components = new System.ComponentModel.Container();
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FoilTransferSettingsPage));
         this.uiTreeView = new Infragistics.Win.UltraWinTree.UltraTree();
         this.grpCopyOptions = new System.Windows.Forms.GroupBox();
         this.lblCopyTo = new System.Windows.Forms.Label();
         this.txtCopyFoil = new System.Windows.Forms.TextBox();
         this.btnNewFoil = new System.Windows.Forms.Button();
         this.chkOnlySelected = new System.Windows.Forms.CheckBox();
         this.treeVisibleCategories = new Torvolio.CyCore.Controls.CategoriesTree();
         this.lblElements = new System.Windows.Forms.Label();
         this.grpFoilTree = new System.Windows.Forms.GroupBox();
         this.lblSourceFoil = new System.Windows.Forms.Label();
         this.lblFoilName = new System.Windows.Forms.Label();
         ((System.ComponentModel.ISupportInitialize)(this.uiTreeView)).BeginInit();
         this.grpCopyOptions.SuspendLayout();
         this.grpFoilTree.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
         this.SuspendLayout();
         // 
         // uiTreeView
         // 
         resources.ApplyResources(this.uiTreeView, "treeView");
         this.uiTreeView.Name = "treeView";
         this.uiTreeView.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.Tree_AfterCheck);
         this.uiTreeView.AfterSelect += new Infragistics.Win.UltraWinTree.AfterNodeSelectEventHandler(this.treeView_AfterSelect);
         this.uiTreeView.BeforeCheck += new Infragistics.Win.UltraWinTree.BeforeCheckEventHandler(this.Tree_BeforeCheck);
         // 
         // grpCopyOptions
         // 
         this.grpCopyOptions.Controls.Add(this.lblCopyTo);
         this.grpCopyOptions.Controls.Add(this.txtCopyFoil);
         this.grpCopyOptions.Controls.Add(this.btnNewFoil);
         this.grpCopyOptions.Controls.Add(this.chkOnlySelected);
         this.grpCopyOptions.Controls.Add(this.treeVisibleCategories);
         this.grpCopyOptions.Controls.Add(this.lblElements);
         resources.ApplyResources(this.grpCopyOptions, "grpCopyOptions");
         this.grpCopyOptions.Name = "grpCopyOptions";
         this.grpCopyOptions.TabStop = false;
         // 
         // lblCopyTo
         // 
         resources.ApplyResources(this.lblCopyTo, "lblCopyTo");
         this.lblCopyTo.Name = "lblCopyTo";
         // 
         // txtCopyFoil
         // 
         resources.ApplyResources(this.txtCopyFoil, "txtCopyFoil");
         this.txtCopyFoil.Name = "txtCopyFoil";
         // 
         // btnNewFoil
         // 
         resources.ApplyResources(this.btnNewFoil, "btnNewFoil");
         this.btnNewFoil.Name = "btnNewFoil";
         this.btnNewFoil.UseVisualStyleBackColor = true;
         this.btnNewFoil.Click += new System.EventHandler(this.btnNewFoil_Click);
         // 
         // chkOnlySelected
         // 
         resources.ApplyResources(this.chkOnlySelected, "chkOnlySelected");
         this.chkOnlySelected.Name = "chkOnlySelected";
         this.chkOnlySelected.UseVisualStyleBackColor = true;
         // 
         // treeVisibleCategories
         // 
         this.treeVisibleCategories.ExtendedCheckBoxes = true;
         resources.ApplyResources(this.treeVisibleCategories, "treeVisibleCategories");
         this.treeVisibleCategories.Name = "treeVisibleCategories";
         this.treeVisibleCategories.ShowVisibilitySubTypes = true;
         // 
         // lblElements
         // 
         resources.ApplyResources(this.lblElements, "lblElements");
         this.lblElements.Name = "lblElements";
         // 
         // grpFoilTree
         // 
         this.grpFoilTree.Controls.Add(this.lblFoilName);
         this.grpFoilTree.Controls.Add(this.lblSourceFoil);
         this.grpFoilTree.Controls.Add(this.uiTreeView);
         resources.ApplyResources(this.grpFoilTree, "grpFoilTRee");
         this.grpFoilTree.Name = "grpFoilTRee";
         this.grpFoilTree.TabStop = false;
         // 
         // lblSourceFoil
         // 
         resources.ApplyResources(this.lblSourceFoil, "lblSourceFoil");
         this.lblSourceFoil.Name = "lblSourceFoil";
         // 
         // lblFoilName
         // 
         resources.ApplyResources(this.lblFoilName, "lblFoilName");
         this.lblFoilName.Name = "lblFoilName";
         // 
         // FoilTransferSettingsPage
         // 
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.Controls.Add(this.grpFoilTree);
         this.Controls.Add(this.grpCopyOptions);
         this.Name = "FoilTransferSettingsPage";
         this.FinishingDialogPage += new Torvolio.CyGUI.Base.CyFinishDialogEventHandler(this.CopyNextDialogPageFinishing);
         ((System.ComponentModel.ISupportInitialize)(this.uiTreeView)).EndInit();
         this.grpCopyOptions.ResumeLayout(false);
         this.grpCopyOptions.PerformLayout();
         this.grpFoilTree.ResumeLayout(false);
         this.grpFoilTree.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
         this.ResumeLayout(false);
      }

      #endregion Designer
   }
}
