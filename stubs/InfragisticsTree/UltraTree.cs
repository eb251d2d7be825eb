// Stand-in for the Infragistics tree control (Infragistics.Win.UltraWinTree), which no registry
// here serves. Written from the program's callers: a TreeView whose nodes carry the image index
// set through their appearance, with single selection, label editing that can be validated and
// the events the program handles.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// A TreeView that hands out its nodes through wrapping collections and keeps at most one node
    /// selected. Label edits go through ValidateLabelEdit before AfterLabelEdit is raised.
    /// </summary>
    public class UltraTree : TreeView, System.ComponentModel.ISupportInitialize
    {
        private readonly TreeNodesCollection nodes;
        private UIElementBorderStyle borderStyle;
        private NodeConnectorStyle connectorStyle;

        public UltraTree()
        {
            nodes = new TreeNodesCollection(base.Nodes);
            SelectedNodes = new SelectedNodesCollection(this);
            LabelEdit = true;
        }

        public void BeginInit() => BeginUpdate();
        public void EndInit() => EndUpdate();

        public new TreeNodesCollection Nodes => nodes;
        public SelectedNodesCollection SelectedNodes { get; }
        public AppearancesCollection Appearances { get; } = new AppearancesCollection();
        public Override Override { get; } = new Override(null);

        /// <summary>Kept for the program's drop-highlight filter; the TreeView draws its own nodes.</summary>
        public object DrawFilter { get; set; }

        public NodeConnectorStyle NodeConnectorStyle
        {
            get { return connectorStyle; }
            set { connectorStyle = value; ShowLines = value != NodeConnectorStyle.None; }
        }

        public new UIElementBorderStyle BorderStyle
        {
            get { return borderStyle; }
            set { borderStyle = value; base.BorderStyle = value == UIElementBorderStyle.None ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.Fixed3D; }
        }

        public UltraTreeNode GetNodeFromPoint(Point point) => GetNodeAt(point) as UltraTreeNode;

        public new event SelectEventHandler AfterSelect;
        public new event NodeEventHandler AfterLabelEdit;
        public event ValidateLabelEditEventHandler ValidateLabelEdit;

        private bool focusing;

        /// <summary>Taking the focus selects no node (the TreeView would select the first one).</summary>
        protected override void OnGotFocus(EventArgs e)
        {
            focusing = SelectedNode == null;
            base.OnGotFocus(e);
            if (focusing) SelectedNode = null;
            focusing = false;
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            if (!focusing) AfterSelect?.Invoke(this, new SelectEventArgs(SelectedNodes));
        }

        /// <summary>
        /// A changed label is first offered to ValidateLabelEdit: if cancelled, editing goes on.
        /// Otherwise AfterLabelEdit is raised once the node holds the new text.
        /// </summary>
        protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
        {
            base.OnAfterLabelEdit(e);
            var node = e.Node as UltraTreeNode;
            if (e.CancelEdit || e.Label == null || node == null) return;
            var validate = new ValidateLabelEditEventArgs(node, e.Label);
            ValidateLabelEdit?.Invoke(this, validate);
            if (validate.Cancel)
            {
                e.CancelEdit = true;
                BeginInvoke((MethodInvoker)node.BeginEdit);
                return;
            }
            BeginInvoke((MethodInvoker)(() => AfterLabelEdit?.Invoke(this, new NodeEventArgs(node))));
        }
    }

    public class UltraTreeNode : TreeNode
    {
        public UltraTreeNode()
        {
            Nodes = new TreeNodesCollection(base.Nodes);
            Override = new Override(this);
        }

        public new TreeNodesCollection Nodes { get; }
        public Override Override { get; }
        /// <summary>
        /// Images added here are kept but never drawn by this stub; the library shows them to the
        /// right of the node's text.
        /// </summary>
        public List<object> RightImages { get; } = new List<object>();
        public bool IsRootLevelNode => Parent == null;

        /// <summary>Ends the label edit; nothing to do when the node is not being edited.</summary>
        public new void EndEdit(bool cancel) { if (IsEditing) base.EndEdit(cancel); }

        public bool Selected
        {
            get { return TreeView != null && TreeView.SelectedNode == this; }
            set
            {
                if (TreeView == null) return;
                if (value) TreeView.SelectedNode = this;
                else if (Selected) TreeView.SelectedNode = null;
            }
        }
    }

    /// <summary>Settings of the tree or of one node.</summary>
    public class Override
    {
        internal Override(UltraTreeNode node) { NodeAppearance = new NodeAppearance(node); }

        /// <summary>
        /// Stored but ignored: the stub selects at most one node, whereas the library lets Extended
        /// select several.
        /// </summary>
        public SelectType SelectionType { get; set; }
        public NodeAppearance NodeAppearance { get; }
    }

    /// <summary>A node's look; its Image is an index into the tree's ImageList.</summary>
    public class NodeAppearance
    {
        private readonly UltraTreeNode node;
        private object image;

        internal NodeAppearance(UltraTreeNode node) { this.node = node; }

        public object Image
        {
            get { return image; }
            set
            {
                image = value;
                // Only an int reaches the TreeView, as the node's image index; an Image object, or
                // any image set on the tree-level Override (which has no node), is stored but not
                // shown here.
                if (node != null && value is int) node.ImageIndex = node.SelectedImageIndex = (int)value;
            }
        }
    }

    public class TreeNodesCollection : IEnumerable
    {
        private readonly TreeNodeCollection nodes;

        internal TreeNodesCollection(TreeNodeCollection nodes) { this.nodes = nodes; }

        public int Count => nodes.Count;
        public UltraTreeNode this[int index] => (UltraTreeNode)nodes[index];

        public UltraTreeNode Add()
        {
            var n = new UltraTreeNode();
            nodes.Add(n);
            return n;
        }

        public UltraTreeNode Insert(int index)
        {
            var n = new UltraTreeNode();
            nodes.Insert(index, n);
            return n;
        }

        public void Clear() => nodes.Clear();

        public IEnumerator GetEnumerator() => nodes.GetEnumerator();
    }

    /// <summary>The selected node (the tree selects one at a time).</summary>
    public class SelectedNodesCollection
    {
        private readonly UltraTree tree;

        internal SelectedNodesCollection(UltraTree tree) { this.tree = tree; }

        public int Count => tree.SelectedNode is UltraTreeNode ? 1 : 0;
        public UltraTreeNode this[int index] => index == 0 && Count == 1 ? (UltraTreeNode)tree.SelectedNode : throw new ArgumentOutOfRangeException(nameof(index));
        public void Clear() { tree.SelectedNode = null; }
    }

    public class SelectEventArgs : EventArgs
    {
        public SelectEventArgs(SelectedNodesCollection newSelections) { NewSelections = newSelections; }
        public SelectedNodesCollection NewSelections { get; }
    }

    public delegate void SelectEventHandler(object sender, SelectEventArgs e);

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(UltraTreeNode node) { TreeNode = node; }
        public UltraTreeNode TreeNode { get; }
    }

    public delegate void NodeEventHandler(object sender, NodeEventArgs e);

    public class ValidateLabelEditEventArgs : EventArgs
    {
        public ValidateLabelEditEventArgs(UltraTreeNode node, string text) { Node = node; LabelEditText = text; }
        public UltraTreeNode Node { get; }
        public string LabelEditText { get; }
        public bool Cancel { get; set; }
    }

    public delegate void ValidateLabelEditEventHandler(object sender, ValidateLabelEditEventArgs e);

    public enum NodeConnectorStyle { Default, None }
    public enum SelectType { Default, Extended }
}
