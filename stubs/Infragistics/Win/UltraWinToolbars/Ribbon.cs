// Stand-in for the Infragistics ribbon of a toolbars manager.
namespace Infragistics.Win.UltraWinToolbars
{
    public class Ribbon
    {
        public RibbonTabCollection NonInheritedRibbonTabs { get; } = new RibbonTabCollection();
        public RibbonTabCollection Tabs { get { return NonInheritedRibbonTabs; } }
        public bool Visible { get; set; }
        public QuickAccessToolbar QuickAccessToolbar { get; } = new QuickAccessToolbar();
    }
}
