// Stand-in for Infragistics.Win.UltraWinTree: UltraTree is a WinForms TreeView whose nodes are UltraTreeNodes with a key, added
// and read back by key; the selected node is SelectedNodes(0); entering a node with the mouse raises MouseEnterElement.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinScrollBar;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>Per-node settings; NodeAppearance.Image (an image-list index or an Image) becomes the node's image.</summary>
    public partial class Override
    {
        internal Override(UltraTreeNode node) { NodeAppearance = new NodeAppearance(node); }
        public NodeAppearance NodeAppearance { get; }
    }

    public partial class NodeAppearance : Appearance
    {
        private readonly UltraTreeNode node;
        internal NodeAppearance(UltraTreeNode node) { this.node = node; }

        public new object Image
        {
            get => base.Image;
            set
            {
                base.Image = value;
                // An Image object shows here only when the node is already in a tree that has an
                // ImageList, which gets a new entry each time; otherwise it is just stored,
                // whereas Infragistics draws it directly.
                if (value is int index) node.ImageIndex = node.SelectedImageIndex = index;
                else if (value is System.Drawing.Image image && node.TreeView?.ImageList != null)
                {
                    node.TreeView.ImageList.Images.Add(image);
                    node.ImageIndex = node.SelectedImageIndex = node.TreeView.ImageList.Images.Count - 1;
                }
            }
        }
    }

    public partial class UltraTreeNode : TreeNode
    {
        public UltraTreeNode() { Nodes = new TreeNodesCollection(base.Nodes); Override = new Override(this); }
        public UltraTreeNode(string key, string text) : this() { Key = key; Text = text; }

        public string Key { get => Name; set => Name = value; }
        public new TreeNodesCollection Nodes { get; }
        public Override Override { get; }
    }

    /// <summary>The nodes under a tree or a node, by position or key.</summary>
    public partial class TreeNodesCollection : IEnumerable<UltraTreeNode>
    {
        private readonly TreeNodeCollection inner;
        internal TreeNodesCollection(TreeNodeCollection inner) { this.inner = inner; }

        public int Count => inner.Count;
        public UltraTreeNode this[int index] => (UltraTreeNode)inner[index];
        public UltraTreeNode this[string key] => (UltraTreeNode)inner[key];
        public bool Exists(string key) => inner.ContainsKey(key);

        public UltraTreeNode Add(string key, string text)
        {
            var node = new UltraTreeNode(key, text);
            inner.Add(node);
            return node;
        }

        public UltraTreeNode Add(string key) => Add(key, key);
        public void Add(UltraTreeNode node) => inner.Add(node);
        public void Clear() => inner.Clear();
        public IEnumerator<UltraTreeNode> GetEnumerator() => inner.Cast<UltraTreeNode>().ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>The tree's selected nodes (the TreeView's selected node, if any).</summary>
    public partial class SelectedNodesCollection : IEnumerable<UltraTreeNode>
    {
        private readonly UltraTree tree;
        internal SelectedNodesCollection(UltraTree tree) { this.tree = tree; }
        /// <summary>
        /// At most one node is selected here, since a TreeView has a single selected node, whereas
        /// Infragistics UltraTree can select several nodes at once.
        /// </summary>
        private List<UltraTreeNode> Items => tree.SelectedNode is UltraTreeNode n ? new List<UltraTreeNode> { n } : new List<UltraTreeNode>();

        public int Count => Items.Count;
        public UltraTreeNode this[int index] => Items[index];
        public IEnumerator<UltraTreeNode> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A tree node under the mouse, as a UI element.</summary>
    public partial class TreeNodeUIElement : UIElement
    {
        internal TreeNodeUIElement(UltraTreeNode node) : base(node) { Node = node; }
        public UltraTreeNode Node { get; }
    }

    public partial class UltraTree : TreeView, ISupportInitialize
    {
        private TreeNode hovered;

        public UltraTree()
        {
            Nodes = new TreeNodesCollection(base.Nodes);
            SelectedNodes = new SelectedNodesCollection(this);
            HideSelection = false;
        }

        public new TreeNodesCollection Nodes { get; }
        public SelectedNodesCollection SelectedNodes { get; }
        public ScrollBarLook ScrollBarLook { get; set; } = new ScrollBarLook();
        public event EventHandler<UIElementEventArgs> MouseEnterElement;

        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var node = GetNodeAt(e.X, e.Y);
            if (node == hovered) return;
            hovered = node;
            MouseEnterElement?.Invoke(this, new UIElementEventArgs(node is UltraTreeNode n ? new TreeNodeUIElement(n) : new UIElement()));
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            hovered = null;
        }
    }
}
