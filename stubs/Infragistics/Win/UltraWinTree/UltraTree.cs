// Stand-in for the Infragistics tree: a WinForms TreeView of keyed nodes, raising AfterSelect with the selection.
using System.Collections.Generic;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    public delegate void AfterNodeSelectEventHandler(object sender, SelectEventArgs e);
    public enum SortType { Default, None, Ascending, Descending }

    public class UltraTree : TreeView
    {
        public UltraTree() { Nodes = new TreeNodesCollection(base.Nodes); HideSelection = false; }
        public new TreeNodesCollection Nodes { get; private set; }
        public new event AfterNodeSelectEventHandler AfterSelect;
        public TreeOverride Override { get; } = new TreeOverride();
        public List<UltraTreeNode> SelectedNodes { get; } = new List<UltraTreeNode>();

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            SelectedNodes.Clear();
            if (e.Node is UltraTreeNode) SelectedNodes.Add((UltraTreeNode)e.Node);
            AfterSelect?.Invoke(this, new SelectEventArgs(new List<UltraTreeNode>(SelectedNodes)));
        }

        /// <summary>
        /// Sort is only stored; nothing here orders the nodes, unlike UltraTree, which sorts them
        /// by it.
        /// </summary>
        public class TreeOverride { public SortType Sort { get; set; } }
    }

    public class SelectEventArgs : System.EventArgs
    {
        public SelectEventArgs(List<UltraTreeNode> selections) { NewSelections = selections; }
        public List<UltraTreeNode> NewSelections { get; private set; }
    }
}
