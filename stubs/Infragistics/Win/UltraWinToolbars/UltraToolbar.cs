// Stand-in for the Infragistics toolbar: a row of tools.
using System.Drawing;
namespace Infragistics.Win.UltraWinToolbars
{
    public class UltraToolbar
    {
        public UltraToolbar(string key) { Key = key; NonInheritedTools = new ToolsCollection(this); }
        public string Key { get; private set; }
        public string Text { get; set; }
        /// <summary>
        /// Only stored here; Infragistics places the toolbar by these.
        /// </summary>
        public int DockedColumn { get; set; }
        public int DockedRow { get; set; }
        public Size FloatingSize { get; set; }
        public ToolsCollection NonInheritedTools { get; private set; }
        internal UltraToolbarsManager Manager { get; set; }
    }
}
