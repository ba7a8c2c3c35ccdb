// Stand-in for the Infragistics grid enumeration ViewStyleBand.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ViewStyleBand { Vertical, Horizontal, OutlookGroupBy }
}
