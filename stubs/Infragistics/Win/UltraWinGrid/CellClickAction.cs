// Stand-in for the Infragistics grid enum CellClickAction.
namespace Infragistics.Win.UltraWinGrid
{
    public enum CellClickAction { Default, EditAndSelectText, Edit, RowSelect, CellSelect }
}
