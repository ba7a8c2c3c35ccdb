// Stand-in for the Infragistics grid enumeration AutoFitStyle.
namespace Infragistics.Win.UltraWinGrid
{
    public enum AutoFitStyle { None, ResizeAllColumns, ExtendLastColumn }
}
