// Stand-in for Infragistics.Win.UltraWinTree: UltraTree is a WinForms TreeView whose nodes are UltraTreeNode objects
// (each shown through its own TreeNode), with the events and settings the program uses.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
    public enum ExpandAllType { Always, OnlyNodesWithChildren }
    public enum NodeConnectorStyle { Default, None, Dotted }
    public enum NodeDoubleClickAction { Default, ToggleExpansion, ToggleNodeExpansion }
    public enum NodeStyle { Default, CheckBox, CheckBoxTriState }
    public enum ShowExpansionIndicator { Default, CheckOnExpand }

    public enum SortType { Default, Ascending }

    /// <summary>The overrides of the node levels: the override of a level is made the first time it is asked for.</summary>
    public class NodeLevelOverridesCollection : List<Override>
    {
        public new Override this[int level]
        {
            get
            {
                while (Count <= level)
                    Add(new Override());
                return base[level];
            }
        }
    }

    /// <summary>
    /// Only NodeStyle takes effect in this stub, through UltraTree.UpdateCheckBoxes; Sort,
    /// NodeDoubleClickAction, LabelEdit, ExpansionIndicator and NodeAppearance are kept but not
    /// read by the tree here, whereas UltraTree sorts, edits and draws by them.
    /// </summary>
    public class Override
    {
        public SortType Sort { get; set; }
        private NodeStyle nodeStyle;
        internal UltraTree tree;

        /// <summary>
        /// Only the tree's own override has tree set; a node's override keeps it null, so changing
        /// a node's NodeStyle later does not refresh the check boxes until the next insert or
        /// EndInit, unlike UltraTree, which updates the node at once.
        /// </summary>
        public NodeStyle NodeStyle { get { return nodeStyle; } set { nodeStyle = value; tree?.UpdateCheckBoxes(); } }
        public NodeDoubleClickAction NodeDoubleClickAction { get; set; }
        public DefaultableBoolean LabelEdit { get; set; }
        public ShowExpansionIndicator ExpansionIndicator { get; set; }
        public Appearance NodeAppearance { get; set; } = new Appearance();

        internal bool IsCheckStyle { get { return nodeStyle == NodeStyle.CheckBox || nodeStyle == NodeStyle.CheckBoxTriState; } }
    }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(UltraTreeNode node) { TreeNode = node; }
        public UltraTreeNode TreeNode { get; }
    }

    public class BeforeCheckEventArgs : CancelEventArgs
    {
        public BeforeCheckEventArgs(UltraTreeNode node, CheckState newValue) { TreeNode = node; NewValue = newValue; }
        public UltraTreeNode TreeNode { get; }
        public CheckState NewValue { get; }
    }

    public class SelectEventArgs : EventArgs
    {
        public SelectEventArgs(SelectedNodesCollection newSelections) { NewSelections = newSelections; }
        public SelectedNodesCollection NewSelections { get; }
    }

    public delegate void AfterNodeChangedEventHandler(object sender, NodeEventArgs e);
    public delegate void AfterNodeSelectEventHandler(object sender, SelectEventArgs e);
    public delegate void BeforeCheckEventHandler(object sender, BeforeCheckEventArgs e);

    public class SelectedNodesCollection : IEnumerable<UltraTreeNode>
    {
        private readonly List<UltraTreeNode> nodes = new List<UltraTreeNode>();

        internal SelectedNodesCollection(IEnumerable<UltraTreeNode> selected) { nodes.AddRange(selected); }

        public int Count { get { return nodes.Count; } }
        public UltraTreeNode this[int index] { get { return nodes[index]; } }
        public bool Contains(UltraTreeNode node) { return nodes.Contains(node); }
        public UltraTreeNode[] All { get { return nodes.ToArray(); } }
        public IEnumerator<UltraTreeNode> GetEnumerator() { return nodes.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return nodes.GetEnumerator(); }
    }

    /// <summary>The nodes under a tree or a node; keeps the shown TreeNodes in the same order.</summary>
    public class TreeNodesCollection : KeyedList<UltraTreeNode>
    {
        private readonly UltraTree tree;
        private readonly UltraTreeNode parent;

        internal TreeNodesCollection(UltraTree tree, UltraTreeNode parent) { this.tree = tree; this.parent = parent; }

        internal UltraTree Tree { get { return tree ?? parent?.Control; } }
        private TreeNodeCollection Shown { get { return parent != null ? parent.Shown.Nodes : tree.BaseNodes; } }

        public UltraTreeNode Add() { return Add(null, null); }
        public UltraTreeNode Add(string key) { return Add(key, key); }

        public UltraTreeNode Add(string key, string text)
        {
            var node = new UltraTreeNode(key, text);
            Add(node);
            return node;
        }

        public override int Add(UltraTreeNode item) { Insert(List.Count, item); return List.Count - 1; }

        public override void AddRange(UltraTreeNode[] items) { foreach (UltraTreeNode item in items) Insert(List.Count, item); }

        public override void Insert(int index, UltraTreeNode item)
        {
            if (item.ParentCollection != null) item.ParentCollection.Remove(item);
            List.Insert(index, item);
            Shown.Insert(index, item.Shown);
            item.ParentCollection = this;
            item.ParentNode = parent;
            Tree?.UpdateCheckBoxes();
        }

        public UltraTreeNode Insert(int index, string key, string text)
        {
            var node = new UltraTreeNode(key, text);
            Insert(index, node);
            return node;
        }

        protected override void OnRemoved(UltraTreeNode item)
        {
            item.Shown.Remove();
            item.ParentCollection = null;
            item.ParentNode = null;
        }

        public override void Clear()
        {
            foreach (UltraTreeNode item in List) { item.ParentCollection = null; item.ParentNode = null; }
            List.Clear();
            Shown.Clear();
        }

        public UltraTreeNode[] ToArray() { return List.ToArray(); }
    }

    public class UltraTreeNode : KeyedSubObjectBase
    {
        internal readonly TreeNode Shown;
        private CheckState checkedState;
        private bool enabled = true;

        public UltraTreeNode() : this(null, null) { }
        public UltraTreeNode(string key) : this(key, key) { }

        public UltraTreeNode(string key, string text)
        {
            Key = key;
            Shown = new TreeNode(text ?? "") { Tag = this };
            Nodes = new TreeNodesCollection(null, this);
            LeftImages = new NodeImagesCollection(this);
            Override = new Override();
        }

        public TreeNodesCollection Nodes { get; }
        public NodeImagesCollection LeftImages { get; }
        public Override Override { get; }
        public UltraTreeNode Parent { get { return ParentNode; } }
        public UltraTree Control { get { return ParentCollection?.Tree; } }
        public int Index { get { return ParentCollection == null ? -1 : ParentCollection.IndexOf(this); } }
        public int Level { get { return ParentNode == null ? 0 : ParentNode.Level + 1; } }
        public Rectangle Bounds { get { return Shown.Bounds; } }
        public string FullPath { get { return Shown.FullPath; } }

        internal TreeNodesCollection ParentCollection { get; set; }
        internal UltraTreeNode ParentNode { get; set; }

        public string Text { get { return Shown.Text; } set { Shown.Text = value ?? ""; } }
        /// <summary>
        /// Only stored: a node set to false stays on screen, where UltraTree hides it.
        /// </summary>
        public bool Visible { get; set; } = true;
        /// <summary>
        /// Node and tree appearances are kept but not drawn in this stub; UltraTree paints nodes
        /// with them.
        /// </summary>
        public Appearance Appearance { get; set; } = new Appearance();

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; Shown.ForeColor = value ? Color.Empty : SystemColors.GrayText; }
        }

        public bool Expanded
        {
            get { return Shown.IsExpanded; }
            set { if (value) Shown.Expand(); else Shown.Collapse(); }
        }

        public bool Selected
        {
            get { return Control != null && ReferenceEquals(Control.SelectedNode, Shown); }
            set
            {
                UltraTree tree = Control;
                if (tree == null) return;
                if (value) tree.SelectedNode = Shown;
                else if (ReferenceEquals(tree.SelectedNode, Shown)) tree.SelectedNode = null;
            }
        }

        /// <summary>Check box state; changing it raises the tree's BeforeCheck/AfterCheck.</summary>
        public CheckState CheckedState
        {
            get { return checkedState; }
            set
            {
                if (checkedState == value) return;
                UltraTree tree = Control;
                if (tree != null && !tree.RaiseBeforeCheck(this, value)) { tree.ShowCheck(this); return; }
                checkedState = value;
                if (tree != null) { tree.ShowCheck(this); tree.RaiseAfterCheck(this); }
                else Shown.Checked = value != CheckState.Unchecked;
            }
        }

        public void ExpandAll() { Shown.ExpandAll(); }

        /// <summary>Expands this node and its descendants; with OnlyNodesWithChildren only those that have child nodes.</summary>
        public void ExpandAll(ExpandAllType expandType)
        {
            if (expandType == ExpandAllType.Always || Nodes.Count > 0) Expanded = true;
            foreach (UltraTreeNode child in Nodes) child.ExpandAll(expandType);
        }
        public void CollapseAll() { Shown.Collapse(false); }
        public void BringIntoView() { Shown.EnsureVisible(); }
        public void BeginEdit() { Control?.BeginLabelEdit(this); }
        public void Remove() { ParentCollection?.Remove(this); }

        public override string ToString() { return Text; }
    }

    public class NodeImagesCollection : IEnumerable
    {
        private readonly UltraTreeNode node;
        private readonly List<object> images = new List<object>();

        internal NodeImagesCollection(UltraTreeNode node) { this.node = node; }

        public int Count { get { return images.Count; } }
        public object this[int index] { get { return images[index]; } }

        /// <summary>Adds an image (Image, or index/key into the tree's ImageList) shown left of the node text.</summary>
        public int Add(object image)
        {
            images.Add(image);
            node.Control?.ShowImage(node);
            return images.Count - 1;
        }

        public void Clear() { images.Clear(); node.Control?.ShowImage(node); }
        public IEnumerator GetEnumerator() { return images.GetEnumerator(); }
    }

    public class NodeClientAreaUIElement : UIElement
    {
        public NodeClientAreaUIElement(UIElement parent, Rectangle rect, UltraTreeNode node) : base(parent, rect, node) { }
        public UltraTreeNode Node { get { return (UltraTreeNode)Context; } }
    }

    public class ExpansionIndicatorUIElement : UIElement
    {
        public ExpansionIndicatorUIElement(UIElement parent, Rectangle rect, UltraTreeNode node) : base(parent, rect, node) { }
    }

    internal class TreeUIElement : UIElement
    {
        private readonly UltraTree tree;

        public TreeUIElement(UltraTree tree) : base(null, tree.ClientRectangle, tree) { this.tree = tree; }

        public override UIElement ElementFromPoint(Point point)
        {
            TreeViewHitTestInfo hit = tree.HitTest(point);
            UltraTreeNode node = hit.Node?.Tag as UltraTreeNode;
            if (node != null && hit.Location == TreeViewHitTestLocations.PlusMinus) return new ExpansionIndicatorUIElement(this, node.Bounds, node);
            if (node != null) return new NodeClientAreaUIElement(this, node.Bounds, node);
            return tree.ClientRectangle.Contains(point) ? this : null;
        }
    }

    public class UltraTree : TreeView, ISupportInitialize
    {
        private readonly TreeNodesCollection nodes;
        private Override treeOverride = new Override();
        private bool inCheck;

        public UltraTree()
        {
            nodes = new TreeNodesCollection(this, null);
            treeOverride.tree = this;
            HideSelection = false;
        }

        public new event AfterNodeSelectEventHandler AfterSelect;
        public event AfterNodeChangedEventHandler AfterActivate;
        public new event AfterNodeChangedEventHandler AfterCheck;
        public new event BeforeCheckEventHandler BeforeCheck;
        public new event AfterNodeChangedEventHandler AfterExpand;
        public new event AfterNodeChangedEventHandler AfterCollapse;
        public new event AfterNodeChangedEventHandler AfterLabelEdit;

        public new TreeNodesCollection Nodes { get { return nodes; } }

        /// <summary>Ends BeginUpdate; <paramref name="invalidate"/> also repaints the tree.</summary>
        public void EndUpdate(bool invalidate)
        {
            EndUpdate();
            if (invalidate) Invalidate();
        }
        internal TreeNodeCollection BaseNodes { get { return base.Nodes; } }
        public Override Override { get { return treeOverride; } set { treeOverride = value ?? new Override(); treeOverride.tree = this; UpdateCheckBoxes(); } }
        /// <summary>
        /// Level overrides here are only created on demand and never read, so settings on them,
        /// NodeStyle included, change nothing, while UltraTree applies a level's override to every
        /// node of that level.
        /// </summary>
        public NodeLevelOverridesCollection NodeLevelOverrides { get; } = new NodeLevelOverridesCollection();
        public Appearance Appearance { get; set; } = new Appearance();
        /// <summary>
        /// Any style but None turns on the WinForms lines and reads back as Dotted, so a tree set
        /// to Default reports Dotted, unlike UltraTree, which returns the style it was given.
        /// </summary>
        public NodeConnectorStyle NodeConnectorStyle { get { return ShowLines ? NodeConnectorStyle.Dotted : NodeConnectorStyle.None; } set { ShowLines = value != NodeConnectorStyle.None; } }
        public UIElement UIElement { get { return new TreeUIElement(this); } }
        public ImageList ImageListSmall { get { return ImageList; } set { ImageList = value; } }

        public UltraTreeNode ActiveNode
        {
            get { return SelectedNode?.Tag as UltraTreeNode; }
            set { SelectedNode = value?.Shown; }
        }

        public SelectedNodesCollection SelectedNodes
        {
            // Selection and activation are one TreeView selection here, so this holds at most the
            // active node, while UltraTree keeps them apart and can select several nodes.
            get { return new SelectedNodesCollection(ActiveNode == null ? new UltraTreeNode[0] : new[] { ActiveNode }); }
        }

        public void BeginInit() { }
        public void EndInit() { UpdateCheckBoxes(); }

        public UltraTreeNode GetNodeFromPoint(Point point) { return GetNodeAt(point)?.Tag as UltraTreeNode; }
        public UltraTreeNode GetNodeFromPoint(int x, int y) { return GetNodeFromPoint(new Point(x, y)); }

        /// <summary>The node with <paramref name="key"/> anywhere in the tree, or null.</summary>
        public UltraTreeNode GetNodeByKey(string key) { return Find(nodes, key); }

        private static UltraTreeNode Find(TreeNodesCollection list, string key)
        {
            foreach (UltraTreeNode node in list)
            {
                if (string.Equals(node.Key, key, StringComparison.Ordinal)) return node;
                UltraTreeNode found = Find(node.Nodes, key);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>
        /// Check boxes are all or nothing here: one check-style override on the tree or on any node
        /// turns them on for every node, where UltraTree shows them only on nodes whose resolved
        /// NodeStyle asks for them.
        /// </summary>
        internal void UpdateCheckBoxes()
        {
            bool check = treeOverride.IsCheckStyle || AnyCheckNode(nodes);
            if (CheckBoxes != check) CheckBoxes = check;
        }

        private static bool AnyCheckNode(TreeNodesCollection list)
        {
            foreach (UltraTreeNode node in list)
                if (node.Override.IsCheckStyle || AnyCheckNode(node.Nodes)) return true;
            return false;
        }

        /// <summary>
        /// The WinForms check box has two states, so Indeterminate shows as checked here, where
        /// UltraTree's CheckBoxTriState draws a distinct third glyph.
        /// </summary>
        internal void ShowCheck(UltraTreeNode node)
        {
            inCheck = true;
            try { node.Shown.Checked = node.CheckedState != CheckState.Unchecked; }
            finally { inCheck = false; }
        }

        internal void ShowImage(UltraTreeNode node)
        {
            // Only the first left image is shown, as the TreeView node image; UltraTree draws
            // every image in LeftImages.
            if (node.LeftImages.Count == 0) return;
            object image = node.LeftImages[0];
            if (image is Image picture)
            {
                if (ImageList == null) ImageList = new ImageList { ColorDepth = ColorDepth.Depth32Bit };
                string key = "img" + System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(picture);
                if (!ImageList.Images.ContainsKey(key)) ImageList.Images.Add(key, picture);
                node.Shown.ImageKey = node.Shown.SelectedImageKey = key;
            }
            else if (image is int index) node.Shown.ImageIndex = node.Shown.SelectedImageIndex = index;
            else if (image is string name) node.Shown.ImageKey = node.Shown.SelectedImageKey = name;
        }

        internal void BeginLabelEdit(UltraTreeNode node)
        {
            LabelEdit = true;
            node.Shown.BeginEdit();
        }

        internal bool RaiseBeforeCheck(UltraTreeNode node, CheckState newValue)
        {
            if (BeforeCheck == null) return true;
            var args = new BeforeCheckEventArgs(node, newValue);
            BeforeCheck(this, args);
            return !args.Cancel;
        }

        internal void RaiseAfterCheck(UltraTreeNode node) { AfterCheck?.Invoke(this, new NodeEventArgs(node)); }

        protected override void OnBeforeCheck(TreeViewCancelEventArgs e)
        {
            base.OnBeforeCheck(e);
            if (inCheck || !(e.Node.Tag is UltraTreeNode node)) return;
            if (!node.Enabled) e.Cancel = true;
        }

        protected override void OnAfterCheck(TreeViewEventArgs e)
        {
            base.OnAfterCheck(e);
            if (inCheck || !(e.Node.Tag is UltraTreeNode node)) return;
            node.CheckedState = e.Node.Checked ? CheckState.Checked : CheckState.Unchecked;
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            AfterSelect?.Invoke(this, new SelectEventArgs(SelectedNodes));
            if (e.Node?.Tag is UltraTreeNode node) AfterActivate?.Invoke(this, new NodeEventArgs(node));
        }

        protected override void OnAfterExpand(TreeViewEventArgs e)
        {
            base.OnAfterExpand(e);
            if (e.Node?.Tag is UltraTreeNode node) AfterExpand?.Invoke(this, new NodeEventArgs(node));
        }

        protected override void OnAfterCollapse(TreeViewEventArgs e)
        {
            base.OnAfterCollapse(e);
            if (e.Node?.Tag is UltraTreeNode node) AfterCollapse?.Invoke(this, new NodeEventArgs(node));
        }

        protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnAfterLabelEdit(e);
            if (e.CancelEdit || !(e.Node?.Tag is UltraTreeNode node)) return;
            if (e.Label != null) node.Shown.Text = e.Label;
            AfterLabelEdit?.Invoke(this, new NodeEventArgs(node));
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                TreeNode hit = GetNodeAt(e.Location);
                if (hit != null) SelectedNode = hit;
            }
            base.OnMouseDown(e);
        }
    }
}
