// Stand-in for the Infragistics grid event delegate RowEventHandler.
namespace Infragistics.Win.UltraWinGrid
{
    public delegate void RowEventHandler(object sender, RowEventArgs e);
}
