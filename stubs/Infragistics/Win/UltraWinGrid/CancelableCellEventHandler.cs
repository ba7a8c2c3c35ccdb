// Stand-in for the Infragistics grid event delegate CancelableCellEventHandler.
namespace Infragistics.Win.UltraWinGrid
{
    public delegate void CancelableCellEventHandler(object sender, CancelableCellEventArgs e);
}
