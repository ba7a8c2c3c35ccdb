// Stand-in for the Infragistics grid event delegate ClickCellEventHandler.
namespace Infragistics.Win.UltraWinGrid
{
    public delegate void ClickCellEventHandler(object sender, ClickCellEventArgs e);
}
