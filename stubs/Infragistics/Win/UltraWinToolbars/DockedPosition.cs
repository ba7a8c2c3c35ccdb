// Stand-in for the Infragistics toolbar enumeration DockedPosition.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum DockedPosition { Top, Bottom, Left, Right }
}
