// Stand-in for the Infragistics grid event delegate CellEventHandler.
namespace Infragistics.Win.UltraWinGrid
{
    public delegate void CellEventHandler(object sender, CellEventArgs e);
}
