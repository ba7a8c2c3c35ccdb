// Stand-in for the Infragistics toolbar dock position.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum DockedPosition { Top, Bottom, Left, Right }
}
