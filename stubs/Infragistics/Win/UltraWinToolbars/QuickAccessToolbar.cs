// Stand-in for the Infragistics ribbon quick-access toolbar.
namespace Infragistics.Win.UltraWinToolbars
{
    public class QuickAccessToolbar
    {
        public bool Visible { get; set; }
    }
}
