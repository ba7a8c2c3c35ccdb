// Stand-in for the Infragistics grid enum ViewStyle.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ViewStyle { Default, SingleBand, MultiBand }
}
