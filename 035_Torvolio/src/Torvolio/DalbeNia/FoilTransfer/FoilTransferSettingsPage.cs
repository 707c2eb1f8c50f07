/*
 * Implements a dialog page where the user picks the target foil of a foil transfer and chooses
 * which element categories take part. OnInitDialogPage reads the page's FoilTransferData and turns
 * its stored exclusions into checked types and subtypes in the categories tree. It then fills the
 * foil tree with document, buildings, stories and foils. Checking a foil node makes it the single
 * target, and the new-foil button adds and checks a freshly created foil. UpdateDialogData writes
 * the choices back as exclusion lists. The updatingDialogData flag blocks data updates and the
 * source-foil guard while the page fills itself, and FinishingDialogPage validates the target
 * before the page may finish.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Infragistics.Win;
using Infragistics.Win.UltraWinTree;
using System;
using System.Drawing;
using System.Windows.Forms;
using AECResourceHelper = Torvolio.CaltaRa.ResourceHelper;
using Application = Torvolio.CyCore.Application;
using Document = Torvolio.CyCore.Document;
using TransferConfig = DocumentDialogs.FoilTransferData;

namespace Torvolio.DalbeNia.FoilTransfer {
    /// <summary>
    /// Eigenschaftsseite der Geschossübertragung.
    /// </summary>
    public partial class FoilTransferSettingsPage : CyUserDialogPage {

        /// <summary>
        /// Guard for treeView_AfterCheck: it is set while that handler unchecks every node and
        /// re-checks the clicked one, so those changes return early instead of running the handler
        /// again.
        /// </summary>
        private bool _chechedStateSuppress = false;
        private BFoil _trFoil;
        /// <summary>
        /// Set when any selected object lists BFoilAEC among its forbidden foils; while it is set,
        /// finishing with a target asks the user to confirm.
        /// </summary>
        private bool _containsNotCopyableObjects = false;

        /// <summary>
        /// Derived from _categories with the stored exclusions taken out, and handed to the
        /// categories tree as its checked state.
        /// </summary>
        private TypeList _visibleTypes;
        private VisibilitySubTypeList _visibleSubTypes;

        /// <summary>
        /// The page's Data as FoilTransferData; it is null when Data has another type, and
        /// UpdateDialogData then returns SilentError.
        /// </summary>
        private TransferConfig _dialogData;
        private Categories _categories;

        /// <summary>
        /// Every foil added while the tree is first filled; a foil made with the new-foil button is
        /// left out, so checking it sets NewFoil to true.
        /// </summary>
        private BaseList<BFoil> _existingFoils;

        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public FoilTransferSettingsPage() {
            InitializeComponent();
        }

        /// <summary>
        /// Ereignis wird beim Initialisieren der Eigenschaftsseite ausgelöst.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e) {
            // Raised first, so UpdateDialogData returns Nothing and treeView_BeforeCheck lets the
            // source foil's node change while the controls are filled.
            updatingDialogData = true;
            _dialogData = Data as TransferConfig;
            if (_dialogData != null) {
                // Categories carried by the transfer data also limit what the tree offers; without
                // any, the full application set is used and the tree is not restricted.
                if (_dialogData.Categories.BaseObjectCategories.Count > 0) {
                    _categories = _dialogData.Categories;
                    treeVisibleCategories.SupportedCategories = _categories;
                }
                else {
                    _categories = Application.Categories;
                }

                // Both lists start with every type of the chosen categories; removing the excluded
                // ones leaves what the tree shows as checked. For example, with Wall, Door and
                // Window present and Window excluded, Wall and Door stay checked.
                _visibleTypes = _categories.CreateTypeList();
                _visibleSubTypes = _categories.CreateSubTypeList();

                treeVisibleCategories.BeginTreeUpdate();
                try {
                    if (_dialogData?.ExcludedTypes != null) {
                        foreach (Type type in _dialogData?.ExcludedTypes) {
                            _visibleTypes.Remove(type);
                        }


                        // CheckedTypes is assigned only when ExcludedTypes exists, while
                        // CheckedSubTypes below is assigned either way.
                        treeVisibleCategories.CheckedTypes = _visibleTypes;

                        foreach (VisibilitySubType subtype in _dialogData.ExcludedSubTypes) {
                            // A stored subtype is matched by its object type, and one without a
                            // counterpart is ignored. Copying its flags and calling
                            // SelectionInvert mirrors the copy-then-invert that UpdateDialogData
                            // performs when saving.
                            VisibilitySubType svst = _visibleSubTypes.GetVisibilitySubType(subtype.BaseObjectType);
                            if (svst != null) {
                                svst.CopyFlagValuesFrom(subtype);
                                svst.SelectionInvert();
                            }
                        }
                    }

                    treeVisibleCategories.CheckedSubTypes = _visibleSubTypes;
                }
                finally {
                    treeVisibleCategories.EndTreeUpdate();
                }

                // Filling the tree preselects the node of Application.ActiveFoil, and its text
                // then becomes the default FoilName.
                FillApartmentTree(Application.ActiveDocument);
                if (treeView.SelectedNodes.Count > 0) {
                    _dialogData.FoilName = treeView.SelectedNodes[0].Text;
                    treeView.ActiveNode = treeView.SelectedNodes[0];
                }

                treeView.HideSelection = false;
            }

            lblFoilName.Text = ((BFoil)_dialogData.SourceFoil).NameExtended;
            updatingDialogData = false;
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Methode überträgt die Werte der Eigenschaftsseite in das Verwaltungsobjekt,
        /// oder liest sie von dort aus.
        /// </summary>
        /// <param name="updateDialogData">
        /// Falls <b>true</b> werden die Werte ausgelesen.
        /// Falls <b>false</b> wird das Verwaltungsobjekt geschrieben.
        /// </param>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData) {
            if (updatingDialogData) {
                return UpdateDialogDataResult.Nothing;
            }

            if (_dialogData == null) {
                return UpdateDialogDataResult.SilentError;
            }

            updatingDialogData = true;
            UpdateDialogDataResult result;
            if (updateDialogData) {
                _dialogData.FoilName = txtCopyFoil.Text;
                _dialogData.CopyOnlySelected = chkOnlySelected.Checked;

                // Exclusions are rebuilt from scratch as all category types minus the checked
                // ones, so a type that is checked again drops out of the list.
                _dialogData.ExcludedTypes.Clear();
                _categories.FillTypeList(_dialogData.ExcludedTypes);

                foreach (Type type in treeVisibleCategories.CheckedTypes) {
                    _dialogData.ExcludedTypes.Remove(type);
                }

                _dialogData.ExcludedSubTypes.Clear();
                // Only subtypes with an unchecked flag are stored. Each becomes a new subtype of
                // the same object type and flag count that receives the flags and is inverted,
                // which is the form OnInitDialogPage reads back.
                foreach (VisibilitySubType subtype in treeVisibleCategories.CheckedSubTypes) {
                    if (subtype.HasUncheckedFlags) {
                        VisibilitySubType svst = new VisibilitySubType(subtype.BaseObjectType, subtype.Flags.Length);
                        svst.CopyFlagValuesFrom(subtype);
                        svst.SelectionInvert();
                        _dialogData.ExcludedSubTypes.Add(svst);
                    }
                }

                result = UpdateDialogDataResult.DialogDataUpdated;
            }
            else {
                txtCopyFoil.Text = _dialogData.TargetFoil != null ? _dialogData.TargetFoil.Name : string.Empty;
                chkOnlySelected.Checked = _dialogData.CopyOnlySelected;
                result = UpdateDialogDataResult.ManagementDataUpdated;
            }

            updatingDialogData = false;
            return result;

        }

        /// <summary>
        /// Fills the apartment tree with the apartments.
        /// </summary>
        /// <param name="document">The document with the apartment environment.</param>
        private void FillApartmentTree(Document document) {
            // A null document leaves the tree, the foil list and the not-copyable flag as they
            // were.
            if (document == null)
                return;
            _existingFoils = new BaseList<BFoil>();
            _containsNotCopyableObjects = false;
            foreach (IBaseObject obj in Application.ActiveDocument.SelectedObjects) {
                IForbiddenFoilsProvider ffProvider = obj as IForbiddenFoilsProvider;
                if (ffProvider != null && ffProvider.ForbiddenFoils.Contains(typeof(BFoilAEC))) {
                    _containsNotCopyableObjects = true;
                }
            }

            // The root node is keyed by the document GUID and tagged with the document; the Append
            // helpers read that tag to prefix every key.
            UltraTreeNode docNode = treeView.Nodes.Add(document.DocumentGuid.ToString(), document.DocumentName);
            docNode.Override.LabelEdit = DefaultableBoolean.True;
            docNode.Tag = document;

            BEnvironment env = AECManager.GetEnvironment(document);
            // Without an AEC environment only the document node remains, and the method returns
            // before BeginUpdate.
            if (env == null)
                return; // No AEC environment
            treeView.BeginUpdate();
            docNode.Nodes.Clear();

            foreach (BBuilding building in env.Buildings) {
                AppendBuilding(docNode, building);
            }

            docNode.Expanded = true;

            treeView.EndUpdate(true);
            treeView.ExpandAll();

        }

        /// <summary>
        /// Adds or replaces a building node, then its stories. The key is the document GUID text
        /// followed by the building GUID text, for example two 36-character strings forming a
        /// 72-character key, so keys stay distinct per document.
        /// </summary>
        private void AppendBuilding(UltraTreeNode parentNode, BBuilding bldg) {
            string key = bldg.ObjectGuid.ToString();
            Document doc = parentNode.Tag as Document;
            if (doc != null) {
                key = doc.DocumentGuid.ToString() + key;
            }
            UltraTreeNode nodeBuilding;
            // An existing node with this key is removed and a new one is inserted at the same
            // index, so a refill keeps the building's position.
            int index = parentNode.Nodes.IndexOf(key);
            if (index >= 0) {
                parentNode.Nodes.RemoveAt(index);
                nodeBuilding = parentNode.Nodes.Insert(index, key, bldg.Props.ObjectName);
            }
            else {
                nodeBuilding = parentNode.Nodes.Add(key, bldg.Props.ObjectName);
            }

            SetTreeNodeImage(nodeBuilding, false, ResourceHelper.LoadBitmap("Building_16x16.bmp"), bldg, DefaultableBoolean.True);
            foreach (BStory story in bldg.Stories) {
                AppendStory(parentNode, nodeBuilding, story);
            }
        }

        /// <summary>
        /// Builds a story node with the same key and replace-in-place scheme as AppendBuilding, and
        /// adds the story's foils.
        /// </summary>
        private void AppendStory(UltraTreeNode parentNode, UltraTreeNode nodeBuilding, BStory story) {

            string key = story.ObjectGuid.ToString();
            Document doc = parentNode.Tag as Document;
            if (doc != null) {
                key = doc.DocumentGuid.ToString() + key;
            }
            UltraTreeNode nodeStory;
            int index = nodeBuilding.Nodes.IndexOf(key);
            if (index >= 0) {
                nodeBuilding.Nodes.RemoveAt(index);
                nodeStory = nodeBuilding.Nodes.Insert(index, key, story.Props.ObjectName);
            }
            else {
                nodeStory = nodeBuilding.Nodes.Add(key, story.Props.ObjectName);
            }

            SetTreeNodeImage(nodeStory, false, ResourceHelper.LoadBitmap("Story_16x16.bmp"), story, DefaultableBoolean.True);
            foreach (IBaseObject obj in story.Foils.BaseObjectList) {
                BFoil baseFoil = (BFoil)obj;
                if (baseFoil != null) {
                    AppendFoil(parentNode, nodeStory, baseFoil);
                }
            }

            // A story that ends up without foil nodes is removed, so only stories offering a
            // target remain; the rest are expanded.
            if (nodeStory.Nodes.Count == 0) {
                nodeBuilding.Nodes.Remove(nodeStory);
            }
            else {
                nodeStory.Expanded = true;
            }
        }

        /// <summary>
        /// Adds a foil node and, recursively, nodes for the foils nested in its object list. With
        /// skipToExsting true the foil stays out of _existingFoils.
        /// </summary>
        private UltraTreeNode AppendFoil(UltraTreeNode parentNode, UltraTreeNode nodeParent, BFoil foil,
            bool skipToExsting = false) {

            if (!skipToExsting) {
                _existingFoils.Add(foil);
            }
            string key = foil.ObjectGuid.ToString();
            Document doc = parentNode.Tag as Document;

            UltraTreeNode node = null;
            if (doc != null) {
                key = doc.DocumentGuid.ToString() + key;
            }

            try {

                // Foil nodes are always added, never replaced. Any exception while building the
                // node or its children is swallowed, and the method returns the node made so far,
                // or null.
                node = nodeParent.Nodes.Add(key, foil.Name);
                SetTreeNodeImage(node, true, ResourceHelper.LoadBitmap("imgFoil16"), foil, DefaultableBoolean.True);
                // SetTreeNodeImage leaves foil nodes checked, so they are reset here and start
                // unchecked.
                node.CheckedState = CheckState.Unchecked;
                node.Selected = foil == Application.ActiveFoil;

                IRestrictedFoil restrictedTargetFoil = foil as IRestrictedFoil;

                // A restricted foil is enabled only if its allowed view managers include the
                // active view's manager type; with no active view, Enabled is left as is.
                if (restrictedTargetFoil != null && Application.ActiveView != null) {
                    node.Enabled =
                        restrictedTargetFoil.AllowedViewMans.Contains(Application.ActiveView.ViewMap.ViewMan.GetType());
                }

                foreach (IBaseObject obj in foil.BaseObjectList) {
                    BFoil childFoil = obj as BFoil;
                    if (childFoil != null) {
                        AppendFoil(parentNode, node, childFoil);
                    }
                }
            }
            catch {
                // Empty
            }

            return node;
        }

        /// <summary>
        /// Sets the state of the <paramref name="node"/> for the transfer operation.
        /// </summary>
        /// <param name="node">The node to modify.</param>
        /// <param name="foilNode"><b>True</b>, when the <paramref name="node"/> represents a foil.</param>
        /// <param name="image">The image to use to represent the node.</param>
        /// <param name="tag">The tag to assign to the node.</param>
        private static void SetTreeNodeImage(UltraTreeNode node, bool foilNode, Image image, object tag,
            DefaultableBoolean labelEdit) {
            if (foilNode) {
                node.Override.NodeStyle = NodeStyle.CheckBox;
                node.CheckedState = CheckState.Checked;
            }

            node.LeftImages.Add(image);
            node.Override.LabelEdit = labelEdit;
            // Tags are read back later: BStory in NewFoil_Clicked, BFoilAEC in treeView_AfterCheck
            // and the source-foil test in treeView_BeforeCheck.
            node.Tag = tag;
        }

        private void treeView_AfterCheck(object sender, NodeEventArgs e) {
            if (_chechedStateSuppress) {
                return;
            }

            // Checking makes the tree single-choice: every node from the root down is unchecked
            // and the clicked node is checked again under the guard.
            if (e.TreeNode.CheckedState == CheckState.Checked) {
                _chechedStateSuppress = true;
                if (treeView.Nodes.Count > 0) {
                    UncheckNodes(treeView.Nodes[0]);
                }

                e.TreeNode.CheckedState = CheckState.Checked;

                // Only a node tagged with a BFoilAEC becomes the target. NewFoil is true when the
                // foil was not in the tree as first filled, as with one made by the new-foil
                // button.
                BFoilAEC foil = e.TreeNode.Tag as BFoilAEC;
                if (foil != null) {
                    _dialogData.TargetFoil = foil;
                    txtCopyFoil.Text = _dialogData.TargetFoil.Name;
                    _dialogData.NewFoil = !_existingFoils.Contains(foil);
                }

                _chechedStateSuppress = false;
            }
            else {
                // Unchecking by hand leaves no target, so finishing with OK then shows the no-foil
                // message and is cancelled.
                _dialogData.TargetFoil = null;
            }
        }

        /// <summary>
        /// Resets the check state of the nodes indicating the transfer operations to none.
        /// </summary>
        /// <param name="node">The node to reset together with its descendants.</param>
        private void UncheckNodes(UltraTreeNode node) {
            if (node == null) {
                return;
            }

            node.CheckedState = CheckState.Unchecked;
            // The traversal is depth-first, descending only into children that have children of
            // their own.
            foreach (UltraTreeNode childNode in node.Nodes) {
                childNode.CheckedState = CheckState.Unchecked;
                if (childNode.Nodes.Count > 0) {
                    UncheckNodes(childNode);
                }
            }
        }

        /// <summary>
        /// Sets the foil transfer settings.
        /// </summary>
        /// <param name="objFoil">The foil to transfer.</param>
        public void Initialize(BFoil objFoil) {
            _trFoil = objFoil;
        }

        private void FoilTransferSettingsPage_FinishingDialogPage(object sender, CyFinishDialogEventArgs e) {
            if (e.Result != DialogResult.OK)
                return;

            if (_dialogData.TargetFoil == null) {
                MessageBox.Show(Resources.Strings.strNoFoilChosen, Resources.Strings.strMoveTo, MessageBoxButtons.OK,
                    MessageBoxIcon.Asterisk);
                e.Cancel = true;
            }
            else if (_dialogData.TargetFoil != null && _containsNotCopyableObjects) {
                //Das Zielgeschoß ist validiert.
                if (MessageBox.Show(Resources.Strings.msgNotCopyableObjects, Resources.Strings.strMoveObjects,
                        MessageBoxButtons.OKCancel) == DialogResult.Cancel) {
                    e.Cancel = true;
                }
            }
            else if (_dialogData.TargetFoil == _dialogData.SourceFoil) {
                // This check is reached only when no not-copyable objects were found, because the
                // previous branch takes precedence; Cancel stops finishing.
                if (MessageBox.Show(Resources.Strings.msgSameFoilNotAllowed, Resources.Strings.strCopyFoil,
                        MessageBoxButtons.OKCancel) == DialogResult.Cancel) {
                    e.Cancel = true;
                }
            }
        }

        private void treeView_AfterSelect(object sender, SelectEventArgs e) {
        }

        /// <summary>
        /// Creates a new foil in the selected story and chooses it as the target.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void NewFoil_Clicked(object sender, EventArgs e) {
            if (treeView.SelectedNodes.Count == 0) {
                return;
            }

            //Fals das gewählte Element kein Geschoß darstellt muss das Eltern-Element
            //bestimmt werden.
            UltraTreeNode selectedNode = treeView.SelectedNodes[0];
            // If the selection is not a story, its parent is tried. This covers a foil directly
            // under a story, but a foil nested in another foil has a foil as parent and finds no
            // story.
            BStory story = selectedNode.Tag as BStory;

            if (story == null) {
                selectedNode = treeView.SelectedNodes[0].Parent;
                story = selectedNode?.Tag as BStory;
            }

            if (story == null) {
                MessageBox.Show("Kein Geschoss selektiert");
                return;
            }

            // The new foil's working plane is constructed from the plane of the story's current
            // foil. The foil's own dialog must end with OK, or nothing more happens.
            WorkingPlane wp = new WorkingPlane(story.CurrentFoil.WorkingPlane);
            BFoilAEC foil = new BFoilAEC(story.Document, story, AECResourceHelper.GetString("strNewFoil"), wp);
            if (foil.ShowDialog() != DialogResult.OK)
                return;

            treeView.BeginUpdate();

            // The node goes under the resolved story node, keyed with the root document node's
            // prefix, and stays out of _existingFoils so it counts as new.
            UltraTreeNode node = AppendFoil(treeView.Nodes[0], selectedNode, foil, true);

            treeView.EndUpdate();

            _dialogData.TargetFoil = foil;
            treeView.ExpandAll();
            node.Selected = true;
            node.CheckedState = CheckState.Checked;

            OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Suppresses the unchecking of nodes which represents  the source foil.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="BeforeCheckEventArgs"/> instance containing the event data.</param>
        private void treeView_BeforeCheck(object sender, BeforeCheckEventArgs e) {
            // Outside initialisation, any check-state change on the source foil's node is
            // cancelled with a message, so the tree never offers the source as its own target.
            if (!updatingDialogData && e.TreeNode.Tag == _dialogData.SourceFoil) {
                MessageBox.Show(Resources.Strings.msgSameFoilNotAllowed, Resources.Strings.strCopyFoil);
                e.Cancel = true;
            }
        }
    }

}
