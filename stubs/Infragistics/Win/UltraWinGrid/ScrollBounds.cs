// Stand-in for the Infragistics grid enumeration ScrollBounds.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ScrollBounds { ScrollToLastItem, ScrollToFill }
}
