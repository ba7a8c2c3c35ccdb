// Stand-in for the Infragistics tree node collection: the WinForms node collection, keyed, with unique keys.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    public class TreeNodesCollection : IEnumerable<UltraTreeNode>
    {
        private readonly TreeNodeCollection _nodes;
        public TreeNodesCollection(TreeNodeCollection nodes) { _nodes = nodes; }
        /// <summary>
        /// A key that no node has gives null here, as WinForms does, unlike Infragistics, whose
        /// keyed collections throw.
        /// </summary>
        public UltraTreeNode this[string key] { get { return (UltraTreeNode)_nodes[key]; } }
        public int Count { get { return _nodes.Count; } }
        public UltraTreeNode Add(string key, string text) { return Add(new UltraTreeNode(key, text)); }
        public UltraTreeNode Add(UltraTreeNode node)
        {
            if (_nodes.ContainsKey(node.Key)) throw new ArgumentException("Key already exists: " + node.Key);
            _nodes.Add(node);
            return node;
        }
        public void Clear() { _nodes.Clear(); }
        public IEnumerator<UltraTreeNode> GetEnumerator() { return _nodes.Cast<UltraTreeNode>().ToList().GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
