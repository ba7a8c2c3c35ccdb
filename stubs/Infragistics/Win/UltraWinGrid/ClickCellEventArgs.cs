// Stand-in for the Infragistics grid event data of a cell click.
namespace Infragistics.Win.UltraWinGrid
{
    public class ClickCellEventArgs : CellEventArgs { public ClickCellEventArgs(UltraGridCell cell) : base(cell) { } }
}
