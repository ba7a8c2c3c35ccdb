// Stand-in for the Infragistics toolbar dock area: a ToolStrip showing the manager's ribbon tools (top area).
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinToolbars
{
    public class UltraToolbarsDockArea : ToolStrip
    {
        private UltraToolbarsManager _manager;
        public UltraToolbarsDockArea() { GripStyle = ToolStripGripStyle.Hidden; }
        public DockedPosition DockedPosition { get; set; }
        public int InitialResizeAreaExtent { get; set; }
        public UltraToolbarsManager ToolbarsManager
        {
            get { return _manager; }
            set { _manager = value; }
        }
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            if (_manager == null || DockedPosition != DockedPosition.Top) { Visible = DockedPosition == DockedPosition.Top; return; }
            Dock = DockStyle.Top;
            Items.Clear();
            foreach (RibbonTab tab in _manager.Ribbon.Tabs)
                foreach (RibbonGroup group in tab.Groups)
                {
                    if (Items.Count > 0) Items.Add(new ToolStripSeparator());
                    foreach (ToolBase t in group.Tools)
                    {
                        ToolBase tool = _manager.Tools[t.Key] ?? t;
                        var b = new ToolStripButton(tool.SharedProps.Caption ?? tool.Key) { Enabled = tool.SharedProps.Enabled, Visible = tool.SharedProps.Visible };
                        var st = tool as StateButtonTool;
                        if (st != null) { b.CheckOnClick = true; b.Checked = st.Checked; b.CheckedChanged += (s, e) => st.Checked = b.Checked; }
                        b.Click += (s, e) => _manager.OnToolClick(tool);
                        Items.Add(b);
                    }
                }
        }
    }
}
