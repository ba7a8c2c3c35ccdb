// Stand-in for the Infragistics state (check) button tool.
namespace Infragistics.Win.UltraWinToolbars
{
    public class StateButtonTool : ToolBase
    {
        private bool _checked;
        public StateButtonTool(string key) : base(key) { }
        public StateButtonTool(string key, string optionSetKey) : base(key) { }
        public bool Checked { get { return _checked; } set { _checked = value; Changed(); } }
    }
}
