// Stand-in for the Infragistics grid enumeration ViewStyle.
namespace Infragistics.Win.UltraWinGrid
{
    public enum ViewStyle { SingleBand, MultiBand }
}
