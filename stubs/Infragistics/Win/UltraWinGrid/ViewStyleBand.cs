// Stand-in for the Infragistics grid enum ViewStyleBand.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ViewStyleBand { Default, OutlookGroupBy, Vertical, Horizontal }
}
