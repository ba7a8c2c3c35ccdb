// Stand-in for the Infragistics tree node: a WinForms TreeNode with a key.
namespace Infragistics.Win.UltraWinTree
{
    public class UltraTreeNode : System.Windows.Forms.TreeNode
    {
        public UltraTreeNode(string key, string text) : base(text) { Name = key; Nodes = new TreeNodesCollection(base.Nodes); }
        public string Key { get { return Name; } }
        public new UltraTreeNode Parent { get { return base.Parent as UltraTreeNode; } }
        public new TreeNodesCollection Nodes { get; private set; }
    }
}
