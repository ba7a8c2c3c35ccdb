// Stand-in for the Infragistics grid event delegate InitializeLayoutEventHandler.
namespace Infragistics.Win.UltraWinGrid
{
    public delegate void InitializeLayoutEventHandler(object sender, InitializeLayoutEventArgs e);
}
