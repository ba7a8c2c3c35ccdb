// Stand-in for the Infragistics drop-down grid a column lists its values from.
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraDropDown : UltraGrid
    {
    }
}
