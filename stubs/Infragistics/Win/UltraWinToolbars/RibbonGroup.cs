// Stand-in for the Infragistics ribbon group: a captioned set of tools.
namespace Infragistics.Win.UltraWinToolbars
{
    public class RibbonGroup
    {
        public RibbonGroup(string key) { Key = key; Caption = key; Tools = new ToolsCollection(this); }
        public string Key { get; private set; }
        public string Caption { get; set; }
        public RibbonToolSize PreferredToolSize { get; set; }
        public ToolsCollection Tools { get; private set; }
    }
}
