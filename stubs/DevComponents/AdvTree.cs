// Stand-in for the DevComponents.AdvTree tree control (tree, nodes, node connector), built on the
// System.Windows.Forms tree view.
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace DevComponents.AdvTree
{
    public enum eView { Tree, Tile }
    public enum eExpandButtonType { None, Rectangle, Ellipse, Triangle }

    public class Node : TreeNode
    {
        public Node() { }

        public Node(string text) : base(text) { }

        /// <summary>Whether the node shows its child nodes.</summary>
        public bool Expanded
        {
            get { return IsExpanded || expandWhenShown; }
            set
            {
                expandWhenShown = value;
                if (value) Expand(); else Collapse();
            }
        }

        private bool expandWhenShown;
    }

    /// <summary>The lines between the nodes.</summary>
    public class NodeConnector : Component
    {
        public Color LineColor { get; set; }
    }

    public class ElementStyleCollection : Collection<ElementStyle>
    {
    }

    public class AdvTree : TreeView, ISupportInitialize
    {
        private NodeConnector nodesConnector;

        /// <summary>
        /// Background, node and mouse-over styles, drag and drop, expand button type and view are
        /// only stored here; the control draws and behaves as a plain WinForms tree view, unlike
        /// DevComponents, whose tree paints and acts by them.
        /// </summary>
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyleCollection Styles { get; } = new ElementStyleCollection();
        public ElementStyle NodeStyleMouseOver { get; set; }
        public bool DragDropEnabled { get; set; }
        public eExpandButtonType ExpandButtonType { get; set; }
        public eView View { get; set; }
        public string LicenseKey { get; set; }

        public NodeConnector NodesConnector
        {
            get { return nodesConnector; }
            set
            {
                nodesConnector = value;
                ShowLines = value != null;
                if (value != null) LineColor = value.LineColor;
            }
        }

        /// <summary>Raised when another node becomes the selected one.</summary>
        public event System.EventHandler SelectedIndexChanged;

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            SelectedIndexChanged?.Invoke(this, System.EventArgs.Empty);
        }

        public void BeginInit() { BeginUpdate(); }

        public void EndInit() { EndUpdate(); }
    }
}
