// Stand-in for the Infragistics grid enum ScrollBounds.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ScrollBounds { Default, ScrollToFill, ScrollToLastItem }
}
