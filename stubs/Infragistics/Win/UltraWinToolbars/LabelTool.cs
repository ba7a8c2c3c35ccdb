// Stand-in for the Infragistics label tool.
namespace Infragistics.Win.UltraWinToolbars
{
    public class LabelTool : ToolBase
    {
        public LabelTool(string key) : base(key) { }
    }
}
