// Stand-in for the Infragistics font list tool.
namespace Infragistics.Win.UltraWinToolbars
{
    public class FontListTool : ToolBase
    {
        public FontListTool(string key) : base(key) { }
    }
}
