/*
 * Shows a material database as a tree of categories and materials and lets the user edit it in
 * place. InitializeTree builds the tree from a root category and keeps only entries whose user
 * flag matches the mode. Each node's Tag holds the AECMaterialCategory or AECMaterial it stands
 * for, so edits change the tree nodes and the model objects together. Nodes are keyed by the full,
 * prefixed names and mostly show them stripped, and a new name is checked against the existing
 * keys before use. Side buttons and a right-click menu share the same handlers, and their enabled
 * state follows the active node's kind and whether its category is editable. A password dialog
 * switches on admin mode, which makes every category editable and allows copy and paste.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Brivelin.PrilaZo.IO;

using Brivelin.CyCore;

using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;
using Brivelin.CyAEC.Collections;

using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinToolTip;

using CyApplication = Brivelin.CyCore.Application;

namespace Brivelin.CyAEC.Materials
{
    /// <summary>
    /// Summary description for AECMaterialDataBaseControl.
    /// </summary>
    public class AECMaterialDataBaseControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Raised by RaiseOnCopyMaterialCreated each time the copy buffer is filled or emptied. The
        /// args carry the new buffer content, which is null after a material or category was
        /// deleted.
        /// </summary>
        public event EventHandler<AECMaterialEventArgs> OnCopyMaterialCreated;

        /// <summary>
        /// Label texts for ShowMaterialFilePath, read from resources once, when the type is first
        /// used. The first is shown for a material without a file, the second when no material is
        /// active.
        /// </summary>
        static string messageMaterialBitmap = ResourceHelper.GetString("Messages.MaterialBitmap.MatAdoptBitmapToolTip");
        static string messageNoMaterialBitmap = ResourceHelper.GetString("Messages.MaterialBitmap.MatNoAdoptBitmapToolTip");
        // SHA-256 of the admin password, so that the password itself is not kept in the program.
        private const string adminPasswordHash = "570006937A5CC33B441E4D8E8D689132C0D2147ED3D7817787C731113B4E5978";

        /// <summary>
        /// Copy buffer for paste, null when empty. RaiseOnCopyMaterialCreated and the CopyMaterial
        /// setter fill it; OnPasteMaterialClick and both button-enabling methods read it.
        /// </summary>
        private AECMaterial m_CopyMaterial;
        /// <summary>
        /// Root node built by InitializeTree. PrepareCutMaterial starts its walk over all materials
        /// here.
        /// </summary>
        private UltraTreeNode m_rootNode;

        /// <summary>
        /// Wird aufgerufen wenn das Material erzeugt wird...
        /// </summary>
        private void RaiseOnCopyMaterialCreated(AECMaterial i_CopyMaterial)
        {
            // A null argument empties the buffer. Otherwise the buffer gets a new material built
            // from the source, with the name passed through AddPrefix for the current mode, so the
            // object in the tree is not the one stored.
            if (i_CopyMaterial == null)
                this.m_CopyMaterial = null;
            else
            {
                string newName = AECMaterialDatabase.AddPrefix(i_CopyMaterial.Name, this.m_isUser);
                this.m_CopyMaterial = new AECMaterial(i_CopyMaterial, newName);
            }

            // Listeners get the buffer as stored, null included.
            if (this.OnCopyMaterialCreated != null)
                this.OnCopyMaterialCreated(this, new AECMaterialEventArgs(this, m_CopyMaterial));
        }

        /// <summary>
        /// Hiding the admin button leaves no control here that opens the password dialog.
        /// </summary>
        [Browsable(true)]
        [Description("gibt an ob der Administrator-Button sichtbar ist, oder legt dieses fest")]
        public bool ShowAdmin
        {
            get { return this.m_AdminButton.Visible; }
            set { this.m_AdminButton.Visible = value; }
        }

        /// <summary>
        /// Gates OnCopyMaterialClick, OnPasteMaterialClick and the enabled state of the copy
        /// controls. It is false after construction and set to true by a successful admin login.
        /// </summary>
        [Browsable(true)]
        [Description("gibt an ob der Kopie-Befehl f. ein Material durchgeführt werden kann, oder legt dieses fest")]
        public bool AllowMaterialCopyCommand
        {
            get { return m_AllowMaterialCopyCommand; }
            set { m_AllowMaterialCopyCommand = value; }
        }

        /// <summary>
        /// Set to true only by a matching password in ShowAdminDialog. While it is true, every
        /// category counts as editable.
        /// </summary>
        private bool m_isAdmin;
        /// <summary>
        /// Mode given to InitializeTree. It chooses which entries are loaded and whether the move
        /// buttons show, and it is the second argument to every AddPrefix call.
        /// </summary>
        private bool m_isUser;
        private bool m_AllowMaterialCopyCommand;

        public UltraTree DatabaseTree
        {
            get { return this.uTree; }
        }

        private bool isAdmin
        {
            get { return m_isAdmin; }
            set { this.m_isAdmin = value; }
        }

        public bool IsUser
        {
            get { return m_isUser; }
        }

        /// <summary>
        /// Setting this bypasses RaiseOnCopyMaterialCreated: no event fires, and the material is
        /// stored as given, without a new object or name.
        /// </summary>
        public AECMaterial CopyMaterial
        {
            get { return this.m_CopyMaterial; }
            set { this.m_CopyMaterial = value; }
        }


        public AECMaterialDataBaseControl()
        {
            InitializeComponent();
            // The control starts in non-admin mode with copy and paste off. InitializeTree must be
            // called before the tree shows any data.
            this.isAdmin = false;
            this.AllowMaterialCopyCommand = false;
        }


        /// <summary>
        /// Rebuilds the tree from scratch. It clears all nodes and adds a root node keyed by the
        /// root category's name but labelled with a resource text. AddUserMaterials then fills it
        /// with only the entries whose user flag equals isUser. The move buttons show only in user
        /// mode, and the root is expanded and selected at the end.
        /// </summary>
        public void InitializeTree(AECMaterialCategory rootCategory, bool isUser)
        {
            this.m_isUser = isUser;
            this.m_MoveDownButton.Visible = isUser;
            this.m_MoveUpButton.Visible = isUser;

            this.uTree.Nodes.Clear();

            string rootName = ResourceHelper.GetString("Messages.Text.Category.Building");
            // The root's key is the category name as stored, while its visible text comes from
            // resources.
            m_rootNode = new UltraTreeNode(rootCategory.Name, rootName);
            m_rootNode.Tag = rootCategory;

            int index = this.uTree.Nodes.Add(m_rootNode);

            AddUserMaterials(m_rootNode, rootCategory, isUser);

            m_rootNode.Expanded = true;
            m_rootNode.Selected = true;
        }

        #region Event Handler

        /// <summary>
        /// Double-click and both Edit commands lead to EditMaterial, which ignores categories and
        /// entries in read-only categories.
        /// </summary>
        private void OnDoubleClick(object sender, EventArgs e)
        {
            this.EditMaterial();
        }

        private void OnEditClicked(object sender, EventArgs e)
        {
            this.EditMaterial();
        }

        /// <summary>
        /// Right-click handler. It activates the node under the cursor and works out whether that
        /// node is a category or a material and whether its category is editable. It sets the menu
        /// items and the side buttons to match, then opens the menu at the cursor. Clicks on empty
        /// space or on nodes without a Tag open no menu, and errors are only logged.
        /// </summary>
        private void OnMouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            try
            {
                if (!(e.Button == MouseButtons.Right))
                    return;

                UltraTreeNode node = this.uTree.GetNodeFromPoint(e.X, e.Y);
                if (node != null && node.Tag != null)
                {
                    node.Selected = true;
                    this.uTree.ActiveNode = node;
                    this.uTree.Refresh();

                    AECMaterialCategory parentCat = null;
                    bool isCategory = false;
                    if (node.Tag is AECMaterial)
                    {
                        // For a material, the rights come from its parent category's node.
                        parentCat = node.Parent.Tag as AECMaterialCategory;
                        isCategory = false;
                    }
                    if (node.Tag is AECMaterialCategory)
                    {
                        parentCat = node.Tag as AECMaterialCategory;
                        isCategory = true;
                    }

                    // True when admin mode is on or the category is a user category. parentCat is
                    // non-null here for category nodes and for tagged materials under a category
                    // node.
                    bool isUserCat = this.isUserCategory(parentCat);

                    enableTreeContextButtons(isCategory, isUserCat);
                    enableOuterContextButtons(isCategory, isUserCat);

                    this.m_contextMenu.Show(this.uTree, new Point(e.X, e.Y));
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Each selection change refreshes the buttons and the file label.
        /// </summary>
        private void OnAfterSelect(object sender, SelectEventArgs e)
        {
            this.ShowProperties();
        }

        private void OnAfterActivate(object sender, NodeEventArgs e)
        {
        }

        /// <summary>
        /// Opens a modal check dialog over the whole tree; its result is not used.
        /// </summary>
        private void OnCheckClicked(object sender, EventArgs e)
        {
            try
            {
                using (CheckMaterialsDialog checkDialog = new CheckMaterialsDialog(this.uTree))
                {
                    DialogResult res = checkDialog.ShowDialog(CyApplication.MDIWindow);
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        private void OnRenameClicked(object sender, EventArgs e)
        {
            try
            {
                if (this.uTree == null || this.uTree.ActiveNode == null)
                    return;

                if (IsUserCategory(this.uTree.ActiveNode))
                {
                    // The current node text is the dialog's default value.
                    this.RenameCategory(this.uTree.ActiveNode, this.uTree.ActiveNode.Text);
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        private void OnDeleteClicked(object sender, EventArgs e)
        {
            this.DeleteCategory();
        }

        private void OnNewCatClicked(object sender, EventArgs e)
        {
            try
            {
                if (this.uTree == null)
                    return;

                UltraTreeNode node = this.uTree.ActiveNode;
                // The new category goes under the active node, which must be editable. The
                // resource text only fills the dialog's name field.
                if (node != null && IsUserCategory(node))
                {
                    this.EditCategory(node, ResourceHelper.GetString("Messages.Text.Category.Category"));
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// There is no rights check here. NewUserMaterial returns when the active node is null or
        /// not a category, and the Add material controls are enabled only for editable categories.
        /// </summary>
        private void OnNewClicked(object sender, EventArgs e)
        {
            try
            {
                UltraTreeNode node = this.uTree.ActiveNode;
                string newMatName =
                    ResourceHelper.GetString("Messages.Text.Category.NewMaterial");

                this.NewUserMaterial(node, newMatName);
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Acts only on an active material node; a category or an empty selection does nothing.
        /// </summary>
        private void LoadVisumatFile()
        {
            try
            {
                UltraTreeNode node = this.uTree.ActiveNode;
                if (node != null && node.Tag is AECMaterial)
                {
                    AECMaterial material = node.Tag as AECMaterial;
                    this.LoadVisumaterialFileFromMaterial(material);
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// The label is refreshed only when the user confirmed and the file was cleared.
        /// </summary>
        private void OnDelAdoptBitMapClciked(object sender, EventArgs e)
        {
            if (this.DeleteVisumatFile() == true)
            {
                this.ShowProperties();
            }
        }


        #region Cut/Paste Handler

        /// <summary>
        /// Move up pairs the active material with the entry before it in the flattened order. When
        /// PrepareCutMaterial returns false, for example for the first material overall, nothing
        /// moves.
        /// </summary>
        private void MoveMaterialToPreviousPosition(object sender, EventArgs e)
        {
            try
            {
                MoveMaterialToPreviousPositionParam movePrev;
                int index1;
                int index2;
                if (PrepareCutMaterial(out movePrev, out index1, out index2, false))
                {
                    MoveMaterialTo(movePrev, index1, index2, false);
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Move down pairs the active material with the entry after it in the flattened order; the
        /// last entry cannot move.
        /// </summary>
        private void MoveMaterialToNextPosition(object sender, EventArgs e)
        {
            try
            {
                MoveMaterialToPreviousPositionParam movePrev;
                int index1;
                int index2;
                if (PrepareCutMaterial(out movePrev, out index1, out index2, true))
                {
                    MoveMaterialTo(movePrev, index1, index2, true);
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Deletes the active material after a yes/no question. The node must be a material under a
        /// category node. The copy buffer is emptied first, then the material leaves its category's
        /// list and its node leaves the tree.
        /// </summary>
        private void OnRemoveMaterialClick(object sender, EventArgs e)
        {
            try
            {
                UltraTreeNode node = this.uTree.ActiveNode;
                if (!IsTreeClipboardPossible(node))
                    return;

                AECMaterialCategory parentCat = node.Parent.Tag as AECMaterialCategory;
                AECMaterial material = node.Tag as AECMaterial;

                string message = string.Format(ResourceHelper.GetString("Messages.DialogQuestion.DeleteMaterial"), node.Text);
                string caption = ResourceHelper.GetString("Messages.Captions.DeleteMaterial");

                if (AECMaterialDataBaseControl.ShowYesNoDialog(message, caption) == DialogResult.Yes)
                {
                    // The buffer is emptied even when it came from a different material.
                    this.RaiseOnCopyMaterialCreated(null);
                    parentCat.Materials.Remove(material);
                    node.Remove();
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Does nothing unless copying is allowed and the active node is a material.
        /// RaiseOnCopyMaterialCreated then builds the copy and fills the buffer.
        /// </summary>
        private void OnCopyMaterialClick(object sender, EventArgs e)
        {
            if (!this.m_AllowMaterialCopyCommand)
                return;

            try
            {
                UltraTreeNode node = this.uTree.ActiveNode;

                if (node != null && node.Tag != null)
                {
                    if (node.Tag is AECMaterial)
                    {
                        this.RaiseOnCopyMaterialCreated(node.Tag as AECMaterial);
                    }
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        private void OnPasteMaterialClick(object sender, EventArgs e)
        {
            if (!this.m_AllowMaterialCopyCommand)
                return;

            try
            {
                // With an empty buffer the user gets a notice. Pasting then goes only into a
                // category node.
                if (m_CopyMaterial == (AECMaterial)null)
                {
                    ShowMessageDialog(ResourceHelper.GetString("Messages.Administration.Error.NoCopyToPaste"), ResourceHelper.GetString("Messages.Captions.Attention"));
                    return;
                }

                UltraTreeNode activeNode = uTree.ActiveNode;
                if (activeNode == null)
                    return;

                if (!(activeNode.Tag is AECMaterialCategory))
                    return;


                // First candidate: the copy-name resource formatted with an empty counter and the
                // buffer's stripped name, then prefixed for the current mode.
                string matName =
                    AECMaterialDatabase.AddPrefix(
                    string.Format(
                    ResourceHelper.GetString("Messages.Text.Category.CopyOfMaterial"),
                    string.Empty,
                    AECMaterialDatabase.StripPrefix(m_CopyMaterial.Name)
                    ), this.m_isUser);


                string originalMatName = AECMaterialDatabase.StripPrefix(m_CopyMaterial.Name);
                int nr = 1;
                // While the candidate key already exists in the tree, the counter text "(1)",
                // "(2)" and so on replaces the empty one. For example, if the first candidate and
                // the "(1)" one are taken, the "(2)" one is used. Once nr passes 10000, the paste
                // is dropped without a message.
                while ((UltraTreeNode)this.uTree.GetNodeByKey(matName) != null)
                {
                    string overrideMatName = string.Format(
                    ResourceHelper.GetString("Messages.Text.Category.CopyOfMaterial"),
                    String.Format("({0})", nr.ToString()),
                    originalMatName
                    );
                    matName = AECMaterialDatabase.AddPrefix(overrideMatName, this.m_isUser);
                    nr++;

                    if (nr > 10000)
                        return;
                }

                // Each paste builds a new material from the buffer, so the buffer stays filled for
                // further pastes. The node is keyed by the prefixed name and shows the stripped
                // one, and the material is also appended to the category's list.
                AECMaterial mat = new AECMaterial(this.m_CopyMaterial, matName);
                UltraTreeNode node = new UltraTreeNode(mat.Name, AECMaterialDatabase.StripPrefix(mat.Name));
                node.Tag = mat;
                int index = activeNode.Nodes.Add(node);
                // Expanding makes the new node visible before BringIntoView scrolls to it.
                if (!activeNode.Expanded)
                    activeNode.ExpandAll(ExpandAllType.OnlyNodesWithChildren);

                node.BringIntoView();
                int newidx = (activeNode.Tag as AECMaterialCategory).Materials.Add(mat);

                this.ShowProperties();
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }
        #endregion

        #region Buttons von den Right-Klick-Kontextmenü


        private void OnLoadVisumatClick(object sender, EventArgs e)
        {
            try
            {
                // ShowProperties runs whatever the file dialog returned, because LoadVisumatFile
                // catches its own errors.
                this.LoadVisumatFile();
                this.ShowProperties();
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }


        #endregion

        private void OnAdminClicked(object sender, EventArgs e)
        {
            // The dialog opens with an empty password field. A successful login unhooks this
            // handler.
            this.ShowAdminDialog(string.Empty);
        }

        #endregion

        #region Tree & Database Management

        /// <summary>
        /// Uses the same filter as AddUserMaterials, but adds the child categories before the
        /// node's own materials. The recursion goes through AddUserMaterials, so this order applies
        /// only at the top level.
        /// </summary>
        private void AddUserCategories(UltraTreeNode node, AECMaterialCategory parentCategory, bool isUserMaterial)
        {
            foreach (AECMaterialCategory child in parentCategory.Children)
            {
                try
                {
                    string nodeName = AECMaterialDatabase.StripPrefix(child.Name);
                    if (child.IsUserMaterial == isUserMaterial)
                    {
                        UltraTreeNode childNode = new UltraTreeNode(child.Name, nodeName);
                        childNode.Tag = child;
                        int key = node.Nodes.Add(childNode);

                        AddUserMaterials(childNode, child, isUserMaterial);
                    }
                }
                catch (System.Exception e)
                {
                    Logging.Log(this, "adding user category", e, LoggingType.Error);
                }
            }
            foreach (AECMaterial mat in parentCategory.Materials)
            {
                try
                {
                    string name = AECMaterialDatabase.StripPrefix(mat.Name);
                    if (parentCategory.IsUserMaterial == isUserMaterial)
                    {
                        UltraTreeNode childNode = new UltraTreeNode(mat.Name, name);
                        childNode.Tag = mat;
                        int key = node.Nodes.Add(childNode);
                    }
                }
                catch (System.Exception e)
                {
                    Logging.Log(this, "adding user materials", e, LoggingType.Error);
                }
            }

        }

        /// <summary>
        /// Flattens every category's materials in tree order with AddAllMaterialsNodes and picks
        /// the active material and its neighbour: the next one when moveNext is true, the previous
        /// one otherwise. The pair goes into movePrev as [active, neighbour], so on success index1
        /// is 0 and index2 is 1. Returns false when the active node is not in the list or has no
        /// neighbour in that direction.
        /// </summary>
        private bool PrepareCutMaterial(out MoveMaterialToPreviousPositionParam movePrev, out int index1, out int index2, bool moveNext)
        {
            movePrev = new MoveMaterialToPreviousPositionParam();

            index1 = -1;
            index2 = -1;

            UltraTreeNode active = this.uTree.ActiveNode;
            MoveMaterialToPreviousPositionParam all = new MoveMaterialToPreviousPositionParam();
            this.AddAllMaterialsNodes(m_rootNode, all);

            if (moveNext)
            {
                // Example: root holds A, and subcategory S holds C and D, so the list is [A, C,
                // D]. Moving A down pairs it with C, whose category differs, so MoveMaterialTo
                // moves A into S.
                index1 = all.IndexOfNode(active);
                if (index1 < 0)
                    return false;

                if (index1 < all.Count - 1)
                {
                    movePrev.Add(all[index1]);
                    movePrev.Add(all[index1 + 1]);
                    index1 = 0;
                    index2 = 1;
                    return true;
                }
            }
            else
            {
                index1 = all.IndexOfNode(active);
                // The first entry has no previous one, so moving it up returns false.
                if (index1 < 0)
                    return false;

                if (index1 > 0)
                {
                    movePrev.Add(all[index1]);
                    movePrev.Add(all[index1 - 1]);
                    index1 = 0;
                    index2 = 1;
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Pre-order walk. It appends the material nodes directly under parentNode, or one
        /// placeholder with a null Node when there are none, then recurses into every child that is
        /// not a material. The placeholder lets a material move into an empty category. Example:
        /// root with A and B and an empty subcategory S gives [A, B, placeholder(S)], so moving B
        /// down moves it into S.
        /// </summary>
        private void AddAllMaterialsNodes(UltraTreeNode parentNode, MoveMaterialToPreviousPositionParam parameter)
        {
            if (parentNode == null)
                return;

            MoveMaterialToPreviousPositionParam nodeList = new MoveMaterialToPreviousPositionParam();
            foreach (UltraTreeNode node in parentNode.Nodes)
            {
                if (node.Tag is AECMaterial)
                {
                    nodeList.Add(new MoveMaterialToPreviousPositionItem() { Node = node, ParentCatNode = parentNode });
                }
            }
            if (nodeList.Count < 1)
                nodeList.Add(new MoveMaterialToPreviousPositionItem() { Node = null, ParentCatNode = parentNode });

            parameter.AddRange(nodeList);

            foreach (UltraTreeNode nodeCat in parentNode.Nodes)
            {
                if (!(nodeCat.Tag is AECMaterial))
                    this.AddAllMaterialsNodes(nodeCat, parameter);
            }
        }

        /// <summary>
        /// Carries out the move chosen by PrepareCutMaterial. Within one category, the two
        /// materials swap slots in the category list and the two nodes swap Tag and Text, so the
        /// nodes stay where they are while their content trades places. Across categories, the
        /// material leaves cat1 and joins cat2, both in the list and as a new tree node. Either
        /// way, the moved material's node ends up active and selected, with its parent expanded.
        /// </summary>
        private void MoveMaterialTo(MoveMaterialToPreviousPositionParam parameter, int index1, int index2, bool setActive)
        {
            AECMaterialCategory cat1 = parameter[index1].ParentCatNode.Tag as AECMaterialCategory;
            AECMaterialCategory cat2 = parameter[index2].ParentCatNode.Tag as AECMaterialCategory;
            if (cat1 == null || cat2 == null)
                return;

            AECMaterial mat1 = parameter[index1].Node.Tag as AECMaterial;
            // The neighbour can be a placeholder without a node, and then mat2 is null. matIdx2 is
            // used only in the same-category path.
            AECMaterial mat2 = (parameter[index2].Node) != null ? parameter[index2].Node.Tag as AECMaterial : null;

            int matIdx1 = cat1.Materials.IndexOf(mat1);
            int matIdx2 = cat2.Materials.IndexOf(mat2);

            UltraTreeNode active = this.uTree.ActiveNode;

            // Both entries share a category only when both are real materials, because a
            // placeholder stands for a category with none.
            if (cat1 == cat2)
            {
                // Both indexes were read before these writes, so the two slots simply exchange
                // their materials.
                cat1.Materials[matIdx1] = mat2;
                cat2.Materials[matIdx2] = mat1;

                object tag = parameter[index1].Node.Tag;
                string mem = parameter[index1].Node.Text;

                parameter[index1].Node.Tag = parameter[index2].Node.Tag;
                parameter[index1].Node.Text = parameter[index2].Node.Text;

                parameter[index2].Node.Tag = tag;
                parameter[index2].Node.Text = mem;

                active = parameter[index2].Node;
            }
            else
            {
                // The moved material keeps its prefixed name. The new node is built from that
                // name as key, and shows the bare name.
                string newName = AECMaterialDatabase.AddPrefix(AECMaterialDatabase.StripPrefix(mat1.Name), this.m_isUser);

                // The old node is removed first, because the new node uses the same key.
                parameter[index1].ParentCatNode.Nodes.Remove(parameter[index1].Node);

                // setActive puts the material at the top of the target category; otherwise it goes
                // at the end. Moving down passes true, moving up passes false.
                UltraTreeNode node = new UltraTreeNode(newName, AECMaterialDatabase.StripPrefix(newName));
                node.Tag = mat1;
                if (setActive)
                    parameter[index2].ParentCatNode.Nodes.Insert(0, node);
                else
                    parameter[index2].ParentCatNode.Nodes.Add(node);

                // The material is renamed and moved in the model after the tree. Its list position
                // matches its node: first when the node was inserted at 0, last otherwise.
                mat1.Name = newName;

                cat1.Materials.Remove(mat1);

                if (setActive)
                    cat2.Materials.Insert(0, mat1);
                else
                    cat2.Materials.Add(mat1);

                active = node;
            }

            this.uTree.ActiveNode = active;
            // Expanding the parent keeps the moved node visible, also after a move into a
            // collapsed category.
            this.uTree.ActiveNode.Parent.ExpandAll(ExpandAllType.OnlyNodesWithChildren);
            this.uTree.ActiveNode.Selected = true;
            this.uTree.Refresh();
            this.uTree.Select();
        }

        /// <summary>
        /// Recursively fills parentNode from parentCategory: the category's own materials first,
        /// then its child categories with their content. Materials appear only when their
        /// category's IsUserMaterial equals isUserMaterial. A child category, and everything under
        /// it, appears only when its own flag matches, so in user mode a non-user child of a user
        /// category is left out with its whole subtree. A failing entry is logged and skipped, and
        /// the rest are still added.
        /// </summary>
        private void AddUserMaterials(UltraTreeNode parentNode, AECMaterialCategory parentCategory, bool isUserMaterial)
        {
            foreach (AECMaterial mat in parentCategory.Materials)
            {
                try
                {
                    string name = AECMaterialDatabase.StripPrefix(mat.Name);
                    if (parentCategory.IsUserMaterial == isUserMaterial)
                    {
                        UltraTreeNode childNode = new UltraTreeNode(mat.Name, name);
                        childNode.Tag = mat;
                        int key = parentNode.Nodes.Add(childNode);
                    }
                }
                catch (System.Exception e)
                {
                    Logging.Log(this, "adding user materials", e, LoggingType.Error);
                }
            }
            foreach (AECMaterialCategory child in parentCategory.Children)
            {
                try
                {
                    string name = AECMaterialDatabase.StripPrefix(child.Name);
                    if (child.IsUserMaterial == isUserMaterial)
                    {
                        UltraTreeNode childNode = new UltraTreeNode(child.Name, name);
                        childNode.Tag = child;
                        int key = parentNode.Nodes.Add(childNode);

                        AddUserMaterials(childNode, child, isUserMaterial);
                    }
                }
                catch (System.Exception e)
                {
                    Logging.Log(this, "adding user category", e, LoggingType.Error);
                }
            }
        }

        /// <summary>
        /// Edits the first selected material when its category is editable. In user mode the prefix
        /// is stripped so the dialog shows the plain name, and every exit path puts a prefixed name
        /// back through AddPrefix. A changed name is accepted only if its prefixed key is not in
        /// the tree. Otherwise the values of original are copied back, an error is shown, and the
        /// dialog opens again by recursion until the user cancels or picks a free name.
        /// </summary>
        private void EditMaterial()
        {
            if (this.uTree.SelectedNodes.Count > 0 && this.uTree.SelectedNodes[0] != null)
            {
                UltraTreeNode node = this.uTree.SelectedNodes[0];
                if (!this.IsUserCategory(node))
                    return;

                if (node.Tag != null)
                {
                    if (node.Tag is AECMaterial)
                    {
                        AECMaterial mat = node.Tag as AECMaterial;

                        if (this.m_isUser)
                            mat.Name = AECMaterialDatabase.StripPrefix(mat.Name);

                        // original keeps the name as it was before the dialog, for the change
                        // check and for CopyValuesFrom on a clash.
                        AECMaterial original = new AECMaterial(mat);

                        if (mat.ShowDialog(CyApplication.MDIWindow) == DialogResult.OK)
                        {
                            string matName = AECMaterialDatabase.AddPrefix(mat.Name, this.m_isUser);

                            // Prüfen, ob tatsächlich der Name geändert wurde...
                            if (!(mat.Name.ToLower().Equals(original.Name.ToLower())))
                            {
                                // With a free key, the node takes the new text and key and the
                                // material takes the prefixed name.
                                if ((UltraTreeNode)this.uTree.GetNodeByKey(matName) == null)
                                {
                                    node.Text = mat.Name;
                                    node.Key = matName;
                                    mat.Name = matName;
                                    return;
                                }

                                // Prüfen, ob der Name schon verwendet wird, wenn ja meldung ausgeben und erneut editieren...
                                mat.CopyValuesFrom(original);
                                mat.Name = AECMaterialDatabase.AddPrefix(mat.Name, this.m_isUser);

                                ShowMessageDialog(
                                    ResourceHelper.GetString("Messages.DialogQuestion.MaterialNameExists"),
                                    ResourceHelper.GetString("Messages.Captions.Error")
                                    );

                                // The recursion reads SelectedNodes again, so it edits the same
                                // node as long as the selection has not changed.
                                this.EditMaterial();
                            }
                            else
                            {
                                // The check ignores case, so renaming Brick to BRICK lands here.
                                // The material gets the prefixed new spelling while the node keeps
                                // its old key and text.
                                mat.Name = matName;
                            }
                        }
                        else
                            mat.Name = AECMaterialDatabase.AddPrefix(mat.Name, this.m_isUser);
                    }
                }
            }
        }

        /// <summary>
        /// True only for a material node whose parent node holds a category, which is the shape
        /// removal needs.
        /// </summary>
        private bool IsTreeClipboardPossible(UltraTreeNode node)
        {
            if (node != null)
            {
                if (node.Tag != null && node.Tag is AECMaterial && node.Parent != null && node.Parent.Tag != null && node.Parent.Tag is AECMaterialCategory)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Editability by node: a category node uses its own category, and a material node uses its
        /// parent's. The result is true when admin mode is on or that category is a user category.
        /// Nodes without a Tag and material nodes without a category parent give false; node itself
        /// must not be null.
        /// </summary>
        private bool IsUserCategory(UltraTreeNode node)
        {
            bool isUserCat = false;
            if (node.Tag != null)
            {
                AECMaterialCategory cat = null;
                if (node.Tag is AECMaterialCategory)
                {
                    cat = node.Tag as AECMaterialCategory;
                }
                else if (node.Tag is AECMaterial)
                {
                    if (node.Parent != null)
                    {
                        if (node.Parent.Tag != null)
                        {
                            cat = node.Parent.Tag as AECMaterialCategory;
                        }
                    }
                }

                if (cat != null)
                {
                    if (this.isAdmin || cat.IsUserMaterial)
                        isUserCat = true;
                }
            }

            return isUserCat;
        }

        /// <summary>
        /// The result equals isAdmin || cat.IsUserMaterial; the early return and the admin branch
        /// give the same answer. cat must not be null.
        /// </summary>
        private bool isUserCategory(AECMaterialCategory cat)
        {
            bool isUserCat = false;
            if (cat.IsUserMaterial)
            {
                if (!this.isAdmin)
                {
                    return true;
                }
            }

            if (this.isAdmin)
            {
                isUserCat = true;
            }
            else
            {
                isUserCat = false;
            }

            return isUserCat;
        }

        /// <summary>
        /// Sets the side buttons for the active node, by its kind and whether it is editable. The
        /// finally block updates the file label even when this fails or no node is active.
        /// </summary>
        private void ShowProperties()
        {
            try
            {
                UltraTreeNode node = this.uTree.ActiveNode;
                if (node != null)
                {
                    if (node.Tag != null)
                    {
                        if (node.Tag is AECMaterial)
                        {
                            // A material's rights come from its parent category.
                            AECMaterialCategory parentCat = node.Parent.Tag as AECMaterialCategory;
                            bool isUserCat = this.isUserCategory(parentCat);

                            enableOuterContextButtons(false, isUserCat);
                        }
                        if (node.Tag is AECMaterialCategory)
                        {
                            AECMaterialCategory cat = node.Tag as AECMaterialCategory;
                            bool isUserCat = this.isUserCategory(cat);

                            enableOuterContextButtons(true, isUserCat);
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
            finally
            {
                ShowMaterialFilePath();
            }
        }

        #endregion

        #region Vismat Behandlung


        /// <summary>
        /// Lets the user pick a material file for mat in the program's open dialog, which uses the
        /// registered material loaders. The dialog starts at the absolute form of the stored path.
        /// On OK, the choice is stored relative to the material default paths, or as an empty
        /// string if GetRelativePath gives null. Cancelling leaves the stored file unchanged, and
        /// errors are logged.
        /// </summary>
        private void LoadVisumaterialFileFromMaterial(AECMaterial mat)
        {

            try
            {

                // IO-Managment einholen
                if (mat == (AECMaterial)null)
                    return;

                LoaderList loaders = IOManager.IORegistry[CyFileType.Material].Loaders;

                CyOpenFileDialog setMatFileDialog =
                    new CyOpenFileDialog(CyFileType.Material, loaders);

                setMatFileDialog.Text = ResourceHelper.GetString("Messages.Text.SetMaterialFile");

                setMatFileDialog.InitialFile =
                    IOManager.IORegistry[CyFileType.Material].DefaultPaths.GetAbsolutePath(mat.VisuMaterialFile);

                DialogResult res = setMatFileDialog.ShowDialog(CyApplication.MDIWindow);
                string path = null;

                if (res == DialogResult.OK)
                {
                    path =
                        IOManager.IORegistry[CyFileType.Material].DefaultPaths.GetRelativePath(setMatFileDialog.ChosenFile);

                    if (mat != (AECMaterial)null)
                    {
                        mat.VisuMaterialFile = (path == null) ? string.Empty : path;
                    }
                }
            }
            catch (System.Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Error);
            }

        }

        /// <summary>
        /// Asks whether to clear the active material's file. Returns true only when the user
        /// answered yes and the file was cleared; no active material, a No answer or an error give
        /// false.
        /// </summary>
        private bool DeleteVisumatFile()
        {
            try
            {
                bool wasDelete = false;
                UltraTreeNode node = this.uTree.ActiveNode;
                if (node != null)
                {
                    if (node.Tag != null)
                    {
                        if (node.Tag is AECMaterial)
                        {
                            AECMaterial mat = node.Tag as AECMaterial;
                            string message = string.Format(ResourceHelper.GetString("Messages.DialogQuestion.DeleteMaterialFile"), node.Text);

                            string caption = ResourceHelper.GetString("Messages.Captions.DeleteMaterialFile");
                            if (AECMaterialDataBaseControl.ShowYesNoDialog(message, caption) == DialogResult.Yes)
                            {
                                mat.VisuMaterialFile = string.Empty;
                                wasDelete = true;
                            }
                        }
                    }
                }

                return wasDelete;
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// The label shows the active material's stored file, or the first message text for a
        /// material without a file. It shows the second text when no material is active or an error
        /// occurs.
        /// </summary>
        private void ShowMaterialFilePath()
        {
            try
            {
                if (this.uTree.ActiveNode != null)
                {
                    if (uTree.ActiveNode.Tag is AECMaterial)
                    {
                        AECMaterial mat = (uTree.ActiveNode.Tag as AECMaterial);

                        if (!String.IsNullOrEmpty(mat.VisuMaterialFile))
                        {
                            this.m_MaterialFileLabel.Text = mat.VisuMaterialFile;
                            return;
                        }
                        else
                        {
                            this.m_MaterialFileLabel.Text = messageMaterialBitmap;
                            return;
                        }
                    }
                }

                this.m_MaterialFileLabel.Text = messageNoMaterialBitmap;
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                this.m_MaterialFileLabel.Text = messageNoMaterialBitmap;
            }
        }

        #endregion

        #region Datenbank Administration

        /// <summary>
        /// Deletes the active category and its whole subtree after a yes/no question. The root
        /// cannot be deleted because it has no parent node, and material nodes are ignored. The
        /// model list is updated before the tree, then the copy buffer is emptied and the buttons
        /// are reset for the new active node.
        /// </summary>
        private void DeleteCategory()
        {
            try
            {
                UltraTreeNode node = this.uTree.ActiveNode;
                //Delete old node...

                if (node != null && node.Tag != null)
                {
                    if (node.Tag is AECMaterialCategory && node.Parent != null && node.Parent.Tag is AECMaterialCategory)
                    {
                        AECMaterialCategory cat = node.Tag as AECMaterialCategory;
                        AECMaterialCategory parent = node.Parent.Tag as AECMaterialCategory;

                        string message = string.Format(ResourceHelper.GetString("Messages.DialogQuestion.DeleteCategory"), node.Text);
                        string caption = ResourceHelper.GetString("Messages.Captions.Delete");
                        if (AECMaterialDataBaseControl.ShowYesNoDialog(message, caption) == DialogResult.Yes)
                        {
                            parent.Children.Remove(cat);

                            node.Remove();

                            this.RaiseOnCopyMaterialCreated(null);

                            // reload node list.
                            this.uTree.Refresh();
                            this.ShowProperties();
                        }

                    }
                }
            }
            catch (System.Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Adds a new child category under node, named with what the user types. oldCatName is only
        /// the text the dialog starts with.
        /// </summary>
        private void EditCategory(UltraTreeNode node, string oldCatName)
        {
            if (!(node.Tag is AECMaterialCategory))
                return;

            EditTextDialog editControl = GetMaterialDialog
                (
                ResourceHelper.GetString("Messages.Captions.Edit"),
                  ResourceHelper.GetString("Messages.Text.Category.Category"),
                  oldCatName
                  );

            DialogResult result = editControl.ShowDialog(CyApplication.MDIWindow);
            string currentValue = editControl.CurrentValue;
            // The caller owns the dialog returned by GetMaterialDialog, so it is disposed here
            // right after its value is read.
            editControl.Dispose();

            if (result == DialogResult.OK)
            {
                string key = AECMaterialDatabase.AddPrefix(currentValue, this.m_isUser);

                // An existing node key equal to the prefixed name blocks it. The dialog then
                // reopens with the rejected text so the user can change it, and Cancel ends the
                // loop.
                if ((UltraTreeNode)this.uTree.GetNodeByKey(key) != null)
                {
                    ShowMessageDialog(ResourceHelper.GetString("Messages.DialogQuestion.CatNameExists"), ResourceHelper.GetString("Messages.Captions.Error"));

                    this.EditCategory(node, currentValue);
                    return;
                }

                AECMaterialCategory parentCategory = node.Tag as AECMaterialCategory;

                // Node and category share the prefixed key, while the node shows the typed name.
                // The category gets the current mode as its second constructor argument.
                UltraTreeNode newNode = new UltraTreeNode(key, currentValue);
                AECMaterialCategory newCategory = new AECMaterialCategory(key, this.m_isUser);

                //set link...
                newNode.Tag = newCategory;

                int idx = node.Nodes.Add(newNode);
                parentCategory.Children.Add(newCategory);

                this.uTree.ActiveNode = newNode;
                newNode.Selected = true;
                this.uTree.Refresh();
            }
        }

        /// <summary>
        /// Renames a category node and its model entry. Nodes without a category parent, such as
        /// the root, are not renamed. A name that differs from nodeName only in case, for example
        /// Wall to WALL, is ignored. If the prefixed key is already in the tree, an error is shown
        /// and the dialog reopens with the rejected text as nodeName, so confirming that same text
        /// again ends without a rename.
        /// </summary>
        private void RenameCategory(UltraTreeNode node, string nodeName)
        {
            if (node.Parent == null)
                return;

            if (!(node.Parent.Tag is AECMaterialCategory))
                return;

            EditTextDialog editControl = GetMaterialDialog
                (
                  ResourceHelper.GetString("Messages.Text.Category.Rename"),
                  ResourceHelper.GetString("Messages.Text.Category.Category"),
                  nodeName
                  );

            DialogResult result = editControl.ShowDialog(CyApplication.MDIWindow);
            string currentValue = editControl.CurrentValue;
            editControl.Dispose();

            if (result == DialogResult.OK)
            {
                // prüfe ob der Titel gleich geblieben ist (Groß- Kleinschreibung sind egal),
                // wenn ja, dann nichts mehr tun...
                if (currentValue.ToLower().Equals(nodeName.ToLower()))
                    return;


                string key = AECMaterialDatabase.AddPrefix(currentValue, this.m_isUser);

                if ((UltraTreeNode)this.uTree.GetNodeByKey(key) != null)
                {
                    ShowMessageDialog(ResourceHelper.GetString("Messages.DialogQuestion.CatNameExists"), ResourceHelper.GetString("Messages.Captions.Error"));

                    this.RenameCategory(node, currentValue);
                    return;
                }

                AECMaterialCategory parentCategory = node.Parent.Tag as AECMaterialCategory;


                node.Text = currentValue;
                node.Key = key;

                // The category is found by reference in the parent's Children list. Its Name is
                // set to the prefixed key, matching the node key.
                int idx = parentCategory.Children.IndexOf(node.Tag as AECMaterialCategory);

                // Set new name (key) for Category-Item.
                parentCategory.Children[idx].Name = key;
            }
        }

        /// <summary>
        /// Creates a material under a category node through the material's own dialog. On OK, the
        /// prefixed name must not already be a key in the tree. Then the node is added with the
        /// typed name as text, and the material takes the prefixed name and is appended to the
        /// category's list. On a clash an error is shown and the method starts over with a fresh
        /// material whose default title is the rejected name; Cancel adds nothing.
        /// </summary>
        private void NewUserMaterial(UltraTreeNode parentNode, string newTitle)
        {
            if (parentNode == null)
                return;

            if (!(parentNode.Tag is AECMaterialCategory))
                return;

            // Create new isUser_Material
            AECMaterial newMaterial =
                new AECMaterial(newTitle, false);

            if (newMaterial.ShowDialog(CyApplication.MDIWindow) == DialogResult.OK)
            {
                string key = AECMaterialDatabase.AddPrefix(newMaterial.Name, this.m_isUser);
                if ((UltraTreeNode)this.uTree.GetNodeByKey(key) == null)
                {
                    UltraTreeNode newNode = new UltraTreeNode(key, newMaterial.Name);
                    newNode.Tag = newMaterial;
                    int key2 = parentNode.Nodes.Add(newNode);

                    // The prefix is applied only after the node took the typed name as its text.
                    newMaterial.Name = key;

                    if (!parentNode.Expanded)
                        parentNode.ExpandAll(ExpandAllType.OnlyNodesWithChildren);

                    int idx = (parentNode.Tag as AECMaterialCategory).Materials.Add(newMaterial);
                }
                else
                {
                    string msgCaption = ResourceHelper.GetString("Messages.Administration.Error.Caption");
                    ShowMessageDialog(ResourceHelper.GetString("Messages.DialogQuestion.MaterialNameExists"), msgCaption);

                    this.NewUserMaterial(parentNode, newMaterial.Name);
                }
            }
        }
        #endregion


        #region Admin Handling


        /// <summary>
        /// Asks for the admin password in a text dialog prefilled with defaultValue. A match turns
        /// on admin mode. A mismatch shows an error and reopens the dialog with the typed text,
        /// until the user cancels.
        /// </summary>
        private void ShowAdminDialog(string defaultValue)
        {
            EditTextDialog remember_me =
                GetMaterialDialog(
                ResourceHelper.GetString("Messages.Captions.{'VisuMaterial':'mm'}-PersistenceForm.PasswordTitle"),
                ResourceHelper.GetString("Messages.Administration.AdminPasswordMessage"),
                defaultValue);

            DialogResult result = remember_me.ShowDialog(CyApplication.MDIWindow);
            string currentValue = remember_me.CurrentValue;
            remember_me.Dispose();

            if (result == DialogResult.OK)
            {
                // The text is UTF-8 encoded and hashed with SHA-256. BitConverter gives uppercase
                // pairs such as "0A-FF-...", and Replace turns this into "0AFF...", the form the
                // constant is stored in. The comparison is ordinal and case-sensitive.
                if (adminPasswordHash.Equals(BitConverter.ToString(System.Security.Cryptography.SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(currentValue))).Replace("-", "")))
                {
                    isAdmin = true;
                    // With the click handler unhooked, the admin button no longer opens the dialog
                    // once admin mode is on.
                    this.m_AdminButton.Click -= new System.EventHandler(this.OnAdminClicked);
                    this.AllowMaterialCopyCommand = true;
                    // Refreshes the buttons so the wider rights apply at once.
                    this.ShowProperties();
                    return;
                }
                else
                {
                    string caption = ResourceHelper.GetString("Messages.Captions.Error");
                    string error = ResourceHelper.GetString("Messages.Administration.Error.WrongPassword");
                    ShowMessageDialog(error, caption);

                    this.ShowAdminDialog(currentValue);
                }
            }
        }

        #endregion


        #region Tree Buttons Handling
        /// <summary>
        /// Sets the right-click menu items. For a category, the category commands and Add material
        /// follow isCatUser and the material commands are off; for a material it is the reverse.
        /// Paste works only on an editable category with a filled buffer. Copy on a material
        /// depends only on AllowMaterialCopyCommand, not on the category's rights.
        /// </summary>
        private void enableTreeContextButtons(bool isCategory, bool isCatUser)
        {
            if (isCategory)
            {
                this.m_AddCategoryMenuItem.Enabled = isCatUser;
                this.m_DeleteCategoryMenuItem.Enabled = isCatUser;
                this.m_RenameCategoryMenuItem.Enabled = isCatUser;
                this.m_AddMaterialMenuItem.Enabled = isCatUser;
                this.m_DeleteMaterialMenuItem.Enabled = false;
                this.m_EditMaterialMenuItem.Enabled = false;
                this.m_MoveDownMenuItem.Enabled = false;
                this.m_MoveUpMenuItem.Enabled = false;
                this.m_DeleteVisumaterialMenuItem.Enabled = false;
                this.m_AdoptVisumaterialMenuItem.Enabled = false;
                this.m_CopyMaterialMenuItem.Enabled = false;
                if (this.m_CopyMaterial == (AECMaterial)null)
                    this.m_PasteMaterialMenuItem.Enabled = false;
                else
                    this.m_PasteMaterialMenuItem.Enabled = isCatUser;
            }
            else // if isMaterial
            {
                this.m_AddMaterialMenuItem.Enabled = false;
                this.m_DeleteMaterialMenuItem.Enabled = isCatUser;
                this.m_EditMaterialMenuItem.Enabled = isCatUser;
                this.m_MoveUpMenuItem.Enabled = isCatUser;
                this.m_MoveDownMenuItem.Enabled = isCatUser;
                this.m_DeleteVisumaterialMenuItem.Enabled = isCatUser;
                this.m_AdoptVisumaterialMenuItem.Enabled = isCatUser;
                this.m_CopyMaterialMenuItem.Enabled = this.m_AllowMaterialCopyCommand;
                this.m_PasteMaterialMenuItem.Enabled = false;
                this.m_AddCategoryMenuItem.Enabled = false;
                this.m_DeleteCategoryMenuItem.Enabled = false;
                this.m_RenameCategoryMenuItem.Enabled = false;
            }
        }


        /// <summary>
        /// Applies the same rules as enableTreeContextButtons to the side buttons.
        /// </summary>
        private void enableOuterContextButtons(bool isCategory, bool isCatUser)
        {
            if (isCategory) // is Category
            {
                this.m_DeleteCategoryButton.Enabled = isCatUser;
                this.m_RenameCategoryButton.Enabled = isCatUser;
                this.m_AddCategoryButton.Enabled = isCatUser;
                this.m_AddMaterialButton.Enabled = isCatUser;
                this.m_DeleteMaterialButton.Enabled = false;
                this.m_EditMaterialButton.Enabled = false;
                this.m_MoveDownButton.Enabled = false;
                this.m_MoveUpButton.Enabled = false;
                this.m_CopyMaterialButton.Enabled = false;
                this.m_AdoptVisumaterialButton.Enabled = false;
                this.m_DeleteVisumaterialButton.Enabled = false;
                if (this.m_CopyMaterial == (AECMaterial)null)
                    this.m_PasteMaterialButton.Enabled = false;
                else
                    this.m_PasteMaterialButton.Enabled = isCatUser;
            }
            else
            { // is Material
                this.m_DeleteCategoryButton.Enabled = false;
                this.m_RenameCategoryButton.Enabled = false;
                this.m_AddCategoryButton.Enabled = false;
                this.m_AddMaterialButton.Enabled = false;
                this.m_DeleteMaterialButton.Enabled = isCatUser;
                this.m_EditMaterialButton.Enabled = isCatUser;
                this.m_MoveDownButton.Enabled = isCatUser;
                this.m_MoveUpButton.Enabled = isCatUser;
                this.m_CopyMaterialButton.Enabled = this.m_AllowMaterialCopyCommand;
                this.m_PasteMaterialButton.Enabled = false;
                this.m_AdoptVisumaterialButton.Enabled = isCatUser;
                this.m_DeleteVisumaterialButton.Enabled = isCatUser;
            }
        }


        #endregion


        #region Statics



        /// <summary>
        /// Builds the text dialog without showing it; the caller shows it and disposes it.
        /// </summary>
        private static EditTextDialog GetMaterialDialog(string title, string description, string i_defaultValue)
        {
            EditTextDialog ctrl = new EditTextDialog(i_defaultValue);
            ctrl.Title = title;
            ctrl.Description = description;

            return ctrl;
        }

        /// <summary>
        /// Modal yes/no question over the main MDI window.
        /// </summary>
        private static DialogResult ShowYesNoDialog(string text, string caption)
        {
            DialogResult not_saved = MessageBox.Show(CyApplication.MDIWindow, text, caption
                , MessageBoxButtons.YesNo, MessageBoxIcon.Question
                );

            return not_saved;
        }

        /// <summary>
        /// Modal notice with only an OK button; the result is not used.
        /// </summary>
        private static void ShowMessageDialog(string message, string caption)
        {
            DialogResult not_saved = MessageBox.Show(CyApplication.MDIWindow, message, caption
                , MessageBoxButtons.OK, MessageBoxIcon.Asterisk
                );
        }

        #endregion


        #region Component Designer generated code

        /// <summary>
        /// Container for designer components; the context menu and tooltip manager are created with
        /// it and disposed through it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Infragistics.Win.UltraWinTree.UltraTree uTree;
        private Infragistics.Win.Misc.UltraButton m_AdminButton;
        private Infragistics.Win.Misc.UltraGroupBox m_MaterialGroupBox;
        private Infragistics.Win.Misc.UltraButton m_PasteMaterialButton;
        private Infragistics.Win.Misc.UltraButton m_CopyMaterialButton;
        private Infragistics.Win.Misc.UltraButton m_AddMaterialButton;
        private Infragistics.Win.Misc.UltraButton m_EditMaterialButton;
        private Infragistics.Win.Misc.UltraButton m_DeleteMaterialButton;
        private Infragistics.Win.Misc.UltraGroupBox m_CategoryGroupBox;
        private Infragistics.Win.Misc.UltraButton m_AddCategoryButton;
        private Infragistics.Win.Misc.UltraButton m_RenameCategoryButton;
        private Infragistics.Win.Misc.UltraButton m_DeleteCategoryButton;
        private Infragistics.Win.Misc.UltraGroupBox m_VisumaterialGroupBox;
        private System.Windows.Forms.Label m_MaterialFileLabel;
        private Infragistics.Win.Misc.UltraButton m_AdoptVisumaterialButton;
        private Infragistics.Win.Misc.UltraButton m_CheckMaterialsButton;
        private Infragistics.Win.Misc.UltraButton m_DeleteVisumaterialButton;
        private System.Windows.Forms.ContextMenuStrip m_contextMenu;
        private System.Windows.Forms.ToolStripMenuItem m_RenameCategoryMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_AddCategoryMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_DeleteCategoryMenuItem;
        private System.Windows.Forms.ToolStripSeparator m_CategorySeparator;
        private System.Windows.Forms.ToolStripMenuItem m_EditMaterialMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_AddMaterialMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_DeleteMaterialMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_CopyMaterialMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_PasteMaterialMenuItem;
        private System.Windows.Forms.ToolStripSeparator m_VisumaterialSeparator;
        private System.Windows.Forms.ToolStripMenuItem m_AdoptVisumaterialMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_DeleteVisumaterialMenuItem;
        private Infragistics.Win.Misc.UltraPanel m_MainPanel;
        private Infragistics.Win.Misc.UltraLabel m_TitleLabel;
        private Infragistics.Win.UltraWinToolTip.UltraToolTipManager m_ToolTipManager;
        private System.Windows.Forms.ToolStripMenuItem m_MoveUpMenuItem;
        private System.Windows.Forms.ToolStripMenuItem m_MoveDownMenuItem;
        private System.Windows.Forms.Button m_MoveUpButton;
        private System.Windows.Forms.Button m_MoveDownButton;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer setup. Each button and its matching menu item are wired to the same handler, so
        /// both paths behave alike. The admin button's click hook added here is the one
        /// ShowAdminDialog removes after login. The move buttons sit in the material group box, and
        /// InitializeTree shows or hides them.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AECMaterialDataBaseControl));
            Infragistics.Win.UltraWinToolTip.UltraToolTipInfo ultraToolTipInfo1 = new Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, "", Infragistics.Win.DefaultableBoolean.Default);
            Infragistics.Win.UltraWinToolTip.UltraToolTipInfo ultraToolTipInfo2 = new Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            this.uTree = new Infragistics.Win.UltraWinTree.UltraTree();
            this.m_AdminButton = new Infragistics.Win.Misc.UltraButton();
            this.m_MaterialGroupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this.m_MoveDownButton = new System.Windows.Forms.Button();
            this.m_PasteMaterialButton = new Infragistics.Win.Misc.UltraButton();
            this.m_CopyMaterialButton = new Infragistics.Win.Misc.UltraButton();
            this.m_MoveUpButton = new System.Windows.Forms.Button();
            this.m_AddMaterialButton = new Infragistics.Win.Misc.UltraButton();
            this.m_EditMaterialButton = new Infragistics.Win.Misc.UltraButton();
            this.m_DeleteMaterialButton = new Infragistics.Win.Misc.UltraButton();
            this.m_CategoryGroupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this.m_AddCategoryButton = new Infragistics.Win.Misc.UltraButton();
            this.m_RenameCategoryButton = new Infragistics.Win.Misc.UltraButton();
            this.m_DeleteCategoryButton = new Infragistics.Win.Misc.UltraButton();
            this.m_VisumaterialGroupBox = new Infragistics.Win.Misc.UltraGroupBox();
            this.m_MaterialFileLabel = new System.Windows.Forms.Label();
            this.m_AdoptVisumaterialButton = new Infragistics.Win.Misc.UltraButton();
            this.m_CheckMaterialsButton = new Infragistics.Win.Misc.UltraButton();
            this.m_DeleteVisumaterialButton = new Infragistics.Win.Misc.UltraButton();
            this.m_contextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.m_RenameCategoryMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_AddCategoryMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_DeleteCategoryMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_CategorySeparator = new System.Windows.Forms.ToolStripSeparator();
            this.m_EditMaterialMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_AddMaterialMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_DeleteMaterialMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_CopyMaterialMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_PasteMaterialMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_MoveUpMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_MoveDownMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_VisumaterialSeparator = new System.Windows.Forms.ToolStripSeparator();
            this.m_AdoptVisumaterialMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_DeleteVisumaterialMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.m_MainPanel = new Infragistics.Win.Misc.UltraPanel();
            this.m_TitleLabel = new Infragistics.Win.Misc.UltraLabel();
            this.m_ToolTipManager = new Infragistics.Win.UltraWinToolTip.UltraToolTipManager(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.uTree)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_MaterialGroupBox)).BeginInit();
            this.m_MaterialGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_CategoryGroupBox)).BeginInit();
            this.m_CategoryGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_VisumaterialGroupBox)).BeginInit();
            this.m_VisumaterialGroupBox.SuspendLayout();
            this.m_contextMenu.SuspendLayout();
            this.m_MainPanel.ClientArea.SuspendLayout();
            this.m_MainPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // uTree
            // 
            appearance1.BorderColor = System.Drawing.Color.LightGray;
            appearance1.BorderColor2 = System.Drawing.Color.Silver;
            this.uTree.Appearance = appearance1;
            resources.ApplyResources(this.uTree, "uTree");
            this.uTree.Name = "uTree";
            this.uTree.AfterActivate += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.OnAfterActivate);
            this.uTree.AfterSelect += new Infragistics.Win.UltraWinTree.AfterNodeSelectEventHandler(this.OnAfterSelect);
            this.uTree.DoubleClick += new System.EventHandler(this.OnDoubleClick);
            this.uTree.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // m_AdminButton
            // 
            this.m_AdminButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_AdminButton, "m_AdminButton");
            this.m_AdminButton.Name = "m_AdminButton";
            this.m_AdminButton.Click += new System.EventHandler(this.OnAdminClicked);
            // 
            // m_MaterialGroupBox
            // 
            this.m_MaterialGroupBox.Controls.Add(this.m_MoveDownButton);
            this.m_MaterialGroupBox.Controls.Add(this.m_PasteMaterialButton);
            this.m_MaterialGroupBox.Controls.Add(this.m_CopyMaterialButton);
            this.m_MaterialGroupBox.Controls.Add(this.m_MoveUpButton);
            this.m_MaterialGroupBox.Controls.Add(this.m_AddMaterialButton);
            this.m_MaterialGroupBox.Controls.Add(this.m_EditMaterialButton);
            this.m_MaterialGroupBox.Controls.Add(this.m_DeleteMaterialButton);
            resources.ApplyResources(this.m_MaterialGroupBox, "m_MaterialGroupBox");
            this.m_MaterialGroupBox.Name = "m_MaterialGroupBox";
            // 
            // m_MoveDownButton
            // 
            resources.ApplyResources(this.m_MoveDownButton, "m_MoveDownButton");
            this.m_MoveDownButton.Name = "m_MoveDownButton";
            resources.ApplyResources(ultraToolTipInfo1, "ultraToolTipInfo1");
            this.m_ToolTipManager.SetUltraToolTip(this.m_MoveDownButton, ultraToolTipInfo1);
            this.m_MoveDownButton.UseVisualStyleBackColor = true;
            this.m_MoveDownButton.Click += new System.EventHandler(this.MoveMaterialToNextPosition);
            // 
            // m_PasteMaterialButton
            // 
            this.m_PasteMaterialButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_PasteMaterialButton, "m_PasteMaterialButton");
            this.m_PasteMaterialButton.Name = "m_PasteMaterialButton";
            this.m_PasteMaterialButton.Click += new System.EventHandler(this.OnPasteMaterialClick);
            // 
            // m_CopyMaterialButton
            // 
            this.m_CopyMaterialButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_CopyMaterialButton, "m_CopyMaterialButton");
            this.m_CopyMaterialButton.Name = "m_CopyMaterialButton";
            this.m_CopyMaterialButton.Click += new System.EventHandler(this.OnCopyMaterialClick);
            // 
            // m_MoveUpButton
            // 
            resources.ApplyResources(this.m_MoveUpButton, "m_MoveUpButton");
            this.m_MoveUpButton.Name = "m_MoveUpButton";
            resources.ApplyResources(ultraToolTipInfo2, "ultraToolTipInfo2");
            this.m_ToolTipManager.SetUltraToolTip(this.m_MoveUpButton, ultraToolTipInfo2);
            this.m_MoveUpButton.UseVisualStyleBackColor = true;
            this.m_MoveUpButton.Click += new System.EventHandler(this.MoveMaterialToPreviousPosition);
            // 
            // m_AddMaterialButton
            // 
            this.m_AddMaterialButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_AddMaterialButton, "m_AddMaterialButton");
            this.m_AddMaterialButton.Name = "m_AddMaterialButton";
            this.m_AddMaterialButton.Click += new System.EventHandler(this.OnNewClicked);
            // 
            // m_EditMaterialButton
            // 
            this.m_EditMaterialButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_EditMaterialButton, "m_EditMaterialButton");
            this.m_EditMaterialButton.Name = "m_EditMaterialButton";
            this.m_EditMaterialButton.Click += new System.EventHandler(this.OnEditClicked);
            // 
            // m_DeleteMaterialButton
            // 
            this.m_DeleteMaterialButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_DeleteMaterialButton, "m_DeleteMaterialButton");
            this.m_DeleteMaterialButton.Name = "m_DeleteMaterialButton";
            this.m_DeleteMaterialButton.Click += new System.EventHandler(this.OnRemoveMaterialClick);
            // 
            // m_CategoryGroupBox
            // 
            this.m_CategoryGroupBox.Controls.Add(this.m_AddCategoryButton);
            this.m_CategoryGroupBox.Controls.Add(this.m_RenameCategoryButton);
            this.m_CategoryGroupBox.Controls.Add(this.m_DeleteCategoryButton);
            resources.ApplyResources(this.m_CategoryGroupBox, "m_CategoryGroupBox");
            this.m_CategoryGroupBox.Name = "m_CategoryGroupBox";
            // 
            // m_AddCategoryButton
            // 
            this.m_AddCategoryButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_AddCategoryButton, "m_AddCategoryButton");
            this.m_AddCategoryButton.Name = "m_AddCategoryButton";
            this.m_AddCategoryButton.Click += new System.EventHandler(this.OnNewCatClicked);
            // 
            // m_RenameCategoryButton
            // 
            this.m_RenameCategoryButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_RenameCategoryButton, "m_RenameCategoryButton");
            this.m_RenameCategoryButton.Name = "m_RenameCategoryButton";
            this.m_RenameCategoryButton.Click += new System.EventHandler(this.OnRenameClicked);
            // 
            // m_DeleteCategoryButton
            // 
            this.m_DeleteCategoryButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_DeleteCategoryButton, "m_DeleteCategoryButton");
            this.m_DeleteCategoryButton.Name = "m_DeleteCategoryButton";
            this.m_DeleteCategoryButton.Click += new System.EventHandler(this.OnDeleteClicked);
            // 
            // m_VisumaterialGroupBox
            // 
            this.m_VisumaterialGroupBox.Controls.Add(this.m_MaterialFileLabel);
            this.m_VisumaterialGroupBox.Controls.Add(this.m_AdoptVisumaterialButton);
            this.m_VisumaterialGroupBox.Controls.Add(this.m_CheckMaterialsButton);
            this.m_VisumaterialGroupBox.Controls.Add(this.m_DeleteVisumaterialButton);
            resources.ApplyResources(this.m_VisumaterialGroupBox, "m_VisumaterialGroupBox");
            this.m_VisumaterialGroupBox.Name = "m_VisumaterialGroupBox";
            // 
            // m_MaterialFileLabel
            // 
            this.m_MaterialFileLabel.AutoEllipsis = true;
            resources.ApplyResources(this.m_MaterialFileLabel, "m_MaterialFileLabel");
            this.m_MaterialFileLabel.Name = "m_MaterialFileLabel";
            // 
            // m_AdoptVisumaterialButton
            // 
            resources.ApplyResources(this.m_AdoptVisumaterialButton, "m_AdoptVisumaterialButton");
            this.m_AdoptVisumaterialButton.Name = "m_AdoptVisumaterialButton";
            this.m_AdoptVisumaterialButton.Click += new System.EventHandler(this.OnLoadVisumatClick);
            // 
            // m_CheckMaterialsButton
            // 
            this.m_CheckMaterialsButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_CheckMaterialsButton, "m_CheckMaterialsButton");
            this.m_CheckMaterialsButton.Name = "m_CheckMaterialsButton";
            this.m_CheckMaterialsButton.Click += new System.EventHandler(this.OnCheckClicked);
            // 
            // m_DeleteVisumaterialButton
            // 
            this.m_DeleteVisumaterialButton.AcceptsFocus = false;
            resources.ApplyResources(this.m_DeleteVisumaterialButton, "m_DeleteVisumaterialButton");
            this.m_DeleteVisumaterialButton.Name = "m_DeleteVisumaterialButton";
            this.m_DeleteVisumaterialButton.Click += new System.EventHandler(this.OnDelAdoptBitMapClciked);
            // 
            // m_contextMenu
            // 
            this.m_contextMenu.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.m_contextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.m_RenameCategoryMenuItem,
            this.m_AddCategoryMenuItem,
            this.m_DeleteCategoryMenuItem,
            this.m_CategorySeparator,
            this.m_EditMaterialMenuItem,
            this.m_AddMaterialMenuItem,
            this.m_DeleteMaterialMenuItem,
            this.m_CopyMaterialMenuItem,
            this.m_PasteMaterialMenuItem,
            this.m_MoveUpMenuItem,
            this.m_MoveDownMenuItem,
            this.m_VisumaterialSeparator,
            this.m_AdoptVisumaterialMenuItem,
            this.m_DeleteVisumaterialMenuItem});
            this.m_contextMenu.Name = "m_contextMenu";
            resources.ApplyResources(this.m_contextMenu, "m_contextMenu");
            // 
            // m_RenameCategoryMenuItem
            // 
            this.m_RenameCategoryMenuItem.Name = "m_RenameCategoryMenuItem";
            resources.ApplyResources(this.m_RenameCategoryMenuItem, "m_RenameCategoryMenuItem");
            this.m_RenameCategoryMenuItem.Click += new System.EventHandler(this.OnRenameClicked);
            // 
            // m_AddCategoryMenuItem
            // 
            this.m_AddCategoryMenuItem.Name = "m_AddCategoryMenuItem";
            resources.ApplyResources(this.m_AddCategoryMenuItem, "m_AddCategoryMenuItem");
            this.m_AddCategoryMenuItem.Click += new System.EventHandler(this.OnNewCatClicked);
            // 
            // m_DeleteCategoryMenuItem
            // 
            this.m_DeleteCategoryMenuItem.Name = "m_DeleteCategoryMenuItem";
            resources.ApplyResources(this.m_DeleteCategoryMenuItem, "m_DeleteCategoryMenuItem");
            this.m_DeleteCategoryMenuItem.Click += new System.EventHandler(this.OnDeleteClicked);
            // 
            // m_CategorySeparator
            // 
            this.m_CategorySeparator.Name = "m_CategorySeparator";
            resources.ApplyResources(this.m_CategorySeparator, "m_CategorySeparator");
            // 
            // m_EditMaterialMenuItem
            // 
            this.m_EditMaterialMenuItem.Name = "m_EditMaterialMenuItem";
            resources.ApplyResources(this.m_EditMaterialMenuItem, "m_EditMaterialMenuItem");
            this.m_EditMaterialMenuItem.Click += new System.EventHandler(this.OnEditClicked);
            // 
            // m_AddMaterialMenuItem
            // 
            this.m_AddMaterialMenuItem.Name = "m_AddMaterialMenuItem";
            resources.ApplyResources(this.m_AddMaterialMenuItem, "m_AddMaterialMenuItem");
            this.m_AddMaterialMenuItem.Click += new System.EventHandler(this.OnNewClicked);
            // 
            // m_DeleteMaterialMenuItem
            // 
            this.m_DeleteMaterialMenuItem.Name = "m_DeleteMaterialMenuItem";
            resources.ApplyResources(this.m_DeleteMaterialMenuItem, "m_DeleteMaterialMenuItem");
            this.m_DeleteMaterialMenuItem.Click += new System.EventHandler(this.OnRemoveMaterialClick);
            // 
            // m_CopyMaterialMenuItem
            // 
            this.m_CopyMaterialMenuItem.Name = "m_CopyMaterialMenuItem";
            resources.ApplyResources(this.m_CopyMaterialMenuItem, "m_CopyMaterialMenuItem");
            this.m_CopyMaterialMenuItem.Click += new System.EventHandler(this.OnCopyMaterialClick);
            // 
            // m_PasteMaterialMenuItem
            // 
            this.m_PasteMaterialMenuItem.Name = "m_PasteMaterialMenuItem";
            resources.ApplyResources(this.m_PasteMaterialMenuItem, "m_PasteMaterialMenuItem");
            this.m_PasteMaterialMenuItem.Click += new System.EventHandler(this.OnPasteMaterialClick);
            // 
            // m_MoveUpMenuItem
            // 
            this.m_MoveUpMenuItem.Name = "m_MoveUpMenuItem";
            resources.ApplyResources(this.m_MoveUpMenuItem, "m_MoveUpMenuItem");
            this.m_MoveUpMenuItem.Click += new System.EventHandler(this.MoveMaterialToPreviousPosition);
            // 
            // m_MoveDownMenuItem
            // 
            this.m_MoveDownMenuItem.Name = "m_MoveDownMenuItem";
            resources.ApplyResources(this.m_MoveDownMenuItem, "m_MoveDownMenuItem");
            this.m_MoveDownMenuItem.Click += new System.EventHandler(this.MoveMaterialToNextPosition);
            // 
            // m_VisumaterialSeparator
            // 
            this.m_VisumaterialSeparator.Name = "m_VisumaterialSeparator";
            resources.ApplyResources(this.m_VisumaterialSeparator, "m_VisumaterialSeparator");
            // 
            // m_AdoptVisumaterialMenuItem
            // 
            this.m_AdoptVisumaterialMenuItem.Name = "m_AdoptVisumaterialMenuItem";
            resources.ApplyResources(this.m_AdoptVisumaterialMenuItem, "m_AdoptVisumaterialMenuItem");
            this.m_AdoptVisumaterialMenuItem.Click += new System.EventHandler(this.OnLoadVisumatClick);
            // 
            // m_DeleteVisumaterialMenuItem
            // 
            this.m_DeleteVisumaterialMenuItem.Name = "m_DeleteVisumaterialMenuItem";
            resources.ApplyResources(this.m_DeleteVisumaterialMenuItem, "m_DeleteVisumaterialMenuItem");
            this.m_DeleteVisumaterialMenuItem.Click += new System.EventHandler(this.OnDelAdoptBitMapClciked);
            // 
            // m_MainPanel
            // 
            appearance2.BackColor = System.Drawing.SystemColors.Control;
            appearance2.BackColor2 = System.Drawing.SystemColors.Control;
            this.m_MainPanel.Appearance = appearance2;
            // 
            // m_MainPanel.ClientArea
            // 
            this.m_MainPanel.ClientArea.Controls.Add(this.m_TitleLabel);
            this.m_MainPanel.ClientArea.Controls.Add(this.uTree);
            this.m_MainPanel.ClientArea.Controls.Add(this.m_VisumaterialGroupBox);
            this.m_MainPanel.ClientArea.Controls.Add(this.m_MaterialGroupBox);
            this.m_MainPanel.ClientArea.Controls.Add(this.m_CategoryGroupBox);
            this.m_MainPanel.ClientArea.Controls.Add(this.m_AdminButton);
            resources.ApplyResources(this.m_MainPanel, "m_MainPanel");
            this.m_MainPanel.Name = "m_MainPanel";
            // 
            // m_TitleLabel
            // 
            resources.ApplyResources(appearance3, "appearance3");
            this.m_TitleLabel.Appearance = appearance3;
            resources.ApplyResources(this.m_TitleLabel, "m_TitleLabel");
            this.m_TitleLabel.Name = "m_TitleLabel";
            // 
            // m_ToolTipManager
            // 
            this.m_ToolTipManager.ContainingControl = this;
            this.m_ToolTipManager.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2007;
            // 
            // AECMaterialDataBaseControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_MainPanel);
            this.Name = "AECMaterialDataBaseControl";
            ((System.ComponentModel.ISupportInitialize)(this.uTree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_MaterialGroupBox)).EndInit();
            this.m_MaterialGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_CategoryGroupBox)).EndInit();
            this.m_CategoryGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_VisumaterialGroupBox)).EndInit();
            this.m_VisumaterialGroupBox.ResumeLayout(false);
            this.m_contextMenu.ResumeLayout(false);
            this.m_MainPanel.ClientArea.ResumeLayout(false);
            this.m_MainPanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion


        #region Move Helper Classes

        /// <summary>
        /// One entry of the flattened material list. Node is a material node, or null as the
        /// placeholder for a category with no materials, and ParentCatNode is the category node it
        /// belongs to.
        /// </summary>
        private class MoveMaterialToPreviousPositionItem
        {
            private UltraTreeNode m_Node;
            private UltraTreeNode m_ParentCatNode;

            public MoveMaterialToPreviousPositionItem()
            {
            }

            public UltraTreeNode Node
            {
                get { return m_Node; }
                set { m_Node = value; }
            }

            public UltraTreeNode ParentCatNode
            {
                get { return m_ParentCatNode; }
                set { m_ParentCatNode = value; }
            }
        }

        /// <summary>
        /// Flattened list built by AddAllMaterialsNodes. It is also used for the two-entry pair
        /// handed to MoveMaterialTo.
        /// </summary>
        private class MoveMaterialToPreviousPositionParam : List<MoveMaterialToPreviousPositionItem>
        {
            public MoveMaterialToPreviousPositionParam()
            {
            }

            /// <summary>
            /// Returns the position of the entry whose Node is the same object as node, or -1; the
            /// casts to object force a reference comparison. A null argument matches the first
            /// placeholder.
            /// </summary>
            public int IndexOfNode(UltraTreeNode node)
            {
                int index = 0;
                foreach (MoveMaterialToPreviousPositionItem item in this)
                {
                    if ((object)item.Node == (object)node)
                        return index;

                    index++;
                }

                return -1;
            }
        }

        #endregion
    }
}
