// Stand-in for the Infragistics ribbon tab: a captioned set of groups.
namespace Infragistics.Win.UltraWinToolbars
{
    public class RibbonTab
    {
        public RibbonTab(string key) { Key = key; Caption = key; }
        public string Key { get; private set; }
        public string Caption { get; set; }
        public RibbonGroupCollection Groups { get; } = new RibbonGroupCollection();
    }
}
