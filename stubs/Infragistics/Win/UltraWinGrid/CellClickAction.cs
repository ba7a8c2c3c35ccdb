// Stand-in for the Infragistics grid enumeration CellClickAction.
namespace Infragistics.Win.UltraWinGrid
{
    public enum CellClickAction { Default, Edit, EditAndSelectText, RowSelect, CellSelect }
}
