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
        public ToolDisplayStyle DisplayStyle { get; set; }
        public AppearancesSmall AppearancesSmall { get; } = new AppearancesSmall();
    }
}
