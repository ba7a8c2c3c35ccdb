// Stand-in for the Infragistics grid enumeration TipStyle.
namespace Infragistics.Win.UltraWinGrid
{
    public enum TipStyle { Default, Show, Hide }
}
