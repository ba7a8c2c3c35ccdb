// Stand-in for the Infragistics properties shared by every instance of a tool (caption, enabled, look); a change redraws the toolbars.
namespace Infragistics.Win.UltraWinToolbars
{
    public class SharedProps
    {
        private readonly ToolBase _tool;
        private string _caption;
        private bool _enabled = true;
        public SharedProps(ToolBase tool) { _tool = tool; }
        public string Caption { get { return _caption; } set { _caption = value; _tool.Changed(); } }
        public bool Enabled { get { return _enabled; } set { _enabled = value; _tool.Changed(); } }
        private bool _visible = true;
        public bool Visible { get { return _visible; } set { _visible = value; _tool.Changed(); } }
        public string ToolTipText { get; set; }
        public string Category { get; set; }
        public ToolDisplayStyle DisplayStyle { get; set; }
        public AppearancesSmall AppearancesSmall { get; } = new AppearancesSmall();
    }
}
